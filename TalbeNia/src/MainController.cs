using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Shared.Gadget;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// Starts the services, joins the ribbon's requests to them and shows the display frames of
    /// the open project in the main window.
    /// </summary>
    public partial class MainController
    {
        private MainFrame _mainFrame;
        private RibbonController _ribbonController;

        /// <summary>
        /// Entities arrive on the serial and replay threads; the display is changed only through
        /// this context, on the thread that made the main window.
        /// </summary>
        private SynchronizationContext _uiContext;
        private int _uiThreadId;

        public MainController(MainFrame mainFrame)
        {
            _mainFrame = mainFrame;
            _uiContext = SynchronizationContext.Current;
            _uiThreadId = Thread.CurrentThread.ManagedThreadId;

            ServiceManager.Initialize();
            ServiceManager.DisplayService.ServiceStarted += (sender, e) => RunOnUiThread(ShowFrames);
            ServiceManager.DisplayService.StartFailed += (sender, e) => RunOnUiThread(RemoveFrames);

            _ribbonController = new RibbonController(_mainFrame._uiRibbonManager, _mainFrame);
            _ribbonController.UIStateChanged += RibbonController_UIStateChanged;
            ServiceManager.CommunicationService.Closed += CommunicationService_Closed;
            _mainFrame.FormClosed += (sender, e) =>
            {
                // Ends a recording first, so that its trend workbook is written.
                ServiceManager.EndProject();
                ServiceManager.CloseService();
                SystemLogger.Stop();
            };
            InitializeTrend();
            ServiceManager.ServiceStateChanged += (sender, e) =>
            {
                if (e.State == ServiceState.Run) RunOnUiThread(CreateReportWizard);
            };

            // Through the ribbon, so that the project menu shows the project as checked.
            _ribbonController.SelectedProject = ServiceManager.ConfigService.GetProjectFromRecentlySaved();
        }

        /// <summary>
        /// Starts with the recording played, as if it had been chosen in the menu.
        /// </summary>
        public MainController(MainFrame mainFrame, string recordingPath)
            : this(mainFrame)
        {
            RibbonController_UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ReplayRequesting, recordingPath));
        }

        private void RunOnUiThread(MethodInvoker action)
        {
            if (Thread.CurrentThread.ManagedThreadId == _uiThreadId)
            {
                action();
            }
            else
            {
                _uiContext.Post(state => action(), null);
            }
        }

        private void RibbonController_UIStateChanged(object sender, UserInteractionEventArgs e)
        {
            switch (e.State)
            {
                case UserInterationState.CloseApplication:
                    // The services close when the window has closed.
                    _mainFrame.Close();
                    break;
                case UserInterationState.OptionShowRequesting:
                    ShowOptions();
                    break;
                case UserInterationState.AboutShowRequesting:
                    string programName = LocalText.GetInstance().GetAppText("Idiom_ProgramName");
                    MessageBox.Show(_mainFrame,
                        programName + Environment.NewLine + LocalText.GetInstance().GetAppText("Idiom_Version") + " " + ServiceManager.ConfigService.Version,
                        programName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    break;
                case UserInterationState.BackupDirRequesting:
                    OpenWithSystemViewer(ServiceManager.ConfigService.GetRecordFolderPath());
                    break;
                case UserInterationState.HelpOpenRequesting:
                    OpenHelpFile(FilePathName.manualHelpFileEN, FilePathName.manualHelpFileKO);
                    break;
                case UserInterationState.RangeHelpOpenRequesting:
                    OpenHelpFile(FilePathName.validValueHelpFileEN, FilePathName.validValueHelpFileKO);
                    break;
                case UserInterationState.ErrorCodeRequesting:
                    OpenHelpFile(FilePathName.errorCodeHelpFileEN, FilePathName.errorCodeHelpFileKO);
                    break;
                case UserInterationState.ResetView:
                    ShowFrames();
                    break;

                // Connect, record and replay.
                case UserInterationState.ReplayRequesting:
                    StartReplay((string)e.Parameter);
                    break;
                case UserInterationState.SerialConnectRequesting:
                    Connect();
                    break;
                case UserInterationState.SerialDisconnectRequesting:
                    Disconnect();
                    break;
                case UserInterationState.SerialPortChangRequest:
                    ServiceManager.ConfigService.SelectedPort = (int)e.Parameter;
                    break;
                case UserInterationState.RecordStartRequesting:
                    StartRecord();
                    break;
                case UserInterationState.RecordStopRequesting:
                    StopRecord();
                    break;
                case UserInterationState.RawDataViewerOpenRequesting:
                    ShowRawDataViewer();
                    break;
                case UserInterationState.TrackingViewerOpenRequesting:
                    ShowTrackingView();
                    break;
                // The ribbon raises neither.
                case UserInterationState.ReplayStarted:
                case UserInterationState.SerialDisconnected:
                    break;
                // Service tools: remote control, report, EEPROM history and indoor options.
                case UserInterationState.ReportWizardRequesting:
                    ShowReportWizard();
                    break;
                case UserInterationState.AutoStartUpOpenRequesting:
                    ShowAutoStartUpResult();
                    break;
                case UserInterationState.RemoteControllerRequesting:
                    ShowRemoteController();
                    break;
                case UserInterationState.IndoorOptionWriterOpenRequesting:
                    ShowIndoorOptionWriter();
                    break;
                case UserInterationState.AbnormalDataBackupRequesting:
                    BackupErrorHistory();
                    break;
                case UserInterationState.EEPROMWriterOpenRequesting:
                    ShowEepromWriter();
                    break;
                case UserInterationState.DVM_S_HistoryRequesting:
                    RequestDvmSHistory();
                    break;
                case UserInterationState.RefrigerantOpenRequesting:
                    ShowRefrigerantDetect();
                    break;
            }
        }

        /// <summary>
        /// Saves the settings on OK. New units are shown at once: the live values take them on
        /// their next update, and the column titles too: while no link is open the frames are
        /// built again, with a link only the titles change.
        /// </summary>
        private void ShowOptions()
        {
            string oldMetric = ServiceManager.ConfigService.CurrentMetric.Serialize();
            string oldUnit = " (" + Metric.ToString(ServiceManager.ConfigService.CurrentMetric.Temperature) + ")";
            OptionDialog dialog = new OptionDialog();
            if (dialog.ShowDialog(_mainFrame) != DialogResult.OK) return;

            if (ServiceManager.ConfigService.CurrentMetric.Serialize() == oldMetric || ServiceManager.CurrentProject == null) return;
            if (ServiceManager.CommunicationService.Status == CommunicationStatus.Disconnected)
            {
                ServiceManager.DisplayService.Start(ServiceManager.CurrentProject.DisplayRulePath);
                return;
            }
            // The titles the display rule gave the unit (ShowMetric) take the new one.
            string newUnit = " (" + Metric.ToString(ServiceManager.ConfigService.CurrentMetric.Temperature) + ")";
            foreach (GadgetFrame frame in ServiceManager.DisplayService.Frames)
            {
                foreach (GadgetBase gadget in frame.ChildGadgets)
                {
                    if (!(gadget is TableGadgetBase)) continue;
                    foreach (DataColumn column in ((TableGadgetBase)gadget).DataSource.Columns)
                    {
                        column.ColumnName = column.ColumnName.Replace(oldUnit, newUnit);
                    }
                }
            }
            ShowFrames();
        }

        /// <summary>
        /// The Korean file for a Korean user interface, the English one otherwise.
        /// </summary>
        private void OpenHelpFile(string englishFile, string koreanFile)
        {
            string fileName = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName == "ko" ? koreanFile : englishFile;
            OpenWithSystemViewer(Application.StartupPath + FilePathName.helpDocDirectory + "\\" + fileName);
        }

        /// <summary>
        /// Opens a file or folder with the program the system has for it.
        /// </summary>
        private void OpenWithSystemViewer(string path)
        {
            // The path goes to another program, which does not map '\' as this process may.
            path = path.Replace('\\', Path.DirectorySeparatorChar);
            if (!File.Exists(path) && !Directory.Exists(path))
            {
                MessageBox.Show(_mainFrame, string.Format(Localizer.GetInstance()["General_FileNotExist"], path),
                    LocalText.GetInstance().GetAppText("Idiom_ProgramName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            try
            {
                // Mono opens only programs itself; the desktop's opener is xdg-open.
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                    Process.Start("xdg-open", "\"" + path + "\"");
                else
                    Process.Start(path);
            }
            catch (Win32Exception ex)
            {
                // No program is registered for the file.
                MessageBox.Show(_mainFrame, ex.Message + Environment.NewLine + path,
                    LocalText.GetInstance().GetAppText("Idiom_ProgramName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
    }
}
