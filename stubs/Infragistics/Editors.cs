// Stand-in for Infragistics' UltraTextEditor (Infragistics.Win.UltraWinEditors), which can't be
// had here: a TextBox.
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}
