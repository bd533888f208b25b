/*
 * Turns ribbon clicks into requests and reflects application state back onto the ribbon. Every
 * clickable tool is routed to one handler, MenuButtonToolClicked. It maps the tool key to a
 * UserInterationState value and raises UIStateChanged. The owner reports the outcome through the
 * FeedBack methods, which change captions, images and enabled state. Bulk enabling uses an int bit
 * mask stored in each tool's SharedProps.Tag, tested against ToolEnableCondition. The application
 * menu is built on its first drop: the recently used list and the project menu come from
 * ConfigService, and project choices are copied into ServiceManager.CurrentProject.
 */
using System;
using System.Collections.Generic;
using Infragistics.Win.UltraWinToolbars;
using System.Windows.Forms;
using Microsoft.Win32;
using System.IO;
using Infragistics.Win;
using System.Diagnostics;
using TalbeNia.Shared;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    public class RibbonController
    {
        /// <summary>
        /// Bit values for the int mask kept in a tool's SharedProps.Tag. ApplyToolEnableCondition
        /// is called with one value at a time. Enable is zero, so it is contained in every mask.
        /// </summary>
        [Flags]
        private enum ToolEnableCondition
        {
            Enable = 0,
            DisableWhenLaunch = 1,
            EnableWhenReplay = 2,
            EnableWhen485Comm = 4,
            DisableWhenCommClosed = 8,
            DisableWhenReplay = 16,
            DisableWhen485Comm = 32,
        }

        /// <summary>
        /// Used as both key and caption for the placeholder entry in the project menu when there
        /// are no categories, and in the port list when no ports exist. MenuButtonToolClicked
        /// compares port item keys against it to spot the placeholder.
        /// </summary>
        private static string NO_PROJECT_EXIST_STRING = "Not exist";

        private UltraToolbarsManager _thisToolbarManager;
        private MainFrame _myMainFrame;
        /// <summary>
        /// Category popup that was checked because a project inside it was picked. It is unchecked
        /// and forgotten when another project is picked or SelectProject runs.
        /// </summary>
        private PopupMenuTool _lastCheckedCategory = null;
        private Project _selectedProject;
        /// <summary>
        /// Set by the first ApplicationMenuDropping, so the recently used list and project menu are
        /// built only on that first drop.
        /// </summary>
        private bool _isApplicationMenuInitialized = false;

        /// <summary>
        /// Recording state stored as a bool in the "Start Backup" tool's Tag. The getter turns a
        /// missing Tag into false before casting. The setter swaps the large image and the caption
        /// between the start and stop forms. MenuButtonToolClicked reads this value to decide
        /// whether a click asks to start or to stop.
        /// </summary>
        private bool IsButtonRecordOnRecording
        {
            get
            {
                ButtonTool recordButton = _thisToolbarManager.Tools["Start Backup"] as ButtonTool;
                if (recordButton.Tag == null)
                {
                    recordButton.Tag = false;
                }
                return (bool)recordButton.Tag;
            }
            set
            {
                ButtonTool recordButton = _thisToolbarManager.Tools["Start Backup"] as ButtonTool;
                if (value == true)
                {
                    recordButton.SharedProps.AppearancesLarge.Appearance = new Infragistics.Win.Appearance();
                    recordButton.SharedProps.AppearancesLarge.Appearance.Image = TalbeNia.View.Properties.Resources.Stop_Backup;
                    recordButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("MenuBackup_Network_Start_End");
                }
                else
                {
                    recordButton.SharedProps.AppearancesLarge.Appearance = new Infragistics.Win.Appearance();
                    recordButton.SharedProps.AppearancesLarge.Appearance.Image = TalbeNia.View.Properties.Resources.Play_Backup;
                    recordButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("MenuBackup_Network_Start");
                }
                _thisToolbarManager.Tools["Start Backup"].Tag = value;
            }
        }

        /// <summary>
        /// Connection state stored as a bool in the "Connect" tool's Tag. The setter updates the
        /// caption on both "Connect" and the home tab's connect button, but changes the image only
        /// on the home one. The click handler does not read this flag; it decides from
        /// CommunicationService.Status instead.
        /// </summary>
        private bool IsButtonConnectOnConnecting
        {
            get
            {
                ButtonTool connectButton = _thisToolbarManager.Tools["Connect"] as ButtonTool;
                if (connectButton.Tag == null)
                {
                    connectButton.Tag = false;
                }
                return (bool)connectButton.Tag;
            }
            set
            {
                ButtonTool connectButton = _thisToolbarManager.Tools["Connect"] as ButtonTool;
                ButtonTool homeConnectButton = _thisToolbarManager.Tools["MenuHome_SerialPort_Connect"] as ButtonTool;
                if (value == true)
                {
                    connectButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("Idiom_Disconnect");
                    homeConnectButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("Idiom_Disconnect");
                    homeConnectButton.SharedProps.AppearancesLarge.Appearance.Image = TalbeNia.View.Properties.Resources.Disconnect_Serial;
                }
                else
                {
                    connectButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("Idiom_Connect");
                    homeConnectButton.SharedProps.Caption = LocalText.GetInstance().GetAppText("Idiom_Connect");
                    homeConnectButton.SharedProps.AppearancesLarge.Appearance.Image = TalbeNia.View.Properties.Resources.Connect_Serial;
                }
                connectButton.Tag = value;
            }
        }

        /// <summary>
        /// The setter copies the project into ServiceManager.CurrentProject only when the reference
        /// changes. Assigning the same project again does nothing.
        /// </summary>
        public Project SelectedProject
        {
            get
            {
                return _selectedProject;
            }
            set
            {
                if (_selectedProject != value)
                {
                    _selectedProject = value;
                    Service.ServiceManager.CurrentProject = SelectedProject;
                }
            }
        }

        public event EventHandler<ProjectEventArgs> ProjectOpen;
        public event EventHandler DefaultDisplayChanged;
        public event EventHandler SerialDisconneted;
        public event EventHandler<UserInteractionEventArgs> UIStateChanged;

        /// <summary>
        /// The menu build is hooked up before Initialize runs. Initialize registers the click
        /// handlers and applies the launch-time disable pass, so the ribbon starts with
        /// launch-disabled tools greyed out.
        /// </summary>
        public RibbonController(UltraToolbarsManager ribbonToolbarManager, MainFrame mainFrame)
        {
            _thisToolbarManager = ribbonToolbarManager;

            _myMainFrame = mainFrame;
            // The build is deferred to the first drop, so ConfigService's categories and recently
            // used list only need to be loaded by then, not at construction time.
            _myMainFrame.ApplicationMenuDropping += (sender, e) =>
            {
                if (!_isApplicationMenuInitialized)
                {
                    UpdateRecentlyUsedListFromArchive();
                    UpdateProjectMenu();
                    _isApplicationMenuInitialized = true;
                }
            };
            Initialize();
        }

        /// <summary>
        /// The enable pass runs before the disable pass, so a tool whose mask has both
        /// EnableWhen485Comm and DisableWhen485Comm ends up disabled. SelectedProject must be set
        /// before this is called, because IsTestRunSupport is read from it without a null check.
        /// </summary>
        internal void FeedBackConnected()
        {
            IsButtonConnectOnConnecting = true;

            ApplyToolEnableCondition(ToolEnableCondition.EnableWhen485Comm);
            ApplyToolEnableCondition(ToolEnableCondition.DisableWhen485Comm);

            // This runs after both mask passes, so it overrides any enabling done by
            // EnableWhen485Comm for projects without test-run support.
            if (!SelectedProject.IsTestRunSupport)
            {
                ButtonTool autoStart = _thisToolbarManager.Tools["Auto Start Up Result"] as ButtonTool;
                autoStart.SharedProps.Enabled = false;
            }

            // Refrigerant detection is switched on only when the current project's key is "DVM S".
            // For any other project the tool keeps whatever state the mask passes gave it.
            if (Service.ServiceManager.CurrentProject != null && Service.ServiceManager.CurrentProject.Key == "DVM S")
            {
                this.FeedBackRefrigentDetectReady(true);
            }
        }

        /// <summary>
        /// Passing Enable (zero) makes (mask &amp; 0) == 0 true for every int-tagged tool, so all
        /// of them are enabled first. The DisableWhenCommClosed pass then turns the flagged ones
        /// off. Finally the record button is put back into its start state.
        /// </summary>
        internal void FeedBackDisconnected()
        {
            IsButtonConnectOnConnecting = false;

            ApplyToolEnableCondition(ToolEnableCondition.Enable);
            ApplyToolEnableCondition(ToolEnableCondition.DisableWhenCommClosed);

            FeedBackRecordStopped();
        }

        /// <summary>
        /// Hides the Replay tab and re-enables only the two writer tools. Any other tool disabled
        /// by DisableWhenReplay keeps its current state.
        /// </summary>
        internal void FeedBackReplayClosed()
        {
            _thisToolbarManager.Ribbon.Tabs["Replay"].Visible = false;
            _thisToolbarManager.Tools["EEPROM Writer"].SharedProps.Enabled = true;
            _thisToolbarManager.Tools["IndoorOptionWriter"].SharedProps.Enabled = true;

        }

        /// <summary>
        /// Enable then disable passes, so tools carrying both replay bits end up disabled. The
        /// Replay tab is then shown and selected. The file path is inserted into the recently used
        /// store, and the list tool is rebuilt right away so the file appears without waiting for
        /// the menu's first-drop build.
        /// </summary>
        internal void FeedBackReplayStarted(string filePath)
        {
            ApplyToolEnableCondition(ToolEnableCondition.EnableWhenReplay);
            ApplyToolEnableCondition(ToolEnableCondition.DisableWhenReplay);

            _thisToolbarManager.Ribbon.Tabs["Replay"].Visible = true;
            _thisToolbarManager.Ribbon.SelectedTab = _thisToolbarManager.Ribbon.Tabs["Replay"];

            Service.ServiceManager.ConfigService.RecentlyUsed.Insert(filePath);
            UpdateRecentlyUsedListFromArchive();
        }

        /// <summary>
        /// Same effect on the ribbon as FeedBackReplayClosed: hides the Replay tab and re-enables
        /// the two writer tools.
        /// </summary>
        internal void FeedBackStopReplay()
        {
            _thisToolbarManager.Ribbon.Tabs["Replay"].Visible = false;
            _thisToolbarManager.Tools["EEPROM Writer"].SharedProps.Enabled = true;
            _thisToolbarManager.Tools["IndoorOptionWriter"].SharedProps.Enabled = true;
        }

        /// <summary>
        /// Switches the record button to its stop form and sets the flag, so the next click sends
        /// RecordStopRequesting.
        /// </summary>
        internal void FeedBackRecordStarted()
        {
            IsButtonRecordOnRecording = true;
        }

        /// <summary>
        /// Also called from FeedBackDisconnected, so a lost connection resets the button to its
        /// start form.
        /// </summary>
        internal void FeedBackRecordStopped()
        {
            IsButtonRecordOnRecording = false;
        }

        /// <summary>
        /// Each Opened/Closed pair below disables the tool that opens a window while that window is
        /// open, and enables it again when it closes.
        /// </summary>
        internal void FeedBackReportWizardOpened()
        {
            _thisToolbarManager.Tools["Abnormal Data Backup"].SharedProps.Enabled = false;
        }

        internal void FeedBackReportWizardClosed()
        {
            _thisToolbarManager.Tools["Abnormal Data Backup"].SharedProps.Enabled = true;
        }

        internal void FeedBackRawDataViewOpened()
        {
            _thisToolbarManager.Tools["RawdataViewer"].SharedProps.Enabled = false;
        }

        internal void FeedBackRawDataViewClosed()
        {
            _thisToolbarManager.Tools["RawdataViewer"].SharedProps.Enabled = true;
        }

        internal void FeedBackTrackingViewOpened()
        {
            _thisToolbarManager.Tools["Tracking Detect"].SharedProps.Enabled = false;
        }

        internal void FeedBackTrackingViewClosed()
        {
            _thisToolbarManager.Tools["Tracking Detect"].SharedProps.Enabled = true;
        }

        /// <summary>
        /// Called with true from FeedBackConnected for the "DVM S" project. Otherwise the caller
        /// decides.
        /// </summary>
        internal void FeedBackRefrigentDetectReady(bool isEnabled)
        {
            ButtonTool refrigetTool = _thisToolbarManager.Tools["Refrigerant Detect"] as ButtonTool;
            refrigetTool.SharedProps.Enabled = isEnabled;
        }

        /// <summary>
        /// The three command-dependent tools are always switched together to the same state.
        /// </summary>
        internal void FeedBackCanSendCommand(bool isPossible)
        {
            if (isPossible)
            {
                _thisToolbarManager.Tools["Controller"].SharedProps.Enabled = true;
                _thisToolbarManager.Tools["Abnormal Data Backup"].SharedProps.Enabled = true;
                _thisToolbarManager.Tools["Report Wizard"].SharedProps.Enabled = true;
            }
            else
            {
                _thisToolbarManager.Tools["Controller"].SharedProps.Enabled = false;
                _thisToolbarManager.Tools["Abnormal Data Backup"].SharedProps.Enabled = false;
                _thisToolbarManager.Tools["Report Wizard"].SharedProps.Enabled = false;
            }
        }

        /// <summary>
        /// The port list is refreshed just before the "Select Port" dropdown opens, so ports added
        /// or removed since the last open are shown. All clickable tools share one handler that
        /// switches on the tool key. The Replay tab starts hidden until FeedBackReplayStarted.
        /// </summary>
        private void Initialize()
        {
            _thisToolbarManager.Tools["Select Port"].BeforeToolDropdown += (sender, e) =>
            {
                UpdateSerialPortList();
            };

            //Register Click event handlers          
            _thisToolbarManager.Tools["Options"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Connect"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Open Record File"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Recently Used List"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Close"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Controller"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["MenuHome_SerialPort_Connect"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Start Backup"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Open directory"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["DefaultDisplay"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Report Wizard"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["RawdataViewer"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Tracking Detect"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Abnormal Data Backup"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["EEPROM Writer"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["IndoorOptionWriter"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Refrigerant Detect"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Auto Start Up Result"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["DVM S History"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["AboutTalbeNia"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Manual"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Range of valid value"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Error code"].ToolClick += MenuButtonToolClicked;
            _thisToolbarManager.Tools["Port Name"].ToolClick += MenuButtonToolClicked;

            _thisToolbarManager.Ribbon.Tabs["Replay"].Visible = false;

            // Applied last, after every handler is registered, so the launch-time disabled state
            // is in place when construction ends.
            ApplyToolEnableCondition(ToolEnableCondition.DisableWhenLaunch);
        }

        /// <summary>
        /// Clears and refills the list from the ConfigService store, one item per entry. Each
        /// item's key is the full file name, which the "Recently Used List" click passes on as the
        /// replay path. '&amp;' in the folder description is replaced with a space so it is shown
        /// as text rather than read as a menu mnemonic marker.
        /// </summary>
        private void UpdateRecentlyUsedListFromArchive()
        {
            ListTool recentlyUsedListTool = _thisToolbarManager.Tools["Recently used list"] as ListTool;
            recentlyUsedListTool.ListToolItems.Clear();
            foreach (RecentlyUsedFileInfo file in Service.ServiceManager.ConfigService.RecentlyUsed.RecentlyUsedList)
            {
                ListToolItem newItem = new ListToolItem(file.FileName);
                newItem.Key = file.FileName;
                newItem.Text = file.ListName;
                newItem.DescriptionOnMenu = file.Folder.Replace('&', ' ');
                recentlyUsedListTool.ListToolItems.Add(newItem);
            }
        }

        /// <summary>
        /// With no categories, a single placeholder state button is added, and the method returns
        /// before SelectProject. Otherwise a category with exactly one project becomes a direct
        /// item in "Open Project". A category with several projects becomes a segmented popup
        /// holding one state button per project. Every project button is added to the manager's
        /// tool collection before it is placed in a menu, and all of them share the "Projects"
        /// option set.
        /// </summary>
        private void UpdateProjectMenu()
        {
            PopupMenuTool openProjectMenu = _thisToolbarManager.Tools["Open Project"] as PopupMenuTool;

            if (Service.ServiceManager.ConfigService.Categories.Count == 0)
            {
                // The placeholder gets no click handler and no option set, so clicking it selects
                // nothing.
                StateButtonTool noProjectFilesButton = new StateButtonTool(NO_PROJECT_EXIST_STRING);
                noProjectFilesButton.SharedProps.Caption = NO_PROJECT_EXIST_STRING;
                _thisToolbarManager.Tools.Add(noProjectFilesButton);
                openProjectMenu.Tools.AddTool(NO_PROJECT_EXIST_STRING);
                return;
            }

            foreach (ProjectCategory categoryInfo in Service.ServiceManager.ConfigService.Categories)
            {
                if (categoryInfo.Projects.Count == 1)
                {
                    StateButtonTool projectToolForSingleCategory = new StateButtonTool(categoryInfo.Projects[0].Key);
                    projectToolForSingleCategory.SharedProps.Caption = categoryInfo.Projects[0].RegionalName;
                    // Sharing the "Projects" option set makes project buttons mutually exclusive:
                    // checking one unchecks the others, including those in other categories.
                    projectToolForSingleCategory.OptionSet = _thisToolbarManager.OptionSets["Projects"];
                    projectToolForSingleCategory.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                    projectToolForSingleCategory.ToolClick += projectSelectMenuButton_ToolClick;
                    _thisToolbarManager.Tools.Add(projectToolForSingleCategory);
                    openProjectMenu.Tools.Add(projectToolForSingleCategory);
                }
                else
                {
                    PopupMenuTool categoryMenu = new PopupMenuTool(categoryInfo.CategoryKey);
                    categoryMenu.SharedProps.Caption = categoryInfo.CategoryName;
                    categoryMenu.DropDownArrowStyle = DropDownArrowStyle.SegmentedStateButton;
                    // A click on the popup's segmented part re-evaluates the checked state of
                    // every category popup.
                    categoryMenu.ToolClick += categoryPopMenu_ToolClick;
                    _thisToolbarManager.Tools.Add(categoryMenu);

                    foreach (var projectInfo in categoryInfo.Projects)
                    {
                        StateButtonTool subToolOfCategoryMenu = new StateButtonTool(projectInfo.Key);
                        subToolOfCategoryMenu.SharedProps.Caption = projectInfo.RegionalName;
                        subToolOfCategoryMenu.OptionSet = _thisToolbarManager.OptionSets["Projects"];
                        subToolOfCategoryMenu.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                        subToolOfCategoryMenu.ToolClick += projectSelectMenuButton_ToolClick;
                        _thisToolbarManager.Tools.Add(subToolOfCategoryMenu);
                        categoryMenu.Tools.Add(subToolOfCategoryMenu);
                    }

                    openProjectMenu.Tools.Add(categoryMenu);
                }
            }
            // Re-applies the check mark for a project that was selected before the menu existed.
            // When _selectedProject is null, all buttons are reset.
            SelectProject(_selectedProject);
        }

        /// <summary>
        /// Names are sorted as strings, so for example "COM10" comes before "COM2". Each name's
        /// number comes from StringConvert.ExtractValidPortNum. The item whose number equals
        /// ConfigService.SelectedPort is added with the checked flag set. An empty port list gets
        /// the placeholder item instead.
        /// </summary>
        private void UpdateSerialPortList()
        {
            ListTool serialPorts = _thisToolbarManager.Tools["Port Name"] as ListTool;
            serialPorts.ListToolItems.Clear();

            List<string> serialPortNames = new List<string>(System.IO.Ports.SerialPort.GetPortNames());
            serialPortNames.Sort();

            if (serialPortNames.Count == 0)
            {
                // Selecting this placeholder shows the invalid-port message instead of raising a
                // port-change request.
                serialPorts.ListToolItems.Add(NO_PROJECT_EXIST_STRING, NO_PROJECT_EXIST_STRING);
            }
            else
            {
                foreach (string name in serialPortNames)
                {
                    int number = StringConvert.ExtractValidPortNum(name);
                    if (number == Service.ServiceManager.ConfigService.SelectedPort)
                    {
                        serialPorts.ListToolItems.Add(name, name, true);
                    }
                    else
                    {
                        serialPorts.ListToolItems.Add(name, name);
                    }
                }
            }

        }

        /// <summary>
        /// Walks every tool in the manager and skips those whose SharedProps.Tag is not a boxed
        /// int. A tool matches when its mask contains all bits of toolCondition. Example: a mask of
        /// 9 (1|8) with DisableWhenCommClosed (8) gives 9 &amp; 8 = 8, a match, so the tool is
        /// disabled. With EnableWhen485Comm (4) it gives 0, which is not 4, so the tool is left
        /// alone. The switch then decides whether matched tools are enabled or disabled.
        /// </summary>
        private void ApplyToolEnableCondition(ToolEnableCondition toolCondition)
        {
            foreach (ToolBase toolForMainMenu in _thisToolbarManager.Tools)
            {
                if (toolForMainMenu.SharedProps.Tag == null || toolForMainMenu.SharedProps.Tag.GetType() != typeof(int))
                {
                    continue;
                }

                int conditionOfVisibility = (int)toolForMainMenu.SharedProps.Tag;
                bool isChecked = ((conditionOfVisibility & (int)toolCondition) == (int)toolCondition);

                if (isChecked == false)
                { continue; }

                switch (toolCondition)
                {
                    case ToolEnableCondition.Enable:
                    case ToolEnableCondition.EnableWhenReplay:
                    case ToolEnableCondition.EnableWhen485Comm:
                        toolForMainMenu.SharedProps.Enabled = true;
                        break;

                    case ToolEnableCondition.DisableWhenLaunch:
                    case ToolEnableCondition.DisableWhenCommClosed:
                    case ToolEnableCondition.DisableWhenReplay:
                    case ToolEnableCondition.DisableWhen485Comm:
                        toolForMainMenu.SharedProps.Enabled = false;
                        break;
                }
            }
        }

        /// <summary>
        /// Returns the dialog result. selectFilePath stays empty unless the result is OK. The
        /// starting folder comes from the "FilePath" value of a current-user registry key opened
        /// for writing. If the key is missing, it is created and the dialog starts in the
        /// application's startup folder. On OK, the chosen file's folder is written back, so the
        /// next open starts there. The process current directory is saved before the dialog and
        /// restored after it.
        /// </summary>
        private DialogResult OpenRecordFileDialog(out string selectFilePath)
        {
            OpenFileDialog openFileDialog = new OpenFileDialog();
            DialogResult result = DialogResult.None;
            selectFilePath = string.Empty;

            RegistryKey filePathKey = Registry.CurrentUser.OpenSubKey("Software\\S-NET pro\\FilePath", true);
            string curPath = Directory.GetCurrentDirectory();

            if (filePathKey == null)
            {
                filePathKey = Registry.CurrentUser.CreateSubKey("Software\\S-NET pro\\FilePath");
                openFileDialog.InitialDirectory = Application.StartupPath;
            }
            else
            {
                // If the value is missing, path is null. Directory.Exists(null) returns false, so
                // the Documents-based RecordData folder is used.
                string path = (string)filePathKey.GetValue("FilePath");
                if (Directory.Exists(path))
                {
                    openFileDialog.InitialDirectory = path;
                }
                else
                {
                    openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\S-NET pro\RecordData";
                }
            }

            openFileDialog.Title = LocalText.GetInstance().GetAppText("MainMenu_RecordOpenDlgTitle");
            // The filter shows only .dvr files, with a localized description.
            openFileDialog.Filter = LocalText.GetInstance().GetAppText("MainMenu_RecordOpenDlgFilter") + " (*.dvr) |*.dvr";

            result = openFileDialog.ShowDialog();

            // Restored whatever the dialog result, so relative paths elsewhere still resolve
            // against the directory that was current before the dialog.
            Directory.SetCurrentDirectory(curPath);

            if (result == DialogResult.OK)
            {
                filePathKey.SetValue("FilePath", Path.GetDirectoryName(openFileDialog.FileName), RegistryValueKind.String);
                selectFilePath = openFileDialog.FileName;
            }          

            filePathKey.Close();

            return result;
        }

        /// <summary>
        /// First unchecks the remembered category popup. A null project resets every project
        /// button, including those inside category popups. Otherwise the menu is searched, one
        /// level into popups, for the button whose key equals the project key. That button is
        /// checked and the search stops at the first match. The owning category popup is not
        /// checked here; categoryPopMenu_ToolClick recomputes that state.
        /// </summary>
        private void SelectProject(Project selectingProject)
        {
            PopupMenuTool openProjectMenu = _thisToolbarManager.Tools["Open Project"] as PopupMenuTool;

            if (_lastCheckedCategory != null)
            {
                _lastCheckedCategory.Checked = false;
                _lastCheckedCategory = null;
            }

            if (selectingProject == null)
            {
                foreach (ToolBase menuButton in openProjectMenu.Tools)
                {
                    if (menuButton is PopupMenuTool)
                    {
                        foreach (ToolBase categoryButton in (menuButton as PopupMenuTool).Tools)
                        {
                            (categoryButton as StateButtonTool).ResetChecked();
                        }
                    }
                    else
                    {
                        (menuButton as StateButtonTool).ResetChecked();
                    }
                }
            }
            else
            {
                foreach (ToolBase menuButton in openProjectMenu.Tools)
                {
                    if (menuButton is PopupMenuTool)
                    {
                        foreach (ToolBase categoryButton in (menuButton as PopupMenuTool).Tools)
                        {
                            if (categoryButton.Key == selectingProject.Key)
                            {
                                (categoryButton as StateButtonTool).Checked = true;
                                return;
                            }
                        }
                    }
                    else
                    {
                        if (menuButton.Key == selectingProject.Key)
                        {
                            (menuButton as StateButtonTool).Checked = true;
                            return;
                        }
                    }
                }
            }          
        }

        /// <summary>
        /// Looks up the project by the clicked button's key. It then unchecks the previously
        /// checked category. If the button sits inside a category popup rather than directly in
        /// "Open Project", that popup is checked and remembered. Finally the button is checked and
        /// SelectedProject is updated, which also updates ServiceManager.CurrentProject when the
        /// project changed.
        /// </summary>
        private void projectSelectMenuButton_ToolClick(object sender, ToolClickEventArgs e)
        {
            StateButtonTool projectButton = sender as StateButtonTool;
            Project clickedProject = Service.ServiceManager.ConfigService.GetProjectByKey(projectButton.Key);

            Debug.Assert(clickedProject != null);

            if (_lastCheckedCategory != null)
            {
                _lastCheckedCategory.InitializeChecked(false);
            }

            if ((projectButton.Owner as PopupMenuTool).Key != "Open Project")
            {
                PopupMenuTool parentMenu = projectButton.Owner as PopupMenuTool;
                parentMenu.InitializeChecked(true);
                _lastCheckedCategory = parentMenu;
            }
            else
            {
                _lastCheckedCategory = null;
            }
            projectButton.InitializeChecked(true);
            SelectedProject = clickedProject;

            Service.ServiceManager.CurrentProject = SelectedProject;            
        }

        /// <summary>
        /// Recomputes the checked state of each multi-project category popup from its children;
        /// single-project categories are skipped. Example: a category with projects A and B where B
        /// is checked ends up with its popup checked, and every other popup ends up unchecked.
        /// </summary>
        private void categoryPopMenu_ToolClick(object sender, ToolClickEventArgs e)
        {        
            foreach (ProjectCategory category in Service.ServiceManager.ConfigService.Categories)
            {
                if (category.Projects.Count == 1)
                { continue; }
                
                PopupMenuTool popopMenu = _thisToolbarManager.Tools[category.CategoryKey] as PopupMenuTool;

                bool isOneOfProjectsChecked = false;

                foreach (var childProject in category.Projects)
                {
                    StateButtonTool childProjectButton = _thisToolbarManager.Tools[childProject.Key] as StateButtonTool;
                    if (childProjectButton.Checked)
                    {
                        isOneOfProjectsChecked = true;
                    }
                }
                if (isOneOfProjectsChecked)
                {
                    popopMenu.Checked = true;
                }
                else
                {
                    popopMenu.Checked = false;
                }
            }
        }

        /// <summary>
        /// Maps the clicked tool key to one UIStateChanged request. Keys with no case are only
        /// logged.
        /// </summary>
        private void MenuButtonToolClicked(object sender, ToolClickEventArgs e)
        {
            switch (e.Tool.Key)
            {
                // The placeholder item shows a warning instead. A real port raises a change
                // request only when its extracted number differs from ConfigService.SelectedPort,
                // so re-picking the current port does nothing.
                case "Port Name":
                    string menuItemKey = e.ListToolItem.Key;
                    if (menuItemKey != NO_PROJECT_EXIST_STRING)
                    {
                        int selected = StringConvert.ExtractValidPortNum(menuItemKey);
                        if (selected != Service.ServiceManager.ConfigService.SelectedPort)
                        {
                            UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.SerialPortChangRequest, selected));
                          
                        }
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show(
                            LocalText.GetInstance().GetAppText("MainMenu_MsgInvalidPort"),
                            LocalText.GetInstance().GetAppText("Idiom_SerialPort"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation);
                    }
                    break;

                // A request is raised only when the user confirmed a file. Cancelling raises
                // nothing.
                case "Open Record File":
                    string selectedFilePath = string.Empty;
                    DialogResult result = OpenRecordFileDialog(out selectedFilePath);
                    if (result == DialogResult.OK)
                    {
                        UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ReplayRequesting, selectedFilePath));
                    }
                    break;

                // The item key is the full file name set in UpdateRecentlyUsedListFromArchive,
                // passed on as the replay path.
                case "Recently Used List":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ReplayRequesting, e.ListToolItem.Key));
                    break;
                case "Close":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.CloseApplication));
                    break;
                case "Options":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.OptionShowRequesting));
                    break;
                case "Controller":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RemoteControllerRequesting));
                    break;
                // Both connect buttons share this case. The choice comes from the live
                // communication status: any status other than Disconnected sends a disconnect
                // request.
                case "Connect":
                case "MenuHome_SerialPort_Connect":
                    if (Service.ServiceManager.CommunicationService.Status != CommunicationStatus.Disconnected)
                    {
                        UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.SerialDisconnectRequesting));
                    }
                    else
                    {
                        UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.SerialConnectRequesting));
                    }
                    break;
                // Reads the Tag flag, which changes only through FeedBackRecordStarted and
                // FeedBackRecordStopped. Each click therefore requests the opposite of the last
                // state the owner confirmed.
                case "Start Backup":
                    if (IsButtonRecordOnRecording)
                    {
                        UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RecordStopRequesting));
                    }
                    else
                    {
                        UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RecordStartRequesting));
                    }
                    break;
                case "Open directory":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.BackupDirRequesting));
                    break;
                case "DefaultDisplay":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ResetView));
                    break;
                case "Report Wizard":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ReportWizardRequesting));
                    break;
                case "RawdataViewer":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RawDataViewerOpenRequesting));
                    break;
                case "Tracking Detect":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.TrackingViewerOpenRequesting));
                    break;
                case "Abnormal Data Backup":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.AbnormalDataBackupRequesting));
                    break;
                case "EEPROM Writer":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.EEPROMWriterOpenRequesting));
                    break;
                case "IndoorOptionWriter":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.IndoorOptionWriterOpenRequesting));
                    break;
                case "Refrigerant Detect":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RefrigerantOpenRequesting));
                    break;
                case "Auto Start Up Result":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.AutoStartUpOpenRequesting));
                    break;
                case "DVM S History":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.DVM_S_HistoryRequesting));
                    break;
                case "AboutTalbeNia":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.AboutShowRequesting));
                    break;
                case "Manual":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.HelpOpenRequesting));
                    break;
                case "Range of valid value":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.RangeHelpOpenRequesting));
                    break;
                case "Error code":
                    UIStateChanged(this, new UserInteractionEventArgs(UserInterationState.ErrorCodeRequesting));
                    break;

                // Registered tools without a case, and tools whose handlers are attached
                // elsewhere, end up here and are only logged.
                default:
                    SystemLogger.WriteLine("Not Treating Button click : Key - " + e.Tool.Key);
                    break;
            }
        }

    }
}
