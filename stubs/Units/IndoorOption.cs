// Stand-in for the air-conditioning units: the indoor units' option codes, which the program's
// indoor option writer reads and writes (frames 0xEA, 0x08, 0x09 and 0x9E in the comment at the
// top of Projects\RuleScript\ProtocolRule.xml).
using System;
using System.Collections.Generic;

namespace TalbeNia.Units
{
    internal static class IndoorOption
    {
        // Per indoor unit, per group (1 product, 2 installation, 3 cycle): the 12 bytes of the
        // code as the frames carry them, general part then extended part.
        private static Dictionary<byte, byte[][]> _codes = new Dictionary<byte, byte[][]>();
        // What a write has sent since the entry; kept on the complete frame.
        private static Dictionary<byte, byte[][]> _written = new Dictionary<byte, byte[][]>();

        public static bool IsRequest(byte command)
        {
            return command == 0xEA || command == 0x08 || command == 0x09 || command == 0x9E;
        }

        /// <summary>
        /// The unit's answer to a request from the tool: the same D0 and D1, and for a part the
        /// part the unit holds (after a write, the part written).
        /// </summary>
        public static byte[] Answer(byte[] request)
        {
            byte address = request[2];
            byte command = request[3];
            byte[] data = new byte[8];
            Array.Copy(request, 4, data, 0, 8);
            if (!_codes.ContainsKey(address))
            {
                _codes[address] = new byte[][] { null, Code(address, 1), Code(address, 2), Code(address, 3) };
            }
            byte[][] codes = _codes[address];

            if (command == 0xEA)
            {
                _written[address] = new byte[][] { null, (byte[])codes[1].Clone(), (byte[])codes[2].Clone(), (byte[])codes[3].Clone() };
                return Program.Frame(address, 0xD0, command, data);
            }
            if (command == 0x9E)
            {
                if (_written.ContainsKey(address)) _codes[address] = _written[address];
                _written.Remove(address);
                return Program.Frame(address, 0xD0, 0xAE, data);
            }

            int group = data[1];
            int offset = command == 0x08 ? 0 : 6;
            if (group >= 1 && group <= 3)
            {
                if (data[0] == 1 && _written.ContainsKey(address))
                {
                    Array.Copy(data, 2, _written[address][group], offset, 6);
                    Array.Copy(_written[address][group], offset, data, 2, 6);
                }
                else
                {
                    Array.Copy(codes[group], offset, data, 2, 6);
                }
            }
            return Program.Frame(address, 0xD0, (byte)(command + 0x10), data);
        }

        // A code that differs between the units and the groups, e.g. unit 0x01, product:
        // "010000" "110100" "200000" "300010".
        private static byte[] Code(byte address, int group)
        {
            string text = string.Format("0{0}0000" + "1{0}{1:X2}00" + "200000" + "3000{0}0", group, address);
            byte[] bytes = new byte[12];
            for (int i = 0; i < 12; i++)
            {
                byte value = Convert.ToByte(text.Substring(2 * i, 2), 16);
                bytes[i] = (byte)((value << 4 | value >> 4) & 0xFF);
            }
            return bytes;
        }
    }
}
