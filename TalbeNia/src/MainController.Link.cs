using System;
using System.IO;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The link to the units: connect and disconnect, backup recording, replay of recordings, and
    /// the raw data and tracking windows.
    /// </summary>
    public partial class MainController
    {
        private RawDataViewer _rawDataViewer;
        private TrackingView _trackingView;
        private Timer _trackingTimer;

        /// <summary>
        /// Set while CloseReplay ends the project, whose Close stops the replay and so reports
        /// the stop once more.
        /// </summary>
        private bool _isReplayClosing;

        /// <summary>
        /// Opens the chosen port for the selected project; a port that can't be opened leaves the
        /// program disconnected. With AutoRecord set the backup starts at once.
        /// </summary>
        private void Connect()
        {
            string programName = LocalText.GetInstance().GetAppText("Idiom_ProgramName");
            if (ServiceManager.CurrentProject == null)
            {
                MessageBox.Show(_mainFrame, Localizer.GetInstance()["General_SelectProject"], programName,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (!ServiceManager.StartProject(CommunicationType.RS485, ServiceManager.ConfigService.SelectedPort))
            {
                MessageBox.Show(_mainFrame, Localizer.GetInstance()["Network_InvalidPort"] + Environment.NewLine +
                    Localizer.GetInstance()["General_CheckCommunicationSetting"], Localizer.GetInstance()["Network_SerialPort"],
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            _ribbonController.FeedBackConnected();
            _ribbonController.FeedBackCanSendCommand(ServiceManager.CommunicationService.CanSendCommand);

            if (ServiceManager.ConfigService.GetAutoRecordEnable())
            {
                StartRecord();
            }
        }

        /// <summary>
        /// Closes the port; a running backup stops with it. The tools follow the link's Closed.
        /// </summary>
        private void Disconnect()
        {
            ServiceManager.EndProject();
        }

        /// <summary>
        /// Whatever closed the link, Disconnect or a line that ended by itself, the tools are put
        /// back as they are with no link.
        /// </summary>
        private void CommunicationService_Closed(object sender, EventArgs e)
        {
            RunOnUiThread(() =>
            {
                _ribbonController.FeedBackDisconnected();
                _ribbonController.FeedBackCanSendCommand(ServiceManager.CommunicationService.CanSendCommand);
            });
        }

        /// <summary>
        /// Records the frames to a .dvr file and the values to a trend workbook, both in the
        /// record folder, after the folder's oldest files over its size limit are deleted.
        /// </summary>
        private void StartRecord()
        {
            ServiceManager.ConfigService.DeleteOverRecordFiles();
            if (ServiceManager.CommunicationService.StartBackupData() == null) return;

            BackupInfo info = new BackupInfo();
            info.ModelKey = ServiceManager.CurrentProject.Key;
            info.ModelName = ServiceManager.CurrentProject.Key;
            info.Version = ServiceManager.ConfigService.Version;
            info.BackupDirectory = ServiceManager.ConfigService.GetRecordFolderPath();
            ServiceManager.ExcelRecordService.Start(info);
            _ribbonController.FeedBackRecordStarted();
        }

        private void StopRecord()
        {
            ServiceManager.CommunicationService.StopBackupData();
            ServiceManager.ExcelRecordService.Stop();
            _ribbonController.FeedBackRecordStopped();
        }

        /// <summary>
        /// Opens the project the recording was made with and plays the recording; a replay
        /// already open is closed first.
        /// </summary>
        private void StartReplay(string path)
        {
            CommunicationStatus status = ServiceManager.CommunicationService.Status;
            if (status == CommunicationStatus.OnReplay || status == CommunicationStatus.ReplayPaused)
            {
                CloseReplay(false);
            }

            string programName = LocalText.GetInstance().GetAppText("Idiom_ProgramName");
            // The recent list keeps the full path, also of a file named on the command line.
            path = Path.GetFullPath(path);
            ReplayService replay = ServiceManager.ReplayService;
            if (!replay.Load(path))
            {
                MessageBox.Show(_mainFrame, string.Format(Localizer.GetInstance()["General_CannotOpenFile"], path), programName,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            Project project = ServiceManager.ConfigService.GetProjectByKey(replay.ProjectKey);
            if (project == null)
            {
                MessageBox.Show(_mainFrame, string.Format(Localizer.GetInstance()["General_ProjectFileNotExist"], replay.ProjectKey), programName,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            _ribbonController.SelectedProject = project;
            // Its display rule did not open.
            if (ServiceManager.CurrentProject == null) return;

            replay.ReplayStateChanged -= ReplayService_ReplayStateChanged;
            replay.ReplayStateChanged += ReplayService_ReplayStateChanged;
            foreach (string key in new string[] { "ReplayPlay", "ReplayPause", "ReplayStop" })
            {
                _mainFrame._uiRibbonManager.Tools[key].ToolClick -= ReplayTool_ToolClick;
                _mainFrame._uiRibbonManager.Tools[key].ToolClick += ReplayTool_ToolClick;
            }
            if (!ServiceManager.StartProject(CommunicationType.FileReplay, 0)) return;
            _ribbonController.FeedBackReplayStarted(path);
        }

        private void ReplayTool_ToolClick(object sender, ToolClickEventArgs e)
        {
            switch ((ReplayActionType)e.Tool.Tag)
            {
                case ReplayActionType.PlayButtonClick:
                    ServiceManager.ReplayService.Play();
                    break;
                case ReplayActionType.PauseButtonClick:
                    ServiceManager.ReplayService.Pause();
                    break;
                case ReplayActionType.StopButtonClick:
                    ServiceManager.ReplayService.Stop();
                    break;
            }
        }

        /// <summary>
        /// Stopped, or at the end of the recording: the replay closes.
        /// </summary>
        private void ReplayService_ReplayStateChanged(object sender, ReplayEventArgs e)
        {
            if (e.EventType == ReplayActionType.StopButtonClick)
            {
                CloseReplay(true);
            }
        }

        /// <summary>
        /// Ends the replay and puts the tools back as they are with no link.
        /// </summary>
        private void CloseReplay(bool isStopped)
        {
            if (_isReplayClosing) return;
            _isReplayClosing = true;
            ServiceManager.EndProject();
            _isReplayClosing = false;

            if (isStopped)
                _ribbonController.FeedBackStopReplay();
            else
                _ribbonController.FeedBackReplayClosed();
            _ribbonController.FeedBackDisconnected();
        }

        /// <summary>
        /// Lists each frame received and sent while the window is open.
        /// </summary>
        private void ShowRawDataViewer()
        {
            if (_rawDataViewer != null)
            {
                _rawDataViewer.Activate();
                return;
            }
            _rawDataViewer = new RawDataViewer();
            ServiceManager.CommunicationService.PacketReceived += CommunicationService_RawPacketReceived;
            ServiceManager.CommunicationService.PacketSent += CommunicationService_RawPacketSent;
            _rawDataViewer.FormClosed += (sender, e) =>
            {
                ServiceManager.CommunicationService.PacketReceived -= CommunicationService_RawPacketReceived;
                ServiceManager.CommunicationService.PacketSent -= CommunicationService_RawPacketSent;
                _rawDataViewer = null;
                // Without a link the tool stays off until the next connect or replay.
                if (ServiceManager.CommunicationService.Status != CommunicationStatus.Disconnected) _ribbonController.FeedBackRawDataViewClosed();
            };
            _rawDataViewer.Show(_mainFrame);
            _ribbonController.FeedBackRawDataViewOpened();
        }

        private void CommunicationService_RawPacketReceived(object sender, PacketReceivedEventArgs e)
        {
            // The event's packet starts after the start mark.
            byte[] frame = new byte[e.Packet.Length + 1];
            frame[0] = PacketDefinition.STARTMARK;
            Array.Copy(e.Packet, 0, frame, 1, e.Packet.Length);
            RunOnUiThread(() =>
            {
                if (_rawDataViewer != null) _rawDataViewer.AddFrame(e.TimeStamp, false, frame);
            });
        }

        private void CommunicationService_RawPacketSent(object sender, PacketSentEventArgs e)
        {
            DateTime time = DateTime.Now;
            RunOnUiThread(() =>
            {
                if (_rawDataViewer != null) _rawDataViewer.AddFrame(time, true, e.Packet);
            });
        }

        /// <summary>
        /// Lists the units detected, refreshed every second while the window is open.
        /// </summary>
        private void ShowTrackingView()
        {
            if (_trackingView != null)
            {
                _trackingView.Activate();
                return;
            }
            _trackingView = new TrackingView();
            _trackingTimer = new Timer();
            _trackingTimer.Interval = 1000;
            _trackingTimer.Tick += (sender, e) => _trackingView.ShowUnits(ServiceManager.DeviceUnitService.Devices.Values);
            _trackingView.FormClosed += (sender, e) =>
            {
                _trackingTimer.Dispose();
                _trackingTimer = null;
                _trackingView = null;
                // Without a link the tool stays off until the next connect or replay.
                if (ServiceManager.CommunicationService.Status != CommunicationStatus.Disconnected) _ribbonController.FeedBackTrackingViewClosed();
            };
            _trackingView.ShowUnits(ServiceManager.DeviceUnitService.Devices.Values);
            _trackingView.Show(_mainFrame);
            _trackingTimer.Start();
            _ribbonController.FeedBackTrackingViewOpened();
        }
    }
}
