// Stand-in for the Infragistics UltraWinGrid grid, which can't be had here: a DataGridView.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
    }
}
