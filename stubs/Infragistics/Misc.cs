// Stand-in for Infragistics' UltraGroupBox, UltraLabel and UltraPanel (Infragistics.Win.Misc),
// which can't be had here: a GroupBox, a Label that shows its Appearance, and a scrolling Panel
// that is its own client area.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public enum GroupBoxCaptionAlignment
    {
        Default,
        Left,
        Center,
        Right
    }

    public enum GroupBoxViewStyle
    {
        Default,
        Office2003
    }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        public GroupBoxCaptionAlignment CaptionAlignment { get; set; }
        public GroupBoxViewStyle ViewStyle { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }

    public class UltraLabel : Label
    {
        private Appearance _appearance;

        public Appearance Appearance
        {
            get
            {
                if (_appearance == null) Appearance = new Appearance();
                return _appearance;
            }
            set
            {
                if (_appearance != null) _appearance.Changed -= Appearance_Changed;
                _appearance = value;
                _appearance.Changed += Appearance_Changed;
                Appearance_Changed(_appearance, EventArgs.Empty);
            }
        }

        private void Appearance_Changed(object sender, EventArgs e)
        {
            // Empty colours give the label its default colours back.
            BackColor = _appearance.BackColor;
            ForeColor = _appearance.ForeColor;
            BackgroundImage = _appearance.ImageBackground;
            if (_appearance.TextHAlign == HAlign.Center)
                TextAlign = ContentAlignment.TopCenter;
            else if (_appearance.TextHAlign == HAlign.Right)
                TextAlign = ContentAlignment.TopRight;
            else
                TextAlign = ContentAlignment.TopLeft;
        }
    }

    public class UltraPanel : Panel
    {
        /// <summary>
        /// The area that holds the child controls; here the panel itself, so AutoScroll scrolls
        /// them.
        /// </summary>
        public Control ClientArea
        {
            get { return this; }
        }
    }
}
