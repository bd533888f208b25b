/*
 * Checks the report side: the site-info and test-run tables that ReportDataService fills, the
 * wizard's field checks and close handling, the PDF file name, and a full PDF creation from the
 * main window. Frames fed to the communication service update the tables. Rows are found through
 * the localized texts from Localizer and LocalText, because the code matches rows by those texts.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using TalbeNia.Service;
using TalbeNia.Shared;
using TalbeNia.View;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class ReportTests
    {
        private static ReportDataSet.SiteInfoTableRow SiteRow(string itemText)
        {
            // Finds a site-info row by its localized item text; Single fails the test if no row
            // has it, or more than one does.
            return ServiceManager.ReportDataService.ReportDataSet.SiteInfoTable.Cast<ReportDataSet.SiteInfoTableRow>()
                .Single(r => r.ItemStringKey == itemText);
        }

        [Fact]
        public void ReportDataServiceFillsTheTemplatesWithTextsTheResultGridMatchesAndWithUnitData()
        {
            StartServices();
            ReportDataService report = ServiceManager.ReportDataService;

            ReportDataSet.SiteInfoTableRow siteName = SiteRow(Localizer.GetInstance()["Report_SiteInfo_SiteName"]);
            Assert.Equal(Localizer.GetInstance()["Report_SiteInfo_BasicInfo"], siteName.CategoryStringKey);
            Assert.True(siteName.Required && siteName.CanEdit);
            // The wizard knows the date row only by this text.
            Assert.Contains(report.ReportDataSet.SiteInfoTable.Cast<ReportDataSet.SiteInfoTableRow>(),
                r => r.ItemStringKey.Contains("(yyyymmdd)") && r.Required && r.CanEdit);

            // TestRunResultGrid shows and hides rows by comparing them with the .lang texts.
            string[] factorsTheGridLooksFor =
            {
                "HotGasValve", "OilGasValve", "HighPressure", "LowPressure", "MonoUnitPressure", "OperMode", "MainEev",
                "CurrentComp2", "CurrentComp3", "RunComp1", "RunComp2", "RunComp3", "PwmValve", "LiquidValve", "OutdoorSensor"
            };
            var rows = report.TestRunResultDataSet.TestRunResultTable.Cast<TestRunResultDataSet.TestRunResultTableRow>().ToList();
            // Each factor's .lang text must be non-empty and name exactly one row, since the grid
            // finds its rows by that text.
            foreach (string factor in factorsTheGridLooksFor)
            {
                string text = LocalText.GetInstance().GetAppText("TestRun_Factor_" + factor);
                Assert.NotEqual("", text);
                Assert.Single(rows, r => r.InspectFactor == text);
            }

            // Outdoor 0xC8: 10 HP, cooling; auto check: all components OK, mode cool.
            foreach (byte[] frame in new[] { Frame(0xC8, 0x00, 0x20, 10, 3, 1, 0), Frame(0xC8, 0x00, 0x23, 0, 0, 1, 2, 20, 50, 60, 0) })
            {
                // Fed straight to the service, as Line.Receive does.
                ServiceManager.CommunicationService.ReceiveBytes(frame, DateTime.Now);
            }
            // One outdoor unit of 10 HP has been counted.
            Assert.Equal("1", SiteRow(Localizer.GetInstance()["Report_SiteInfo_OutdoorNumber"]).Value);
            Assert.Equal("10", SiteRow(Localizer.GetInstance()["Report_SiteInfo_OutdoorTotalHP"]).Value);
            // Column "200" is the address 0xC8 in decimal, and the auto check marks the main EEV
            // OK there; column "201" stays empty since no unit reported at that address.
            Assert.Equal("OK", rows.Single(r => r["ProtocolID"].Equals("AutoCheck_MainEev"))["200"]);
            Assert.Equal("", rows.Single(r => r["ProtocolID"].Equals("AutoCheck_MainEev"))["201"]);
        }

        [Fact]
        public void WizardFlagsEmptyRequiredFieldsAndDatesNotWrittenAsYyyymmdd()
        {
            StartServices();
            ReportDataSet data = ServiceManager.ReportDataService.ReportDataSet;
            ReportDataSet.SiteInfoTableRow siteName = SiteRow(Localizer.GetInstance()["Report_SiteInfo_SiteName"]);
            ReportDataSet.SiteInfoTableRow date = data.SiteInfoTable.Cast<ReportDataSet.SiteInfoTableRow>().Single(r => r.ItemStringKey.Contains("(yyyymmdd)"));
            // Cleared to DBNull before the dialog is built, so the dialog must flag it at once.
            siteName["Value"] = DBNull.Value;
            string required = LocalText.GetInstance().GetAppText("TestRun_Required");
            string dateFormat = LocalText.GetInstance().GetAppText("TestRun_DateFormat");

            using (ReportWizardDialog dialog = new ReportWizardDialog(data, true))
            {
                // Closed by the user it is only hidden; an application exit closes it.
                Assert.True(CloseCancelled(dialog, CloseReason.UserClosing));
                Assert.False(CloseCancelled(dialog, CloseReason.ApplicationExitCall));

                // The error is the .lang "TestRun_Required" text; it clears when a value is set
                // and comes back for "".
                Assert.Equal(required, siteName.GetColumnError("Value"));
                siteName.Value = "Plant 1";
                Assert.Equal("", siteName.GetColumnError("Value"));
                siteName.Value = "";
                Assert.Equal(required, siteName.GetColumnError("Value"));

                // A date with dashes and no leading zero is flagged; eight digits pass.
                date.Value = "2024-1-31";
                Assert.Equal(dateFormat, date.GetColumnError("Value"));
                date.Value = "20240131";
                Assert.Equal("", date.GetColumnError("Value"));
            }
        }

        [Fact]
        public void ReportFileNameTakesSiteAndLocationAndAllowsThemEmpty()
        {
            Project project = StartServices();
            ReportDataSet.SiteInfoTableRow siteName = SiteRow(Localizer.GetInstance()["Report_SiteInfo_SiteName"]);
            ReportDataSet.SiteInfoTableRow location = SiteRow(Localizer.GetInstance()["Report_SiteInfo_OutdoorUnitLocation"]);
            InstallReport report = new InstallReport();

            siteName.Value = "A/B";
            location.Value = "Roof";
            // The '/' in "A/B" becomes a space, and a space joins site and location after the date
            // and time, giving "A B Roof" before the regional name.
            Assert.Matches(@"^\d{4}\.\d\d\.\d\d_\d\d\.\d\d_A B Roof_" + Regex.Escape(project.RegionalName) + "_.*\\.pdf$", report.GenerateFileName());

            siteName["Value"] = DBNull.Value;
            location.Value = "";
            // With both empty the joining space still remains, giving "_ _".
            Assert.Matches(@"^\d{4}\.\d\d\.\d\d_\d\d\.\d\d_ _" + Regex.Escape(project.RegionalName) + "_.*\\.pdf$", report.GenerateFileName());
        }

        [Fact]
        public void CreateReportSavesAPdfWithAPagePerWizardPage()
        {
            MainFrame program = StartProgram();
            // An outdoor info frame and a 0x41 frame from 0x00 to 0xC8 give the report a unit.
            Receive(Frame(0xC8, 0x00, 0x20, 10, 3, 1, 0), Frame(0x00, 0xC8, 0x41, 51, 36, 36));
            ToolStripItem wizardTool = Tool(program, "Report Wizard");
            wizardTool.Enabled = true;
            wizardTool.PerformClick();
            // The wizard is not modal: it stays open and is found among the open forms.
            ReportWizardDialog wizard = Application.OpenForms.OfType<ReportWizardDialog>().Single();
            // Jumping straight to the auto check stage shows the page with the create button.
            wizard._displayStage = ReportWizardDisplayStage.AutoCheckResult;
            wizard.DisplayStageUI();
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "S-NET pro", "Report");
            // Listed first so the new PDF can be told apart from those already there.
            string[] before = Directory.Exists(folder) ? Directory.GetFiles(folder, "*.pdf") : new string[0];

            // The report asks where to save it: the name it suggests, in the report folder, is taken.
            Timer user = new Timer();
            // Every 200 ms the tick looks for the save dialog and returns until it is open, then
            // presses Save once.
            user.Interval = 200;
            user.Tick += (sender, e) =>
            {
                Form save = Application.OpenForms.Cast<Form>().FirstOrDefault(form => form.Text == "Save File");
                if (save == null) return;
                user.Stop();
                save.Controls.OfType<Button>().Single(button => button.Text == "Save").PerformClick();
            };
            user.Start();
            // The click returns only after the save dialog has closed.
            wizard._uiCreateReportButton.PerformClick();
            user.Dispose();
            // Hidden rather than closed, as a user close would do.
            wizard.Hide();

            // Except and Single fail the test unless exactly one new PDF appeared.
            string pdf = Directory.GetFiles(folder, "*.pdf").Except(before).Single();
            try
            {
                string text = Encoding.ASCII.GetString(File.ReadAllBytes(pdf));
                Assert.StartsWith("%PDF", text);
                // Installation, devices and the auto check result.
                Assert.Equal(3, Regex.Matches(text, @"/Type\s*/Page\b(?!s)").Count);
            }
            finally
            {
                // Deleted in finally so the report folder keeps only the files it had before.
                File.Delete(pdf);
            }
        }
    }
}
