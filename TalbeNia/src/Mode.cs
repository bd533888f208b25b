/*
 * Byte mode codes in which each Respond value is its Send value plus 0x10: 08 gives 18, 09 gives
 * 19 and 9E gives AE.
 */
namespace TalbeNia.Controller
{
	public enum Mode: byte
	{
		Entry=0xEA,																			// EA
		SendGeneral=0x08,																	// 08
		SendExtend=0x09,																	// 09
		SendCompleteDownload=0x9E,															// 9E	
		RespondGeneral=0x18,																// 18
		RespondExtend=0x19,																	// 19
		RespondCompleteDownload=0xAE,														// AE	
	}
}
