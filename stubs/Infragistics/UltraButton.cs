// Stand-in for Infragistics' UltraButton (Infragistics.Win.Misc), which can't be had here: a
// Windows Forms Button that shows its Appearance's back colour and background image.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public class UltraButton : Button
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

        /// <summary>
        /// Kept only; the stand-in does not draw the pressed state.
        /// </summary>
        public Appearance PressedAppearance { get; set; }

        public UIElementButtonStyle ButtonStyle { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseFlatMode { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public TextRenderingMode TextRenderingMode { get; set; }

        private void Appearance_Changed(object sender, EventArgs e)
        {
            // An empty colour gives the button its default colour back.
            BackColor = _appearance.BackColor;
            BackgroundImage = _appearance.ImageBackground;
        }
    }
}
