using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using TalbeNia.Shared;

namespace TalbeNia.View
{
    /// <summary>
    /// The EEPROM writer: a unit present now, one of its DB codes and the value to set, both in
    /// hex. Write only asks: the controller sends the frame and reports the unit's answer.
    /// </summary>
    public class EepromWriterDialog : Form
    {
        private ComboBox _unitBox = new ComboBox();
        private NumericUpDown _dbCodeBox = new NumericUpDown();
        private NumericUpDown _valueBox = new NumericUpDown();
        private Button _writeButton = new Button();

        public event EventHandler WriteRequested;

        public EepromWriterDialog(IEnumerable<DeviceUnit> units)
        {
            Localizer localizer = Localizer.GetInstance();

            _unitBox.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (DeviceUnit unit in units)
            {
                _unitBox.Items.Add(unit.Address.ToString("X2"));
            }
            if (_unitBox.Items.Count > 0) _unitBox.SelectedIndex = 0;
            foreach (NumericUpDown number in new NumericUpDown[] { _dbCodeBox, _valueBox })
            {
                number.Hexadecimal = true;
                number.Maximum = 0xFFFF;
            }
            _writeButton.Text = "Write";
            _writeButton.Click += (sender, e) => { if (WriteRequested != null) WriteRequested(this, EventArgs.Empty); };

            string[] labels = { localizer["Idiom_Address"], localizer["Idiom_DB_Code"], "Value" };
            Control[] fields = { _unitBox, _dbCodeBox, _valueBox };
            for (int i = 0; i < fields.Length; i++)
            {
                Label label = new Label();
                label.Text = labels[i];
                label.SetBounds(12, 15 + 32 * i, 100, 20);
                fields[i].SetBounds(120, 12 + 32 * i, 148, 24);
                this.Controls.Add(label);
                this.Controls.Add(fields[i]);
            }
            _writeButton.SetBounds(188, 112, 80, 28);
            this.Controls.Add(_writeButton);

            this.Text = localizer["EEPROM_Writer"];
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.ClientSize = new Size(280, 150);
        }

        /// <summary>
        /// The chosen unit's address; -1 when there is none.
        /// </summary>
        public int SelectedAddress
        {
            get { return _unitBox.SelectedItem == null ? -1 : Convert.ToInt32((string)_unitBox.SelectedItem, 16); }
        }

        /// <summary>
        /// The DB code and the value the fields show; -1 where a field shows none.
        /// </summary>
        public int DbCode
        {
            get { return HexField(_dbCodeBox); }
        }

        public int Value
        {
            get { return HexField(_valueBox); }
        }

        /// <summary>
        /// While busy, Write can't be used.
        /// </summary>
        public bool Busy
        {
            set { _writeButton.Enabled = !value; }
        }

        /// <summary>
        /// Read from the text: a number field takes typed text in only when it is left.
        /// </summary>
        private static int HexField(NumericUpDown field)
        {
            int number;
            if (!int.TryParse(field.Text.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out number) || number > field.Maximum) return -1;
            return number;
        }
    }
}
