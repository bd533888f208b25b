// Stand-in for the air-conditioning units: an indoor unit's remote control, which the program's
// remote controller window sends (frame 0xB0 in the comment at the top of
// Projects\RuleScript\ProtocolRule.xml). The unit keeps the new settings in its values, so its
// next data frames (0x40, and 0x44 for a hydro unit) show them.
using System;
using System.Linq;

namespace TalbeNia.Units
{
    internal static class Control
    {
        public const byte Command = 0xB0;

        // The mode flags of the 0x40 frame by the mode code of D3 (0 auto, 1 cool, 2 dry, 3 fan,
        // 4 heat); defrost (2054) is cleared with the others.
        private static readonly string[] ModeIds = { "2055", "2051", "2052", "2053", "2050" };
        private static readonly string[] ModeFlags = { "2050", "2051", "2052", "2053", "2054", "2055" };

        /// <summary>
        /// Applies the settings whose bits are set in D0; the others, and the lock of the unit's
        /// own remote, are kept. Hot water settings change only a hydro unit.
        /// </summary>
        public static void Apply(Unit unit, byte[] request)
        {
            byte items = request[4];
            byte[] data = new byte[8];
            Array.Copy(request, 4, data, 0, 8);
            if ((items & 0x01) != 0)
            {
                unit.Values["CK0001"] = data[1] != 0 ? 1 : 0;
            }
            if ((items & 0x02) != 0 && (data[3] & 0x07) < ModeIds.Length)
            {
                foreach (string id in ModeFlags)
                {
                    unit.Values[id] = id == ModeIds[data[3] & 0x07] ? 1 : 0;
                }
            }
            if ((items & 0x04) != 0)
            {
                unit.Values["CK0004"] = ItemText(unit, "CK0004", data[2] >> 5);
            }
            if ((items & 0x08) != 0)
            {
                unit.Values["CK0003"] = data[2] & 0x1F;
            }
            bool hydro = unit.Values.ContainsKey("HotWaterOnOff");
            if (hydro && (items & 0x20) != 0)
            {
                unit.Values["HotWaterOnOff"] = data[6] & 0x01;
            }
            if (hydro && (items & 0x40) != 0)
            {
                unit.Values["HotWaterMode"] = ItemText(unit, "HotWaterMode", (data[6] >> 4) & 0x03);
            }
            if (hydro && (items & 0x80) != 0)
            {
                unit.Values["HotWaterSetTemp"] = (int)data[7];
            }
            Console.WriteLine("Control {0:X2} to {1:X2} applied", items, unit.Address);
        }

        // The text of the item with the code in the unit's rule, or the code as text.
        private static string ItemText(Unit unit, string id, int code)
        {
            FieldRule field = unit.Category.Commands.SelectMany(c => c.Fields).First(f => f.ID == id);
            string text = field.Items.FirstOrDefault(i => i.Value == code).Key;
            return text ?? code.ToString();
        }
    }
}
