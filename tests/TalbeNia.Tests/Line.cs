using System;
using System.Threading;
using TalbeNia.Service;
using TalbeNia.Shared;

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

        public static byte[] Frame(byte sender, byte receiver, byte command, params byte[] data)
        {
            byte[] frame = new byte[PacketDefinition.PACKETLENGTH];
            frame[0] = PacketDefinition.STARTMARK;
            frame[1] = sender;
            frame[2] = receiver;
            frame[3] = command;
            Array.Copy(data, 0, frame, 4, data.Length);
            frame[12] = frame[1];
            for (int i = 2; i <= 11; i++) frame[12] ^= frame[i];
            frame[13] = PacketDefinition.ENDMARK;
            return frame;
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
