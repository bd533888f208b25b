// Stand-in for the shared types of Infragistics.Win (enums, font data, text orientation and the
// draw filter interface), which can't be had here.
using System;

namespace Infragistics.Win
{
    public enum DefaultableBoolean
    {
        Default,
        True,
        False
    }

    public enum UIElementButtonStyle
    {
        Default,
        Flat,
        Office2007Button
    }

    public enum TextRenderingMode
    {
        Default,
        GDI,
        GDIPlus
    }

    public enum HAlign
    {
        Default,
        Left,
        Center,
        Right
    }

    public enum UIElementBorderStyle
    {
        Default,
        None,
        Solid
    }

    public enum Alpha
    {
        Default,
        Opaque,
        Transparent
    }

    /// <summary>
    /// The font part of an Appearance. Designer code only hands it to ApplyResources.
    /// </summary>
    public class FontData
    {
    }

    public class TextOrientationInfo
    {
        public static readonly TextOrientationInfo HorizontalNegative90Degrees = new TextOrientationInfo(-90);

        private int _degrees;

        public TextOrientationInfo(int degrees)
        {
            _degrees = degrees;
        }

        public int Degrees
        {
            get { return _degrees; }
        }
    }

    [Flags]
    public enum DrawPhase
    {
        None = 0,
        BeforeDrawFocus = 1
    }

    /// <summary>
    /// What a draw filter is told about the element being drawn.
    /// </summary>
    public struct UIElementDrawParams
    {
    }

    /// <summary>
    /// A filter the grid asks before it draws a phase; returning true from DrawElement means the
    /// filter has drawn it, so the grid does not.
    /// </summary>
    public interface IUIElementDrawFilter
    {
        DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams);

        bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams);
    }
}
