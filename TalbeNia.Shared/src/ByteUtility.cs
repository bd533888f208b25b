using System;
using System.Collections.Generic;
using System.Text;

namespace TalbeNia.Shared
{
    public class ByteUtility
    {
        /// <summary>
        /// byte 배열을 주어진 길이만큼 16진수 기준으로 반환합니다.
        /// 각각의 배열길이는 공백으로 구분합니다.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static string ToString(byte[] data, int length)
        {
            return ToString(data, length, " ");
        }

        /// <summary>
        /// A delimiter follows every byte, including the last: {0x01, 0xAB} gives "01 AB ". length
        /// must not exceed data.Length.
        /// </summary>
        public static string ToString(byte[] data, int length, string delimiter)
        {
            StringBuilder builder = new StringBuilder(length);

            for (int i = 0; i < length; i++)
            {
                builder.Append(data[i].ToString("X2"));
                builder.Append(delimiter);
            }
            return builder.ToString();
        }

        /// <summary>
        /// data 버퍼에서 주어진 length 만큼 substring하여 반환합니다.
        /// </summary>
        /// <param name="data">원본 버퍼</param>
        /// <param name="length">반환할 버퍼 길이</param>
        /// <returns>반환할 새로운 버퍼</returns>
        public static byte[] SubBytes(byte[] data, int length)
        {
            byte[] temp = new byte[length];

            // Throws ArgumentException when length exceeds data.Length.
            Buffer.BlockCopy(data, 0, temp, 0, length);
            
            return temp;
        }

        /// <summary>
        /// 바이트로 이루어진 문자열을 바이트배열로 변환합니다.
        /// </summary>
        /// <param name="dataContent">변환할 바이트문자열(예:01 03 00)</param>
        /// <returns>바이트로 변환된 배열</returns>
        public static byte[] ConvertToByte(string dataContent)
        {
            dataContent = dataContent.Trim();

            string[] tokens = dataContent.Split(new char[] { ' ', '\t' });

            List<byte> result = new List<byte>();

            foreach (string token in tokens)
            {
                // Tokens that are not exactly two characters are skipped, including empty tokens
                // from repeated spaces: "1 03" gives {0x03}.
                if (token.Length == 2)
                {
                    byte data = byte.Parse(token, System.Globalization.NumberStyles.HexNumber);

                    result.Add(data);
                }
            }
            
            return result.ToArray();
        }
    }
}
