/*
 * Builds the main window's ribbon and docking host and lets panes be docked into it.
 * InitializeComponent registers each tool once with AddTool, giving it a key, a caption and
 * optional enable flags. PlaceTools then puts instances of those keys into the application menu or
 * into a tab group made by AddTab. AddPanel keeps one tabbed fill area in _fillArea and reuses it
 * while it holds panes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinDock;

using TalbeNia.Shared;

namespace TalbeNia.View
{
    /// <summary>
    /// The main window: the ribbon, whose tools RibbonController and TrendController look up by
    /// key, and the dock areas that hold the display frames and the trend panes.
    /// </summary>
    public class MainFrame : Form
    {
        // The int flags in SharedProps.Tag that RibbonController.ToolEnableCondition applies.
        private const int DisableWhenLaunch = 1;
        /// <summary>
        /// These are powers of two, so flags combine with |. For example, NeedsLink |
        /// DisableWhenReplay is 1 | 4 | 8 | 16 = 29.
        /// </summary>
        private const int EnableWhenReplay = 2;
        private const int EnableWhen485Comm = 4;
        private const int DisableWhenCommClosed = 8;
        private const int DisableWhenReplay = 16;
        private const int DisableWhen485Comm = 32;
        /// <summary>
        /// A tool that needs the link: off at launch and after the link closes, on while it is up.
        /// </summary>
        private const int NeedsLink = DisableWhenLaunch | EnableWhen485Comm | DisableWhenCommClosed;

        internal UltraToolbarsManager _uiRibbonManager;
        internal UltraDockManager _ultraDockManager;

        /// <summary>
        /// Raised each time the application menu is about to drop down.
        /// </summary>
        public event EventHandler ApplicationMenuDropping;

        public MainFrame()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The tabbed area that takes the space the docked areas leave.
        /// </summary>
        private DockAreaPane _fillArea;

        /// <summary>
        /// Docks the pane in a new area at the location, inside the areas docked before it. Panes
        /// for DockedFill share one tabbed area.
        /// </summary>
        public void AddPanel(DockableControlPane pane, DockedLocation location)
        {
            // A later DockedFill pane joins _fillArea as a tab. The first fill pane, or one added
            // after the area has emptied, gets a new tabbed area that becomes _fillArea. Any other
            // location always gets an area of its own.
            DockAreaPane area = _fillArea;
            if (location != DockedLocation.DockedFill || area == null || area.Panes.Count == 0)
            {
                area = new DockAreaPane(location);
                if (location == DockedLocation.DockedFill)
                {
                    area.ChildPaneStyle = ChildPaneStyle.TabGroup;
                    _fillArea = area;
                }
                _ultraDockManager.DockAreas.Add(area);
            }
            area.Panes.Add(pane);
        }

        public void RemovePanel(DockableControlPane pane)
        {
            pane.Close();
        }

        private void InitializeComponent()
        {
            LocalText localText = LocalText.GetInstance();

            this._uiRibbonManager = new UltraToolbarsManager();
            this._ultraDockManager = new UltraDockManager();
            this._uiRibbonManager.DockWithinContainer = this;
            this._ultraDockManager.HostControl = this;
            this._uiRibbonManager.BeforeApplicationMenuDropDown += (sender, e) =>
            {
                if (ApplicationMenuDropping != null) ApplicationMenuDropping(this, EventArgs.Empty);
            };
            // Exactly one project stays checked once one is chosen.
            this._uiRibbonManager.OptionSets.Add("Projects", false);

            // Application menu
            AddTool(new PopupMenuTool("Open Project"), "Open Project", DisableWhen485Comm | DisableWhenReplay);
            AddTool(new ButtonTool("Open Record File"), "Open Record File", DisableWhen485Comm);
            AddTool(new ListTool("Recently Used List"), "Recently Used List", DisableWhen485Comm);
            AddTool(new ButtonTool("Connect"), localText.GetAppText("Idiom_Connect"), DisableWhenReplay);
            AddTool(new ButtonTool("Options"), "Options", 0);
            AddTool(new ButtonTool("Close"), "Close", 0);
            PlaceTools(this._uiRibbonManager.Ribbon.ApplicationMenu.ToolAreaLeft.Tools,
                "Open Project", "Open Record File", "Recently Used List", "Connect", "Options", "Close");

            // Home
            AddTool(new ButtonTool("MenuHome_SerialPort_Connect"), localText.GetAppText("Idiom_Connect"), DisableWhenReplay)
                .SharedProps.AppearancesLarge.Appearance.Image = Properties.Resources.Connect_Serial;
            AddTool(new PopupMenuTool("Select Port"), localText.GetAppText("Idiom_SerialPort"), DisableWhen485Comm | DisableWhenReplay);
            AddTool(new ListTool("Port Name"), "Port Name", 0);
            ((PopupMenuTool)this._uiRibbonManager.Tools["Select Port"]).Tools.AddTool("Port Name");
            AddTool(new ButtonTool("Start Backup"), localText.GetAppText("MenuBackup_Network_Start"), NeedsLink | DisableWhenReplay)
                .SharedProps.AppearancesLarge.Appearance.Image = Properties.Resources.Play_Backup;
            AddTool(new ButtonTool("Open directory"), "Open Directory", 0);
            AddTool(new ButtonTool("DefaultDisplay"), "Default Display", 0);
            AddTool(new ButtonTool("RawdataViewer"), "Raw Data Viewer", NeedsLink | EnableWhenReplay);
            AddTool(new ButtonTool("Tracking Detect"), "Tracking Detect", NeedsLink | EnableWhenReplay);
            RibbonTab home = AddTab("Home", "Home");
            PlaceTools(home.Groups.Add("Serial Port").Tools, "MenuHome_SerialPort_Connect", "Select Port");
            PlaceTools(home.Groups.Add("Backup").Tools, "Start Backup", "Open directory");
            PlaceTools(home.Groups.Add("View").Tools, "DefaultDisplay", "RawdataViewer", "Tracking Detect");

            // Service
            AddTool(new ButtonTool("Controller"), "Controller", NeedsLink | DisableWhenReplay);
            AddTool(new ButtonTool("Report Wizard"), "Report Wizard", NeedsLink | EnableWhenReplay);
            AddTool(new ButtonTool("Abnormal Data Backup"), "Abnormal Data Backup", NeedsLink | DisableWhenReplay);
            AddTool(new ButtonTool("EEPROM Writer"), "EEPROM Writer", NeedsLink | DisableWhenReplay);
            AddTool(new ButtonTool("IndoorOptionWriter"), "Indoor Option Writer", NeedsLink | DisableWhenReplay);
            // Switched on by FeedBackRefrigentDetectReady, not by the link coming up.
            AddTool(new ButtonTool("Refrigerant Detect"), "Refrigerant Detect", DisableWhenLaunch | DisableWhenCommClosed | DisableWhenReplay);
            AddTool(new ButtonTool("Auto Start Up Result"), "Auto Start Up Result", NeedsLink | EnableWhenReplay);
            AddTool(new ButtonTool("DVM S History"), "DVM S History", NeedsLink | DisableWhenReplay);
            RibbonTab service = AddTab("Service", "Service");
            PlaceTools(service.Groups.Add("Control").Tools, "Controller", "EEPROM Writer", "IndoorOptionWriter");
            PlaceTools(service.Groups.Add("Report").Tools, "Report Wizard", "Auto Start Up Result", "Refrigerant Detect");
            PlaceTools(service.Groups.Add("History").Tools, "Abnormal Data Backup", "DVM S History");

            // Trend
            AddTool(new StateButtonTool("New Trend"), "New Trend", 0);
            AddTool(new ButtonTool("Add Value"), localText.GetAppText("MenuGraph_Graph_Add"), 0)
                .SharedProps.AppearancesLarge.Appearance.Image = Properties.Resources.AddItem_Trend;
            AddTool(new ButtonTool("TrendDeleteItem"), "Delete Item", 0);
            AddTool(new PopupGalleryTool("TrendSelectedItems"), "Selected Items", 0);
            AddTool(new StateButtonTool("AutoZoom"), "Auto Zoom", 0);
            AddTool(new TextBoxTool("ZoomTop"), "Top", 0);
            AddTool(new TextBoxTool("ZoomBottom"), "Bottom", 0);
            AddTool(new ButtonTool("ApplyBoundary"), "Apply", 0);
            AddTool(new ButtonTool("AccumulateTime"), "Accumulate", 0);
            ComboBoxTool period = (ComboBoxTool)AddTool(new ComboBoxTool("Period"), "Period", 0);
            // DataValue is the time length in seconds.
            period.ValueList.ValueListItems.Add(60, "1 min");
            period.ValueList.ValueListItems.Add(300, "5 min");
            period.ValueList.ValueListItems.Add(600, "10 min");
            period.ValueList.ValueListItems.Add(1800, "30 min");
            period.ValueList.ValueListItems.Add(3600, "1 hour");
            RibbonTab trend = AddTab("Trend", "Trend");
            PlaceTools(trend.Groups.Add("Trend").Tools, "New Trend", "Add Value", "TrendDeleteItem", "TrendSelectedItems");
            PlaceTools(trend.Groups.Add("Zoom").Tools, "AutoZoom", "ZoomTop", "ZoomBottom", "ApplyBoundary");
            PlaceTools(trend.Groups.Add("Time").Tools, "AccumulateTime", "Period");

            // Replay: shown while a recording plays. Each tool's Tag is the action it asks for.
            AddTool(new ButtonTool("ReplayPlay"), "Play", 0).Tag = ReplayActionType.PlayButtonClick;
            AddTool(new ButtonTool("ReplayPause"), "Pause", 0).Tag = ReplayActionType.PauseButtonClick;
            AddTool(new ButtonTool("ReplayStop"), "Stop", 0).Tag = ReplayActionType.StopButtonClick;
            PlaceTools(AddTab("Replay", "Replay").Groups.Add("Replay").Tools, "ReplayPlay", "ReplayPause", "ReplayStop");

            // Help
            AddTool(new ButtonTool("Manual"), "Manual", 0);
            AddTool(new ButtonTool("Range of valid value"), "Range of Valid Value", 0);
            AddTool(new ButtonTool("Error code"), "Error Code", 0);
            AddTool(new ButtonTool("AboutTalbeNia"), "About", 0);
            PlaceTools(AddTab("Help", "Help").Groups.Add("Help").Tools, "Manual", "Range of valid value", "Error code", "AboutTalbeNia");

            this.Text = localText.GetAppText("Idiom_ProgramName");
            this.Size = new Size(1024, 768);
            this.StartPosition = FormStartPosition.CenterScreen;
            // The ribbon tabs are wider than this size; opened full screen, every tool shows.
            this.WindowState = FormWindowState.Maximized;
        }

        /// <summary>
        /// Adds the tool to the ribbon's tools. Enable flags of 0 leave SharedProps.Tag empty, so
        /// RibbonController never switches the tool.
        /// </summary>
        private ToolBase AddTool(ToolBase tool, string caption, int enableFlags)
        {
            tool.SharedProps.Caption = caption;
            if (enableFlags != 0) tool.SharedProps.Tag = enableFlags;
            // The tool must be registered here before PlaceTools can place it by key.
            this._uiRibbonManager.Tools.Add(tool);
            return tool;
        }

        private RibbonTab AddTab(string key, string caption)
        {
            // The key names the tab in the Tabs collection, and the caption is the text shown on
            // it.
            RibbonTab tab = this._uiRibbonManager.Ribbon.Tabs.Add(key);
            tab.Caption = caption;
            return tab;
        }

        private static void PlaceTools(ToolsCollection tools, params string[] keys)
        {
            foreach (string key in keys)
            {
                // Adds an instance of the registered tool with this key to the given collection.
                tools.AddTool(key);
            }
        }
    }
}
