using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Infragistics.Win.UltraWinGrid;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The installation report wizard with its PDF report (Report Wizard in the ribbon) and the
    /// test-run result window (Auto Start Up Result).
    /// </summary>
    public partial class MainController
    {
        private ReportWizardDialog _reportWizardDialog;
        private Form _autoStartUpResultForm;
        private TestRunResultGrid _autoStartUpResultGrid;

        /// <summary>
        /// Makes the one wizard, owned by the main window (closing only hides it), at the latest
        /// when a link or replay starts: it gives each outdoor unit's row its Model as the row
        /// comes, so it must exist before the first unit. It works on the report data service's
        /// tables, which InstallReport reads too.
        /// </summary>
        private void CreateReportWizard()
        {
            if (_reportWizardDialog != null) return;
            _reportWizardDialog = new ReportWizardDialog(ServiceManager.ReportDataService.ReportDataSet, ServiceManager.CurrentProject.IsTestRunSupport);
            _reportWizardDialog.Owner = _mainFrame;
            _reportWizardDialog.ReportButtonPressed += ReportWizardDialog_ReportButtonPressed;
            _reportWizardDialog.VisibleChanged += (sender, e) =>
            {
                if (!_reportWizardDialog.Visible) _ribbonController.FeedBackReportWizardClosed();
            };
        }

        /// <summary>
        /// Shows the wizard from its first page.
        /// </summary>
        private void ShowReportWizard()
        {
            CreateReportWizard();
            _reportWizardDialog.Initialize(ServiceManager.CurrentProject.IsTestRunSupport);
            // The rows to show depend on the units and results present now.
            _reportWizardDialog._uiTestRunResultGrid.AdjustRowDisplay();
            _ribbonController.FeedBackReportWizardOpened();
            _reportWizardDialog.Show();
            _reportWizardDialog.Activate();
        }

        /// <summary>
        /// Pictures each page of the wizard into an InstallReport, one page each, and runs it; the
        /// report then asks where to save the PDF.
        /// </summary>
        private void ReportWizardDialog_ReportButtonPressed(object sender, EventArgs e)
        {
            ReportWizardDialog dialog = _reportWizardDialog;
            ReportWizardDisplayStage shownStage = dialog._displayStage;
            InstallReport report = new InstallReport();

            dialog._displayStage = ReportWizardDisplayStage.InstallationDisplay;
            dialog.DisplayStageUI();
            report.AddBitmapPanel(Picture(dialog._uiInstallationGrid), false, LocalText.GetInstance().GetAppText("DlgInstallReport_Installation"));

            report.AddPageBreak();
            dialog._displayStage = ReportWizardDisplayStage.DeviceDisplay;
            dialog.DisplayStageUI();
            // The outdoor grid above the indoor grid, each whole.
            Bitmap outdoor = Picture(dialog._uiOutdoorInfoGrid);
            Bitmap indoor = Picture(dialog._uiIndoorInfoGrid);
            Bitmap devices = new Bitmap(Math.Max(outdoor.Width, indoor.Width), outdoor.Height + dialog._uiIndoorInfoGrid.Top - dialog._uiOutdoorInfoGrid.Bottom + indoor.Height);
            using (Graphics graphics = Graphics.FromImage(devices))
            {
                graphics.Clear(dialog._uiInstallInfoPanel.BackColor);
                graphics.DrawImage(outdoor, 0, 0);
                graphics.DrawImage(indoor, 0, devices.Height - indoor.Height);
            }
            report.AddBitmapPanel(devices, false, LocalText.GetInstance().GetAppText("DlgInstallReport_Device"));

            if (ServiceManager.CurrentProject.IsTestRunSupport)
            {
                report.AddPageBreak();
                dialog._displayStage = ReportWizardDisplayStage.AutoCheckResult;
                dialog.DisplayStageUI();
                report.AddBitmapPanel(Picture(dialog._uiTestRunResultGrid._ultraGrid), false, LocalText.GetInstance().GetAppText("DlgInstallReport_AutoCheckResult"));
            }

            dialog._displayStage = shownStage;
            dialog.DisplayStageUI();
            report.Run();
            report.Dispose();
        }

        /// <summary>
        /// The grid whole: for the picture its columns take the width of their texts, and it is
        /// made as large as its columns and rows, with no scroll bars, from its first column.
        /// </summary>
        private static Bitmap Picture(UltraGrid grid)
        {
            Size size = new Size(grid.RowHeadersVisible ? grid.RowHeadersWidth : 0, grid.ColumnHeadersVisible ? grid.ColumnHeadersHeight : 0);
            foreach (UltraGridColumn column in grid.DisplayLayout.Bands[0].Columns)
            {
                column.PerformAutoResize(PerformAutoSizeType.VisibleRows);
                column.Width = Math.Max(column.Width, column.MinWidth);
                if (!column.Hidden) size.Width += column.Width;
            }
            foreach (DataGridViewRow row in ((DataGridView)grid).Rows)
            {
                if (row.Visible) size.Height += row.Height;
            }
            Size shownSize = grid.Size;
            ScrollBars shownScrollBars = grid.ScrollBars;
            grid.ScrollBars = ScrollBars.None;
            // Mono's grid scrolls to its scroll bars' places whenever it is resized.
            foreach (ScrollBar scrollBar in grid.Controls.OfType<ScrollBar>())
            {
                scrollBar.Value = 0;
            }
            grid.Size = size + new Size(3, 3);
            Bitmap bitmap = new Bitmap(grid.Width, grid.Height);
            DrawWithChildren(grid, bitmap, Point.Empty);
            grid.ScrollBars = shownScrollBars;
            grid.Size = shownSize;
            return bitmap;
        }

        /// <summary>
        /// Draws the control and then its visible children over it, back to front: Mono's
        /// DrawToBitmap draws the control alone.
        /// </summary>
        private static void DrawWithChildren(Control control, Bitmap bitmap, Point location)
        {
            control.DrawToBitmap(bitmap, new Rectangle(location, control.Size));
            for (int i = control.Controls.Count - 1; i >= 0; i--)
            {
                Control child = control.Controls[i];
                if (child.Visible) DrawWithChildren(child, bitmap, new Point(location.X + child.Left, location.Y + child.Top));
            }
        }

        /// <summary>
        /// Shows the test-run results of the outdoor units present, in a window of its own owned
        /// by the main window.
        /// </summary>
        private void ShowAutoStartUpResult()
        {
            if (_autoStartUpResultForm == null || _autoStartUpResultForm.IsDisposed)
            {
                _autoStartUpResultGrid = new TestRunResultGrid();
                _autoStartUpResultGrid.Dock = DockStyle.Fill;
                _autoStartUpResultGrid._ultraGrid.DataSource = ServiceManager.ReportDataService.TestRunResultDataSet.TestRunResultTable;
                _autoStartUpResultGrid._ultraGrid.Text = LocalText.GetInstance().GetAppText("Idiom_Result");
                _autoStartUpResultGrid._ultraGrid.DisplayLayout.Bands[0].Columns["InspectFactor"].Header.Caption = LocalText.GetInstance().GetAppText("TestRun_InspectFactor");
                _autoStartUpResultGrid.SortColumn();

                _autoStartUpResultForm = new Form();
                _autoStartUpResultForm.Text = Localizer.GetInstance()["TestRun_Result"];
                _autoStartUpResultForm.ClientSize = new Size(640, 560);
                _autoStartUpResultForm.StartPosition = FormStartPosition.CenterParent;
                _autoStartUpResultForm.Controls.Add(_autoStartUpResultGrid);
                _autoStartUpResultForm.Owner = _mainFrame;
            }
            // One column per outdoor unit present.
            foreach (UltraGridColumn column in _autoStartUpResultGrid._ultraGrid.DisplayLayout.Bands[0].Columns)
            {
                if (StringConvert.IsNumber(column.Key))
                {
                    column.Hidden = !ServiceManager.DeviceUnitService.HasDevice(Convert.ToInt32(column.Key));
                }
            }
            _autoStartUpResultGrid.AdjustRowDisplay();
            _autoStartUpResultForm.Show();
            _autoStartUpResultForm.Activate();
        }
    }
}
