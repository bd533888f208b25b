// Stand-in for ComponentOne's C1.C1Excel (XLStyle and its enums), which can't be had here:
// the style is kept as plain values and turned into an NPOI cell style when the book is saved.
using System.Drawing;

namespace C1.C1Excel
{
    public enum XLLineStyleEnum
    {
        None,
        Thin,
        Double
    }

    public enum XLAlignHorzEnum
    {
        General,
        Center
    }

    public enum XLAlignVertEnum
    {
        Undefined,
        Center
    }

    public class XLStyle
    {
        public XLStyle(C1XLBook book)
        {
        }

        public XLLineStyleEnum BorderRight { get; set; }
        public XLLineStyleEnum BorderBottom { get; set; }
        public XLAlignHorzEnum AlignHorz { get; set; }
        public XLAlignVertEnum AlignVert { get; set; }

        /// <summary>
        /// Number format, e.g. "HH:mm:ss".
        /// </summary>
        public string Format { get; set; }

        public Color BackColor { get; set; }
        public Font Font { get; set; }

        /// <summary>
        /// Text rotation in degrees as Excel stores it: 0 to 90 counter-clockwise, 91 to 180 clockwise (90 + x means -x).
        /// </summary>
        public int Rotation { get; set; }

        // Styles with the same values share one NPOI style, so a book never runs out of the file's style slots.
        internal string Key
        {
            get
            {
                return BorderRight + "|" + BorderBottom + "|" + AlignHorz + "|" + AlignVert + "|" + Format + "|" + BackColor.ToArgb() + "|" +
                    (Font == null ? "" : Font.Name + "," + Font.SizeInPoints + "," + Font.Bold) + "|" + Rotation;
            }
        }
    }
}
