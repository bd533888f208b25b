using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The outdoor unit's stored history (Abnormal Data Backup and DVM S History in the ribbon)
    /// and the EEPROM writer. The frames are described at the top of
    /// Projects\RuleScript\ProtocolRule.xml.
    /// </summary>
    public partial class MainController
    {
        private const byte EepromWriteCommand = 0x68;
        private const byte EepromToolAddress = 0xD0;

        private ProgressBarView _backupProgressView;
        private DeviceErrorHistoryServiceState _backupResult;

        /// <summary>
        /// After the user agrees, downloads the error history into csv and txt files in the record
        /// folder, with the wait dialog shown until the download ends or the unit does not answer.
        /// </summary>
        private void BackupErrorHistory()
        {
            string title = Localizer.GetInstance()["EEPROM_Backup"];
            if (MessageBox.Show(_mainFrame, Localizer.GetInstance()["Backup_Start"], title,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                return;
            }

            DeviceErrorHistoryService history = ServiceManager.DeviceErrorHistoryService;
            // The project's model key is the model name ErrorHistoryBackup knows.
            BackupInfo info = new BackupInfo();
            info.ModelKey = ServiceManager.CurrentProject.Key;
            info.ModelName = ServiceManager.CurrentProject.Key;
            info.Version = ServiceManager.ConfigService.Version;
            info.BackupDirectory = ServiceManager.ConfigService.GetRecordFolderPath();
            history.BaseInfo = info;
            history.IsReportWizard = false;

            _backupResult = DeviceErrorHistoryServiceState.RequestTimeout;
            history.StateChanged += DeviceErrorHistoryService_BackupStateChanged;
            using (_backupProgressView = new ProgressBarView(title, title, LocalText.GetInstance().GetAppText("Idiom_Receiving")))
            {
                history.RequestErrorHistory();
                _backupProgressView.ShowDialog(_mainFrame);
            }
            _backupProgressView = null;
            history.StateChanged -= DeviceErrorHistoryService_BackupStateChanged;

            if (_backupResult == DeviceErrorHistoryServiceState.DownloadFinished)
            {
                string files = string.Join(Environment.NewLine, Directory.GetFiles(history.BackupFolder));
                MessageBox.Show(_mainFrame, string.Format(Localizer.GetInstance()["EEPROM_Backup_Completed"],
                    files.Replace('\\', Path.DirectorySeparatorChar)), title, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                MessageBox.Show(_mainFrame, Localizer.GetInstance()["Report_EEPROM_Backup_Failed"], title,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void DeviceErrorHistoryService_BackupStateChanged(object sender, DeviceErrorHistoryStateEventArgs e)
        {
            if (e.State == DeviceErrorHistoryServiceState.DownloadFinished || e.State == DeviceErrorHistoryServiceState.RequestTimeout)
            {
                _backupResult = e.State;
                _backupProgressView.Close();
            }
        }

        /// <summary>
        /// Asks for the error codes, key operations and key resets; the list is shown when the
        /// last of them has come.
        /// </summary>
        private void RequestDvmSHistory()
        {
            ServiceManager.DeviceErrorHistoryService.StateChanged -= DeviceErrorHistoryService_HistoryStateChanged;
            ServiceManager.DeviceErrorHistoryService.StateChanged += DeviceErrorHistoryService_HistoryStateChanged;
            ServiceManager.DeviceErrorHistoryService.RequestErrorCodeHistory();
        }

        private void DeviceErrorHistoryService_HistoryStateChanged(object sender, DeviceErrorHistoryStateEventArgs e)
        {
            if (e.State != DeviceErrorHistoryServiceState.EepromRecordDownloadFinished)
            {
                return;
            }
            ServiceManager.DeviceErrorHistoryService.StateChanged -= DeviceErrorHistoryService_HistoryStateChanged;

            ListView list = new ListView();
            list.Dock = DockStyle.Fill;
            list.View = System.Windows.Forms.View.Details;
            list.FullRowSelect = true;
            list.Columns.Add(Localizer.GetInstance()["Idiom_Address"], 80);
            list.Columns.Add(Localizer.GetInstance()["Idiom_ErrorCode"], 90);
            list.Columns.Add("Key Mode", 200);
            list.Columns.Add("Reset Count", 90);
            // The reset count comes once, with the first entry.
            foreach (EepromHistory history in (List<EepromHistory>)e.Parameter)
            {
                list.Items.Add(new ListViewItem(new string[] { history.Address, history.ErrorCode, history.KeyMode, history.ResetCount }));
            }

            Form form = new Form();
            form.Text = "DVM S History";
            form.ClientSize = new System.Drawing.Size(480, 260);
            form.StartPosition = FormStartPosition.CenterParent;
            form.Controls.Add(list);
            form.Show(_mainFrame);
        }

        /// <summary>
        /// A dialog to set one DB code of a unit present now to a value (both in hex); each write
        /// sends one frame and reports the unit's answer, or failure when it does not answer.
        /// </summary>
        private void ShowEepromWriter()
        {
            Form dialog = new Form();
            dialog.Text = Localizer.GetInstance()["EEPROM_Writer"];
            dialog.FormBorderStyle = FormBorderStyle.FixedDialog;
            dialog.MaximizeBox = false;
            dialog.MinimizeBox = false;
            dialog.StartPosition = FormStartPosition.CenterParent;
            dialog.ClientSize = new System.Drawing.Size(280, 150);

            ComboBox units = new ComboBox();
            units.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (string group in new string[] { "OutdoorUnit", "IndoorUnit" })
            {
                List<DeviceUnit> devices = ServiceManager.DeviceUnitService.GetDeviceGroup(group);
                if (devices == null) continue;
                foreach (DeviceUnit unit in devices)
                {
                    units.Items.Add(unit.Address.ToString("X2"));
                }
            }
            if (units.Items.Count > 0) units.SelectedIndex = 0;
            NumericUpDown dbCode = new NumericUpDown();
            NumericUpDown value = new NumericUpDown();
            foreach (NumericUpDown number in new NumericUpDown[] { dbCode, value })
            {
                number.Hexadecimal = true;
                number.Maximum = 0xFFFF;
            }
            Button write = new Button();
            write.Text = "Write";

            string[] labels = { Localizer.GetInstance()["Idiom_Address"], Localizer.GetInstance()["Idiom_DB_Code"], "Value" };
            Control[] fields = { units, dbCode, value };
            for (int i = 0; i < fields.Length; i++)
            {
                Label label = new Label();
                label.Text = labels[i];
                label.SetBounds(12, 15 + 32 * i, 100, 20);
                fields[i].SetBounds(120, 12 + 32 * i, 148, 24);
                dialog.Controls.Add(label);
                dialog.Controls.Add(fields[i]);
            }
            write.SetBounds(188, 112, 80, 28);
            dialog.Controls.Add(write);

            Timer timeout = new Timer();
            // The longest a unit may take to answer.
            timeout.Interval = 3000;
            int address = 0;
            int code = 0;
            EventHandler<PacketReceivedEventArgs> onAnswer = null;
            Action<bool> report = delegate(bool succeeded)
            {
                timeout.Stop();
                ServiceManager.CommunicationService.PacketReceived -= onAnswer;
                write.Enabled = true;
                string text = string.Format(Localizer.GetInstance()[succeeded ? "EEPROM_WritingSucceeded" : "EEPROM_WritingFailed"],
                    address.ToString("X2"), code.ToString("X4"));
                // Shown after the answer's handling, so that the bytes still to come are not
                // decoded inside it.
                dialog.BeginInvoke((MethodInvoker)delegate
                {
                    MessageBox.Show(dialog, text, dialog.Text, MessageBoxButtons.OK,
                        succeeded ? MessageBoxIcon.Information : MessageBoxIcon.Warning);
                });
            };
            onAnswer = delegate(object sender, PacketReceivedEventArgs e)
            {
                if (e.DestAddress == EepromToolAddress && e.SenderAddress == address && e.Mode == EepromWriteCommand
                    && (e.Packet[3] | e.Packet[4] << 8) == code)
                {
                    report(e.Packet[7] == 1);
                }
            };
            timeout.Tick += (sender, e) => report(false);
            write.Click += delegate
            {
                if (units.SelectedItem == null) return;
                // What the fields show: a number field takes in typed text only when it is left.
                int typedCode = HexField(dbCode);
                int typedValue = HexField(value);
                if (typedCode < 0 || typedValue < 0)
                {
                    MessageBox.Show(dialog, Localizer.GetInstance()["Trend_InputOnlyNumber"], dialog.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                address = Convert.ToInt32((string)units.SelectedItem, 16);
                code = typedCode;
                write.Enabled = false;
                ServiceManager.CommunicationService.PacketReceived += onAnswer;
                timeout.Start();
                ServiceManager.CommunicationService.Send(EepromWriteFrame(address, code, typedValue));
            };

            dialog.ShowDialog(_mainFrame);
            timeout.Stop();
            ServiceManager.CommunicationService.PacketReceived -= onAnswer;
            timeout.Dispose();
            dialog.Dispose();
        }

        /// <summary>
        /// The hex number the field shows, or -1 when it shows none within its range.
        /// </summary>
        private static int HexField(NumericUpDown field)
        {
            int number;
            if (!int.TryParse(field.Text.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out number) || number > field.Maximum) return -1;
            return number;
        }

        /// <summary>
        /// The EEPROM write from the tool to the unit: D0-D1 DB code, D2-D3 value, low bytes first.
        /// </summary>
        internal static byte[] EepromWriteFrame(int address, int dbCode, int value)
        {
            byte[] frame = new byte[PacketDefinition.PACKETLENGTH];
            frame[0] = PacketDefinition.STARTMARK;
            frame[1] = EepromToolAddress;
            frame[2] = (byte)address;
            frame[3] = EepromWriteCommand;
            frame[4] = (byte)dbCode;
            frame[5] = (byte)(dbCode >> 8);
            frame[6] = (byte)value;
            frame[7] = (byte)(value >> 8);
            for (int i = 1; i <= 11; i++)
            {
                frame[12] ^= frame[i];
            }
            frame[13] = PacketDefinition.ENDMARK;
            return frame;
        }
    }
}
