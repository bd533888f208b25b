using System;
using System.Text;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 문자열 Hex, ASCII, byte[]로 변환해주는 클래스
    /// </summary>
    public class StringConvert
    {
        /// <summary>
        /// 아스키 코드를 Hex코드로 변환
        /// </summary>
        /// <param name="strData">변환하기 원하는 아스키 코드</param>
        /// <returns>변환된 Hex 코드</returns>
        public static string str2hex(String strData)
        {
            string Output = "";
            byte[] Chars = str2bytes(strData);

            foreach (byte c in Chars)
            {
                // Each byte becomes two lowercase hex digits. Example: "AB" gives "4142".
                Output += String.Format("{0:x2}", c);
            }
            return Output;
        }
        /// <summary>
        /// 문자열을 바이트 코드로 변환
        /// </summary>
        /// <param name="text">변환하고자하는 문자열</param>
        /// <returns>문자열에 대한 바이트배열</returns>
        public static byte[] str2bytes(String text)
        {
            // Encoding.Default is the system ANSI code page, so non-ASCII characters give
            // code-page bytes rather than ASCII '?'.
            return Encoding.Default.GetBytes(text);
        }

        public static string ConvertToHex(string asciiString)
        {
            string hex = "";
            foreach (char c in asciiString)
            {
                int tmp = c;
                // Each UTF-16 char value is printed as at least two hex digits. A char above 0xFF
                // yields more digits, so the output length is not always 2 per char.
                hex += String.Format("{0:x2}", System.Convert.ToUInt32(tmp.ToString()));
            }
            return hex;
        }

        public static bool IsNumber(string numberString)
        {
            char[] chars = numberString.ToCharArray();

            foreach (char c in chars)
            {
                // An empty string has no chars to reject, so it returns true.
                if (char.IsDigit(c) == false)
                    return false;
            }

            return true;
        }
        /// <summary>
        /// COM포트 이름을 가지고 Port Number를 뽑아낸다 
        /// ex)Port Name 이 COM7이라면 7을 리턴한다..(Int)
        /// </summary>        
        ///<returns>Int연결된 포트넘버를 반환한다 </returns>
        public static int ExtractValidPortNum(string comName)
        {
            //1. COM을 제거한 Name을 만든다
            char[] charArray = comName.Replace("COM", "").ToCharArray();
            //2. 숫자만 추출한다
            char[] numberArray = new char[charArray.Length];
            int count = 0;
            foreach (char number in charArray)
            {
                if (char.IsDigit(number))
                {
                    numberArray[count] = number;
                    ++count;
                }
            }

            // Only the first count slots hold digits. The rest stay '\0', so the result depends on
            // how Convert.ToInt32 handles those trailing nulls. Example: "COM7" becomes "7"
            // followed by '\0' padding. A name with no digits leaves no digit to parse.
            return System.Convert.ToInt32(new String(numberArray));
        }
    }
}
