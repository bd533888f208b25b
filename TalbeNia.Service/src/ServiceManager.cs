/*
 * Holds the application's services as static singletons and coordinates project switching and the
 * start and stop of communication. Initialize builds each service once, in an order where
 * DisplayService and DeviceUnitService exist before ReportDataService, whose constructor
 * subscribes to both. Setting CurrentProject to a different value ends the current project, raises
 * ProjectChanging and then opens the new one, while StartProject resets the per-run services
 * before opening communication. State changes are announced through ServiceStateChanged with null
 * as the sender.
 */
using System;
using System.Diagnostics;
using TalbeNia.Shared;

namespace TalbeNia.Service
{
    public class ServiceManager
    {
        private static DisplayService _displayService;
        private static DeviceUnitService _deviceUnitService;
        private static ReservedWordService _reservedWordService;
        private static ConfigurationService _configService;
        private static CommunicationService _communicationService;
        private static ReplayService _replayService;
        private static Project _currentProject;
        private static DeviceErrorHistoryService _deviceErrorHistoryService;
        private static ReportDataService _reportDataService;
        private static ExcelRecordService _excelRecordService;

        public static event EventHandler<ServiceStateEventArgs> ServiceStateChanged;
        public static event EventHandler<ProjectEventArgs> ProjectChanging;
        public static event EventHandler DisplayReset;

        /// <summary>
        /// Private, so the class is used only through its static members.
        /// </summary>
        private ServiceManager()
        {
        }

        /// <summary>
        /// Must run before any service property is read, since every property returns null until
        /// then; ServiceStateChanged reports Initial at the end.
        /// </summary>
        public static void Initialize()
        {
            _currentProject = null;
            _configService = new ConfigurationService();
            _communicationService = new CommunicationService();
            _communicationService.Closed += new EventHandler(_communicationService_Closed);
            _deviceUnitService = new DeviceUnitService();
            _excelRecordService = new ExcelRecordService();
            _displayService = new DisplayService();
            _reservedWordService = new ReservedWordService();
            _replayService = new ReplayService();
            _deviceErrorHistoryService = new DeviceErrorHistoryService();
            // Created after DisplayService and DeviceUnitService, because its constructor
            // subscribes to their events through this class's properties.
            _reportDataService = new ReportDataService();
            if (ServiceStateChanged != null)
            {
                ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Initial));
            }
        }

        /// <summary>
        /// Whenever communication closes, the displayed fields are reset and the state returns to
        /// Ready.
        /// </summary>
        private static void _communicationService_Closed(object sender, EventArgs e)
        {
            DisplayService.ResetDataField();
            if (ServiceStateChanged != null)
            {
                ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Ready));
            }
        }

        public static Project CurrentProject
        {
            get
            {
                return _currentProject;
            }
            set
            {
                // Assigning the current project again is ignored; any other value, null included,
                // goes through ChangeProject.
                if (value != CurrentProject)
                {
                    ChangeProject(value);
                }
            }
        }

        private static void ChangeProject(Project newProject)
        {
            // Communication stops before the switch; ProjectChanging is raised before
            // _currentProject changes, so handlers still see the old project, and the new one in
            // the event's arguments.
            EndProject();
            CommunicationService.Close();
            if (ProjectChanging != null)
            {
                ProjectChanging(null, new ProjectEventArgs(newProject));
            }
            if (ServiceStateChanged != null)
            {
                ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.ProjectChanging));
            }
            _currentProject = newProject;
            // A null project or a failed OpenProject leaves the state at Initial; OpenProject
            // clears _currentProject on failure, so CurrentProject reads null afterward.
            if (_currentProject == null || !OpenProject())
            {
                if (ServiceStateChanged != null)
                {
                    ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Initial));
                }
            }
            else
            {
                // Only a project that opened successfully is saved as recently used.
                ConfigService.SaveRecentlyUsedProject(CurrentProject);
                if (ServiceStateChanged != null)
                {
                    ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Ready));
                }
            }
        }

        public static DeviceUnitService DeviceUnitService
        {
            get
            {
                return _deviceUnitService;
            }
        }

        public static DisplayService DisplayService
        {
            get
            {
                return _displayService;
            }
        }

        public static ReservedWordService ReservedWordService
        {
            get
            {
                return _reservedWordService;
            }
        }

        public static ConfigurationService ConfigService
        {
            get
            {
                return _configService;
            }
        }

        public static CommunicationService CommunicationService
        {
            get
            {
                return _communicationService;
            }
        }

        public static ReplayService ReplayService
        {
            get
            {
                return _replayService;
            }
        }

        public static DeviceErrorHistoryService DeviceErrorHistoryService
        {
            get
            {
                return _deviceErrorHistoryService;
            }
        }

        public static ReportDataService ReportDataService
        {
            get
            {
                return _reportDataService;
            }
        }

        public static ExcelRecordService ExcelRecordService
        {
            get
            {
                return _excelRecordService;
            }
        }

        /// <summary>
        /// Closes communication only; the other services are left as they are.
        /// </summary>
        public static void CloseService()
        {
            _communicationService.Close();
        }

        /// <summary>
        /// Requires a current project. With an invalid protocol file, nothing is reset, no state is
        /// raised and false is returned. Otherwise device, reserved-word and report data are reset
        /// before Run is announced, and a failed Open falls back to Ready.
        /// </summary>
        public static bool StartProject(CommunicationType commType, int portNum)
        {
            Debug.Assert(_currentProject != null);
            bool result = false;
            if (FileControl.ValidProtocolFile(_currentProject.ProtocolRulePath))
            {
                DeviceUnitService.Initialize();
                ReservedWordService.Initialize();
                ReportDataService.Initialize();
                if (ServiceStateChanged != null)
                {
                    ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Run));
                }
                result = CommunicationService.Open(_currentProject, commType, portNum);
                if (!result && ServiceStateChanged != null)
                {
                    ServiceStateChanged(null, new ServiceStateEventArgs(ServiceState.Ready));
                }
            }
            return result;
        }

        /// <summary>
        /// Success requires a valid display rule file and a successful DisplayService.Start; on any
        /// failure the current project is cleared, so callers see null.
        /// </summary>
        public static bool OpenProject()
        {
            Debug.Assert(_currentProject != null);
            bool result = false;
            if(FileControl.ValidDisplayFile(_currentProject.DisplayRulePath))
            {
                if(DisplayService.Start(_currentProject.DisplayRulePath))
                {
                    result = true;
                }
            }
            if (!result)
            {
                _currentProject = null;
            }            
            return result;
        }

        /// <summary>
        /// Backup and Excel recording are stopped only while connected, but Close is called in
        /// either case.
        /// </summary>
        public static void EndProject()
        {
            if (CommunicationService.Status == CommunicationStatus.Connected)
            {
                CommunicationService.StopBackupData();
                ExcelRecordService.Stop();
            }
            CommunicationService.Close();
        }        
    }
}
