using System;
using System.Collections.Generic;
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
            new DvmSHistoryView((List<EepromHistory>)e.Parameter).Show(_mainFrame);
        }

        /// <summary>
        /// A dialog to set one DB code of a unit present now to a value; each write sends one
        /// frame and reports the unit's answer, or failure when it does not answer.
        /// </summary>
        private void ShowEepromWriter()
        {
            List<DeviceUnit> units = new List<DeviceUnit>();
            foreach (string group in new string[] { "OutdoorUnit", "IndoorUnit" })
            {
                List<DeviceUnit> devices = ServiceManager.DeviceUnitService.GetDeviceGroup(group);
                if (devices != null) units.AddRange(devices);
            }
            EepromWriterDialog dialog = new EepromWriterDialog(units);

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
                dialog.Busy = false;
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
                if (e.DestAddress == CommunicationService.ToolAddress && e.SenderAddress == address && e.Mode == EepromWriteCommand
                    && (e.Packet[3] | e.Packet[4] << 8) == code)
                {
                    report(e.Packet[7] == 1);
                }
            };
            timeout.Tick += (sender, e) => report(false);
            dialog.WriteRequested += delegate
            {
                if (dialog.SelectedAddress < 0) return;
                int value = dialog.Value;
                if (dialog.DbCode < 0 || value < 0)
                {
                    MessageBox.Show(dialog, Localizer.GetInstance()["Trend_InputOnlyNumber"], dialog.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                address = dialog.SelectedAddress;
                code = dialog.DbCode;
                dialog.Busy = true;
                ServiceManager.CommunicationService.PacketReceived += onAnswer;
                timeout.Start();
                // D0-D1 DB code, D2-D3 value, low bytes first.
                ServiceManager.CommunicationService.Send(CommunicationService.BuildFrame(CommunicationService.ToolAddress, (byte)address,
                    EepromWriteCommand, (byte)code, (byte)(code >> 8), (byte)value, (byte)(value >> 8)));
            };

            dialog.ShowDialog(_mainFrame);
            timeout.Stop();
            ServiceManager.CommunicationService.PacketReceived -= onAnswer;
            timeout.Dispose();
            dialog.Dispose();
        }
    }
}
