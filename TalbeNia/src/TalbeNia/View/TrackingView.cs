/*
 * Shows units as rows of a four-column details list in a tool window. ShowUnits copies and sorts
 * the units by address, then reuses the existing rows: it drops surplus rows from the end,
 * overwrites the texts of the rows it keeps and appends rows when there are more units than rows.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using TalbeNia.Shared;

namespace TalbeNia.View
{
    /// <summary>
    /// Lists the units detected on the line: address, type and the packets each has sent and
    /// received.
    /// </summary>
    public class TrackingView : Form
    {
        private ListView _uiUnitList;

        public TrackingView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Shows the units in address order, changing the rows in place.
        /// </summary>
        public void ShowUnits(ICollection<DeviceUnit> units)
        {
            // The units go into a new list so that sorting does not reorder the caller's
            // collection.
            List<DeviceUnit> sorted = new List<DeviceUnit>(units);
            // The units are sorted by ascending address: for addresses 0x10 and 0x05 the
            // difference is positive, so 0x05 comes first.
            sorted.Sort((first, second) => first.Address - second.Address);

            _uiUnitList.BeginUpdate();
            while (_uiUnitList.Items.Count > sorted.Count)
            {
                _uiUnitList.Items.RemoveAt(_uiUnitList.Items.Count - 1);
            }
            for (int i = 0; i < sorted.Count; i++)
            {
                // The "X2" format gives two upper-case hex digits, so address 10 shows as 0A.
                string[] texts = new string[] {
                    sorted[i].Address.ToString("X2"),
                    sorted[i].DeviceType + " " + sorted[i].UserAddress,
                    sorted[i].CommSNDNum.ToString(),
                    sorted[i].CommRCVNum.ToString() };
                // Rows are filled in order, so when i reaches the row count the existing rows are
                // used up and each further unit gets a new row.
                if (i == _uiUnitList.Items.Count)
                {
                    _uiUnitList.Items.Add(new ListViewItem(texts));
                    continue;
                }
                for (int column = 0; column < texts.Length; column++)
                {
                    _uiUnitList.Items[i].SubItems[column].Text = texts[column];
                }
            }
            _uiUnitList.EndUpdate();
        }

        private void InitializeComponent()
        {
            this._uiUnitList = new ListView();
            this._uiUnitList.Dock = DockStyle.Fill;
            this._uiUnitList.View = System.Windows.Forms.View.Details;
            this._uiUnitList.FullRowSelect = true;
            this._uiUnitList.Columns.Add("Address", 70);
            this._uiUnitList.Columns.Add("Type", 130);
            this._uiUnitList.Columns.Add("Sent", 80, HorizontalAlignment.Right);
            this._uiUnitList.Columns.Add("Received", 80, HorizontalAlignment.Right);
            this.Controls.Add(this._uiUnitList);

            this.Text = "Tracking Detect";
            this.Size = new Size(400, 300);
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
        }
    }
}
