/*
 * Byte operation codes: 01 is Write, and 00 is ReadOrNA, which is also the default value.
 */
namespace TalbeNia.Controller
{
	public enum Operation: byte
	{
		ReadOrNA=0x00,																		// 00
		Write=0x01,																			// 01
	}
}
