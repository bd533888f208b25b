/*
 * Drives the communication service with hand-built frames and checks what the rest of the program
 * makes of them. Each test calls StartServices, then pushes bytes through
 * CommunicationService.ReceiveBytes, and reads the results back from DeviceUnitService,
 * DisplayService, ReplayService or DeviceErrorHistoryService through ServiceManager, or catches
 * them from their events. Frame takes the sender, the destination and the mode, followed by the
 * data bytes, as the packet asserts in the check-byte test show.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using TalbeNia.Service;
using TalbeNia.Shared;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class CommunicationTests
    {
        // Outdoor 0xC8: capacity 10 HP, "Auto Check", refrigerant check completed; versions.
        // Indoor 0x00: on, cooling, 24 degrees, fan mid; model FCU, capacity 3.6 kW.
        private static readonly byte[][] SampleFrames =
        {
            Frame(0xC8, 0x00, 0x20, 10, 3, 1, 0),
            Frame(0xC8, 0x00, 0x21, 13, 2, 6, 12, 11, 30),
            Frame(0x00, 0xC8, 0x40, 1, 0x02, 24, 4),
            Frame(0x00, 0xC8, 0x41, 51, 36, 36),
        };

        /// <summary>
        /// Subscribes to EntityReceived and returns a list that grows as entities arrive, one text
        /// per entity in the form "sender type ID=data", with the sender as a plain number (sender
        /// 0x01 gives "1 IndoorUnit 2050=1"). The handler is never removed, so the list keeps
        /// filling for the rest of the test; the replay test relies on this to compare recording
        /// and replay in one list.
        /// </summary>
        private static List<string> CollectEntities(CommunicationService communication)
        {
            List<string> entities = new List<string>();
            communication.EntityReceived += (sender, e) =>
                entities.Add(e.DataEntity.SenderAddress + " " + e.DataEntity.DeviceType + " " + e.DataEntity.ID + "=" + e.DataEntity.Data);
            return entities;
        }

        [Fact]
        public void FramesDecodeByTheRuleIntoDeviceUnitsAndTheDisplay()
        {
            StartServices();
            List<DataEntity> displayed = new List<DataEntity>();
            EventHandler<DataEntityEventArgs> onDisplay = (sender, e) => displayed.Add(e.DataEntity);
            // The display handler is detached in finally, so it does not outlive this test even if
            // a frame throws.
            ServiceManager.DisplayService.DataEntityUpdated += onDisplay;
            try
            {
                foreach (byte[] frame in SampleFrames)
                {
                    ServiceManager.CommunicationService.ReceiveBytes(frame, DateTime.Now);
                }
            }
            finally
            {
                ServiceManager.DisplayService.DataEntityUpdated -= onDisplay;
            }

            DeviceUnit outdoor = ServiceManager.DeviceUnitService.GetDeviceUnit(0xC8);
            Assert.Equal("OutdoorUnit", outdoor.DeviceType);
            Assert.Equal(1, outdoor.UserAddress);
            Assert.Equal(10, outdoor.DataEntities["807"].Data);
            Assert.Equal("Auto Check", outdoor.DataEntities["802"].Data);
            Assert.Equal(1, outdoor.DataEntities["RefrigerantResult"].NumericValue);
            // The version bytes 13, 2, 6 are joined with dashes and padded to two digits in
            // PresentData: "13-02-06".
            Assert.Equal("13-02-06", outdoor.DataEntities["Outdoor_MicomVersion"].PresentData);
            Assert.Equal("12-11-30", outdoor.DataEntities["Outdoor_SubMicomVersion"].PresentData);

            DeviceUnit indoor = ServiceManager.DeviceUnitService.GetDeviceUnit(0x00);
            Assert.Equal("IndoorUnit", indoor.DeviceType);
            Assert.Equal(0, indoor.UserAddress);
            Assert.Equal(1, indoor.DataEntities["CK0001"].NumericValue);
            // The single byte 0x02 is split into flags: 2051 reads 1 and 2050 reads 0. The next
            // test sends 0x01 and expects 2050=1.
            Assert.Equal(1, indoor.DataEntities["2051"].NumericValue);
            Assert.Equal(0, indoor.DataEntities["2050"].NumericValue);
            Assert.Equal(24, indoor.DataEntities["CK0003"].PresentData);
            Assert.Equal(MeasureType.Celsius, indoor.DataEntities["CK0003"].Unit);
            // Data holds the item text and NumericValue holds the raw number behind it: fan byte 4
            // reads as "Mid" and 4.
            Assert.Equal("Mid", indoor.DataEntities["CK0004"].Data);
            Assert.Equal(4, indoor.DataEntities["CK0004"].NumericValue);
            // Model byte 51 shows as the item text "FCU" in PresentData while NumericValue keeps
            // 51; a byte of 36 is scaled to 3.6 in 406 and stays NUMERIC.
            Assert.Equal("FCU", indoor.DataEntities["Model"].PresentData);
            Assert.Equal(51, indoor.DataEntities["Model"].NumericValue);
            Assert.Equal(3.6, indoor.DataEntities["406"].Data);
            Assert.Equal(DataEntityType.NUMERIC, indoor.DataEntities["406"].Type);

            // Decoded entities also reach the display: its event fired for both units, and the
            // gadget entity for the outdoor version formats to the same text as PresentData.
            Assert.Contains(displayed, d => d.SenderAddress == 0xC8 && d.ID == "Outdoor_MicomVersion");
            Assert.Contains(displayed, d => d.SenderAddress == 0x00 && d.ID == "CK0003");
            Assert.Equal("13-02-06", ServiceManager.DisplayService.GetGadgetEntity(new DisplayKEY(0xC8, "Outdoor_MicomVersion")).ToString());
        }

        [Fact]
        public void AFrameWithABadCheckByteIsDropped()
        {
            StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            List<string> entities = CollectEntities(communication);
            List<PacketReceivedEventArgs> packets = new List<PacketReceivedEventArgs>();
            communication.PacketReceived += (sender, e) => packets.Add(e);

            // One bit is flipped at index 12. The stream is a stray 0x34 byte, then the corrupt
            // frame, then a good frame, all in one call, so the receiver must get past both the
            // junk and the bad frame and still find the good one.
            byte[] corrupt = Frame(0x00, 0xC8, 0x40, 1, 0x02, 24, 4);
            corrupt[12] ^= 0x01;
            byte[] good = Frame(0x01, 0xC8, 0x40, 0, 0x01, 20, 0);
            byte[] stream = new byte[corrupt.Length + good.Length + 1];
            stream[0] = 0x34;
            corrupt.CopyTo(stream, 1);
            good.CopyTo(stream, 1 + corrupt.Length);
            communication.ReceiveBytes(stream, DateTime.Now);

            // Only the good frame becomes a packet, and the dropped frame's sender 0x00 gets
            // neither an entity nor a device.
            Assert.Single(packets);
            Assert.Equal(0x01, packets[0].SenderAddress);
            Assert.Equal(0xC8, packets[0].DestAddress);
            Assert.Equal(0x40, packets[0].Mode);
            Assert.DoesNotContain(entities, e => e.StartsWith("0 "));
            Assert.Contains("1 IndoorUnit 2050=1", entities);
            Assert.False(ServiceManager.DeviceUnitService.HasDevice(0x00));
        }

        [Fact]
        public void ARecordingMadeByTheBackupReplaysIntoTheSameEntitiesAtItsPace()
        {
            Project project = StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            List<string> recorded = CollectEntities(communication);

            communication.Status = CommunicationStatus.Connected;
            // The status is set to Connected by hand before StartBackupData. The returned path is
            // the recording file, which is deleted in finally.
            string path = communication.StartBackupData();
            try
            {
                DateTime start = DateTime.Now;
                for (int i = 0; i < SampleFrames.Length; i++)
                {
                    // Timestamps are spaced 100 ms apart (0, 100, 200, 300 ms), so a replay at the
                    // recorded pace spans about 300 ms; the check below asks for at least 250 ms,
                    // which leaves 50 ms of slack.
                    communication.ReceiveBytes(SampleFrames[i], start.AddMilliseconds(100 * i));
                }
                communication.StopBackupData();
                communication.Close();
                Assert.True(FileControl.ValidDVRFile(path));

                // Resetting device units and reserved words makes the replay rebuild entities from
                // nothing. replayedFrom marks where the entities collected during recording end,
                // since the same handler keeps appending during replay.
                ServiceManager.DeviceUnitService.Initialize();
                ServiceManager.ReservedWordService.Initialize();
                int replayedFrom = recorded.Count;
                ManualResetEvent ended = new ManualResetEvent(false);
                ServiceManager.ReplayService.ReplayStateChanged += (sender, e) =>
                {
                    if (e.EventType == ReplayActionType.StopButtonClick) ended.Set();
                };
                // Load reads the file and its project key before Open starts playback as
                // FileReplay. The end of playback shows up as a StopButtonClick state change,
                // which the test waits for at most 5 s.
                Assert.True(ServiceManager.ReplayService.Load(path));
                Assert.Equal("DVM S", ServiceManager.ReplayService.ProjectKey);

                Stopwatch watch = Stopwatch.StartNew();
                Assert.True(communication.Open(project, CommunicationType.FileReplay, 0));
                Assert.True(ended.WaitOne(5000));
                Assert.True(watch.ElapsedMilliseconds >= 250);
                // When the recording runs out, the status is ReplayPaused rather than closed, and
                // the replayed half of recorded must match the first half entry by entry.
                Assert.Equal(CommunicationStatus.ReplayPaused, communication.Status);

                Assert.Equal(recorded.GetRange(0, replayedFrom), recorded.GetRange(replayedFrom, recorded.Count - replayedFrom));
                Assert.Equal("13-02-06", ServiceManager.DeviceUnitService.GetDeviceUnit(0xC8).DataEntities["Outdoor_MicomVersion"].Data);
            }
            finally
            {
                // Close is repeated in finally, so a failed assert still closes the service and
                // removes the recording.
                communication.Close();
                File.Delete(path);
            }
        }

        [Fact]
        public void TheHistoryAnswersRunTheErrorCodeKeyOperationKeyResetChain()
        {
            StartServices();
            List<EepromHistory> histories = null;
            // The handler keeps the records only when the download is reported finished, so
            // histories stays null if the chain stops early.
            ServiceManager.DeviceErrorHistoryService.StateChanged += (sender, e) =>
            {
                if (e.State == DeviceErrorHistoryServiceState.EepromRecordDownloadFinished) histories = (List<EepromHistory>)e.Parameter;
            };

            // Answers are taken only while the serial line is open.
            ServiceManager.CommunicationService.Status = CommunicationStatus.Connected;
            // Asking for the error-code history sets the expected packet type. Each answer below
            // then moves it on, from error codes to key operations to key resets and back to
            // general.
            ServiceManager.DeviceErrorHistoryService.RequestErrorCodeHistory();
            Assert.Equal(ReceivePacketType.ErrorcodeHistoryPacket, ServiceManager.CommunicationService.ReceivePacketType);
            // Two records (unit 0x00, E101; unit 0xC8, E557), then the last frame with one more.
            ServiceManager.CommunicationService.ReceiveBytes(Frame(0xC8, 0xD0, 0x65, 2, 0x00, 101, 0, 0xC8, 0x2D, 0x02), DateTime.Now);
            // In these frames each code is sent low byte first: 101, 0 gives E101, and 0x2D, 0x02
            // gives 0x2D + 2 × 256 = 557, which is E557.
            ServiceManager.CommunicationService.ReceiveBytes(Frame(0xC8, 0xD0, 0x65, 0x81, 0x01, 0x2D, 0x02), DateTime.Now);
            Assert.Equal(ReceivePacketType.KeyOperationHistoryPacket, ServiceManager.CommunicationService.ReceivePacketType);
            ServiceManager.CommunicationService.ReceiveBytes(Frame(0xC8, 0xD0, 0x66, 0x83, 0x0D, 0x15, 0x99), DateTime.Now);
            Assert.Equal(ReceivePacketType.KeyResetHistoryPacket, ServiceManager.CommunicationService.ReceivePacketType);
            // The key-reset answer carries 0x2C, 0x01, that is 44 + 256 = 300, which is asserted
            // as the reset count of the first record.
            ServiceManager.CommunicationService.ReceiveBytes(Frame(0xC8, 0xD0, 0x67, 0, 0x2C, 0x01), DateTime.Now);

            Assert.NotNull(histories);
            Assert.Equal(3, histories.Count);
            // Address is kept as text, so unit 0x00 reads "0".
            Assert.Equal("0", histories[0].Address);
            Assert.Equal("E101", histories[0].ErrorCode);
            Assert.Equal("E557", histories[1].ErrorCode);
            Assert.Equal("No Key", histories[2].KeyMode);
            Assert.Equal("300", histories[0].ResetCount);
            // After the key resets, the packet type is back to general and the line is closed.
            Assert.Equal(ReceivePacketType.GeneralPacket, ServiceManager.CommunicationService.ReceivePacketType);
            ServiceManager.CommunicationService.Close();
        }
    }
}
