/*
 * Builds a settings form from ConfigurationService values and writes them back when OK is clicked.
 * The constructor loads each field, clamping the two numbers into their fields' ranges. It also
 * keeps the region key and language symbol shown at opening in _region and _language. Save checks
 * the choices against those two to decide whether a restart notice is needed and writes every
 * other setting in any case. It then closes the form with DialogResult.OK, while Cancel closes it
 * without writing.
 */
using System;
using System.Globalization;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;

namespace TalbeNia.View
{
    /// <summary>
    /// The program's settings, read from ConfigService and saved back there on OK. The region and
    /// the language are read at start, so a change to them asks for a restart.
    /// </summary>
    public class OptionDialog : Form
    {
        private TextBox _recordFolderBox = new TextBox();
        private NumericUpDown _excelIntervalBox = new NumericUpDown();
        private NumericUpDown _recordFolderSizeBox = new NumericUpDown();
        private CheckBox _autoRecordBox = new CheckBox();
        private CheckBox _passiveModeBox = new CheckBox();
        private ComboBox _temperatureBox = new ComboBox();
        private ComboBox _regionBox = new ComboBox();
        private ComboBox _languageBox = new ComboBox();

        /// <summary>
        /// The region key and language symbol in force when the dialog opened. Save treats a choice
        /// as changed only if it differs from these.
        /// </summary>
        private string _region;
        private string _language;

        public OptionDialog()
        {
            ConfigurationService config = ServiceManager.ConfigService;
            LocalText localText = LocalText.GetInstance();

            _recordFolderBox.Text = config.GetRecordFolderPath();
            _recordFolderBox.Width = 300;
            Button browseButton = new Button();
            browseButton.Text = "...";
            browseButton.Width = 30;
            browseButton.Click += (sender, e) =>
            {
                FolderBrowserDialog folderDialog = new FolderBrowserDialog();
                // The browser opens on the folder in the box, and cancelling it leaves the box as
                // it was.
                folderDialog.SelectedPath = _recordFolderBox.Text;
                if (folderDialog.ShowDialog(this) == DialogResult.OK) _recordFolderBox.Text = folderDialog.SelectedPath;
            };
            FlowLayoutPanel recordFolder = new FlowLayoutPanel();
            recordFolder.AutoSize = true;
            // Turning off wrapping keeps the box and its button on one line inside a single table
            // cell.
            recordFolder.WrapContents = false;
            recordFolder.Controls.Add(_recordFolderBox);
            recordFolder.Controls.Add(browseButton);

            _excelIntervalBox.Minimum = 1;
            _excelIntervalBox.Maximum = 3600;
            // Maximum must be set before Value. Value is clamped because a value outside Minimum
            // to Maximum throws, so a stored 0 shows as 1 and a stored 5000 as 3600.
            _excelIntervalBox.Value = Math.Max(1, Math.Min(3600, config.GetExcelRecordInterval()));
            _recordFolderSizeBox.Minimum = 1;
            _recordFolderSizeBox.Maximum = 1000000;
            // The folder size is clamped the same way, so a stored 2000000 shows as 1000000.
            _recordFolderSizeBox.Value = Math.Max(1, Math.Min(1000000, config.GetRecordFolderSize()));
            _autoRecordBox.Checked = config.GetAutoRecordEnable();
            _passiveModeBox.Checked = config.GetPassiveMode();

            // Only temperatures are converted (Metric.Convert), so only their unit is offered.
            _temperatureBox.DropDownStyle = ComboBoxStyle.DropDownList;
            _temperatureBox.Items.Add(MeasureType.Celsius);
            _temperatureBox.Items.Add(MeasureType.Fahrenheit);
            _temperatureBox.FormattingEnabled = true;
            // The items are the enum values themselves, so Save can cast SelectedItem back. Format
            // only supplies the text shown.
            _temperatureBox.Format += (sender, e) => e.Value = Metric.ToString((MeasureType)e.ListItem);
            _temperatureBox.SelectedItem = config.CurrentMetric.Temperature;

            _regionBox.DropDownStyle = ComboBoxStyle.DropDownList;
            _regionBox.FormattingEnabled = true;
            _regionBox.Format += (sender, e) => e.Value = ((MarketDivisionPref.Region)e.ListItem).Name;
            foreach (MarketDivisionPref.Region region in config.MarketDivisionPref.Regions)
            {
                _regionBox.Items.Add(region);
            }
            _regionBox.SelectedItem = config.MarketDivisionPref.GetCurrentRegion();
            // With no current region, _region is null, so any region chosen counts as a change.
            _region = config.MarketDivisionPref.GetCurrentRegion() == null ? null : config.MarketDivisionPref.GetCurrentRegion().Key;

            // "en" stands for the default texts.
            _languageBox.DropDownStyle = ComboBoxStyle.DropDownList;
            _languageBox.FormattingEnabled = true;
            // Shows each symbol by its culture's native name, for example "de" as "Deutsch".
            _languageBox.Format += (sender, e) => e.Value = new CultureInfo((string)e.ListItem).NativeName;
            foreach (string symbol in localText.SupportCultureSymbols)
            {
                _languageBox.Items.Add(symbol);
            }
            // The UI culture name must match a symbol exactly, and a culture that isn't offered
            // falls back to "en".
            _language = localText.SupportCultureSymbols.Contains(CultureInfo.CurrentUICulture.Name) ? CultureInfo.CurrentUICulture.Name : "en";
            _languageBox.SelectedItem = _language;

            TableLayoutPanel table = new TableLayoutPanel();
            table.ColumnCount = 2;
            table.AutoSize = true;
            table.Dock = DockStyle.Top;
            table.Padding = new Padding(8);
            AddRow(table, "Record folder", recordFolder);
            AddRow(table, "Excel record interval (s)", _excelIntervalBox);
            AddRow(table, "Record folder size (MB)", _recordFolderSizeBox);
            AddRow(table, "Record on connect", _autoRecordBox);
            AddRow(table, "Passive mode", _passiveModeBox);
            AddRow(table, "Temperature unit", _temperatureBox);
            AddRow(table, "Region", _regionBox);
            AddRow(table, "Language", _languageBox);

            Button okButton = new Button();
            okButton.Text = "OK";
            // The OK button has no DialogResult of its own. Save sets it last, so the form closes
            // only after the settings are written.
            okButton.Click += (sender, e) => Save();
            Button cancelButton = new Button();
            cancelButton.Text = localText.GetAppText("Idiom_Cancel");
            // Closes a modal dialog without calling Save, so nothing is written.
            cancelButton.DialogResult = DialogResult.Cancel;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Dock = DockStyle.Bottom;
            buttons.AutoSize = true;
            buttons.Controls.Add(cancelButton);
            buttons.Controls.Add(okButton);

            this.Controls.Add(table);
            this.Controls.Add(buttons);
            this.AcceptButton = okButton;
            this.CancelButton = cancelButton;
            this.Text = "Options";
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            // Sized to the table plus the button row, both measured after they are filled.
            this.ClientSize = new System.Drawing.Size(table.PreferredSize.Width, table.PreferredSize.Height + buttons.PreferredSize.Height);
        }

        private static void AddRow(TableLayoutPanel table, string caption, Control control)
        {
            Label label = new Label();
            label.Text = caption;
            label.AutoSize = true;
            label.Anchor = AnchorStyles.Left;
            // Adds a label and then its control, so with two columns each call fills one row.
            table.Controls.Add(label);
            table.Controls.Add(control);
        }

        private void Save()
        {
            ConfigurationService config = ServiceManager.ConfigService;
            // An empty field keeps the folder, as a number field keeps its number.
            if (_recordFolderBox.Text.Trim().Length > 0) config.SetRecordFolderPath(_recordFolderBox.Text);
            // Both values lie within their fields' ranges, well inside int.
            config.SetExcelRecordInterval((int)_excelIntervalBox.Value);
            config.SetRecordFolderSize((int)_recordFolderSizeBox.Value);
            config.SetAutoRecordEnable(_autoRecordBox.Checked);
            config.SetPassiveMode(_passiveModeBox.Checked);
            // The display's gadgets share this Metric object, so they follow the change.
            Metric metric = config.CurrentMetric;
            metric.Temperature = (MeasureType)_temperatureBox.SelectedItem;
            // Assigned back so the property setter runs with the changed metric.
            config.CurrentMetric = metric;

            bool mustRestart = false;
            MarketDivisionPref.Region region = _regionBox.SelectedItem as MarketDivisionPref.Region;
            // The region is written only when one is chosen and its key differs from the one at
            // opening.
            if (region != null && region.Key != _region)
            {
                ConfigurationRegistry.SetRegionValue(region.Key);
                mustRestart = true;
            }
            if (_languageBox.SelectedItem != null && (string)_languageBox.SelectedItem != _language)
            {
                // Stores the chosen culture under the locale key below the program's registry
                // root.
                ConfigurationRegistry.SetLocaleRegistry(ConfigurationRegistry.regRootName + "\\" + ConfigurationRegistry.regLocale,
                    new CultureInfo((string)_languageBox.SelectedItem));
                mustRestart = true;
            }
            if (mustRestart)
            {
                // Shows a single notice after all the writes, whether the region, the language or
                // both changed.
                MessageBox.Show(this, Localizer.GetInstance()["General_ProgramRestartApply"].Trim(), this.Text,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            // Closes the modal dialog and reports OK to the caller.
            this.DialogResult = DialogResult.OK;
        }
    }
}
