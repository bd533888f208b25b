/*
 * xUnit tests that drive the service layer with received frames and then check what reaches the
 * Excel trend file, the display, the report and the error-history tables. Most tests call
 * StartServices first and read their services from the static ServiceManager, so those services
 * are shared across tests. Tests that subscribe to service events or set the thread culture undo
 * this in finally blocks, so later tests do not see their handlers or settings. Services that work
 * on Windows Forms timers only make progress while Pump runs the message loop.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using TalbeNia.Service;
using TalbeNia.Shared;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class ServiceTests
    {
        /// <summary>
        /// Runs the Windows Forms timers of this thread for the given time.
        /// </summary>
        private static void Pump(int milliseconds)
        {
            // The end is measured on the wall clock, so 2600 ms gives about 130 passes of DoEvents
            // plus a 20 ms sleep.
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < end)
            {
                // DoEvents dispatches the queued WM_TIMER messages of this thread, so timer
                // handlers run here on the test thread.
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        [Fact]
        public void ExcelRecordServiceWritesOneSheetPerDeviceThatNpoiReadsBack()
        {
            // The three frames below give device 0xC8 and device 0x00 something to record before
            // the Excel service starts.
            StartServices();
            // Outdoor 0xC8: 10 HP; versions. Indoor 0x00: on, cooling, 24 degrees.
            Receive(Frame(0xC8, 0x00, 0x20, 10, 3, 1, 0),
                    Frame(0xC8, 0x00, 0x21, 13, 2, 6, 12, 11, 30),
                    Frame(0x00, 0xC8, 0x40, 1, 0x02, 24, 4));
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);

            ExcelRecordService excel = ServiceManager.ExcelRecordService;
            excel.Start(new BackupInfo { BackupDirectory = folder, ModelName = "DVM S" });
            // Interval is set after Start. The test later needs at least two data rows, so the
            // record must be written at least twice during the 2.6 s pump.
            excel.Interval = 1;
            Pump(2600);
            excel.Stop();

            // The file name ends in the ModelName given to Start. The search covers subfolders
            // because the file is placed one folder down, in a folder named after today's date, as
            // the next assert checks.
            string[] files = Directory.GetFiles(folder, "*-DVM S-Trend.xls", SearchOption.AllDirectories);
            Assert.Single(files);
            Assert.Equal(DateTime.Now.ToString("yyyy-MM-dd"), Path.GetFileName(Path.GetDirectoryName(files[0])));
            HSSFWorkbook book;
            using (FileStream stream = File.OpenRead(files[0]))
            {
                book = new HSSFWorkbook(stream);
            }
            // Device 0xC8 gets the sheet "OutdoorUnit 1" and device 0x00 gets "IndoorUnit 0", with
            // the outdoor sheet first.
            Assert.Equal(2, book.NumberOfSheets);
            Assert.Equal("OutdoorUnit 1", book.GetSheetAt(0).SheetName);
            Assert.Equal("IndoorUnit 0", book.GetSheetAt(1).SheetName);

            ISheet sheet = book.GetSheetAt(0);
            List<GadgetEntity> entities = ServiceManager.DeviceUnitService.GetDeviceUnit(0xC8).GadgetEntities;
            Assert.Equal("Time", sheet.GetRow(0).GetCell(0).StringCellValue);
            // The header row has a Time cell followed by one cell per gadget entity of the device,
            // so 5 entities would give LastCellNum 6.
            Assert.Equal(entities.Count + 1, sheet.GetRow(0).LastCellNum);
            Assert.True(sheet.LastRowNum >= 2);
            // Adding 1 to the entity index turns it into the column index, because column 0 holds
            // the time.
            int capacity = entities.FindIndex(e => e.ProtocolID.ProtocolID == "807") + 1;
            int version = entities.FindIndex(e => e.ProtocolID.ProtocolID == "Outdoor_MicomVersion") + 1;
            Assert.Equal(entities[capacity - 1].Name, sheet.GetRow(0).GetCell(capacity).StringCellValue);
            for (int row = 1; row <= sheet.LastRowNum; row++)
            {
                Assert.True(DateUtil.IsCellDateFormatted(sheet.GetRow(row).GetCell(0)));
                Assert.Equal(DateTime.Today, sheet.GetRow(row).GetCell(0).DateCellValue.Value.Date);
                // The 0x20 frame carried 10, which shows as capacity 10. The 0x21 frame carried
                // 13, 2 and 6, which show as "13-02-06" with each part padded to two digits.
                Assert.Equal(10, sheet.GetRow(row).GetCell(capacity).NumericCellValue);
                Assert.Equal("13-02-06", sheet.GetRow(row).GetCell(version).StringCellValue);
            }
            Directory.Delete(folder, true);
        }

        [Fact]
        public void ReceivedEntitiesReachTheDisplayTheReportAndTheSumOfTheirId()
        {
            StartServices();
            List<DataEntity> displayed = new List<DataEntity>();
            EventHandler<DataEntityEventArgs> onDisplay = (sender, e) => displayed.Add(e.DataEntity);
            ServiceManager.DisplayService.DataEntityUpdated += onDisplay;
            try
            {
                // Indoor 0x00: 3.6 kW; indoor 0x01: 5.0 kW.
                Receive(Frame(0x00, 0xC8, 0x41, 51, 36, 36), Frame(0x01, 0xC8, 0x41, 51, 50, 50));
            }
            finally
            {
                ServiceManager.DisplayService.DataEntityUpdated -= onDisplay;
            }

            // The display is notified per sender, so each unit's 406 value appears with its own
            // SenderAddress.
            Assert.Contains(displayed, d => d.ID == "406" && d.SenderAddress == 0x01);
            // FindLast is used because the sum entity is announced again after each unit's value.
            // The last one holds 3.6 + 5.0 = 8.6.
            Assert.Equal(8.6, (double)displayed.FindLast(d => d.ID == "#SUM_406").Data, 6);
            Assert.Equal(8.6, double.Parse(ServiceManager.ReportDataService.GetOptionData("#SUM_406")), 6);
            // The display keeps the value of 5.0 kW, and its ToString gives "5".
            Assert.Equal("5", ServiceManager.DisplayService.GetGadgetEntity(new DisplayKEY(0x01, "406")).Value.ToString());

            // Where the decimal separator is a comma: indoor 0x00 now at 3.2 kW.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // Under de-DE the decimal separator is a comma. The new sum must still come out as 3.2
            // + 5.0 = 8.2, which shows that storing and summing the values does not depend on the
            // thread culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            ServiceManager.DisplayService.DataEntityUpdated += onDisplay;
            try
            {
                Receive(Frame(0x00, 0xC8, 0x41, 51, 32, 32));
            }
            finally
            {
                ServiceManager.DisplayService.DataEntityUpdated -= onDisplay;
                // The culture is restored in the finally block, so a failing assert cannot leave
                // de-DE in place for other tests on this thread.
                Thread.CurrentThread.CurrentCulture = culture;
            }
            Assert.Equal(8.2, (double)displayed.FindLast(d => d.ID == "#SUM_406").Data, 6);
        }

        [Fact]
        public void AGadgetMadeByItsCreateConditionAnnouncesItsEntities()
        {
            StartServices();
            List<string> added = new List<string>();
            EventHandler<GagetEntityEventArgs> onAdded = (sender, e) => added.Add(e.Value.ProtocolID.ToString());
            ServiceManager.DisplayService.GadgetEntityAdded += onAdded;
            try
            {
                // Outdoor 0xCF at refrigerant detection step 2: its "Step (of 8)" gadget is made.
                ServiceManager.DisplayService.UpdateDataEntity(new DataEntity { ID = "RefrigerantProcess", SenderAddress = 0xCF, Data = 2 });
            }
            finally
            {
                ServiceManager.DisplayService.GadgetEntityAdded -= onAdded;
            }
            // The announced ProtocolID is written as the protocol number joined to the entity ID
            // with an underscore.
            Assert.Contains("207_RefrigerantProcess", added);
        }

        [Fact]
        public void GadgetEntityShowsATemperatureConvertedToTheUsersUnit()
        {
            DataEntity celsius = new DataEntity { ID = "CK0003", Data = 25, Unit = MeasureType.Celsius };
            DataEntity halfDegree = new DataEntity { ID = "CK0003", Data = 25.5, Unit = MeasureType.Celsius };
            DataEntity power = new DataEntity { ID = "406", Data = 3.6, Unit = MeasureType.kW };

            // The Metric here asks for Fahrenheit. A Celsius reading of 25 becomes 25 × 9/5 + 32 =
            // 77, and the Value property holds the converted number.
            GadgetEntity fahrenheit = new GadgetEntity(new DisplayKEY(0x00, "CK0003"), new Metric { Temperature = MeasureType.Fahrenheit }, true);
            fahrenheit.HoldingDataEntity = celsius;
            Assert.Equal("77℉", fahrenheit.ToString());
            Assert.Equal(77.0, fahrenheit.Value);
            fahrenheit.HoldingDataEntity = halfDegree;
            // 25.5 °C becomes 45.9 + 32 = 77.9. Whole numbers print with the unit attached
            // directly ("77℉"), while fractional ones get a space before the unit.
            Assert.Equal("77.9 ℉", fahrenheit.ToString());
            fahrenheit.HoldingDataEntity = power;
            // Only temperatures are converted: a kW entity keeps its own unit and value.
            Assert.Equal("3.6 kW", fahrenheit.ToString());

            GadgetEntity metric = new GadgetEntity(new DisplayKEY(0x00, "CK0003"), new Metric(), true);
            metric.HoldingDataEntity = celsius;
            Assert.Equal("25℃", metric.ToString());
        }

        [Fact]
        public void EachErrorHistoryDownloadKeepsIndoorReadingsInStepWithTheTableRows()
        {
            StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            DeviceErrorHistoryService history = ServiceManager.DeviceErrorHistoryService;
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            // The status is set directly, without opening a port; the error-history requests here
            // expect a connected status.
            communication.Status = CommunicationStatus.Connected;
            // The EEPROM csv and txt go to the folder; model "None" writes no record layout.
            history.BaseInfo = new BackupInfo { BackupDirectory = folder, ModelName = "None", ModelKey = "None", Version = "1.0" };
            try
            {
                // The first download has two records and the second has one. The second must end
                // with one row, not three, which shows that each download replaces the tables
                // rather than adding to them.
                foreach (int records in new[] { 2, 1 })
                {
                    history.RequestErrorHistory();
                    // Frames from 0xC8 to 0xD0 surround the records: command 0x60 with 1 before
                    // them, then 0x11, and 0x60 with 0 after them.
                    Receive(Frame(0xC8, 0xD0, 0x60, 1), Frame(0xC8, 0xD0, 0x11));
                    for (int i = 0; i < records; i++)
                    {
                        // Record i: error E557 from unit 0x00.
                        Receive(HistoryTests.RecordFrames(557, 0x00, HistoryTests.DvmSValueCount));
                    }
                    Receive(Frame(0xC8, 0xD0, 0x60, 0));

                    Assert.Equal(records, history.ErrorDataTable[0].Rows.Count);
                    // One indoor history is kept for each table row, so the indoor readings stay
                    // in step with the rows.
                    Assert.Equal(records, history.IndoorHistories.Count);
                    Assert.Equal("557", history.ErrorDataTable[0].Rows[0]["Error Code"]);
                }
            }
            finally
            {
                // This runs even when an assert fails, so the communication service marked
                // Connected above is closed before other tests use the shared ServiceManager.
                communication.Close();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ASecondRequestReplacesThePendingTimeoutSoItIsReportedOnce()
        {
            StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            DeviceErrorHistoryService history = ServiceManager.DeviceErrorHistoryService;
            List<DeviceErrorHistoryServiceState> states = new List<DeviceErrorHistoryServiceState>();
            List<Exception> errors = new List<Exception>();
            EventHandler<DeviceErrorHistoryStateEventArgs> onState = (sender, e) => states.Add(e.State);
            // Exceptions thrown by timer handlers during DoEvents are raised through
            // Application.ThreadException, so they are collected here instead of passing unseen.
            ThreadExceptionEventHandler onError = (sender, e) => errors.Add(e.Exception);
            history.StateChanged += onState;
            Application.ThreadException += onError;
            communication.Status = CommunicationStatus.Connected;
            try
            {
                // No unit answers: each request waits 2 s for the start of the download.
                history.RequestErrorHistory();
                Pump(500);
                history.RequestRefrigerantResult();
                // The first request's 2 s wait would end at 2000 ms and the second's at 2500 ms,
                // both inside the 5200 ms pumped in total. Exactly one RequestTimeout therefore
                // means the second request replaced the first wait.
                Pump(4700);
            }
            finally
            {
                history.StateChanged -= onState;
                Application.ThreadException -= onError;
                communication.Close();
            }

            Assert.Empty(errors);
            Assert.Equal(DeviceErrorHistoryServiceState.RequestTimeout, Assert.Single(states));
        }
    }
}
