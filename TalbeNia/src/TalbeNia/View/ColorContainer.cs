using System;
using System.Drawing;

namespace TalbeNia.View
{
    /// <summary>
    /// The colours of the trend items: item n of a chart is drawn in colour n, and its gallery
    /// item shows the same colour, fading to the lighter second colour.
    /// </summary>
    public static class ColorContainer
    {
        /// <summary>
        /// One colour for each of the six items a chart holds.
        /// </summary>
        private static readonly Color[] _colors =
        {
            Color.Red, Color.Blue, Color.Green, Color.DarkOrange, Color.Purple, Color.DarkCyan
        };

        /// <summary>
        /// Indexes past the last colour start again from the first.
        /// </summary>
        public static Color GetColor(int index, bool second)
        {
            Color color = _colors[index % _colors.Length];
            if (!second) return color;
            return Color.FromArgb((color.R + 255) / 2, (color.G + 255) / 2, (color.B + 255) / 2);
        }
    }
}
