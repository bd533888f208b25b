using System;

namespace TalbeNia.Shared
{
    public static class MeasureConverter
    {
        /// <summary>
        /// Maps the Type text of the display rule to the cell style: "OX", "Hex", "Lamp" and
        /// "Switch"; anything else is plain text.
        /// </summary>
        public static GagetEntityStyle ConvertToValueType(string type)
        {
            switch ((type ?? string.Empty).ToUpperInvariant())
            {
                case "OX": return GagetEntityStyle.Ox;
                case "HEX": return GagetEntityStyle.Hex;
                case "LAMP": return GagetEntityStyle.Lamp;
                case "SWITCH": return GagetEntityStyle.Switch;
                default: return GagetEntityStyle.Text;
            }
        }
    }
}
