/*
 * Loads and persists the application's settings, mostly through ConfigurationRegistry values under
 * "SetInfo", and builds the project catalogue at startup. The constructor runs in a fixed order.
 * It derives the version, clears the per-user Setting folder when that version differs from the
 * stored one, makes sure the data folders exist and reads the user permission. It then loads the
 * market division and the projects that the division's current region filters, and finally starts
 * a background trim of the record folder. Most Get methods return a default and write it back when
 * nothing is stored, so later reads find it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.IO;
using TalbeNia.Shared;
using Microsoft.Win32;
using System.Threading;
using System.Windows.Forms;
using System.IO.Ports;

namespace TalbeNia.Service
{
    public class ConfigurationService
    {
        /// <summary>
        /// Created on the first read of RecentlyUsed and reused from then on.
        /// </summary>
        private RecentlyUsedProfile _recentlyUsedProfile;

        private string _protocolFilePath;
        private string _displayFilePath;
        private string _recordFilePath;

        private string _version;
        
        private Metric _metric;

        private UserInfo _userPermission;

        private MarketDivisionPref _marketDivision;

        /// <summary>
        /// -1 means not yet resolved; the SelectedPort getter then calls DeterminePort and caches
        /// its result.
        /// </summary>
        private int portNumber = -1;

        public MarketDivisionPref MarketDivisionPref
        {
            get { return _marketDivision; }
        }

        public Metric CurrentMetric
        {
            get { return _metric; }
            // Every assigned metric is persisted at once through SetMetric, so the stored value
            // follows the property.
            set
            {
                _metric = value;
                SetMetric(_metric);
            }
        }

        public string ProtocolFilePath
        {
            get { return _protocolFilePath; }
            set { _protocolFilePath = value; }
        }

        private List<ProjectCategory> _categories = new List<ProjectCategory>();
        public List<ProjectCategory> Categories
        {
            get { return _categories; }
        }

        public string DisplayFilePath
        {
            get { return _displayFilePath; }
            set { _displayFilePath = value; }
        }

        public string RecordFilePath
        {
            get { return _recordFilePath; }
            set { _recordFilePath = value; }
        }

        public string Version
        {
            get { return _version; }
        }

        public UserInfo UserPermission
        {
            get
            {
                // Recomputes from GetUserPermission when the field holds the enum's zero value;
                // the constructor already fills it, so this applies after the setter stores zero.
                if (_userPermission == 0)
                {
                    _userPermission = GetUserPermission();
                }

                return _userPermission;
            }
            set { _userPermission = value; }
        }

        public int SelectedPort
        {
            get
            {
                // When DeterminePort finds no ports it returns -1, which is cached and stored, so
                // the next read tries again.
                if (portNumber < 0)
                {
                    portNumber = DeterminePort();
                    // Writing the resolved number back lets DeterminePort prefer it next time, if
                    // that port is still present.
                    ConfigurationRegistry.SetData("SetInfo", "SerialPort", portNumber);
                }

                return portNumber;
            }
            set
            {
                // Cache and stored value are updated together.
                portNumber = value;
                ConfigurationRegistry.SetData("SetInfo", "SerialPort", value);
            }
        }

        public RecentlyUsedProfile RecentlyUsed
        {
            get
            {
                if (_recentlyUsedProfile == null)
                {
                    _recentlyUsedProfile = new RecentlyUsedProfile();
                }

                return _recentlyUsedProfile;
            }
        }
 
        public ConfigurationService()
        {
            _protocolFilePath = "";
            _displayFilePath = "";
            _recordFilePath = "";

            string fullVersion = (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version.ToString();
            int lastIndex = fullVersion.LastIndexOf(".");
            _version = fullVersion.Substring(0, lastIndex);

            // Reads _version, so it must stay after the lines above.
            DeleteSettingDirIfVersionModified();

            UserDataIO.ValidateAllDataLocations();
#region Validate Record Folder
            // Record Folder
            if (!Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\S-NET pro\RecordData"))
            {
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\S-NET pro\RecordData");
            }
#endregion

#region Validate User Permission
            _userPermission = GetUserPermission();
#endregion
            // Must run before GenerateProjects, which filters by the market division's current
            // region; a missing division file throws here and aborts construction.
            GenerateMarketDivision();
            GenerateProjects();

            // Starts a thread and returns at once, so trimming runs alongside the rest of
            // construction.
            DeleteOverRecordFiles();

			_metric = GetMetric();
        }

        public void DeleteOverRecordFiles()
        {
            // Runs DeleteOversizeInRecordFolder on a new thread so the folder scan doesn't block
            // the caller.
            Thread backgroundThread = new Thread(new ThreadStart(DeleteOversizeInRecordFolder));
            backgroundThread.Start();
        }

        public Project GetProjectByKey(string projectKey)
        {
            // Searches the categories held by ServiceManager.ConfigService and returns the first
            // project whose Key matches exactly, or null.
            foreach (ProjectCategory category in ServiceManager.ConfigService.Categories)
            {
                foreach (Project project in category.Projects)
                {
                    if (project.Key == projectKey) return project;
                }
            }

            return null;
        }

        public string GetRecordFolderPath()
        {
			string path = (string)ConfigurationRegistry.GetData("SetInfo", "BackupDirectory");

			// Null means no directory was stored yet; the default under the user's Documents
			// folder is saved, so later calls return it.
			if (path == null)
			{
				string myDoc = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
				path = myDoc + @"\S-NET pro\RecordData";

				SetRecordFolderPath(path);
            }

			// Recreates the folder on any call where it is missing, so callers can write into the
			// returned path directly.
			if ( !Directory.Exists(path) )
			{
				Directory.CreateDirectory(path);
			}

			return path;
        }

		public void SetRecordFolderPath(string path)
		{
			ConfigurationRegistry.SetData("SetInfo", "BackupDirectory", path);
		}

		private Metric GetMetric()
		{
			Metric metric = new Metric();

			object storedValue = ConfigurationRegistry.GetData("SetInfo", "Metric");

			// A stored value that fails to deserialize is treated like a missing one and
			// overwritten with a new default Metric.
			if (storedValue == null || Metric.Deserialize(storedValue as string) == null)
			{
				ConfigurationRegistry.SetData("SetInfo", "Metric", metric.Serialize());
			}
			else
			{
				metric = Metric.Deserialize(storedValue as string);
			}

			return metric;
		}

		private void SetMetric(Metric metric)
		{
			ConfigurationRegistry.SetData("SetInfo", "Metric", metric.Serialize());
		}

        public int GetExcelRecordInterval()
        {
            // Interval in seconds, since ExcelRecordService multiplies it by 1000 for its timer;
            // defaults to 10.
            int result = 10;

            object storedValue = ConfigurationRegistry.GetData("SetInfo", "ExcelRecordInterval");

            if (storedValue == null)
            {
                ConfigurationRegistry.SetData("SetInfo", "ExcelRecordInterval", result);
            }
            else
            {
                result = (int)storedValue;
            }

            return result;
        }

        public void SetExcelRecordInterval(int interval)
        {
            ConfigurationRegistry.SetData("SetInfo", "ExcelRecordInterval", interval);

            // Applies the new interval to an existing recorder right away, not only on its next
            // start.
            if (ServiceManager.ExcelRecordService != null)
            {
                ServiceManager.ExcelRecordService.Interval = interval;
            }
        }

        public int GetRecordFolderSize()
        {
            // Limit in megabytes, since DeleteOversizeInRecordFolder multiplies it by 1024 * 1024;
            // defaults to 500.
            int result = 500;

            object storedValue = ConfigurationRegistry.GetData("SetInfo", "RecordFolderSize");

            if (storedValue == null)
            {
                ConfigurationRegistry.SetData("SetInfo", "RecordFolderSize", result);
            }
            else
            {
                result = (int)storedValue;
            }

            return result;
        }

        public void SetRecordFolderSize(int size)
        {
            ConfigurationRegistry.SetData("SetInfo", "RecordFolderSize", size);
        }

        public void SetAutoRecordEnable(bool enable)
        {
            ConfigurationRegistry.SetData("SetInfo", "AutoRecord", enable);
        }

        public bool GetAutoRecordEnable()
        {
            // Auto recording defaults to on.
            bool result = true;

            object storedValue = ConfigurationRegistry.GetData("SetInfo", "AutoRecord");

            if (storedValue == null)
            {
                ConfigurationRegistry.SetData("SetInfo", "AutoRecord", result);
            }
            else
            {
                // The stored value is read as a string, so it must be text that bool.Parse
                // accepts, such as "True".
                result = bool.Parse((string)storedValue);
            }

            return result;
        }

        public void SetPassiveMode(bool isPassive)
        {
            ConfigurationRegistry.SetData("SetInfo", "PassiveMode", isPassive);
        }

        public bool GetPassiveMode()
        {
            // Passive mode defaults to off.
            bool result = false;

            object storedValue = ConfigurationRegistry.GetData("SetInfo", "PassiveMode");

            if (storedValue == null)
            {
                ConfigurationRegistry.SetData("SetInfo", "PassiveMode", result);
            }
            else
            {
                result = bool.Parse((string)storedValue);
            }

            return result;
        }

        public Project GetProjectFromRecentlySaved()
        {
            Project project = null;

            // Null when no key was saved or when no catalogued project has that key, which
            // includes projects dropped by region filtering or validation.
            string projectKey = (string)ConfigurationRegistry.GetData("SetInfo", "Project");
            if (projectKey != null)
            {
                project = GetProjectByKey(projectKey);
            }
            
            return project;
        }

        public void SaveRecentlyUsedProject(Project savingProject)
        {
            // Writes under HKEY_CURRENT_USER directly, creating the key when it is absent.
            string parentsKeyName = "Software\\S-NET pro\\SetInfo";

            RegistryKey progKey = Registry.CurrentUser.OpenSubKey(parentsKeyName, true);

            if (progKey == null)
            {
                progKey = Registry.CurrentUser.CreateSubKey(parentsKeyName);
            }

            progKey.SetValue("Project", savingProject.Key);

            progKey.Close();
        }

        private UserInfo GetUserPermission()
        {
            // Advanced only when the stored "UserKey" equals the volume serial of drive C passed
            // through EncryptByTripleXor and formatted as eight uppercase hex digits; a missing or
            // different value gives General.
            uint diskSerial = UserAuthentication.GetVolumeSerial("C");
            string registryKey = (string)ConfigurationRegistry.GetData("SetInfo", "UserKey");
            uint encryptedKey = UserAuthentication.EncryptByTripleXor(diskSerial, CRYPTO_METHOD.PC_ENCRYPT);
            if (registryKey != null && registryKey == string.Format("{0,8:X8}", encryptedKey))
            {
                return UserInfo.Advanced;
            }

            return UserInfo.General;
        }

        private int DeterminePort()
        {
            List<string> portNameList = new List<string>(SerialPort.GetPortNames());
            // Sorting makes the fallback pick deterministic; string order puts "COM10" before
            // "COM3".
            portNameList.Sort();

            if (portNameList.Count == 0)
            {
                return -1;
            }

            // The stored port is kept only if some present port name yields that same number
            // through StringConvert.ExtractValidPortNum.
            object prevPortVal = ConfigurationRegistry.GetData("SetInfo", "SerialPort");
            if (prevPortVal != null)
            {
                foreach (string name in portNameList)
                {
                    int portNum = StringConvert.ExtractValidPortNum(name);
                    if (portNum == (int)prevPortVal)
                    {
                        return (int)prevPortVal;
                    }
                }
            }

            // Otherwise the number of the first sorted name is used, e.g. 10 when COM10 and COM3
            // are present.
            return StringConvert.ExtractValidPortNum(portNameList[0]);
        }

        private bool GenerateProjects()
        {
            // Project files are *.dvp files in the Projects folder beside the executable; a
            // missing folder or no files shows a warning and leaves Categories empty.
            string projectFolder = Application.StartupPath + @"\Projects";

            if (!Directory.Exists(projectFolder))
            {
                MessageBox.Show(LocalText.GetInstance().GetAppText("MainMenu_MsgProjectFolderNotExist"), LocalText.GetInstance().GetAppText("Idiom_ProgramName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            
            string[] fileNames = Directory.GetFiles(projectFolder, "*.dvp");
            if (fileNames.Length == 0)
            {
                MessageBox.Show(LocalText.GetInstance().GetAppText("MainMenu_MsgProjectFileNotExist"), LocalText.GetInstance().GetAppText("Idiom_ProgramName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            
            foreach (string fileName in fileNames)
            {
                bool addedToCategory = false;
                Project project = Project.Parse(Application.StartupPath, fileName);
                // Files that Project.Parse cannot read give null and are skipped without a
                // message.
                if (project == null) continue;

                // A current region key of "All Region" disables filtering; otherwise the project
                // must list that region key.
                if (_marketDivision.GetCurrentRegion().Key != "All Region" && !project.RegionKeys.Contains(_marketDivision.GetCurrentRegion().Key)) 
                {
                    continue;
                }

                // Only projects whose protocol and display rule files both pass validation are
                // catalogued; the rest are logged.
                if (FileControl.ValidProtocolFile(project.ProtocolRulePath) && FileControl.ValidDisplayFile(project.DisplayRulePath))
                {
                    // The loop has no break, so the project joins every existing category with
                    // that name; categories are created in file order.
                    foreach (ProjectCategory category in _categories)
                    {
                        if (category.CategoryName == project.Category)
                        {
                            addedToCategory = true;
                            category.Projects.Add(project);
                        }
                    }

                    if (!addedToCategory)
                    {
                        ProjectCategory category = new ProjectCategory();
                        category.CategoryName = project.Category;
                        // The key is "Category_" followed by the category name.
                        category.CategoryKey = "Category_" + project.Category;
                        category.Projects.Add(project);
                        _categories.Add(category);
                    }
                }
                else
                {
                    SystemLogger.WriteLine("Not valid: " + project.ProtocolRulePath + " / " + project.DisplayRulePath, false);
                }
            }

            return true;
        }

        private void DeleteSettingDirIfVersionModified()
        {
            string lastInstalledVersion = GetLastInstalledVersion();

            // A missing stored version counts as a change, so a first run also stores the version
            // and clears the Setting folder.
            if (lastInstalledVersion == null || _version != lastInstalledVersion)
            {
                SetLastInstalledVersion(_version);
                string userSettingPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\S-NET pro\Setting";
                // Deletion errors, such as the folder not existing, are ignored.
                try
                {
                    Directory.Delete(userSettingPath, true);
                }
                catch
                {
                }
            }
        }

        private void GenerateMarketDivision()
        {
            string marketDivisionPath = Application.StartupPath + @"\Projects\MarketDivisionInfo.xml";
            // The division file is required; when it is absent, the problem is logged and then
            // thrown as ApplicationException.
            if (!File.Exists(marketDivisionPath))
            {
                SystemLogger.WriteLine(marketDivisionPath + " " + LocalText.GetInstance().GetAppText("MainMenu_MsgFileNotExist"), true);
                throw new ApplicationException(marketDivisionPath + " " + LocalText.GetInstance().GetAppText("MainMenu_MsgFileNotExist"));
            }

            _marketDivision = MarketDivisionPref.Read(marketDivisionPath);
        }

        private void DeleteOversizeInRecordFolder()
        {
            long sizeLimit = GetRecordFolderSize();
            string path = GetRecordFolderPath();

            long currentSize = 0;
            // Example: the default 500 gives 524,288,000 bytes; with 600 MB of files, waterMark
            // below is an excess of 104,857,600 bytes.
            long sizeThreshhold = sizeLimit * 1024 * 1024;

            // Counts files in all subfolders, not only the top level.
            string[] fileList = Directory.GetFiles(path, "*.*", SearchOption.AllDirectories);

            SortedList<DateTime, FileInfo> fileSortList = new SortedList<DateTime, FileInfo>();

            foreach (string fileName in fileList)
            {
                FileInfo fileInfo = new FileInfo(fileName);

                currentSize += fileInfo.Length;

                // SortedList orders by last write time, so its Values run from oldest to newest.
                AddToSortList(fileSortList, fileInfo.LastWriteTime, fileInfo);
            }

            long waterMark = currentSize - sizeThreshhold;
            if (waterMark > 0)
            {
                int loopEndIndex = -1;
                long tempSize = 0;
                // Walks oldest first and stops at the file whose running total first reaches the
                // excess; that file and every older one are deleted.
                foreach (FileInfo fileInfo in fileSortList.Values)
                {
                    tempSize += fileInfo.Length;
                    if (tempSize >= waterMark)
                    {
                        // Each FileInfo instance appears once, so IndexOfValue returns this file's
                        // position.
                        loopEndIndex = fileSortList.IndexOfValue(fileInfo);
                        break;
                    }
                }
                
                if (loopEndIndex < 0) return;

                for (int i = 0; i <= loopEndIndex; i++)
                {
                    FileInfo fileInfo = fileSortList.Values[i];
                    try
                    {
                        // A failing delete, such as a locked file, is skipped and the loop goes
                        // on.
                        File.Delete(fileInfo.FullName);
                    }
                    catch
                    {
                    }
                }

                // Then removes each subdirectory with no files anywhere beneath it; errors, such
                // as a folder already gone with its parent, are ignored.
                string[] dirList = Directory.GetDirectories(path, "*", SearchOption.AllDirectories);
                foreach (string dirName in dirList)
                {
                    DirectoryInfo dirInfo = new DirectoryInfo(dirName);
                    try
                    {
                        int fileCount = dirInfo.GetFiles("*.*", SearchOption.AllDirectories).Length;

                        if (fileCount == 0)
                        {
                            Directory.Delete(dirName, true);
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        private void AddToSortList(SortedList<DateTime, FileInfo> fileSortList, DateTime sortTime, FileInfo f)
        {
            // Equal keys would make SortedList.Add throw, so the key moves 1 ms later until it is
            // free; e.g. two files written at 12:00:00.000 get .000 and .001.
            if (fileSortList.ContainsKey(sortTime))
            {
                AddToSortList(fileSortList, sortTime.AddMilliseconds(1), f);
            }
            else
            {
                fileSortList.Add(sortTime, f);
            }
        }

        private string GetLastInstalledVersion()
        {
            // Null when no version was stored yet.
            return (string)ConfigurationRegistry.GetData("SetInfo", "Version");
        }

        private void SetLastInstalledVersion(string version)
        {
            string naviKey = "Software\\S-NET pro\\SetInfo";

            // Writes under HKEY_CURRENT_USER directly, creating the key when it is absent.
            RegistryKey thisKey = Registry.CurrentUser.OpenSubKey(naviKey, true);

            if (thisKey == null)
            {
                thisKey = Registry.CurrentUser.CreateSubKey(naviKey);
            }

            thisKey.SetValue("Version", version);
            thisKey.Close();
        }
    }
}
