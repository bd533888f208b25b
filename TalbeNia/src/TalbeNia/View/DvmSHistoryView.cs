using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;

namespace TalbeNia.View
{
    /// <summary>
    /// The DVM S history downloaded from the outdoor unit, one line per entry: the unit's address,
    /// its error code, the key operation and the reset count.
    /// </summary>
    public class DvmSHistoryView : Form
    {
        public DvmSHistoryView(IEnumerable<EepromHistory> histories)
        {
            ListView list = new ListView();
            list.Dock = DockStyle.Fill;
            list.View = System.Windows.Forms.View.Details;
            list.FullRowSelect = true;
            list.Columns.Add(Localizer.GetInstance()["Idiom_Address"], 80);
            list.Columns.Add(Localizer.GetInstance()["Idiom_ErrorCode"], 90);
            list.Columns.Add("Key Mode", 200);
            list.Columns.Add("Reset Count", 90);
            // The reset count comes once, with the first entry.
            foreach (EepromHistory history in histories)
            {
                list.Items.Add(new ListViewItem(new string[] { history.Address, history.ErrorCode, history.KeyMode, history.ResetCount }));
            }

            this.Text = "DVM S History";
            this.ClientSize = new Size(480, 260);
            this.StartPosition = FormStartPosition.CenterParent;
            this.Controls.Add(list);
        }
    }
}
