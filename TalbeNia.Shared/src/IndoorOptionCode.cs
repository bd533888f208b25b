/*
 * Holds an option code for one indoor option type as bytes. A fixed 20-slot segment buffer is read
 * and written by index. Separately, general and extended byte arrays are parsed from hexadecimal
 * text. The single-string overload splits the parsed bytes into two halves and swaps each byte's
 * nibbles.
 */
using System;

namespace TalbeNia.Shared
{
    public class IndoorOptionCode
    {
        IndoorOptionType _type;
        /// <summary>
        /// The segment buffer is independent of the general and extended arrays. Setting one never
        /// changes the others.
        /// </summary>
        byte[] _seg;
        private byte[] _generalData;
        private byte[] _extendData;

        public byte[] GeneralData
        {
            get { return _generalData; }
        }

        public byte[] ExtendData
        {
            get { return _extendData; }
        }

        public IndoorOptionType OptionType
        {
            get { return _type; }
            set { _type = value; }
        }

        public IndoorOptionCode(IndoorOptionType type)
        {
            _type = type;
            _seg = new byte[20];
        }

        /// <summary>
        /// The byte cast keeps only the low eight bits, so 300 is stored as 44. An index outside 0
        /// to 19 throws.
        /// </summary>
        public void SetSegment(int index, int value)
        {
            _seg[index] = (byte)value;
        }

        public byte GetSegment(int index)
        {
            return _seg[index];
        }

        public void SetSegmentArray(bool isGeneral, string code)
        {
            if (isGeneral)
            {
                _generalData = StringToByteArray(code);
            }
            else
            {
                _extendData = StringToByteArray(code);
            }
        }

        /// <summary>
        /// Worked example for "1234ABCD": the parsed bytes are 12 34 AB CD, and swapping nibbles
        /// gives 21 43 BA DC. General data becomes 21 43 and extended data becomes BA DC.
        /// </summary>
        public void SetSegmentArray(string hex)
        {
            byte[] segments = StringToByteArray(hex);

            _generalData = new byte[segments.Length / 2];
            _extendData = new byte[segments.Length / 2];

            for (int j = 0; j < segments.Length; j++)
            {
                byte highNibble = (byte)(segments[j] >> 4);
                byte lowNibble = (byte)(segments[j] << 4);

                byte result = (byte)(highNibble + lowNibble);

                if (j < segments.Length / 2)
                {
                    _generalData[j] = result;
                }
                else
                {
                    int k = j - segments.Length / 2;
                    _extendData[k] = result;
                }
            }
        }

        /// <summary>
        /// Each two characters become one byte in base 16, so "0A" gives 10. Non-hex characters
        /// make Convert.ToByte throw.
        /// </summary>
        private static byte[] StringToByteArray(string hex)
        {
            int hexLength = hex.Length;
            byte[] bytes = new byte[hexLength / 2];
            for (int i = 0; i < hexLength; i += 2)
            {
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            }

            return bytes;
        }
    }
}
