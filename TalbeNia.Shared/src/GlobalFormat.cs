/*
 * Builds a number format from the current thread's culture but forces comma grouping and a dot
 * decimal point. For example, 1234.5 with one decimal always formats as 1,234.5.
 */
using System.Threading;
using System.Globalization;

namespace TalbeNia.Shared
{
    public class GlobalFormat
    {
        public GlobalFormat()
        {
        }

        public static NumberFormatInfo GetDefaultNumFormat()
        {
            // A new CultureInfo without user overrides gives a writable format object that is not
            // shared with the thread's culture.
            NumberFormatInfo numberFormat = new CultureInfo(Thread.CurrentThread.CurrentCulture.LCID, false).NumberFormat;
            numberFormat.NumberGroupSeparator = ",";
            numberFormat.NumberDecimalSeparator = ".";

            return numberFormat;
        }
    }
}
