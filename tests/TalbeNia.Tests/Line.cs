using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using TalbeNia.Controller;
using TalbeNia.Service;
using TalbeNia.Shared;
using TalbeNia.View;

namespace TalbeNia.Tests
{
    /// <summary>
    /// The services of the program, started for a DVM S project as StartProject starts them, with
    /// the received bytes fed in directly instead of from a serial port.
    /// </summary>
    internal static class Line
    {
        public static Project StartServices()
        {
            ProgramFolder.Enter();
            if (ServiceManager.CommunicationService == null)
            {
                ServiceManager.Initialize();
            }
            // Events are then raised on the thread that feeds the bytes (or plays the recording);
            // the services' first start may have installed the Windows Forms context.
            SynchronizationContext.SetSynchronizationContext(null);
            Project project = ServiceManager.ConfigService.GetProjectByKey("DVM S");
            ServiceManager.CurrentProject = project;
            ServiceManager.CommunicationService.Close();
            ServiceManager.DeviceUnitService.Initialize();
            ServiceManager.ReservedWordService.Initialize();
            ServiceManager.CommunicationService.Start(project);
            return project;
        }

        private static MainFrame _program;

        /// <summary>
        /// The main window with its controller, as Program.Main makes them (once: the controller
        /// stays joined to static events), and the services started as above.
        /// </summary>
        public static MainFrame StartProgram()
        {
            if (_program == null)
            {
                ProgramFolder.Enter();
                _program = new MainFrame();
                new MainController(_program);
            }
            StartServices();
            return _program;
        }

        /// <summary>
        /// The ribbon's tool shown with this text.
        /// </summary>
        public static ToolStripItem Tool(MainFrame frame, string text)
        {
            return frame.Controls.OfType<TabControl>().Single().TabPages.Cast<TabPage>()
                .SelectMany(page => page.Controls.OfType<ToolStrip>()).SelectMany(strip => strip.Items.Cast<ToolStripItem>())
                .Single(item => item.Text == text);
        }

        public static byte[] Frame(byte sender, byte receiver, byte command, params byte[] data)
        {
            return CommunicationService.BuildFrame(sender, receiver, command, data);
        }

        /// <summary>
        /// Whether the form cancels a close for this reason, as its FormClosing handler decides.
        /// </summary>
        public static bool CloseCancelled(Form form, CloseReason reason)
        {
            FormClosingEventArgs e = new FormClosingEventArgs(reason, false);
            typeof(Form).GetMethod("OnFormClosing", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { e });
            return e.Cancel;
        }

        public static void Receive(params byte[][] frames)
        {
            foreach (byte[] frame in frames)
            {
                ServiceManager.CommunicationService.ReceiveBytes(frame, DateTime.Now);
            }
        }
    }
}
