/*
 * Runs a three-stage wizard dialog for entering a site installation report. The stages are site
 * information, then indoor and outdoor unit lists, then the auto check test-run results when that
 * is supported. The constructor builds the controls, binds the grids to the tables of the given
 * ReportDataSet and to service-owned tables, shows the first stage, and subscribes to table and
 * service events. Edits to the SiteInfoTable Value column are checked through ColumnChanging and
 * RowChanging and stored as DataRow column errors. The grid paints these errors in red, and the
 * Next button reads them by comparing message text before it leaves the first stage. The
 * _displayStage field is the shared state: Next and Prev step it, and DisplayStageUI hides every
 * control and then shows the set for the current value.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Text.RegularExpressions;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinStatusBar;

using TalbeNia.Shared;
using TalbeNia.Service;



namespace TalbeNia.View
{
	//현장 시공 완료 보고서 Dialog (양식 입력, 자동시운전)
	public class ReportWizardDialog : Form
	{
		/// <summary>
		/// Assigned by Initialize. DisplayStageUI reads it to choose between Next and Create Report
		/// on the device stage, and SetInitOutdoorInfoGrid reads it to decide whether to shade four
		/// outdoor columns.
		/// </summary>
		private bool _isAutoCheckSupport;
		/// <summary>
		/// Holds the report tables. SiteInfoTable, IndoorInfoTable and OutdoorInfoTable are bound
		/// to the three data-entry grids, and the constructor subscribes to events on two of them.
		/// </summary>
		public ReportDataSet DataSource;
		/// <summary>
		/// Holds the current wizard page. Next increments it, Prev decrements it, Initialize resets
		/// it to InstallationDisplay, and DisplayStageUI reads it to pick which controls are
		/// visible.
		/// </summary>
		public ReportWizardDisplayStage _displayStage;
		/// <summary>
		/// One grid per error-history table, created by SetInitEepromGrid and placed in the install
		/// info panel. HideAllUIElement hides them, and none of the three stages in DisplayStageUI
		/// shows them again.
		/// </summary>
		public UltraGrid[] _eepromGridArray;

		/// <summary>
		/// Bound to DataSource.SiteInfoTable. It is the only grid visible on the
		/// InstallationDisplay stage.
		/// </summary>
		public UltraGrid _uiInstallationGrid;
		/// <summary>
		/// Every data grid ends up in this panel's ClientArea. Its size at setup time fixes the
		/// sizes given to those grids.
		/// </summary>
		public UltraPanel _uiInstallInfoPanel;
		/// <summary>
		/// Shown on the InstallationDisplay stage, and on the DeviceDisplay stage only when auto
		/// check is supported.
		/// </summary>
		private Button _uiNextButton;
		/// <summary>
		/// Shown on every stage except the first, which is why _uiPrevButton_Click does not check a
		/// lower bound.
		/// </summary>
		private Button _uiPrevButton;
		/// <summary>
		/// Receives the localized stage title wrapped in "[  " and "  ]" each time DisplayStageUI
		/// runs.
		/// </summary>
		private UltraLabel _uiInstallationLabel;
		/// <summary>
		/// Only hidden by HideAllUIElement. No stage in this class shows it.
		/// </summary>
		private UltraTextEditor _uiInstallationTextEditor;
		/// <summary>
		/// Has no Click handler in InitializeComponent and is never shown by DisplayStageUI.
		/// </summary>
		private Button _uiOpenButton;
		/// <summary>
		/// Like the Open button, it has no Click handler here and stays hidden after the first
		/// DisplayStageUI call.
		/// </summary>
		private Button _uiSaveButton;
		/// <summary>
		/// Bound to IndoorInfoTable. It is placed below the outdoor grid, and both are shown
		/// together on the DeviceDisplay stage.
		/// </summary>
		public UltraGrid _uiIndoorInfoGrid;
		/// <summary>
		/// Bound to OutdoorInfoTable. It sits at the top of the panel with a fixed height of 120
		/// px.
		/// </summary>
		public UltraGrid _uiOutdoorInfoGrid;
		/// <summary>
		/// Outer panel that holds the buttons, label, status bar and the install info panel.
		/// </summary>
		private UltraPanel ReportWizardDialog_Fill_Panel;
		/// <summary>
		/// Has two panels keyed "status" and "description". SetStatusBarText and
		/// ReportDataService_AllReportDataReceived look these keys up by name.
		/// </summary>
		private UltraStatusBar _ultraStatusBar;
		/// <summary>
		/// Its click calls Close. The FormClosing handler turns that into a hide.
		/// </summary>
		private Button _uiCancelButton;
		/// <summary>
		/// Shown on the last stage the wizard reaches. Its click only raises ReportButtonPressed.
		/// </summary>
		public Button _uiCreateReportButton;
		/// <summary>
		/// A wrapper whose inner _ultraGrid is the control actually bound, sized, moved into the
		/// panel, and shown or hidden.
		/// </summary>
		public TestRunResultGrid _uiTestRunResultGrid;

		/// <summary>
		/// Raised with this dialog as sender and empty EventArgs. This dialog does not build the
		/// report itself, so building the report is left to whoever subscribes.
		/// </summary>
		public event EventHandler ReportButtonPressed;

		/// <summary>
		/// The InitializeComponent shown here never assigns this field. The null check in Dispose
		/// therefore skips it.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		// Constructor
		public ReportWizardDialog(ReportDataSet dataSource, bool isAutoCheckSupport)
		{
            // This must be the first step, because every line after it uses controls that
            // InitializeComponent creates.
            InitializeComponent();

			// 각 버튼 LocalText Setting
            _uiCancelButton.Text = LocalText.GetInstance().GetAppText("Idiom_Cancel");
            // Button captions are looked up in LocalText by key when the dialog is constructed.
            // Changing the language later does not update them.
            _uiCreateReportButton.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_CreateReport");
            _uiNextButton.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_NextButton");
            _uiPrevButton.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_PrevButton");

            // Fixed at four slots. SetInitEepromGrid fills one slot per ErrorDataTable entry, and
            // the loops below walk all four.
            _eepromGridArray = new UltraGrid[4];

			// Assigned before InitSetUIComponent because that method binds the grids to
			// DataSource's tables and would otherwise read null.
			DataSource = dataSource;	// Report를 위한 Table

			// InitSetUIComponent must run before Initialize: DisplayStageUI calls
			// HideAllUIElement, which hides every entry of _eepromGridArray, and SetInitEepromGrid
			// is what fills those entries.
			InitSetUIComponent();	// 그리드 설정
			// Puts the wizard on the first stage and stores the auto check flag that later stage
			// changes read.
			Initialize(isAutoCheckSupport);

			// The grid's data error display depends on these handlers, because SetColumnError is
			// only set here and in MarkRequiredField.
			DataSource.SiteInfoTable.ColumnChanging += new DataColumnChangeEventHandler(SiteInfoTable_ColumnChanging);
			DataSource.SiteInfoTable.ColumnChanging += new DataColumnChangeEventHandler(SiteInfoTable_ColumnChanging);			
			
			//입력이 추가된 다음에 이벤트 처리 하는 함수.
			DataSource.SiteInfoTable.RowChanging += new DataRowChangeEventHandler(SiteInfoTable_RowChanging);
            // ColumnChanging fires only when a value is edited, so required rows that start out
            // empty are flagged here. Without this, the Next button would let them through.
            MarkRequiredField(DataSource.SiteInfoTable);

			//실외기,실내기 정보 추가/변경 될 때의 처리.
            DataSource.OutdoorInfoTable.OutdoorInfoTableRowChanged += new ReportDataSet.OutdoorInfoTableRowChangeEventHandler(OutdoorInfoTable_OutdoorInfoTableRowChanged);
            // This subscribes to a service event, so the service holds a reference to this dialog.
            // Because user closes only hide the form, the same instance keeps receiving the event.
            ServiceManager.ReportDataService.AllReportDataReceived += new System.EventHandler<BoolEventArgs>(ReportDataService_AllReportDataReceived);
		}

        /// <summary>
        /// New outdoor rows get the project's RegionalName as their Model. Rows that change later
        /// keep whatever Model they hold.
        /// </summary>
        private void OutdoorInfoTable_OutdoorInfoTableRowChanged(object sender, ReportDataSet.OutdoorInfoTableRowChangeEvent e)
        {
            // Only newly added rows are touched. Changed, deleted or committed rows keep their
            // Model.
            if (e.Action == DataRowAction.Add)
            {
                // Every new outdoor row gets the same project-wide value, whatever the row's
                // address or other cells hold.
                e.Row["Model"] = ServiceManager.CurrentProject.RegionalName;
            }
        }

		/// <summary>
		/// Only sets errors and never clears them. A required row that already holds text is left
		/// with whatever error state it had.
		/// </summary>
		void MarkRequiredField(ReportDataSet.SiteInfoTableDataTable siteInfoTableDataTable)
		{
            // Walks every row, including those with Required false. The Required check below skips
            // those rows.
            foreach (ReportDataSet.SiteInfoTableRow row in siteInfoTableDataTable.Rows)
            {
                // A row counts as missing when Value is DBNull or an empty string. The error text
                // must match the "TestRun_Required" text exactly, because _uiNextButton_Click
                // finds blocking errors by comparing strings.
                if (row.Required && (row.IsValueNull() || row.Value.Length == 0))
                {
                    // The error is attached to the Value column, which is the column
                    // _uiNextButton_Click scans through GetErrors and GetColumnError.
                    row.SetColumnError(siteInfoTableDataTable.ValueColumn, LocalText.GetInstance().GetAppText("TestRun_Required"));
                }
            }
		}
        

		/// <summary>
		/// Re-runs the Value check when a whole row is about to change, using the row's current
		/// Value rather than a single proposed cell value.
		/// </summary>
		void SiteInfoTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{
            // Value is the only column ValidateDataRowCell checks, so it is the one passed.
            ValidateDataRowCell(e.Row, e.Row.Table.Columns["Value"], e.Row["Value"]);
		}

		/// <summary>
		/// Checks the proposed value before it is stored, so the error matches what the user just
		/// typed. Any column can arrive here, but ValidateDataRowCell ignores every column except
		/// Value.
		/// </summary>
		void SiteInfoTable_ColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
			ValidateDataRowCell(e.Row, e.Column, e.ProposedValue);
		}
        
		/// <summary>
		/// Public, so calling it again returns the wizard to the first stage and can change the
		/// auto check flag.
		/// </summary>
		public void Initialize(bool isAutoCheckSupport)
		{
			// Starts at the first stage, the one whose Next press runs the required-field and date
			// checks.
			_displayStage = ReportWizardDisplayStage.InstallationDisplay;
			_isAutoCheckSupport = isAutoCheckSupport;
			// The flag is stored first so the stages that DisplayStageUI shows later read the new
			// value.
			DisplayStageUI();

			// Sets the Address sort indicator on the indoor and outdoor grids.
			SortGrid();
		}

		/// <summary>
		/// Only a true result updates the bar. False leaves the current text as it is. These
		/// strings are fixed English and are not taken from LocalText.
		/// </summary>
		void ReportDataService_AllReportDataReceived(object sender, BoolEventArgs e)
		{
            // Reacts only to true. A false result leaves the status bar showing whatever it showed
            // before.
            if (e.Boolean)
            {
                string statusString = "Status: ";
                string descriptionString = "Description: ";

                // Produces "Status: Completed". The key "status" must match the panel key set in
                // InitializeComponent.
                _ultraStatusBar.Panels["status"].Text = statusString + "Completed";
                _ultraStatusBar.Panels["description"].Text = descriptionString + "Auto Check Operation has completed.";
            }
		}

        /// <summary>
        /// Wired to the Create Report button in InitializeComponent.
        /// </summary>
        private void _uiCreateReport_Click(object sender, EventArgs e)
        {
            // The null check covers the case with no subscribers, where raising the event would
            // throw.
            if (ReportButtonPressed != null)
                ReportButtonPressed(this, new EventArgs());
        }

		//-------------------------------------
		//
		// UI Setting functions
		// UI Setting Starts.
		//
		//-------------------------------------
		// Initialize UI Setting
		public void InitSetUIComponent()
		{
			// The EEPROM grids are created and added to the panel first, so the grids added after
			// them sit above them in z-order.
			SetInitEepromGrid();
			// The designer band already defines this grid's columns, and the binding fills rows
			// into that layout.
			_uiInstallationGrid.DataSource = DataSource.SiteInfoTable;
			// Bound to the indoor table, whose Address, Model and SerialNumber columns are
			// captioned in SetInitIndoorInfoGrid.
			_uiIndoorInfoGrid.DataSource = DataSource.IndoorInfoTable;
            // Bound to the outdoor table. Its Model column receives RegionalName for each new row
            // through the RowChanged handler.
            _uiOutdoorInfoGrid.DataSource = DataSource.OutdoorInfoTable;
			// This grid is bound to the shared TestRunResultTable of ReportDataService, not to
			// DataSource.
			_uiTestRunResultGrid._ultraGrid.DataSource = ServiceManager.ReportDataService.TestRunResultDataSet.TestRunResultTable;

			//	Panel에 Grid 추가	
			_uiInstallInfoPanel.ClientArea.Controls.Add(_uiInstallationGrid);
			// InitializeComponent placed the indoor grid in the fill panel. A control has only one
			// parent, so adding it here moves it into the install info panel.
			_uiInstallInfoPanel.ClientArea.Controls.Add(_uiIndoorInfoGrid);
			_uiInstallInfoPanel.ClientArea.Controls.Add(_uiOutdoorInfoGrid);
			// Moves the inner grid out of its TestRunResultGrid wrapper into the panel. From here
			// on, the wrapper's own area no longer holds it.
			_uiInstallInfoPanel.ClientArea.Controls.Add(_uiTestRunResultGrid._ultraGrid);
            

			// Sizes are read from the panel here, so each grid keeps these sizes unless code
			// elsewhere resizes them.
			SetInitSiteInfoGrid();	// Report for Install 내용 Grid 설정
			// Must follow the outdoor setup only in layout terms: the Y = 130 offset assumes the
			// outdoor grid's 120 px height.
			SetInitIndoorInfoGrid();	// Report for Indoor Grid 설정
			SetInitOutdoorInfoGrid();	// Report for Outdoor Grid 설정
			// Also sorts and adjusts row display in the result grid through TestRunResultGrid's
			// own methods.
			SetInitTestRunGrid();	// Report for Result Grid 설정
			// Column 0 of the indoor and outdoor grids is marked ascending here. Initialize marks
			// it again.
			SortGrid(); // 한번더 Grid 정렬
		}


        // User 명령에 의해 전개되는 Grid 정보화 함수
		private void SetInitEepromGrid()
		{
			// One grid is made per error table, stored at the same index. More than four tables
			// would overrun _eepromGridArray.
			for( int i = 0 ; i < ServiceManager.DeviceErrorHistoryService.ErrorDataTable.Length ; i++ )
			{
				// A new grid per table. None of them gets a location, so each keeps its default
				// position at the panel's top-left corner.
				UltraGrid tempGrid = new UltraGrid();
                // Binds directly to the service's table, so rows added to that table later show up
                // in the grid.
                tempGrid.DataSource = ServiceManager.DeviceErrorHistoryService.ErrorDataTable[i];
				_eepromGridArray[i] = tempGrid;
				// Added to the same panel as the other grids, where they overlap. Only the
				// visibility that DisplayStageUI sets decides what is seen.
				_uiInstallInfoPanel.ClientArea.Controls.Add(_eepromGridArray[i]);
			}
			// Uses the column keys of this layout. SetEepromGridColumnName expects a different key
			// set and is not called here.
			SetEepromGridColumnName_DVMS();
		}

		/// <summary>
		/// Eeprom 그리드 AutoResize
		/// </summary>
		public void AutoResizeEepromGrid()
		{
			// Every slot is touched, so all four must already hold a grid.
			foreach (UltraGrid eepromGrid in _eepromGridArray)
			{
				// Only band 0 is resized, which holds as long as the bound tables have no child
				// relations.
				foreach (UltraGridColumn column in eepromGrid.DisplayLayout.Bands[0].Columns)
				{
					// VisibleRows sizes each column to the header and the rows currently on
					// screen, so rows that arrive later can be wider than the column.
					column.PerformAutoResize(PerformAutoSizeType.VisibleRows);
				}
			}
		}

        /// <summary>
        /// Captions and narrows the columns of each error grid. Each bound table must have a band 0
        /// column for every key used here: the shared unprefixed keys, plus the keys prefixed with
        /// that grid's own UnitN- number.
        /// </summary>
        private void SetEepromGridColumnName_DVMS()
        {
            // The size is read once from the panel, so these grids do not follow later panel
            // resizes.
            Size size = new Size();
            // The panel's size at the moment this runs becomes the size of every error grid.
            size.Width = _uiInstallInfoPanel.Size.Width;
            size.Height = _uiInstallInfoPanel.Size.Height;

            // Runs over all four slots, so every slot must already hold a grid or the first member
            // access fails.
            for (int i = 0; i < _eepromGridArray.Length; i++)
            {
                // The format string has no placeholders, so the result is just the prefix. For
                // example, i = 0 gives "Unit1-" and the key "Unit1-운전모드".
                string unitNaming = String.Format("Unit" + (i + 1).ToString() + "-", string.Empty);


                //EEPROM 정보
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["시간"].Header.Caption = "Time(Sec)";
                // Widths are fixed pixel values between 25 and 35. The rotated headers are what
                // let such narrow columns hold long captions.
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["시간"].Width = 35;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["실내기 용량합"].Header.Caption = "Sum of Indoor Capa(KW)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["실내기 용량합"].Width = 35;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Code"].Header.Caption = "Error Code";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Code"].Width = 35;
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Unit"].Header.Caption = "Error Unit";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Unit"].Width = 35;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns["냉난방"].Header.Caption = "Cool/Heat";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["냉난방"].Width = 35;


			    // Only the caption is set for this column, so it keeps the width it had from
			    // binding.
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전모드"].Header.Caption = "Outdoor Operating Mode";
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전용량"].Header.Caption = "Outdoor Operate Capa";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전용량"].Width = 35;

			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "마력"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_HP");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "마력"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp수"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_CompNo");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp수"].Width = 30;

			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "실외팬"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Fan");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "실외팬"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "목표주파수1"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_TargetFrequency1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "목표주파수1"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "지시주파수1"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_OrderFrequency1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "지시주파수1"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "현재주파수1"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_CurrentFrequency1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "현재주파수1"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "목표주파수2"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_TargetFrequency2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "목표주파수2"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "지시주파수2"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_OrderFrequency2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "지시주파수2"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "현재주파수2"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_CurrentFrequency2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "현재주파수2"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "고압"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_HighPressure");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "고압"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "저압"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_LowPressure");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "저압"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "토출1 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Discharge1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "토출1 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "토출2 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Discharge2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "토출2 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Top1 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Top1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Top1 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Top2 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Top2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Top2 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "압축기1 전류"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Compressor1");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "압축기1 전류"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "압축기2 전류"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_Compressor2");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "압축기2 전류"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "IPM1 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_IPM1Temp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "IPM1 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "IPM2 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_IPM2Temp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "IPM2 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "실외 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_OutdoorTemp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "실외 온도"].Width = 30;

			    // This caption is a literal English string with its unit, not a LocalText lookup
			    // like its neighbours.
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CondOut"].Header.Caption = "CondOut(℃)";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CondOut"].Width = 30;
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "액관온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_LiquidTubeTemp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "액관온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Suction 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_SuctionTemp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Suction 온도"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI 입구 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_EVIEEVTemp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI 입구 온도"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI 출구 온도"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_EVITemp");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI 출구 온도"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Main EEV"].Header.Caption = "Main EEV";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Main EEV"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI EEV"].Header.Caption = "EVI EEV";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI EEV"].Width = 30;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "냉매량"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_refrigerant");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "냉매량"].Width = 35;


			    //Device 정보 
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1"].Header.Caption = "Comp1";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1"].Width = 35;
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2"].Header.Caption = "Comp2";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2"].Width = 35;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1 CCH"].Header.Caption = "Comp1 CCH";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1 CCH"].Width = 35;
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2 CCH"].Header.Caption = "Comp2 CCH";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2 CCH"].Width = 35;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HotGas Valve"].Header.Caption = "Hotgas Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HotGas Valve"].Width = 35;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "4Way Valve"].Header.Caption = "4Way Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "4Way Valve"].Width = 30;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Valve"].Header.Caption = "EVI Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Valve"].Width = 25;
			
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "ARV Valve"].Header.Caption = "ARV Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "ARV Valve"].Width = 25;


			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Sol1 Valve"].Header.Caption = "EVI Sol1 Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Sol1 Valve"].Width = 25;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Sol2 Valve"].Header.Caption = "EVI Sol2 Valve";
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Sol2 Valve"].Width = 25;

			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "시운전 완료"].Header.Caption =
			    LocalText.GetInstance().GetDomainText("Report_TestRunComplete");
			    _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "시운전 완료"].Width = 25;


			    // Gives the grid the full panel size at the default position, so it covers the
			    // same area as the installation and result grids.
			    _eepromGridArray[i].Size = size;
			    // Headers are rotated 90° so the narrow widths of 25–35 set above can still hold
			    // long captions.
			    _eepromGridArray[i].DisplayLayout.Override.ColumnHeaderTextOrientation = TextOrientationInfo.HorizontalNegative90Degrees;

			    // Sets center alignment on every band 0 column, including any that were not
			    // captioned above.
			    foreach(UltraGridColumn column in _eepromGridArray[i].DisplayLayout.Bands[0].Columns)
			    {
				    // Applies to the cell text only. Header text stays in the rotated orientation
				    // set above.
				    column.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center;
			    }

			    // Hiding row selectors gives back the horizontal space that the narrow columns
			    // need.
			    _eepromGridArray[i].DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }
        }

        /// <summary>
        /// This is an alternative EEPROM layout with its own column keys (CT, Sump, Balance valves
        /// and others). The bound tables must contain exactly these keys.
        /// </summary>
        private void SetEepromGridColumnName()
        {
            // Like the DVMS layout, it takes the panel size once, and the loop needs all four
            // array slots to be filled.
            Size size = new Size();
            size.Width = _uiInstallInfoPanel.Size.Width;
            size.Height = _uiInstallInfoPanel.Size.Height;

            // Each index gets its own prefix, so grid i must be bound to a table whose prefixed
            // columns use the number i + 1.
            for (int i = 0; i < _eepromGridArray.Length; i++)
            {
                // Builds the same "UnitN-" prefix as in SetEepromGridColumnName_DVMS. For example,
                // i = 1 gives "Unit2-".
                string unitNaming = String.Format("Unit" + (i + 1).ToString() + "-", string.Empty);


                //EEPROM 정보
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["시간"].Header.Caption = "Time(Sec)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["시간"].Width = 35;
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["실내기 용량합"].Header.Caption = "Sum of Indoor Capa(KW)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["실내기 용량합"].Width = 35;
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Code"].Header.Caption = "Error Code";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Code"].Width = 35;
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Unit"].Header.Caption = "Error Unit";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["Error Unit"].Width = 35;
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["냉난방"].Header.Caption = "Cool/Heat";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns["냉난방"].Width = 35;


                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전모드"].Header.Caption = "Outdoor Operating Mode";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전용량"].Header.Caption = "Outdoor Operate Capa";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "운전용량"].Width = 35;
                // Columns in this layout carry unit suffixes in their captions, such as (℃), (A)
                // and (kgf/cm²), as plain literals rather than LocalText lookups.
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "LoadingTime"].Header.Caption = "Loading Time(Step)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "LoadingTime"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge1"].Header.Caption = "Discharge1(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge1"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge2"].Header.Caption = "Discharge2(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge2"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge3"].Header.Caption = "Discharge3(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Discharge3"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT1"].Header.Caption = "CT1(A)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT1"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT2"].Header.Caption = "CT2(A)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT2"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT3"].Header.Caption = "CT3(A)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CT3"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump1"].Header.Caption = "Sump1(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump1"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump2"].Header.Caption = "Sump2(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump2"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump3"].Header.Caption = "Sump3(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Sump3"].Width = 30;

                // Only the caption is set here, so this column keeps its default width.
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Outdoor"].Header.Caption = "Outdoor Temp.(℃)";

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CondOut"].Header.Caption = "CondOut(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "CondOut"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HighPressure"].Header.Caption = "High Pressure(kgf/cm²)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HighPressure"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "LowPressure"].Header.Caption = "Low Pressure(kgf/cm²)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "LowPressure"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Suction"].Header.Caption = "Suction(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Suction"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "DoubleTube"].Header.Caption = "DoubleTube(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "DoubleTube"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "OilBalance"].Header.Caption = "Oil Balance(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "OilBalance"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EviIn"].Header.Caption = "Evi In(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EviIn"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EviOut"].Header.Caption = "Evi Out(℃)";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EviOut"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HR EEV"].Header.Caption = "HR EEV";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HR EEV"].Width = 35;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI EEV"].Header.Caption = "EVI EEV";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI EEV"].Width = 35;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EEV Step"].Header.Caption = "EEV Step";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EEV Step"].Width = 35;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Fan Step"].Header.Caption = "Fan Step";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Fan Step"].Width = 30;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "PWM Valve"].Header.Caption = "PWM Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "PWM Valve"].Width = 25;

                //Device 정보 
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1"].Header.Caption = "Comp1";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2"].Header.Caption = "Comp2";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp3"].Header.Caption = "Comp3";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp3"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Accumulator CCH"].Header.Caption = "Accumulator CCH";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Accumulator CCH"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1 CCH"].Header.Caption = "Comp1 CCH";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp1 CCH"].Width = 25;
                
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2 CCH"].Header.Caption = "Comp2 CCH";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp2 CCH"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp3 CCH"].Header.Caption = "Comp3 CCH";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Comp3 CCH"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HotGas Valve"].Header.Caption = "HotGas Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "HotGas Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Liquid1 Valve"].Header.Caption = "Liquid1 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Liquid1 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "OutEEV Valve"].Header.Caption = "OutEEV Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "OutEEV Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "MainCool Valve"].Header.Caption = "MainCool Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "MainCool Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "4Way Valve"].Header.Caption = "4Way Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "4Way Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance1 Valve"].Header.Caption = "Balance1 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance1 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance2 Valve"].Header.Caption = "Balance2 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance2 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance3 Valve"].Header.Caption = "Balance3 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Balance3 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Valve"].Header.Caption = "EVI Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVI Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol1 Valve"].Header.Caption = "EVISol1 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol1 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol2 Valve"].Header.Caption = "EVISol2 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol2 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol3 Valve"].Header.Caption = "EVISol3 Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "EVISol3 Valve"].Width = 25;

                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Oil Gas Valve"].Header.Caption = "Oil Gas Valve";
                _eepromGridArray[i].DisplayLayout.Bands[0].Columns[unitNaming + "Oil Gas Valve"].Width = 25;



                // Overlaps the other grids in the panel in the same way as in the DVMS layout.
                _eepromGridArray[i].Size = size;
                // With the rotated headers, the 25–35 px widths above can still hold long
                // captions.
                _eepromGridArray[i].DisplayLayout.Override.ColumnHeaderTextOrientation = TextOrientationInfo.HorizontalNegative90Degrees;

                foreach (UltraGridColumn column in _eepromGridArray[i].DisplayLayout.Bands[0].Columns)
                {
                    column.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center;
                }

                _eepromGridArray[i].DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            }
        }

		/// <summary>
		/// Places the outdoor grid at the panel's top-left corner, full panel width and 120 px
		/// high.
		/// </summary>
		private void SetInitOutdoorInfoGrid() 
		{
			//variable init
			Point loc = new Point();
			// Origin of the panel's client area. The indoor grid starts 130 px lower.
			loc.X = 0;
			loc.Y = 0;

			Size size = new Size();
			size.Width = _uiInstallInfoPanel.Size.Width;
			// Fixed at 120 px. SetInitIndoorInfoGrid places the indoor grid at Y = 130 so that a
			// 10 px gap separates the two grids.
			size.Height = 120;

			//그리드 특성
			_uiOutdoorInfoGrid.Location = loc;
			// Height stays 120 px whatever the panel height is, so rows beyond that height need
			// the grid's own scrolling.
			_uiOutdoorInfoGrid.Size = size;

			//컬럼 그리드 사이즈
			foreach (UltraGridColumn column in _uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns)
			{
				// Sized to the visible rows at setup time. With an empty table this fits only the
				// headers.
				column.PerformAutoResize(PerformAutoSizeType.VisibleRows);
			}

			// With auto check, these four columns are shaded like read-only fields, because their
			// values come from the device.
			if (_isAutoCheckSupport)
			{
				// WhiteSmoke only shades these cells. Their editability is not changed here.
				_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["SerialNumber"].CellAppearance.BackColor = System.Drawing.Color.WhiteSmoke;
				_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["Switch"].CellAppearance.BackColor = System.Drawing.Color.WhiteSmoke;
				_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["MainMicomVersion"].CellAppearance.BackColor = System.Drawing.Color.WhiteSmoke;
				_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["SubMicomVersion"].CellAppearance.BackColor = System.Drawing.Color.WhiteSmoke;
			}

			//그리드 캡션 이름 설정
			_uiOutdoorInfoGrid.Text = LocalText.GetInstance().GetDomainText("Idiom_OutdoorUnit")
				+ " "
				+ LocalText.GetInstance().GetAppText("Idiom_Information");

			// Address is always shaded, whether auto check is on or not.
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["Address"].CellAppearance.BackColor = System.Drawing.Color.WhiteSmoke;
			// 컬럼 헤드 이름 설정
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["Address"].Header.Caption = LocalText.GetInstance().GetDomainText("Idiom_Address");
			// Model is captioned from domain text, while SerialNumber and Switch come from app
			// text, so they are looked up in different text sets.
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["Model"].Header.Caption = LocalText.GetInstance().GetDomainText("Idiom_Model");
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["SerialNumber"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_SerialNumber");
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["Switch"].Header.Caption = LocalText.GetInstance().GetAppText("Report_Switch");
			// The caption is built as the domain text for the micom, a space, then the app text
			// for Version.
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["MainMicomVersion"].Header.Caption = LocalText.GetInstance().GetDomainText("Idiom_MainMicom")
                + " " + LocalText.GetInstance().GetAppText("Idiom_Version");
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns["SubMicomVersion"].Header.Caption = LocalText.GetInstance().GetDomainText("Idiom_SubMicom")
                + " " + LocalText.GetInstance().GetAppText("Idiom_Version");

            
        }

		//Report for Indoor Grid 설정
		private void SetInitIndoorInfoGrid() 
		{
			//variable init
			Point loc = new Point();
			// Left-aligned with the outdoor grid, whose 120 px height sets the 130 px offset
			// below.
			loc.X = 0;
			// Starts below the 120 px outdoor grid. With a 500 px high panel, the height works out
			// to 500 − 130 = 370 px.
			loc.Y = 130;

			Size size = new Size();
			size.Width = _uiInstallInfoPanel.Size.Width;
			// If the panel is 130 px high or less, the height comes out zero or negative.
			size.Height = _uiInstallInfoPanel.Size.Height - 130;

			//그리드 특성
			_uiIndoorInfoGrid.Location = loc;
			_uiIndoorInfoGrid.Size = size;

			//컬럼 그리드 사이즈
			foreach (UltraGridColumn column in _uiIndoorInfoGrid.DisplayLayout.Bands[0].Columns)
			{
				// Runs before the captions are set below, so the fit uses the headers as they are
				// at this point.
				column.PerformAutoResize(PerformAutoSizeType.VisibleRows);
			}

			//그리드 캡션 이름 설정
			_uiIndoorInfoGrid.Text = LocalText.GetInstance().GetDomainText("Idiom_IndoorUnit")
				+ " "
				+ LocalText.GetInstance().GetAppText("Idiom_Information");

			// 컬럼 헤드 이름 설정
			_uiIndoorInfoGrid.DisplayLayout.Bands[0].Columns["Address"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_Address");
			// The indoor captions all use GetAppText, unlike the outdoor Address and Model
			// captions, which use GetDomainText.
			_uiIndoorInfoGrid.DisplayLayout.Bands[0].Columns["Model"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_Model");
			_uiIndoorInfoGrid.DisplayLayout.Bands[0].Columns["SerialNumber"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_SerialNumber");	
		}

		//Info Setting Grid 설정
		private void SetInitSiteInfoGrid() 
		{
			//variable init
			Point loc = new Point();
			// Fills the whole panel from its origin. On the first stage this grid is the only one
			// visible there.
			loc.X = 0;
			loc.Y = 0;

			Size size = new Size();
			size.Width = _uiInstallInfoPanel.Size.Width;
			size.Height = _uiInstallInfoPanel.Size.Height;

			//그리드 특성
			_uiInstallationGrid.Location = loc;
			// Full panel size, which works with the designer's ScrollToFill scroll bounds.
			_uiInstallationGrid.Size = size; 

			// NoFocusRect is used as the DrawFilter for this grid.
			_uiInstallationGrid.DrawFilter = new NoFocusRect();	


			// k pairs each table row with the grid row at the same position. This holds only while
			// grid rows follow table order. Cells[2] is the Value column, which has visible
			// position 2 in the band.
			int k = 0;
			// Walks the typed rows in table order. Each row's position must match the grid row at
			// the same index k.
			foreach (ReportDataSet.SiteInfoTableRow siteInfoTableRow in DataSource.SiteInfoTable)
			{
                // Rows with CanEdit false get a read-only Value cell, shaded like the other fixed
                // columns.
                if (!siteInfoTableRow.CanEdit)
                {
                    // NoEdit blocks entry into this cell. Cells of editable rows keep the
                    // designer's default activation.
                    _uiInstallationGrid.Rows[k].Cells[2].Activation = Activation.NoEdit;
                    // Uses the same WhiteSmoke shade as the outdoor columns that are read-only.
                    _uiInstallationGrid.Rows[k].Cells[2].Appearance.BackColor = System.Drawing.Color.WhiteSmoke;
                }
                // k advances for every table row, edited or not, so the indexing stays aligned
                // with the grid.
                k++;
			}

			// 컬럼 헤드 이름 설정
			_uiInstallationGrid.DisplayLayout.Bands[0].Groups["NewGroup0"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_Item");
			// The group keys "NewGroup0" and "NewGroup1" come from the designer layout. Renaming
			// them there breaks these lookups.
			_uiInstallationGrid.DisplayLayout.Bands[0].Groups["NewGroup1"].Header.Caption = LocalText.GetInstance().GetAppText("Idiom_Contents");	
		}

		//Report for Result Grid 설정
		private void SetInitTestRunGrid() 
		{
			//variable init
			Point loc = new Point();
			// Fills the panel at its origin, the same area as the installation grid, and is shown
			// only on the AutoCheckResult stage.
			loc.X = 0;
			loc.Y = 0;

			Size size = new Size();
			size.Width = _uiInstallInfoPanel.Size.Width;
			size.Height = _uiInstallInfoPanel.Size.Height;

			//그리드 특성
			_uiTestRunResultGrid._ultraGrid.Location = loc;
			// The size is set on the inner grid, which is the control that now lives in the panel.
			_uiTestRunResultGrid._ultraGrid.Size = size; 


			//그리드 캡션 이름 설정
			_uiTestRunResultGrid._ultraGrid.Text = LocalText.GetInstance().GetAppText("Idiom_Result");

			//컬럼 헤드 이름 설정
			_uiTestRunResultGrid._ultraGrid.DisplayLayout.Bands[0].Columns["InspectFactor"].Header.Caption
				= LocalText.GetInstance().GetAppText("TestRun_InspectFactor");

			//정렬 설정
			_uiTestRunResultGrid.SortColumn();

			//UltraWinGrid row 구분
			_uiTestRunResultGrid.AdjustRowDisplay();
		}

		//---------------------------------//
		//
        // Set Function Starts.
		//
		//---------------------------------//

		//좌하단 텍스트 설정
		public void SetStatusBarText(AutoCheckModeState state)
		{
            // Both labels are localized, and each line is built as "<label> : <text>", unlike the
            // fixed English "Status: " used in ReportDataService_AllReportDataReceived.
            string statusString = LocalText.GetInstance().GetAppText("Idiom_State");
            string descriptionString = LocalText.GetInstance().GetAppText("Idiom_Description");

			
			// States other than these three leave the status bar unchanged.
			if (AutoCheckModeState.Completed == state)
			{
                // Both panels are rewritten together, so status and description always describe
                // the same state.
                _ultraStatusBar.Panels["status"].Text = statusString + " : " + LocalText.GetInstance().GetAppText("Idiom_Completed");
                _ultraStatusBar.Panels["description"].Text = descriptionString + " : " + LocalText.GetInstance().GetAppText("TestRun_State_Completed");
			}
			else if (AutoCheckModeState.Receiving == state)
			{
                // The text key is spelled "TestRun_State_Receving". It must match the LocalText
                // key exactly as written.
                _ultraStatusBar.Panels["status"].Text = statusString + " : " + LocalText.GetInstance().GetAppText("Idiom_Receiving");
                _ultraStatusBar.Panels["description"].Text = descriptionString + " : " + LocalText.GetInstance().GetAppText("TestRun_State_Receving");
			}
			else if (AutoCheckModeState.NotCompleted == state)
			{
                // NotCompleted writes its own pair of texts. It does not reset the panels to
                // empty.
                _ultraStatusBar.Panels["status"].Text = statusString + " : " + LocalText.GetInstance().GetAppText("Idiom_NotCompleted");
                _ultraStatusBar.Panels["description"].Text = descriptionString + " : " + LocalText.GetInstance().GetAppText("TestRun_State_NotCompleted");
			}
		}

		// 각 페이지를 호출하기 위한 초기화 작업
		public void HideAllUIElement()
		{
			// Hides every control that any stage may show, so DisplayStageUI can start from a
			// blank state.
			_uiIndoorInfoGrid.Hide();
			_uiInstallationGrid.Hide();
			_uiOutdoorInfoGrid.Hide();
			_uiPrevButton.Hide();
			_uiNextButton.Hide();
			_uiCancelButton.Hide();
			_uiCreateReportButton.Hide();
			_uiOpenButton.Hide();
			_uiSaveButton.Hide();
			_uiInstallationTextEditor.Hide();
			// Hides the inner grid, the control that was moved into the panel, not the wrapper.
			_uiTestRunResultGrid._ultraGrid.Hide();
			for (int i = 0; i < _eepromGridArray.Length; i++)
			{
				// Every slot must hold a grid, because a null slot would throw here and abort
				// DisplayStageUI.
				_eepromGridArray[i].Hide();
			}
		}

		// 원하는 정보 화면 뿌리기
		public void DisplayStageUI()
		{
			// Every control is hidden first, so each stage shows only what it turns on below. A
			// stage value that matches none of the three leaves the area empty.
			HideAllUIElement();

			// The comparisons use enum values, so the order of ReportWizardDisplayStage members
			// must match the order in which Next and Prev step through them.
			if (ReportWizardDisplayStage.InstallationDisplay == _displayStage)
			{
				// The label shows the stage name in brackets, and the window title shows the same
				// text without them.
				_uiInstallationLabel.Text = "[  " + LocalText.GetInstance().GetAppText("DlgInstallReport_Installation") + "  ]";
				this.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_Installation");
				// Only the Cancel and Next buttons accompany this grid. Prev is not offered on the
				// first stage.
				_uiInstallationGrid.Show();
				_uiCancelButton.Show();
				_uiNextButton.Show();
			}
			else if (ReportWizardDisplayStage.DeviceDisplay == _displayStage)
			{
				// The device stage shows both unit grids, each laid out by its own SetInit method.
				_uiInstallationLabel.Text = "[  " + LocalText.GetInstance().GetAppText("DlgInstallReport_Device") + "  ]";
				this.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_Device");

	
				_uiIndoorInfoGrid.Show();
				_uiOutdoorInfoGrid.Show();

				// Prev is always offered here and leads back to the installation stage.
				_uiPrevButton.Show();


				// Without auto check support the wizard ends at this stage: Create Report is shown
				// in place of Next, and the result stage is not reached.
				if (_isAutoCheckSupport)
				{
					// With auto check support, Next leads to the AutoCheckResult stage.
					_uiNextButton.Show();
				}
				else
				{
					// Without auto check support there is no Next on this stage, so _displayStage
					// cannot go beyond DeviceDisplay.
					_uiCreateReportButton.Show();
				}
			}
			else if (ReportWizardDisplayStage.AutoCheckResult == _displayStage)
			{
				// The final stage: Prev goes back to the device stage, and Create Report raises
				// ReportButtonPressed.
				_uiInstallationLabel.Text = "[  " + LocalText.GetInstance().GetAppText("DlgInstallReport_AutoCheckResult") + "  ]";
				this.Text = LocalText.GetInstance().GetAppText("DlgInstallReport_AutoCheckResult");

				_uiPrevButton.Show();
				_uiCreateReportButton.Show();
				// Shows the result grid bound to the shared TestRunResultTable. Its content is
				// whatever the service has filled in.
				_uiTestRunResultGrid._ultraGrid.Show();
			}
		}

		//다음 버튼 눌렸을 떄의 행동.
		private void _uiNextButton_Click(object sender, EventArgs e)
		{
			// Validation runs only when leaving the installation stage. The other stages advance
			// without checks.
			if (ReportWizardDisplayStage.InstallationDisplay == _displayStage)
			{
                // GetErrors returns only rows whose HasErrors is true. Rows whose errors were
                // cleared with an empty string are not included.
                DataRow[] rows = DataSource.SiteInfoTable.GetErrors();

                // Scans rows in table order and stops at the first match, so only one message box
                // appears even when several rows are invalid.
                for (int i = 0; i < rows.Length; i++)
                {
                    // Checks every column, although ValidateDataRowCell and MarkRequiredField only
                    // ever set errors on Value.
                    foreach (DataColumn column in DataSource.SiteInfoTable.Columns)
                    {
                        // Errors are matched by their localized text. Any other error message does
                        // not block Next, and the first match found stops the loop.
                        if (rows[i].GetColumnError(column) == LocalText.GetInstance().GetAppText("TestRun_Required"))
                        {
                            // A missing required value takes priority for its row. The row stays
                            // on this stage and _displayStage is not changed.
                            MessageBox.Show(LocalText.GetInstance().GetAppText("TestRun_MsgFillRequired"),
                                LocalText.GetInstance().GetAppText("Idiom_ProgramName"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation);
                            // Returns before the increment, so the wizard stays on the first stage
                            // until the error is cleared.
                            return;
                        }
                        else if (rows[i].GetColumnError(column) == LocalText.GetInstance().GetAppText("TestRun_DateFormat"))
                        {
                            // Shown when a date row holds anything other than exactly eight
                            // digits. The title is the localized warning text, not the program
                            // name.
                            MessageBox.Show(LocalText.GetInstance().GetAppText("TestRun_DateFormat_Msg"),
                                LocalText.GetInstance().GetAppText("Idiom_Warning"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation);
                            // Like the required case, this blocks navigation without changing any
                            // data.
                            return;
                        }
                    }
                }
			}

			// Moves one step along the ReportWizardDisplayStage values. DisplayStageUI then shows
			// whichever stage matches.
			_displayStage++;
			// Redraws the controls for the new stage. Without this call the counter would change
			// but the same controls would stay visible.
			DisplayStageUI();
		}

		//이전 버튼 눌렸을 때의 행동.
		private void _uiPrevButton_Click(object sender, EventArgs e)
		{
			// No lower bound is checked here. The Prev button is only shown on stages after the
			// first.
			_displayStage--;
			// Moves back one enum value and redraws. Because Prev is hidden on the first stage,
			// the value does not go below InstallationDisplay.
			DisplayStageUI();
		}

		public void SortGrid()
		{
			// Columns[0] is Address, the first column added to the indoor designer band. The
			// indicator makes the grid sort by it in ascending order.
			_uiIndoorInfoGrid.DisplayLayout.Bands[0].Columns[0].SortIndicator = SortIndicator.Ascending;
			// The outdoor band also lists Address first, so both unit grids sort by address.
			_uiOutdoorInfoGrid.DisplayLayout.Bands[0].Columns[0].SortIndicator = SortIndicator.Ascending;
		}
        
		/// <summary>
		/// Wired to the Cancel button. It goes through FormClosing like a title-bar close.
		/// </summary>
		private void _uiCancelButton_Click(object sender, EventArgs e)
		{
			// Close is turned into Hide by ReportWizardDialog_FormClosing.
			Close();
		}

		/// <summary>
		/// Wired in InitializeComponent, so every close attempt passes through here.
		/// </summary>
		private void ReportWizardDialog_FormClosing(object sender, FormClosingEventArgs e)
		{
			// When the user closes it, the form is only hidden. This keeps the instance, its bound
			// tables and its event subscriptions for the next time it is shown; an exit or shutdown
			// closes it.
			if (e.CloseReason == CloseReason.UserClosing)
			{
				// Cancelling the close keeps the form and its handle alive. The entered data stays
				// in the bound tables.
				e.Cancel = true;
				// Hides the form, so showing the same instance again brings it back at whatever
				// stage it was left on.
				Hide();
			}
		}

        /// <summary>
        /// Sets or clears the Value error of a single row. The row's column at index 5 must hold a
        /// bool, because a DBNull there would throw on the cast.
        /// </summary>
        private void ValidateDataRowCell(DataRow row, DataColumn column, object value)
        {
            // Only rows whose column 5 is true, and only the Value column, are checked. Everything
            // else passes with no error change.
            if ((Boolean)row[5] && column.ColumnName == "Value")
            {
                // An empty proposed value sets the Required error text, which _uiNextButton_Click
                // compares against.
                if (value.ToString().Length == 0)
                {
                    // value.ToString() on a DBNull gives an empty string, so a cleared cell counts
                    // as missing too.
                    row.SetColumnError("Value", LocalText.GetInstance().GetAppText("TestRun_Required"));
                }
                else if (row[1].ToString().Contains("(yyyymmdd)"))
                {
                    // Only rows whose column 1 text contains "(yyyymmdd)" get this check. The
                    // pattern accepts one or more digits and nothing else; in .NET, \d also
                    // matches non-ASCII decimal digits.
                    Regex re = new Regex("^[\\d]+$");
                    // Both tests must pass. "12345678" clears the error, while "1234567" (seven
                    // digits) and "1234-56-78" (hyphens) both set the date-format error.
                    if (re.IsMatch(value.ToString()) && value.ToString().Length == 8)
                    {
                        // Setting an empty string clears the column error, which removes the red
                        // mark and lets Next proceed.
                        row.SetColumnError("Value", "");
                    }
                    else
                    {
                        // This text is compared by _uiNextButton_Click, so it must stay equal to
                        // the "TestRun_DateFormat" lookup.
                        row.SetColumnError("Value", LocalText.GetInstance().GetAppText("TestRun_DateFormat"));
                    }
                }
                else
                {
                    // Any non-empty value in a row without the date marker passes and clears an
                    // earlier error.
                    row.SetColumnError("Value", "");
                }
            }
        }
		
		/// <summary>
		/// Runs when the installation grid's layout is initialized, as wired in
		/// InitializeComponent.
		/// </summary>
		private void _uiInstallationGrid_InitializeLayout(object sender, InitializeLayoutEventArgs e)
		{
            // Turns on display of the DataRow column errors, so SetColumnError shows up in the
            // grid with red text.
            e.Layout.Override.SupportDataErrorInfo = SupportDataErrorInfo.RowsAndCells;
			// Error cells are shown with red text. This is the only visual cue the user gets
			// before pressing Next.
			e.Layout.Override.DataErrorCellAppearance.ForeColor = System.Drawing.Color.Red;

		}

		/// <summary>
		/// Disposes the designer container when it exists, then lets the base Form dispose its
		/// controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Skipped on finalizer calls, where disposing is false, and when components was never
			// created.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			// Always runs, so the base Form releases its own resources even when components is
			// null.
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the controls, the three grid bands and the two status panels, then applies the
		/// form's resources. In the installation band, Value has visible position 2, which is what
		/// SetInitSiteInfoGrid's Cells[2] relies on. ProtocolID, CanEdit and Required are hidden
		/// there, as is AddressNumber in the outdoor band. Click handlers are wired for Cancel,
		/// Prev, Next and Create Report only. FormClosing and the installation grid's
		/// InitializeLayout are hooked here too.
		/// </summary>
		private void InitializeComponent()
		{
			Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Address");
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardDialog));
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Model");
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SerialNumber");
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("MainMicomVersion");
			Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SubMicomVersion");
			Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Switch");
			Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AddressNumber");
			Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand2 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("CategoryStringKey");
			Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ItemStringKey");
			Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Value");
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ProtocolID");
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("CanEdit", 0);
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Required", 1);
			Infragistics.Win.UltraWinGrid.UltraGridGroup ultraGridGroup1 = new Infragistics.Win.UltraWinGrid.UltraGridGroup("NewGroup0", 18126193);
			Infragistics.Win.UltraWinGrid.UltraGridGroup ultraGridGroup2 = new Infragistics.Win.UltraWinGrid.UltraGridGroup("NewGroup1", 18126194);
			Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand3 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Address");
			Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn16 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Model");
			Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn17 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SerialNumber");
			Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinStatusBar.UltraStatusPanel ultraStatusPanel1 = new Infragistics.Win.UltraWinStatusBar.UltraStatusPanel();
			Infragistics.Win.UltraWinStatusBar.UltraStatusPanel ultraStatusPanel2 = new Infragistics.Win.UltraWinStatusBar.UltraStatusPanel();
			this._uiInstallInfoPanel = new Infragistics.Win.Misc.UltraPanel();
			this._uiOutdoorInfoGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this._uiInstallationGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this.ReportWizardDialog_Fill_Panel = new Infragistics.Win.Misc.UltraPanel();
			this._uiIndoorInfoGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
			this._uiTestRunResultGrid = new TestRunResultGrid();
			this._uiCancelButton = new System.Windows.Forms.Button();
			this._ultraStatusBar = new Infragistics.Win.UltraWinStatusBar.UltraStatusBar();
			this._uiSaveButton = new System.Windows.Forms.Button();
			this._uiOpenButton = new System.Windows.Forms.Button();
			this._uiInstallationTextEditor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this._uiInstallationLabel = new Infragistics.Win.Misc.UltraLabel();
			this._uiPrevButton = new System.Windows.Forms.Button();
			this._uiNextButton = new System.Windows.Forms.Button();
			this._uiCreateReportButton = new System.Windows.Forms.Button();
			this._uiInstallInfoPanel.ClientArea.SuspendLayout();
			this._uiInstallInfoPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._uiOutdoorInfoGrid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._uiInstallationGrid)).BeginInit();
			this.ReportWizardDialog_Fill_Panel.ClientArea.SuspendLayout();
			this.ReportWizardDialog_Fill_Panel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._uiIndoorInfoGrid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._ultraStatusBar)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._uiInstallationTextEditor)).BeginInit();
			this.SuspendLayout();
			// 
			// _uiInstallInfoPanel
			// 
			this._uiInstallInfoPanel.AutoScroll = true;
			this._uiInstallInfoPanel.ClientArea.Controls.Add(this._uiOutdoorInfoGrid);
			this._uiInstallInfoPanel.ClientArea.Controls.Add(this._uiInstallationGrid);
			resources.ApplyResources(this._uiInstallInfoPanel, "_uiInstallInfoPanel");
			this._uiInstallInfoPanel.Name = "_uiInstallInfoPanel";
			// 
			// _uiOutdoorInfoGrid
			// 
			this._uiOutdoorInfoGrid.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
			ultraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
			resources.ApplyResources(appearance1, "appearance1");
			resources.ApplyResources(appearance1.FontData, "appearance1.FontData");
			appearance1.ForceApplyResources = "FontData|";
			ultraGridColumn1.CellAppearance = appearance1;
			ultraGridColumn1.Header.VisiblePosition = 0;
			ultraGridColumn1.Width = 19;
			resources.ApplyResources(appearance2, "appearance2");
			resources.ApplyResources(appearance2.FontData, "appearance2.FontData");
			appearance2.ForceApplyResources = "FontData|";
			ultraGridColumn2.CellAppearance = appearance2;
			ultraGridColumn2.Header.VisiblePosition = 1;
			ultraGridColumn2.MinWidth = 100;
			ultraGridColumn2.Width = 227;
			resources.ApplyResources(appearance3, "appearance3");
			resources.ApplyResources(appearance3.FontData, "appearance3.FontData");
			appearance3.ForceApplyResources = "FontData|";
			ultraGridColumn3.CellAppearance = appearance3;
			ultraGridColumn3.Header.VisiblePosition = 2;
			ultraGridColumn3.MinWidth = 100;
			ultraGridColumn3.Width = 225;
			resources.ApplyResources(appearance4, "appearance4");
			resources.ApplyResources(appearance4.FontData, "appearance4.FontData");
			appearance4.ForceApplyResources = "FontData|";
			ultraGridColumn4.CellAppearance = appearance4;
			ultraGridColumn4.Header.VisiblePosition = 3;
			ultraGridColumn4.Width = 17;
			resources.ApplyResources(appearance5, "appearance5");
			resources.ApplyResources(appearance5.FontData, "appearance5.FontData");
			appearance5.ForceApplyResources = "FontData|";
			ultraGridColumn5.CellAppearance = appearance5;
			ultraGridColumn5.Header.VisiblePosition = 4;
			ultraGridColumn5.Width = 17;
			resources.ApplyResources(appearance6, "appearance6");
			resources.ApplyResources(appearance6.FontData, "appearance6.FontData");
			appearance6.ForceApplyResources = "FontData|";
			ultraGridColumn6.CellAppearance = appearance6;
			ultraGridColumn6.Header.VisiblePosition = 5;
			ultraGridColumn6.MinWidth = 100;
			ultraGridColumn6.Width = 225;
			ultraGridColumn7.Header.VisiblePosition = 6;
			ultraGridColumn7.Hidden = true;
			ultraGridColumn7.Width = 42;
			ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7});
			this._uiOutdoorInfoGrid.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
			this._uiOutdoorInfoGrid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
			this._uiOutdoorInfoGrid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
			this._uiOutdoorInfoGrid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
			this._uiOutdoorInfoGrid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None;
			resources.ApplyResources(this._uiOutdoorInfoGrid, "_uiOutdoorInfoGrid");
			this._uiOutdoorInfoGrid.Name = "_uiOutdoorInfoGrid";
			// 
			// _uiInstallationGrid
			// 
			appearance7.BorderColor = System.Drawing.Color.Black;
			resources.ApplyResources(appearance7.FontData, "appearance7.FontData");
			resources.ApplyResources(appearance7, "appearance7");
			appearance7.ForceApplyResources = "FontData|";
			this._uiInstallationGrid.DisplayLayout.Appearance = appearance7;
			this._uiInstallationGrid.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn;
			ultraGridColumn9.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
			appearance8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(240)))), ((int)(((byte)(240)))), ((int)(((byte)(240)))));
			resources.ApplyResources(appearance8.FontData, "appearance8.FontData");
			resources.ApplyResources(appearance8, "appearance8");
			appearance8.ForceApplyResources = "FontData|";
			ultraGridColumn9.CellAppearance = appearance8;
			resources.ApplyResources(ultraGridColumn9.Header, "ultraGridColumn9.Header");
			ultraGridColumn9.Header.VisiblePosition = 0;
			ultraGridColumn9.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Never;
			ultraGridColumn9.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None;
			ultraGridColumn9.RowLayoutColumnInfo.OriginX = 0;
			ultraGridColumn9.RowLayoutColumnInfo.OriginY = 0;
			ultraGridColumn9.RowLayoutColumnInfo.ParentGroupIndex = 0;
			ultraGridColumn9.RowLayoutColumnInfo.ParentGroupKey = "NewGroup0";
			ultraGridColumn9.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(170, 24);
			ultraGridColumn9.RowLayoutColumnInfo.SpanX = 2;
			ultraGridColumn9.RowLayoutColumnInfo.SpanY = 2;
			ultraGridColumn9.ForceApplyResources = "Header";
			ultraGridColumn10.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
			appearance9.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(240)))), ((int)(((byte)(240)))), ((int)(((byte)(240)))));
			resources.ApplyResources(appearance9.FontData, "appearance9.FontData");
			resources.ApplyResources(appearance9, "appearance9");
			appearance9.ForceApplyResources = "FontData|";
			ultraGridColumn10.CellAppearance = appearance9;
			ultraGridColumn10.CellMultiLine = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(ultraGridColumn10.Header, "ultraGridColumn10.Header");
			ultraGridColumn10.Header.VisiblePosition = 1;
			ultraGridColumn10.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None;
			ultraGridColumn10.RowLayoutColumnInfo.OriginX = 2;
			ultraGridColumn10.RowLayoutColumnInfo.OriginY = 0;
			ultraGridColumn10.RowLayoutColumnInfo.ParentGroupIndex = 0;
			ultraGridColumn10.RowLayoutColumnInfo.ParentGroupKey = "NewGroup0";
			ultraGridColumn10.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(216, 24);
			ultraGridColumn10.RowLayoutColumnInfo.SpanX = 2;
			ultraGridColumn10.RowLayoutColumnInfo.SpanY = 2;
			ultraGridColumn10.ForceApplyResources = "Header";
			ultraGridColumn11.CellMultiLine = Infragistics.Win.DefaultableBoolean.False;
			ultraGridColumn11.Header.VisiblePosition = 2;
			ultraGridColumn11.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None;
			ultraGridColumn11.RowLayoutColumnInfo.OriginX = 0;
			ultraGridColumn11.RowLayoutColumnInfo.OriginY = 0;
			ultraGridColumn11.RowLayoutColumnInfo.ParentGroupIndex = 1;
			ultraGridColumn11.RowLayoutColumnInfo.ParentGroupKey = "NewGroup1";
			ultraGridColumn11.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(337, 24);
			ultraGridColumn11.RowLayoutColumnInfo.SpanX = 2;
			ultraGridColumn11.RowLayoutColumnInfo.SpanY = 2;
			ultraGridColumn12.Header.VisiblePosition = 3;
			ultraGridColumn12.Hidden = true;
			ultraGridColumn12.RowLayoutColumnInfo.OriginX = 6;
			ultraGridColumn12.RowLayoutColumnInfo.OriginY = 0;
			ultraGridColumn12.RowLayoutColumnInfo.SpanX = 2;
			ultraGridColumn12.RowLayoutColumnInfo.SpanY = 2;
			ultraGridColumn13.Header.VisiblePosition = 4;
			ultraGridColumn13.Hidden = true;
			ultraGridColumn13.RowLayoutColumnInfo.OriginX = 8;
			ultraGridColumn13.RowLayoutColumnInfo.OriginY = 0;
			ultraGridColumn13.RowLayoutColumnInfo.SpanX = 2;
			ultraGridColumn13.RowLayoutColumnInfo.SpanY = 2;
			ultraGridColumn14.Header.VisiblePosition = 5;
			ultraGridColumn14.Hidden = true;
			ultraGridBand2.Columns.AddRange(new object[] {
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11,
            ultraGridColumn12,
            ultraGridColumn13,
            ultraGridColumn14});
			ultraGridGroup1.Header.Caption = resources.GetString("resource.Caption");
			ultraGridGroup1.Key = "NewGroup0";
			ultraGridGroup1.RowLayoutGroupInfo.LabelSpan = 1;
			ultraGridGroup1.RowLayoutGroupInfo.OriginX = 0;
			ultraGridGroup1.RowLayoutGroupInfo.OriginY = 0;
			ultraGridGroup1.RowLayoutGroupInfo.SpanX = 4;
			ultraGridGroup1.RowLayoutGroupInfo.SpanY = 4;
			ultraGridGroup2.Header.Caption = resources.GetString("resource.Caption1");
			ultraGridGroup2.Key = "NewGroup1";
			ultraGridGroup2.RowLayoutGroupInfo.LabelSpan = 1;
			ultraGridGroup2.RowLayoutGroupInfo.OriginX = 4;
			ultraGridGroup2.RowLayoutGroupInfo.OriginY = 0;
			ultraGridGroup2.RowLayoutGroupInfo.SpanX = 2;
			ultraGridGroup2.RowLayoutGroupInfo.SpanY = 4;
			ultraGridBand2.Groups.AddRange(new Infragistics.Win.UltraWinGrid.UltraGridGroup[] {
            ultraGridGroup1,
            ultraGridGroup2});
			appearance10.BorderAlpha = Infragistics.Win.Alpha.Transparent;
			resources.ApplyResources(appearance10.FontData, "appearance10.FontData");
			resources.ApplyResources(appearance10, "appearance10");
			appearance10.ForceApplyResources = "FontData|";
			ultraGridBand2.Override.ActiveCellAppearance = appearance10;
			ultraGridBand2.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.False;
			ultraGridBand2.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
			ultraGridBand2.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.GroupLayout;
			this._uiInstallationGrid.DisplayLayout.BandsSerializer.Add(ultraGridBand2);
			this._uiInstallationGrid.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
			this._uiInstallationGrid.DisplayLayout.MaxColScrollRegions = 1;
			this._uiInstallationGrid.DisplayLayout.MaxRowScrollRegions = 1;
			this._uiInstallationGrid.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None;
			this._uiInstallationGrid.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False;
			resources.ApplyResources(appearance11, "appearance11");
			resources.ApplyResources(appearance11.FontData, "appearance11.FontData");
			appearance11.ForceApplyResources = "|FontData";
			this._uiInstallationGrid.DisplayLayout.Override.RowAppearance = appearance11;
			this._uiInstallationGrid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
			this._uiInstallationGrid.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
			this._uiInstallationGrid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
			this._uiInstallationGrid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None;
			this._uiInstallationGrid.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
			this._uiInstallationGrid.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
			resources.ApplyResources(this._uiInstallationGrid, "_uiInstallationGrid");
			this._uiInstallationGrid.Name = "_uiInstallationGrid";
			this._uiInstallationGrid.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this._uiInstallationGrid_InitializeLayout);
			// 
			// ReportWizardDialog_Fill_Panel
			// 
			this.ReportWizardDialog_Fill_Panel.AutoScroll = true;
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiIndoorInfoGrid);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiTestRunResultGrid);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiCancelButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._ultraStatusBar);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiSaveButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiOpenButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiInstallationTextEditor);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiInstallationLabel);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiPrevButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiNextButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiCreateReportButton);
			this.ReportWizardDialog_Fill_Panel.ClientArea.Controls.Add(this._uiInstallInfoPanel);
			this.ReportWizardDialog_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
			resources.ApplyResources(this.ReportWizardDialog_Fill_Panel, "ReportWizardDialog_Fill_Panel");
			this.ReportWizardDialog_Fill_Panel.Name = "ReportWizardDialog_Fill_Panel";
			// 
			// _uiIndoorInfoGrid
			// 
			this._uiIndoorInfoGrid.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
			ultraGridColumn15.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
			appearance12.BackColor = System.Drawing.Color.WhiteSmoke;
			resources.ApplyResources(appearance12, "appearance12");
			resources.ApplyResources(appearance12.FontData, "appearance12.FontData");
			appearance12.ForceApplyResources = "|FontData";
			ultraGridColumn15.CellAppearance = appearance12;
			ultraGridColumn15.Header.VisiblePosition = 0;
			ultraGridColumn15.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(107, 18);
			ultraGridColumn15.Width = 8;
			resources.ApplyResources(appearance13, "appearance13");
			resources.ApplyResources(appearance13.FontData, "appearance13.FontData");
			appearance13.ForceApplyResources = "|FontData";
			ultraGridColumn16.CellAppearance = appearance13;
			ultraGridColumn16.Header.VisiblePosition = 1;
			ultraGridColumn16.MinWidth = 130;
			ultraGridColumn16.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(207, 18);
			ultraGridColumn16.Width = 130;
			resources.ApplyResources(appearance14, "appearance14");
			resources.ApplyResources(appearance14.FontData, "appearance14.FontData");
			appearance14.ForceApplyResources = "|FontData";
			ultraGridColumn17.CellAppearance = appearance14;
			ultraGridColumn17.Header.VisiblePosition = 2;
			ultraGridColumn17.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(220, 0);
			ultraGridBand3.Columns.AddRange(new object[] {
            ultraGridColumn15,
            ultraGridColumn16,
            ultraGridColumn17});
			appearance15.BorderColor = System.Drawing.Color.Red;
			resources.ApplyResources(appearance15.FontData, "appearance15.FontData");
			resources.ApplyResources(appearance15, "appearance15");
			appearance15.ForceApplyResources = "FontData|";
			ultraGridBand3.Header.Appearance = appearance15;
			ultraGridBand3.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.GroupLayout;
			this._uiIndoorInfoGrid.DisplayLayout.BandsSerializer.Add(ultraGridBand3);
			this._uiIndoorInfoGrid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
			this._uiIndoorInfoGrid.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed;
			this._uiIndoorInfoGrid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
			this._uiIndoorInfoGrid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
			this._uiIndoorInfoGrid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None;
			resources.ApplyResources(this._uiIndoorInfoGrid, "_uiIndoorInfoGrid");
			this._uiIndoorInfoGrid.Name = "_uiIndoorInfoGrid";
			// 
			// _uiTestRunResultGrid
			// 
			resources.ApplyResources(this._uiTestRunResultGrid, "_uiTestRunResultGrid");
			this._uiTestRunResultGrid.Name = "_uiTestRunResultGrid";
			// 
			// _uiCancelButton
			// 
			resources.ApplyResources(this._uiCancelButton, "_uiCancelButton");
			this._uiCancelButton.Name = "_uiCancelButton";
			this._uiCancelButton.UseVisualStyleBackColor = true;
			this._uiCancelButton.Click += new System.EventHandler(this._uiCancelButton_Click);
			// 
			// _ultraStatusBar
			// 
			resources.ApplyResources(this._ultraStatusBar, "_ultraStatusBar");
			this._ultraStatusBar.Name = "_ultraStatusBar";
			ultraStatusPanel1.Key = "status";
			ultraStatusPanel1.Width = 120;
			ultraStatusPanel2.Key = "description";
			ultraStatusPanel2.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring;
			this._ultraStatusBar.Panels.AddRange(new Infragistics.Win.UltraWinStatusBar.UltraStatusPanel[] {
            ultraStatusPanel1,
            ultraStatusPanel2});
			// 
			// _uiSaveButton
			// 
			resources.ApplyResources(this._uiSaveButton, "_uiSaveButton");
			this._uiSaveButton.Name = "_uiSaveButton";
			this._uiSaveButton.UseVisualStyleBackColor = true;
			// 
			// _uiOpenButton
			// 
			resources.ApplyResources(this._uiOpenButton, "_uiOpenButton");
			this._uiOpenButton.Name = "_uiOpenButton";
			this._uiOpenButton.UseVisualStyleBackColor = true;
			// 
			// _uiInstallationTextEditor
			// 
			resources.ApplyResources(this._uiInstallationTextEditor, "_uiInstallationTextEditor");
			this._uiInstallationTextEditor.Name = "_uiInstallationTextEditor";
			// 
			// _uiInstallationLabel
			// 
			resources.ApplyResources(this._uiInstallationLabel, "_uiInstallationLabel");
			this._uiInstallationLabel.Name = "_uiInstallationLabel";
			// 
			// _uiPrevButton
			// 
			resources.ApplyResources(this._uiPrevButton, "_uiPrevButton");
			this._uiPrevButton.Name = "_uiPrevButton";
			this._uiPrevButton.UseVisualStyleBackColor = true;
			this._uiPrevButton.Click += new System.EventHandler(this._uiPrevButton_Click);
			// 
			// _uiNextButton
			// 
			resources.ApplyResources(this._uiNextButton, "_uiNextButton");
			this._uiNextButton.Name = "_uiNextButton";
			this._uiNextButton.UseVisualStyleBackColor = true;
			this._uiNextButton.Click += new System.EventHandler(this._uiNextButton_Click);
			// 
			// _uiCreateReportButton
			// 
			resources.ApplyResources(this._uiCreateReportButton, "_uiCreateReportButton");
			this._uiCreateReportButton.Name = "_uiCreateReportButton";
			this._uiCreateReportButton.UseVisualStyleBackColor = true;
			this._uiCreateReportButton.Click += new System.EventHandler(this._uiCreateReport_Click);
			// 
			// ReportWizardDialog
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ReportWizardDialog_Fill_Panel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ReportWizardDialog";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ReportWizardDialog_FormClosing);
			this._uiInstallInfoPanel.ClientArea.ResumeLayout(false);
			this._uiInstallInfoPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._uiOutdoorInfoGrid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._uiInstallationGrid)).EndInit();
			this.ReportWizardDialog_Fill_Panel.ClientArea.ResumeLayout(false);
			this.ReportWizardDialog_Fill_Panel.ClientArea.PerformLayout();
			this.ReportWizardDialog_Fill_Panel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._uiIndoorInfoGrid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._ultraStatusBar)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._uiInstallationTextEditor)).EndInit();
			this.ResumeLayout(false);
		}

    }
}
