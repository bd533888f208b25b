/*
 * Wraps one UltraGrid that shows test-run inspection results, with one row per inspect factor and
 * one column per outdoor unit, and hides or shows rows to fit the current project and report data.
 * Rows are found by comparing each row's InspectFactor text with localized texts from LocalText.
 * The decisions read ServiceManager state: the project key, the outdoor count, the compressor
 * capacity and each unit's operation mode. AdjustRowDisplay is the entry point; it applies the
 * project rules and then runs the module, compressor and operation-mode adjustments in that order.
 * SortColumn and SetGridSize lay out columns and size independently.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win;


namespace TalbeNia.View
{
    public class TestRunResultGrid : System.Windows.Forms.UserControl
    {
        #region MemberVariable

        /// <summary>
        ///Designer 변수입니다.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The designer sets up one band: InspectFactor, four unit columns keyed "200" to "203"
        /// with captions Unit 1 to Unit 4, and hidden Visible, CanEdit and ProtocolID columns;
        /// those numeric keys are what SortColumn parses and what outdoor addresses index.
        /// </summary>
        public Infragistics.Win.UltraWinGrid.UltraGrid _ultraGrid;

        #endregion MemberVariable

        public TestRunResultGrid()
        {
            InitializeComponent();
        }

        #region Function

        /// <summary>
        /// 모듈 유무 시험구동 시 행 조정
        /// </summary>
        /// <param name="isDVMS">(DVM+S 인 경우 TRUE)</param>
        public void AdjustRowModule(bool isDVMS)
        {
            // A total of 0 or 1 outdoor units hides the high and low pressure rows and, when not
            // DVMS, shows the hot gas and oil gas valve rows; rows matching no listed factor keep
            // their current Hidden state.
            if (ServiceManager.ReportDataService.TotalOutdoor == 0 ||
                ServiceManager.ReportDataService.TotalOutdoor == 1)
            {
                // Every Cells["InspectFactor"].Value must be non-null, because ToString is called
                // on it for each row.
                foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
                {
                    if (!isDVMS &&
                        (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_HotGasValve") ||
                         row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_OilGasValve")))
                    {
                        row.Hidden = false;
                    }
                    else if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_HighPressure") ||
                        row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_LowPressure"))
                    {
                        row.Hidden = true;
                    }
                }
            }
            else
            {
                // Any other total, such as 2, hides mono-unit pressure and shows high and low
                // pressure, and for non-DVMS it hides the hot gas and oil gas valve rows.
                foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
                {
                    if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_MonoUnitPressure"))
                    {
                        row.Hidden = true;
                    }
                    if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_HighPressure") ||
                        row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_LowPressure"))
                    {
                        row.Hidden = false;
                    }
                    else if (!isDVMS)
                    {
                        if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_HotGasValve") ||
                            row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_OilGasValve"))
                        {
                            row.Hidden = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 실외기 가동 상태 시험구동 시 행 조정
        /// </summary>
        public void AdjustRowOutdoorOperation()
        {
            // Starts true and flips to false on the first unit whose OperMode cell is not the
            // localized auto text; with no outdoor data it stays true, so MainEev gets hidden.
            bool isAllAutoMode = true;
            foreach (ReportOutdoorData outdoorData in ServiceManager.ReportDataService.ReportOutdoorData)
            {
                foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
                {
                    if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_OperMode"))
                    {
                        // Looks up the column keyed by the unit's address, e.g. address 201 reads
                        // column "201", so every address in the report data needs a matching grid
                        // column.
                        if (row.Cells[outdoorData.OutdoorAddr.ToString()].Value.ToString() != LocalText.GetInstance().GetDomainText("Idiom_OpAuto"))
                        {
                            isAllAutoMode = false;
                        }
                    }
                }
            }

            foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
            {
                // MainEev is shown only when at least one unit is not in auto mode.
                if (row.Cells["InspectFactor"].Value.ToString() == LocalText.GetInstance().GetAppText("TestRun_Factor_MainEev"))
                {
                    if (isAllAutoMode)
                    {
                        row.Hidden = true;
                    }
                    else
                    {
                        row.Hidden = false;
                    }
                }
            }
        }

        /// <summary>
        /// 압축기 용량 시험구동 시 행 조정
        /// </summary>
        /// <param name="isDVMS">(DVM+S 인 경우 TRUE)</param>
        public void AdjustRowComp(bool isDVMS)
        {
            foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
            {
                if (isDVMS)
                {
                    if (row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_CurrentComp2"))
                    {
                        // A capacity below 12 hides the second-compressor current row: 11 hides
                        // it, 12 shows it.
                        if (ServiceManager.ReportDataService.GetCompCapacity() < 12)
                        {
                            row.Hidden = true;
                        }
                        else
                        {
                            row.Hidden = false;
                        }
                    }
                }
                else
                {
                    if (row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_CurrentComp3")
                        ||
                        row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_RunComp3"))
                    {
                        // Third-compressor rows appear only above 14: 14 hides them, 15 shows
                        // them.
                        if (ServiceManager.ReportDataService.GetCompCapacity() > 14)
                        {
                            row.Hidden = false;
                        }
                        else
                        {
                            row.Hidden = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        ///  컬럼 정렬
        /// </summary>
        public void SortColumn()
        {
            foreach (UltraGridColumn column in _ultraGrid.DisplayLayout.Bands[0].Columns)
            {
                if (column.Key == "InspectFactor")
                {
                    column.Header.VisiblePosition = 0;
                }
                else if (StringConvert.IsNumber(column.Key))
                {
                    // Maps a unit address to a display slot by subtracting 199: column "200" goes
                    // to position 1 and "203" to 4, right after InspectFactor at 0.
                    int address = Convert.ToInt32(column.Key);
                    int startAddress = 199;
                    column.Header.VisiblePosition = address - startAddress;
                }

                // Applied to every column, including the non-numeric hidden ones, which keep their
                // designer positions but are still made centered and read-only.
                column.CellAppearance.TextHAlign = HAlign.Center;
                column.CellActivation = Activation.NoEdit;
            }
        }

        /// <summary>
        /// 로우 숨길 것들 숨기기
        /// </summary>
        public void AdjustRowDisplay()
        {
            // Hides the first row unconditionally; the grid must already hold at least one row for
            // this index to be valid.
            _ultraGrid.DisplayLayout.Rows[0].Hidden = true;

            // The project key "DVM S" selects the DVMS rules and passes true into the module and
            // compressor adjustments; any other key uses the non-DVMS rules.
            if (ServiceManager.CurrentProject.Key == "DVM S")
            {
                foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
                {
                    if (row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_RunComp1")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_RunComp2")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_RunComp3")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_CurrentComp3")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_HotGasValve")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_OilGasValve")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_PwmValve")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_LiquidValve"))
                    {
                        // These rows are hidden for DVM S; AdjustRowModule(true) never re-shows
                        // the hot gas or oil gas rows, because its show branch requires non-DVMS.
                        row.Hidden = true;
                    }
                }
                AdjustRowModule(true);
                AdjustRowComp(true);
            }
            else
            {
                foreach (UltraGridRow row in _ultraGrid.DisplayLayout.Rows)
                {
                    if (row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_MonoUnitPressure")
                        || row.Cells["InspectFactor"].Value.ToString()
                        == LocalText.GetInstance().GetAppText("TestRun_Factor_OutdoorSensor"))
                    {
                        // The mono-unit pressure and outdoor sensor rows are hidden for other
                        // projects before the shared adjustments run.
                        row.Hidden = true;
                    }
                }
                AdjustRowModule(false);
                AdjustRowComp(false);
            }
            // Runs last for both project kinds, and within it only the MainEev row depends on the
            // operation modes.
            AdjustRowOutdoorOperation();
        }

        /// <summary>
        /// Builds a new Size rather than editing _ultraGrid.Size, since Size is a struct returned
        /// by value.
        /// </summary>
        public void SetGridSize(int width, int height)
        {
            Size size = new Size();
            size.Width = width;
            size.Height = height;
            _ultraGrid.Size = size;
        }


        #endregion Function

        /// <summary> 
        /// 사용 중인 모든 리소스를 정리합니다.
        /// </summary>
        /// <param name="disposing">관리되는 리소스를 삭제해야 하면 true이고, 그렇지 않으면 false입니다.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer components only on an explicit dispose, then lets the base
            // class release the control.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 구성 요소 디자이너에서 생성한 코드

        /// <summary> 
        /// 디자이너 지원에 필요한 메서드입니다. 
        /// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
        /// </summary>
        private void InitializeComponent()
        {
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("InspectFactor");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("200");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("201");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("202");
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("203");
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Visible");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("CanEdit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ProtocolID");
            this._ultraGrid = new Infragistics.Win.UltraWinGrid.UltraGrid();
            ((System.ComponentModel.ISupportInitialize)(this._ultraGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // _ultraGrid
            // 
            appearance1.BackColor = System.Drawing.Color.White;
            this._ultraGrid.DisplayLayout.Appearance = appearance1;
            this._ultraGrid.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
            ultraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            appearance2.BackColor = System.Drawing.Color.WhiteSmoke;
            appearance2.TextHAlignAsString = "Center";
            appearance2.TextVAlignAsString = "Middle";
            ultraGridColumn1.CellAppearance = appearance2;
            ultraGridColumn1.Header.VisiblePosition = 1;
            ultraGridColumn1.MaxWidth = 140;
            ultraGridColumn1.RowLayoutColumnInfo.OriginX = 0;
            ultraGridColumn1.RowLayoutColumnInfo.OriginY = 0;
            ultraGridColumn1.RowLayoutColumnInfo.PreferredCellSize = new System.Drawing.Size(252, 0);
            ultraGridColumn1.RowLayoutColumnInfo.SpanX = 3;
            ultraGridColumn1.RowLayoutColumnInfo.SpanY = 2;
            ultraGridColumn1.Width = 138;
            appearance3.TextHAlignAsString = "Center";
            ultraGridColumn2.CellAppearance = appearance3;
            ultraGridColumn2.Header.Caption = "Unit 1";
            ultraGridColumn2.Header.VisiblePosition = 2;
            ultraGridColumn2.Width = 128;
            appearance4.TextHAlignAsString = "Center";
            ultraGridColumn3.CellAppearance = appearance4;
            ultraGridColumn3.Header.Caption = "Unit 2";
            ultraGridColumn3.Header.VisiblePosition = 3;
            ultraGridColumn3.Width = 123;
            appearance5.TextHAlignAsString = "Center";
            ultraGridColumn4.CellAppearance = appearance5;
            ultraGridColumn4.Header.Caption = "Unit 3";
            ultraGridColumn4.Header.VisiblePosition = 5;
            ultraGridColumn4.Width = 126;
            appearance6.TextHAlignAsString = "Center";
            ultraGridColumn5.CellAppearance = appearance6;
            ultraGridColumn5.Header.Caption = "Unit 4";
            ultraGridColumn5.Header.VisiblePosition = 7;
            ultraGridColumn5.Width = 123;
            ultraGridColumn6.Header.VisiblePosition = 0;
            ultraGridColumn6.Hidden = true;
            ultraGridColumn7.Header.VisiblePosition = 6;
            ultraGridColumn7.Hidden = true;
            ultraGridColumn8.Header.VisiblePosition = 4;
            ultraGridColumn8.Hidden = true;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8});
            ultraGridBand1.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this._ultraGrid.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this._ultraGrid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this._ultraGrid.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True;
            this._ultraGrid.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed;
            this._ultraGrid.DisplayLayout.Override.CellPadding = 0;
            this._ultraGrid.DisplayLayout.Override.CellSpacing = 0;
            this._ultraGrid.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFixed;
            this._ultraGrid.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this._ultraGrid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            this._ultraGrid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None;
            this._ultraGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this._ultraGrid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(129)));
            this._ultraGrid.Location = new System.Drawing.Point(0, 0);
            this._ultraGrid.Name = "_ultraGrid";
            this._ultraGrid.Size = new System.Drawing.Size(640, 410);
            this._ultraGrid.TabIndex = 0;
            this._ultraGrid.Text = "ultraGrid";
            // 
            // TestRunResultGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._ultraGrid);
            this.Name = "TestRunResultGrid";
            this.Size = new System.Drawing.Size(640, 410);
            ((System.ComponentModel.ISupportInitialize)(this._ultraGrid)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

    }
}
