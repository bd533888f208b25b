/*
 * Feeds hand-built EEPROM frames through the shared communication service and checks how the
 * error-history service turns them into a CSV, a raw frame log and in-memory tables. It also
 * checks where the CSV header puts the DVM S group labels. RecordFrames builds one record split
 * into frames, and this file and the refrigerant test both reuse it with DvmSValueCount. The
 * download test sends the request first, then a block start, the records and a block end. It
 * detaches its handler and closes the line in finally because the services are static and shared
 * between tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using TalbeNia.Service;
using TalbeNia.Shared;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class HistoryTests
    {
        /// <summary>
        /// Values in a DVM S record: 41 for each of 4 outdoor units, 4 for each of 64 indoor
        /// units, 3 for each of 16 MCUs.
        /// </summary>
        internal const int DvmSValueCount = 41 * 4 + 64 * 4 + 16 * 3;

        /// <summary>
        /// The 0x62 frames of one EEPROM record from 0xC8: 2024-07-02 14:05:31, the error, cooling,
        /// indoor capacity 15.5 kW, then the value i - 100 for the i-th key.
        /// </summary>
        internal static byte[][] RecordFrames(int errorCode, byte unit, int valueCount)
        {
            // Twelve header bytes: date and time, the error code low byte first, the unit, the
            // mode, then the capacity as a two-byte value in tenths of a kW (155 is 15.5).
            List<byte> record = new List<byte> { 24, 7, 2, 14, 5, 31, (byte)errorCode, (byte)(errorCode >> 8), unit, 1, 155, 0 };
            for (int i = 0; i < valueCount; i++)
            {
                // Each value is two bytes, low byte first; for i = 0 that is -100, stored as 0x9C
                // then 0xFF.
                record.Add((byte)(i - 100));
                record.Add((byte)((i - 100) >> 8));
            }
            List<byte[]> frames = new List<byte[]>();
            // Each frame carries a sequence byte and seven record bytes. With 468 values the
            // record is 12 + 936 = 948 bytes, so n runs from 0 to 135, giving 136 frames; the last
            // carries 3 bytes and zero padding.
            for (int n = 0; 7 * n < record.Count; n++)
            {
                byte[] data = new byte[8];
                // The byte cast keeps n whole, since n never passes 135.
                data[0] = (byte)n;
                for (int j = 0; j < 7 && 7 * n + j < record.Count; j++) data[1 + j] = record[7 * n + j];
                frames.Add(Frame(0xC8, 0xD0, 0x62, data));
            }
            return frames.ToArray();
        }

        [Fact]
        public void AnEepromDownloadWritesOneCsvRowPerRecordUnderItsLabelsAndTheRawFrames()
        {
            StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            communication.Status = CommunicationStatus.Connected;
            DeviceErrorHistoryService history = ServiceManager.DeviceErrorHistoryService;
            List<DeviceErrorHistoryServiceState> states = new List<DeviceErrorHistoryServiceState>();
            EventHandler<DeviceErrorHistoryStateEventArgs> onState = (sender, e) => states.Add(e.State);
            history.StateChanged += onState;
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            history.BaseInfo = new BackupInfo { BackupDirectory = folder, ModelName = "DVM S/AM", ModelKey = "DVM S", Version = "1.0" };
            try
            {
                // The answers follow the request in this order: a 0x60 start with 1, a 0x11 block,
                // the first record, a 0x31 block, the second record, then a 0x60 with 0.
                history.RequestErrorHistory();
                Receive(Frame(0xC8, 0xD0, 0x60, 1), Frame(0xC8, 0xD0, 0x11));
                // The first record is error 554 from unit 0xC8; the second is error 201 from unit
                // 0x00.
                Receive(RecordFrames(554, 0xC8, DvmSValueCount));
                Receive(Frame(0xC8, 0xD0, 0x31));
                Receive(RecordFrames(201, 0x00, DvmSValueCount));
                Receive(Frame(0xC8, 0xD0, 0x60, 0));

                // The whole exchange raises just these two state changes, in this order.
                Assert.Equal(new[] { DeviceErrorHistoryServiceState.DeviceResponded, DeviceErrorHistoryServiceState.DownloadFinished }, states.ToArray());
                // The folder name takes the model name with its '/' written as '_'.
                Assert.EndsWith("S-DVM S_AM-OutdoorHistory", history.BackupFolder);
                // Single fails the test unless exactly one EEPROM CSV was written; it is read in
                // code page 51949 so the Korean labels compare.
                string[] csv = File.ReadAllLines(Directory.GetFiles(history.BackupFolder, "*-DVM S_AM-EEPROM.csv").Single(), Encoding.GetEncoding(51949));
                // Eleven lines: the header lines, the group row at index 7, the label row at 8 and
                // one row per record at 9 and 10.
                Assert.Equal(11, csv.Length);
                Assert.Equal("Model: DVM S", csv[1]);
                // Column 46 is the 5 fixed columns plus the 41 values of Unit1, so Unit2's group
                // label sits above it.
                Assert.Equal("[Unit2]", csv[7].Split(',')[46]);
                string[] labels = csv[8].Split(',');
                string[] first = csv[9].Split(',');
                Assert.Equal(labels.Length, first.Length);
                // The five fixed columns: date and time, capacity 155, error 554, unit C8 in hex
                // and mode 1.
                Assert.Equal(new[] { "2024-07-02 14:05:31", "155", "554", "C8", "1" }, first.Take(5));
                Assert.Equal("201", csv[10].Split(',')[2]);
                // Unit2-고압 is value 41 + 11, EPIn1RoomTemp value 164 + 4.
                Assert.Equal("고압", labels[5 + 52]);
                // Column 57 holds value 52, so 52 - 100 = -48; column 5 + 168 holds value 168, so
                // 68.
                Assert.Equal("-48", first[5 + 52]);
                Assert.Equal("RoomT", labels[5 + 168]);
                Assert.Equal("68", first[5 + 168]);
                // The same -48 reaches the second data table under its unit-prefixed name, and
                // value 168, EPIn1's room temperature, reaches IndoorHistories[0][1].
                Assert.Equal("-48", history.ErrorDataTable[1].Rows[0]["Unit2-고압"]);
                Assert.Equal(68, history.IndoorHistories[0][1].RoomTemp);

                string[] raw = File.ReadAllLines(Directory.GetFiles(history.BackupFolder, "*-DVM S_AM-EEPROM.txt").Single());
                Assert.Equal("ModelName=DVM S", raw[1]);
                // Of the 276 frames received, 274 lines start with "RCV/".
                string[] frames = raw.Where(line => line.StartsWith("RCV/")).ToArray();
                // The two block starts and the two records of 136 frames each.
                Assert.Equal(2 + 2 * 136, frames.Length);
                // frames[1] is the first record's first frame: sequence 00, the date bytes 24, 7,
                // 2, 14, 5, 31 in hex, then 0x2A, the low byte of 554 (0x22A).
                Assert.EndsWith("\t32 C8 D0 62 00 18 07 02 0E 05 1F 2A 59 34 ", frames[1]);
            }
            finally
            {
                // The services are static and shared, so the handler is detached and the line
                // closed even when an assertion fails.
                history.StateChanged -= onState;
                communication.Close();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void TheDvmSGroupLabelsSitAboveTheFirstColumnOfTheirBlock()
        {
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            ErrorHistoryBackup backup = new ErrorHistoryBackup();
            try
            {
                // Creating and then closing the file writes only the header rows, which are read
                // back in code page 51949.
                backup.CreateExcelFile(path, "DVM S");
                backup.CloseExcelFile();
                string[] lines = File.ReadAllLines(path, Encoding.GetEncoding(51949));
                string[] groups = lines[0].Split(',');
                string[] labels = lines[1].Split(',');
                foreach (int column in new[] { 5, 46, 87, 128 })
                {
                    // Columns 5, 46, 87 and 128 give (column - 5) / 41 + 1 = 1 to 4, and each
                    // outdoor block opens with the same label.
                    Assert.Equal("[Unit" + ((column - 5) / 41 + 1) + "]", groups[column]);
                    Assert.Equal("운전모드", labels[column]);
                }
                // Indoor blocks start after the four outdoor blocks, at 5 + 164 = 169; MCU blocks
                // start after the 64 indoor blocks of 4, at 169 + 256 = 425.
                Assert.Equal("[IDU0]", groups[169]);
                Assert.Equal("RoomT", labels[169]);
                Assert.Equal("[MCU0]", groups[425]);
                Assert.Equal("InTemp", labels[425]);
                // The group row has a cell for every column: 5 + 468 = 473.
                Assert.Equal(5 + DvmSValueCount, groups.Length);
            }
            finally
            {
                // Deleted in finally so the temporary file goes even when an assertion fails.
                File.Delete(path);
            }
        }
    }
}
