using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The indoor option writer (Indoor Option Writer in the ribbon): reads and writes an indoor
    /// unit's option codes through IndoorOptionPacketStateMachine. The frames are described at the
    /// top of Projects\RuleScript\ProtocolRule.xml.
    /// </summary>
    public partial class MainController
    {
        /// <summary>
        /// Hex digits of an option code: 12 for the general part and 12 for the extended part.
        /// </summary>
        internal const int IndoorOptionCodeLength = 24;

        private IndoorOptionDialog _indoorOptionDialog;
        private IndoorOptionPacketStateMachine _indoorOptionMachine = new IndoorOptionPacketStateMachine();
        private DeviceUnit _indoorOptionUnit;
        private Dictionary<IndoorOptionType, IndoorOptionCode> _indoorOptionCodes = new Dictionary<IndoorOptionType, IndoorOptionCode>();
        private Dictionary<IndoorOptionType, string> _indoorOptionCodesRead = new Dictionary<IndoorOptionType, string>();
        private CommunicationStatus _statusBeforeIndoorOption;
        private Timer _indoorOptionTimer;

        /// <summary>
        /// Shows the writer as a modal dialog listing the indoor units present now.
        /// </summary>
        private void ShowIndoorOptionWriter()
        {
            List<DeviceUnit> indoorUnits = ServiceManager.DeviceUnitService.GetDeviceGroup("IndoorUnit");
            _indoorOptionTimer = new Timer();
            // The longest a unit may take to answer one frame.
            _indoorOptionTimer.Interval = 3000;
            _indoorOptionTimer.Tick += (sender, e) => EndIndoorOption(false);
            using (_indoorOptionDialog = new IndoorOptionDialog(indoorUnits ?? new List<DeviceUnit>()))
            {
                _indoorOptionDialog.ReadRequested += (sender, e) => StartIndoorOption(IndoorOptionTask.Read);
                _indoorOptionDialog.WriteRequested += (sender, e) => StartIndoorOption(IndoorOptionTask.Write);
                ServiceManager.CommunicationService.PacketReceived += CommunicationService_IndoorOptionPacketReceived;
                _indoorOptionDialog.ShowDialog(_mainFrame);
                ServiceManager.CommunicationService.PacketReceived -= CommunicationService_IndoorOptionPacketReceived;
                if (_indoorOptionMachine.Request != null) EndIndoorOption(false);
            }
            _indoorOptionTimer.Dispose();
            _indoorOptionDialog = null;
        }

        /// <summary>
        /// Sends the entry frame for a read of all groups, or for a write of the ticked groups once
        /// each of their codes is valid; a wrong code is refused before anything is sent.
        /// </summary>
        private void StartIndoorOption(IndoorOptionTask task)
        {
            IndoorOptionDialog dialog = _indoorOptionDialog;
            if (dialog.SelectedUnit == null) return;

            IndoorOptionRequest request = new IndoorOptionRequest();
            request.Task = task;
            _indoorOptionCodes.Clear();
            _indoorOptionCodesRead.Clear();
            if (task == IndoorOptionTask.Write)
            {
                foreach (IndoorOptionType group in new IndoorOptionType[] { IndoorOptionType.Product, IndoorOptionType.Installation, IndoorOptionType.Cycle })
                {
                    if (!dialog.MustWrite(group)) continue;
                    string code = dialog.GetCode(group);
                    if (!IsIndoorOptionCode(code))
                    {
                        MessageBox.Show(dialog, string.Format("{0}: the {1} must be {2} hex digits.", IndoorOptionDialog.GroupName(group),
                            Localizer.GetInstance()["Idiom_OptionCode"], IndoorOptionCodeLength),
                            dialog.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    _indoorOptionCodes[group] = new IndoorOptionCode(group);
                    _indoorOptionCodes[group].SetSegmentArray(code);
                }
                if (_indoorOptionCodes.Count == 0) return;
                request.MustWriteProductOption = _indoorOptionCodes.ContainsKey(IndoorOptionType.Product);
                request.MustWriteInstallationOption = _indoorOptionCodes.ContainsKey(IndoorOptionType.Installation);
                request.MustWriteCycleOption = _indoorOptionCodes.ContainsKey(IndoorOptionType.Cycle);
                request.OptionType = request.MustWriteProductOption ? IndoorOptionType.Product : IndoorOptionType.Installation;
            }

            _indoorOptionUnit = dialog.SelectedUnit;
            _indoorOptionMachine.Reset();
            _indoorOptionMachine.Request = request;
            _indoorOptionMachine.Task = task;
            _statusBeforeIndoorOption = ServiceManager.CommunicationService.Status;
            ServiceManager.CommunicationService.Status = CommunicationStatus.IndoorOptionWriting;
            dialog.Busy = true;
            SendIndoorOptionFrame(IndoorOptionState.Initial);
        }

        /// <summary>
        /// Feeds each answer of the chosen unit to the state machine; when it moves on, keeps the
        /// codes read or reports the group written, and sends the frame for the next state.
        /// </summary>
        private void CommunicationService_IndoorOptionPacketReceived(object sender, PacketReceivedEventArgs e)
        {
            IndoorOptionRequest request = _indoorOptionMachine.Request;
            if (request == null || e.DestAddress != CommunicationService.ToolAddress || e.SenderAddress != _indoorOptionUnit.Address) return;

            if (e.Mode == (byte)Mode.RespondCompleteDownload)
            {
                if (_indoorOptionMachine.NextState == IndoorOptionState.WriteComplete) EndIndoorOption(true);
                return;
            }

            IndoorOptionState oldState = _indoorOptionMachine.CurrentState;
            _indoorOptionMachine.ResultPacket = e;
            IndoorOptionState state = _indoorOptionMachine.CurrentState;
            if (state == oldState) return;

            IndoorOptionType group = (IndoorOptionType)e.Packet[4];
            if (request.Task == IndoorOptionTask.Read && state != IndoorOptionState.EntryReceived)
            {
                string code;
                _indoorOptionCodesRead.TryGetValue(group, out code);
                _indoorOptionCodesRead[group] = code + IndoorOptionCodeText(e.Packet);
            }
            if (state == IndoorOptionState.WriteCycleExtendReceived || state == IndoorOptionState.WriteProductExtendReceived
                || state == IndoorOptionState.WriteInstallExtendReceived)
            {
                _indoorOptionDialog.SetCode(group, _indoorOptionDialog.GetCode(group));
                _indoorOptionDialog.AddResult(string.Format(Localizer.GetInstance()["IndoorOption_WritingResult"],
                    IndoorOptionDialog.UnitName(_indoorOptionUnit), IndoorOptionDialog.GroupName(group)));
            }

            if (state == IndoorOptionState.ReadInstallExtendReceived)
            {
                EndIndoorOption(true);
            }
            else
            {
                SendIndoorOptionFrame(_indoorOptionMachine.NextState);
            }
        }

        private void SendIndoorOptionFrame(IndoorOptionState state)
        {
            byte[] frame = IndoorOptionFrame(_indoorOptionUnit.Address, _indoorOptionMachine.Request.Task, state, _indoorOptionCodes);
            _indoorOptionMachine.Request.Mode = (Mode)frame[3];
            _indoorOptionTimer.Stop();
            _indoorOptionTimer.Start();
            ServiceManager.CommunicationService.Send(frame);
        }

        /// <summary>
        /// Shows the codes read, or reports that the unit did not answer, and gives the line back.
        /// </summary>
        private void EndIndoorOption(bool completed)
        {
            _indoorOptionTimer.Stop();
            if (completed && _indoorOptionMachine.Request.Task == IndoorOptionTask.Read)
            {
                foreach (KeyValuePair<IndoorOptionType, string> code in _indoorOptionCodesRead)
                {
                    _indoorOptionDialog.SetCode(code.Key, code.Value);
                }
            }
            else if (!completed)
            {
                _indoorOptionDialog.AddResult(string.Format("[{0}] {1}", IndoorOptionDialog.UnitName(_indoorOptionUnit),
                    LocalText.GetInstance().GetAppText("Idiom_NotCompleted")));
            }
            _indoorOptionMachine.Reset();
            // Closing the link meanwhile has set Disconnected, which stays.
            if (ServiceManager.CommunicationService.Status == CommunicationStatus.IndoorOptionWriting)
            {
                ServiceManager.CommunicationService.Status = _statusBeforeIndoorOption;
            }
            _indoorOptionDialog.Busy = false;
        }

        /// <summary>
        /// True for exactly IndoorOptionCodeLength hex digits.
        /// </summary>
        internal static bool IsIndoorOptionCode(string code)
        {
            if (code.Length != IndoorOptionCodeLength) return false;
            foreach (char digit in code)
            {
                if (!Uri.IsHexDigit(digit)) return false;
            }
            return true;
        }

        /// <summary>
        /// The frame from the tool to the unit that the state asks for: Initial sends the entry,
        /// the Read/Write General and Extend states the part of their group (with the code's bytes
        /// on a write), WriteComplete the end of the download.
        /// </summary>
        internal static byte[] IndoorOptionFrame(int address, IndoorOptionTask task, IndoorOptionState state, Dictionary<IndoorOptionType, IndoorOptionCode> codes)
        {
            Mode mode = Mode.SendGeneral;
            IndoorOptionType group = IndoorOptionType.None;
            switch (state)
            {
                case IndoorOptionState.Initial: mode = Mode.Entry; break;
                case IndoorOptionState.WriteComplete: mode = Mode.SendCompleteDownload; break;
                case IndoorOptionState.ReadCycleGeneral:
                case IndoorOptionState.WriteCycleGeneral: group = IndoorOptionType.Cycle; break;
                case IndoorOptionState.ReadCycleExtend:
                case IndoorOptionState.WriteCycleExtend: mode = Mode.SendExtend; group = IndoorOptionType.Cycle; break;
                case IndoorOptionState.ReadProductGeneral:
                case IndoorOptionState.WriteProductGeneral: group = IndoorOptionType.Product; break;
                case IndoorOptionState.ReadProductExtend:
                case IndoorOptionState.WriteProductExtend: mode = Mode.SendExtend; group = IndoorOptionType.Product; break;
                case IndoorOptionState.ReadInstallGeneral:
                case IndoorOptionState.WriteInstallGeneral: group = IndoorOptionType.Installation; break;
                case IndoorOptionState.ReadInstallExtend:
                case IndoorOptionState.WriteInstallExtend: mode = Mode.SendExtend; group = IndoorOptionType.Installation; break;
            }

            byte[] data = new byte[8];
            data[0] = (byte)task;
            data[1] = (byte)group;
            if (task == IndoorOptionTask.Write && group != IndoorOptionType.None)
            {
                byte[] part = mode == Mode.SendGeneral ? codes[group].GeneralData : codes[group].ExtendData;
                Array.Copy(part, 0, data, 2, part.Length);
            }
            return CommunicationService.BuildFrame(CommunicationService.ToolAddress, (byte)address, (byte)mode, data);
        }

        /// <summary>
        /// The hex digits of the part an answer carries (data bytes 2 to 7, each byte's digits
        /// swapped back).
        /// </summary>
        internal static string IndoorOptionCodeText(byte[] packet)
        {
            string text = "";
            for (int i = 5; i <= 10; i++)
            {
                text += ((packet[i] << 4 | packet[i] >> 4) & 0xFF).ToString("X2", CultureInfo.InvariantCulture);
            }
            return text;
        }
    }
}
