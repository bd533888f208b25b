using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.Export.Pdf;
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
            foreach (string factor in factorsTheGridLooksFor)
            {
                string text = LocalText.GetInstance().GetAppText("TestRun_Factor_" + factor);
                Assert.NotEqual("", text);
                Assert.Single(rows, r => r.InspectFactor == text);
            }

            // Outdoor 0xC8: 10 HP, cooling; auto check: all components OK, mode cool.
            foreach (byte[] frame in new[] { Frame(0xC8, 0x00, 0x20, 10, 3, 1, 0), Frame(0xC8, 0x00, 0x23, 0, 0, 1, 2, 20, 50, 60, 0) })
            {
                ServiceManager.CommunicationService.ReceiveBytes(frame, DateTime.Now);
            }
            Assert.Equal("1", SiteRow(Localizer.GetInstance()["Report_SiteInfo_OutdoorNumber"]).Value);
            Assert.Equal("10", SiteRow(Localizer.GetInstance()["Report_SiteInfo_OutdoorTotalHP"]).Value);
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
            siteName["Value"] = DBNull.Value;
            string required = LocalText.GetInstance().GetAppText("TestRun_Required");
            string dateFormat = LocalText.GetInstance().GetAppText("TestRun_DateFormat");

            using (ReportWizardDialog dialog = new ReportWizardDialog(data, true))
            {
                Assert.Equal(required, siteName.GetColumnError("Value"));
                siteName.Value = "Plant 1";
                Assert.Equal("", siteName.GetColumnError("Value"));
                siteName.Value = "";
                Assert.Equal(required, siteName.GetColumnError("Value"));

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
            Assert.Matches(@"^\d{4}\.\d\d\.\d\d_\d\d\.\d\d_A B Roof_" + Regex.Escape(project.RegionalName) + "_.*\\.pdf$", report.GenerateFileName());

            siteName["Value"] = DBNull.Value;
            location.Value = "";
            Assert.Matches(@"^\d{4}\.\d\d\.\d\d_\d\d\.\d\d_ _" + Regex.Escape(project.RegionalName) + "_.*\\.pdf$", report.GenerateFileName());
        }

        [Fact]
        public void InstallReportWritesAPdfWithAPagePerPageBreak()
        {
            StartServices();
            InstallReport report = new InstallReport();
            report.AddBitmapPanel(new Bitmap(640, 480), false, "Installation");
            report.AddPageBreak();
            report.AddBitmapPanel(new Bitmap(640, 300), false, "Device");
            // ReportEnd would ask where to save; the test saves the document itself.
            typeof(ActiveReport).GetField("ReportEnd", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(report, null);
            report.Run();
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".pdf");

            new PdfExport().Export(report.Document, path);

            string pdf = Encoding.ASCII.GetString(File.ReadAllBytes(path));
            Assert.StartsWith("%PDF", pdf);
            Assert.Equal(2, Regex.Matches(pdf, @"/Type\s*/Page\b(?!s)").Count);
            File.Delete(path);
        }
    }
}
