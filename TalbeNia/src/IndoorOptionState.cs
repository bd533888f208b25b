/*
 * Names the steps of an indoor option read or write sequence, and the kind of task being run:
 * read, write or initial.
 */
namespace TalbeNia.Controller
{
	/// <summary>
	/// Only Initial has an explicit value and the rest count up from it, so the trailing comments
	/// match the position of each member; inserting or moving a member renumbers every member after
	/// it.
	/// </summary>
	public enum IndoorOptionState
	{
		Initial=0,													// 0	  
		EntryReceived,												// 1	<< 옥내기 진입 메세지 수신
		ReadCycleGeneral,											// 2	  
		ReadCycleGeneralReceived,									// 3	
		ReadCycleExtend,											// 4	  
		ReadCycleExtendReceived,									// 5	
		/// <summary>
		/// The product and install read steps list all four requests first and then their four
		/// received steps, unlike the cycle steps, which alternate request and received.
		/// </summary>
		ReadProductGeneral,											// 6	  
		ReadProductExtend,											// 7	  
		ReadInstallGeneral,											// 8	  
		ReadInstallExtend,											// 9	  
		ReadProductGeneralReceived,									// 10
		ReadProductExtendReceived,									// 11
		ReadInstallGeneralReceived,									// 12
		ReadInstallExtendReceived,									// 13
		WriteCycleGeneral,											// 14
		WriteCycleExtend,											// 15
		WriteProductGeneral,										// 16
		WriteProductExtend,											// 17
		WriteInstallGeneral,										// 18
		WriteInstallExtend,											// 19
		/// <summary>
		/// The write-received steps run cycle, install, product, which is not the order of the
		/// write requests above them.
		/// </summary>
		WriteCycleGeneralReceived,                                  // 20
		WriteCycleExtendReceived,                                   // 21
		WriteInstallGeneralReceived,                                // 22
		WriteInstallExtendReceived,                                 // 23
		WriteProductGeneralReceived,                                // 24
		WriteProductExtendReceived,                                 // 25
		WriteComplete,												// 26
	}

	/// <summary>
	/// Initial is 2 rather than 0, so default(IndoorOptionTask) is Read.
	/// </summary>
	public enum IndoorOptionTask
	{
		Read = 0,
		Write = 1,
		Initial = 2,
	}

}
