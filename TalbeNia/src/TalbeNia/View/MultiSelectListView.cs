using System.Windows.Forms;

namespace TalbeNia.View
{
    /// <summary>
    /// The remote's unit list: a ListView in which several units can be selected at once.
    /// </summary>
    public class MultiSelectListView : ListView
    {
        public MultiSelectListView()
        {
            this.MultiSelect = true;
        }
    }
}
