/*
 * Pairs an integer address with a protocol ID string.
 */
namespace TalbeNia.Controller
{
	public struct DisplayKeySerializeInfo
	{
		public int Address;
		public string ProtocolID;
	}
}
