/*
 * Tests the remote control: the control frames RemoconController builds, the remote window's close
 * handling through Line.CloseCancelled, and the set-temperature steps, which stop at 18 and 30 and
 * turn 0 into 18.
 */
using System;
using System.Windows.Forms;
using TalbeNia.Controller;
using Xunit;
using static TalbeNia.Tests.Line;
using Action = TalbeNia.View.Action;

namespace TalbeNia.Tests
{
    public class RemoconTests
    {
        [Fact]
        public void ControlFramesCarryTheSettingTheUnitAndTheLock()
        {
            // Three units, 0x00 to 0x02, each with a different setting and lock flag, so unit,
            // setting and lock each show in the expected bytes.
            string[] frames =
            {
                Hex(RemoconController.BuildControlFrame(0x00, Action.FanSpeed, "high", false)),
                Hex(RemoconController.BuildControlFrame(0x01, Action.ACMode, "heat", true)),
                Hex(RemoconController.BuildControlFrame(0x02, Action.Power, "off", false)),
            };

            // D0 names the settings carried (0x10 the remote lock, with D5, is always there).
            Assert.Equal(new[]
            {
                "32 D0 00 B0 14 00 A0 00 00 00 00 00 D4 34",   // fan speed high: D2 bits 5-7 = 5
                "32 D0 01 B0 12 00 00 84 00 01 00 00 F6 34",   // heat: D3 = 0x80 | 4; locked
                "32 D0 02 B0 11 00 00 00 00 00 00 00 73 34",   // power off: D1 = 0
            }, frames);
        }

        [Fact]
        public void TheRemoteIsHiddenWhenTheUserClosesItAndClosedOnExit()
        {
            StartServices();
            // The using block disposes the view, because the close check only runs the handler and
            // never closes the form.
            using (TalbeNia.View.RemoconView view = new TalbeNia.View.RemoconView(new RemoconController()))
            {
                // A user close is cancelled, so the window is only hidden; an exit call is not
                // cancelled.
                Assert.True(CloseCancelled(view, CloseReason.UserClosing));
                Assert.False(CloseCancelled(view, CloseReason.ApplicationExitCall));
            }
        }

        private static string Hex(byte[] frame)
        {
            // Writes the bytes as space-separated hex, the way the expected strings are written.
            return BitConverter.ToString(frame).Replace('-', ' ');
        }

        [Fact]
        public void SetTemperatureStepsWithin18To30()
        {
            RemoconController remocon = new RemoconController();
            Assert.Equal(25, remocon.SetTempUp(24));
            Assert.Equal(23, remocon.SetTempDown(24));
            // At the limits the value stays: 30 up is 30 and 18 down is 18.
            Assert.Equal(30, remocon.SetTempUp(30));
            Assert.Equal(18, remocon.SetTempDown(18));
            // No unit shown: the panel holds 0.
            Assert.Equal(18, remocon.SetTempUp(0));
            Assert.Equal(18, remocon.SetTempDown(0));
        }
    }
}
