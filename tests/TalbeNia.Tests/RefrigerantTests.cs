/*
 * Feeds a refrigerant-result download into the error-history service: a 0x64 start with 1, two
 * records, then a 0x64 with 0. It then hands the service's tables to RefrigerantResult. It reuses
 * HistoryTests.RecordFrames, whose value for the i-th key is i - 100, so each expected figure can
 * be traced from a key's index.
 */
using System;
using System.Collections.Generic;
using TalbeNia.Service;
using TalbeNia.Shared;
using Xunit;
using static TalbeNia.Tests.Line;

namespace TalbeNia.Tests
{
    public class RefrigerantTests
    {
        [Fact]
        public void ARefrigerantDownloadFillsTablesThatRefrigerantResultAverages()
        {
            StartServices();
            CommunicationService communication = ServiceManager.CommunicationService;
            DeviceErrorHistoryService history = ServiceManager.DeviceErrorHistoryService;
            List<DeviceErrorHistoryServiceState> states = new List<DeviceErrorHistoryServiceState>();
            EventHandler<DeviceErrorHistoryStateEventArgs> onState = (sender, e) => states.Add(e.State);
            history.StateChanged += onState;
            communication.Status = CommunicationStatus.Connected;
            try
            {
                history.RequestRefrigerantResult();
                Receive(Frame(0xC8, 0xD0, 0x64, 1));
                // Two records with the result 1 (Completed).
                Receive(HistoryTests.RecordFrames(1, 0xC8, HistoryTests.DvmSValueCount));
                // Both records are identical, so an average of the two equals either record's
                // value.
                Receive(HistoryTests.RecordFrames(1, 0xC8, HistoryTests.DvmSValueCount));
                Receive(Frame(0xC8, 0xD0, 0x64, 0));
            }
            finally
            {
                history.StateChanged -= onState;
                communication.Close();
            }

            // Checked after finally, when the handler is already detached; the list holds the two
            // states raised.
            Assert.Equal(new[] { DeviceErrorHistoryServiceState.DeviceResponded, DeviceErrorHistoryServiceState.RefrigerantDownloadFinished }, states.ToArray());
            RefrigerantResult result = new RefrigerantResult();
            result.GetInputData(history.ErrorDataTable, history.IndoorHistories);
            // The record's values are i - 100 for the i-th key: Unit1-고압 (12th, in 0.1 kgf/cm2),
            // Unit2-Comp수 (41 + 4th) and EPIn0RoomTemp (4 x 41 + 1st).
            Assert.Equal(-8.9, result._outdata[0].Pd, 6);
            Assert.Equal(-56, result._outdata[1].CompCount);
            Assert.Equal(64, result._indoorData[0].Tdb, 6);
        }
    }
}
