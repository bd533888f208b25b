using System.Xml.XPath;

namespace TalbeNia.Shared.Gadget
{
    /// <summary>
    /// DVMX/ Super Fjm/ RacIverter_AC 실외기의 연속화질시의 화면구성
    /// </summary>

    public struct CardViewAppearance
    {
        /// <summary>
        /// When ApplyCardView is false, the widths are -1 to mean no width was given.
        /// </summary>
        public bool ApplyCardView;
        public int LabelWidth;
        public int CellWidth;
    }

    /// <summary>
    /// DVMX/ Super Fjm/ RacIverter_AC 실외기의 일반화질시의 화면구성
    /// </summary>
    public struct TableAppearance
    {
        public bool VerticalHeader;
        public bool ColumnAutoFit;
        public int RowHeight;
    }
}
