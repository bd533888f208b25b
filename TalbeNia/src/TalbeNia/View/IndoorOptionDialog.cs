/*
 * Shows a modal dialog for reading and writing the three option codes of one indoor unit, while a
 * controller does the work. The constructor builds a unit list, one tick box and code box per
 * entry in Groups, a result list and the buttons. Read and Write raise events and nothing else.
 * The controller reads SelectedUnit, GetCode and MustWrite, shows what it read with SetCode, logs
 * with AddResult, and sets Busy around its work. Any change to a code box ticks its group, and
 * SetCode clears that tick afterwards, so only hand edits stay marked for writing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using TalbeNia.Shared;

namespace TalbeNia.View
{
    /// <summary>
    /// The indoor option writer: an indoor unit to choose, its product, installation and cycle
    /// option codes, and the results. Editing a code ticks its group for writing; reading clears
    /// the ticks. Read and Write only ask: the controller does the work.
    /// </summary>
    public class IndoorOptionDialog : Form
    {
        /// <summary>
        /// Sets the order of the rows on screen and gives the keys of both dictionaries below.
        /// GetCode, SetCode and MustWrite throw KeyNotFoundException for a group not listed here.
        /// </summary>
        private static readonly IndoorOptionType[] Groups = { IndoorOptionType.Product, IndoorOptionType.Installation, IndoorOptionType.Cycle };

        private ComboBox _unitBox = new ComboBox();
        private Dictionary<IndoorOptionType, CheckBox> _writeBoxes = new Dictionary<IndoorOptionType, CheckBox>();
        private Dictionary<IndoorOptionType, TextBox> _codeBoxes = new Dictionary<IndoorOptionType, TextBox>();
        private Button _readButton = new Button();
        private Button _writeButton = new Button();
        private ListBox _resultBox = new ListBox();

        public event EventHandler ReadRequested;
        public event EventHandler WriteRequested;

        public IndoorOptionDialog(IEnumerable<DeviceUnit> indoorUnits)
        {
            Localizer localizer = Localizer.GetInstance();

            _unitBox.DropDownStyle = ComboBoxStyle.DropDownList;
            _unitBox.FormattingEnabled = true;
            // The list holds the DeviceUnit objects themselves, so SelectedItem is the unit.
            // Format only sets the text shown, which comes from UnitName.
            _unitBox.Format += (sender, e) => e.Value = UnitName((DeviceUnit)e.ListItem);
            foreach (DeviceUnit unit in indoorUnits)
            {
                _unitBox.Items.Add(unit);
            }
            // Selecting the first unit means SelectedUnit is null only when the list is empty.
            if (_unitBox.Items.Count > 0) _unitBox.SelectedIndex = 0;

            TableLayoutPanel table = new TableLayoutPanel();
            table.ColumnCount = 2;
            table.AutoSize = true;
            table.Dock = DockStyle.Top;
            table.Padding = new Padding(8);
            Label unitLabel = new Label();
            unitLabel.Text = LocalText.GetInstance().GetDomainText("Idiom_IndoorUnit");
            unitLabel.AutoSize = true;
            unitLabel.Anchor = AnchorStyles.Left;
            // With two columns, controls added in pairs fill the table row by row, with the
            // caption on the left and the field on the right.
            table.Controls.Add(unitLabel);
            table.Controls.Add(_unitBox);
            foreach (IndoorOptionType group in Groups)
            {
                CheckBox writeBox = new CheckBox();
                writeBox.Text = GroupName(group);
                writeBox.AutoSize = true;
                TextBox codeBox = new TextBox();
                codeBox.Font = new Font(FontFamily.GenericMonospace, 10);
                codeBox.Width = 260;
                // This fires both for typed text and for text set in code, which is why SetCode
                // clears the tick after setting the text.
                codeBox.TextChanged += (sender, e) => writeBox.Checked = true;
                table.Controls.Add(writeBox);
                table.Controls.Add(codeBox);
                _writeBoxes.Add(group, writeBox);
                _codeBoxes.Add(group, codeBox);
            }

            _resultBox.Dock = DockStyle.Fill;
            _resultBox.IntegralHeight = false;

            _readButton.Text = "Read";
            _readButton.Click += (sender, e) => { if (ReadRequested != null) ReadRequested(this, EventArgs.Empty); };
            _writeButton.Text = "Write";
            _writeButton.Click += (sender, e) => { if (WriteRequested != null) WriteRequested(this, EventArgs.Empty); };
            Button closeButton = new Button();
            closeButton.Text = "Close";
            closeButton.DialogResult = DialogResult.Cancel;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Dock = DockStyle.Bottom;
            buttons.AutoSize = true;
            // A right-to-left flow puts the first control added at the right edge, so the row
            // reads Read, Write, Close.
            buttons.Controls.Add(closeButton);
            buttons.Controls.Add(_writeButton);
            buttons.Controls.Add(_readButton);

            // The result list is added first so it sits at the front of the z-order and is docked
            // last. It then fills only the space the top table and bottom buttons leave.
            this.Controls.Add(_resultBox);
            this.Controls.Add(table);
            this.Controls.Add(buttons);
            this.CancelButton = closeButton;
            this.Text = localizer["IndoorOption_Writer"];
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            // Leaves 120 pixels between the table and the buttons for the result list.
            this.ClientSize = new Size(table.PreferredSize.Width, table.PreferredSize.Height + 120 + buttons.PreferredSize.Height);
        }

        /// <summary>
        /// The chosen indoor unit; null when there is none.
        /// </summary>
        public DeviceUnit SelectedUnit
        {
            get { return _unitBox.SelectedItem as DeviceUnit; }
        }

        /// <summary>
        /// While busy, only Close can be used.
        /// </summary>
        public bool Busy
        {
            set
            {
                _unitBox.Enabled = !value;
                _readButton.Enabled = !value;
                _writeButton.Enabled = !value;
            }
        }

        public static string UnitName(DeviceUnit unit)
        {
            // Pads to at least two digits with zeros, so a user address of 5 shows as "05".
            return string.Format("{0:D2}", unit.UserAddress);
        }

        public static string GroupName(IndoorOptionType group)
        {
            switch (group)
            {
                case IndoorOptionType.Product: return Localizer.GetInstance()["IndoorOption_ProductOption"];
                case IndoorOptionType.Installation: return Localizer.GetInstance()["IndoorOption_InstallationOption"];
                // Any group that is neither Product nor Installation gets the cycle text.
                default: return Localizer.GetInstance()["IndoorOption_CycleOption"];
            }
        }

        public string GetCode(IndoorOptionType group)
        {
            // The text is trimmed but not otherwise checked, so " 1A2B " comes back as "1A2B" and
            // an empty box gives an empty string.
            return _codeBoxes[group].Text.Trim();
        }

        /// <summary>
        /// Shows a code as read; the group is no longer ticked for writing.
        /// </summary>
        public void SetCode(IndoorOptionType group, string code)
        {
            _codeBoxes[group].Text = code;
            // This must follow the text change, because setting Text ticks the box through
            // TextChanged.
            _writeBoxes[group].Checked = false;
        }

        public bool MustWrite(IndoorOptionType group)
        {
            return _writeBoxes[group].Checked;
        }

        public void AddResult(string text)
        {
            _resultBox.Items.Add(text);
            // Scrolls so the line just added is in view.
            _resultBox.TopIndex = _resultBox.Items.Count - 1;
        }
    }
}
