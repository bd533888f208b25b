using System;
using System.Collections;
using System.Windows.Forms;

using TalbeNia.Shared;
using TalbeNia.Service;
using TalbeNia.View;
using Action = TalbeNia.View.Action;

namespace TalbeNia.Controller
{
    /// <summary>
    /// The remote control of indoor units: each request of RemoconView goes to every selected unit
    /// as a control frame (command 0xB0; the layout is described at the top of
    /// Projects\RuleScript\ProtocolRule.xml).
    /// </summary>
    public class RemoconController
    {
        private const byte ControlCommand = 0xB0;

        /// <summary>
        /// The set temperature range, in degrees Celsius.
        /// </summary>
        private const int MinSetTemp = 18;
        private const int MaxSetTemp = 30;

        /// <summary>
        /// D0 of a control frame: which settings it carries. The lock of the unit's own remote
        /// (D5) is carried by every frame.
        /// </summary>
        private const byte ItemPower = 0x01;
        private const byte ItemMode = 0x02;
        private const byte ItemFanSpeed = 0x04;
        private const byte ItemSetTemp = 0x08;
        private const byte ItemLock = 0x10;
        private const byte ItemWaterPower = 0x20;
        private const byte ItemWaterMode = 0x40;
        private const byte ItemWaterTemp = 0x80;

        /// <summary>
        /// The mode codes (D3 bits 0-2) and hot water mode codes (D6 bits 4-5) are the indexes.
        /// </summary>
        private static readonly string[] Modes = { "auto", "cool", "dry", "fan", "heat" };
        private static readonly string[] WaterModes = { "force", "save", "normal", "power" };

        private RemoconView _view;

        /// <summary>
        /// The remote's window, made on first use.
        /// </summary>
        public RemoconView View
        {
            get
            {
                if (_view == null) _view = new RemoconView(this);
                return _view;
            }
        }

        /// <summary>
        /// One degree up, within the set temperature range; a value below it (0 when no unit is
        /// shown) gives the lowest.
        /// </summary>
        public int SetTempUp(int current)
        {
            return Math.Min(Math.Max(current + 1, MinSetTemp), MaxSetTemp);
        }

        public int SetTempDown(int current)
        {
            return Math.Max(Math.Min(current - 1, MaxSetTemp), MinSetTemp);
        }

        /// <summary>
        /// Sends one control frame to each unit whose address is in selectedKeys; none when the
        /// list is empty. lockRemote locks the units' own remotes.
        /// </summary>
        public void ExecuteRemocon(ArrayList selectedKeys, Action action, string value, bool lockRemote)
        {
            foreach (string key in selectedKeys)
            {
                ServiceManager.CommunicationService.Send(BuildControlFrame(byte.Parse(key), action, value, lockRemote));
            }
        }

        /// <summary>
        /// Throws KeyNotFoundException for an address the device service does not hold.
        /// </summary>
        public DeviceUnit GetDevice(int address)
        {
            return ServiceManager.DeviceUnitService.GetDeviceUnit(address);
        }

        public void SelectAllIndoor()
        {
            foreach (ListViewItem item in this.View._uiUnitList.Items)
            {
                item.Selected = true;
            }
        }

        public void DeSelectAllIndoor()
        {
            foreach (ListViewItem item in this.View._uiUnitList.Items)
            {
                item.Selected = false;
            }
        }

        internal static byte[] BuildControlFrame(byte address, Action action, string value, bool lockRemote)
        {
            byte[] data = new byte[8];
            data[0] = ItemLock;
            data[5] = (byte)(lockRemote ? 1 : 0);
            switch (action)
            {
                case Action.Power:
                    data[0] |= ItemPower;
                    data[1] = (byte)(value == "on" ? 1 : 0);
                    break;
                case Action.ACMode:
                    data[0] |= ItemMode;
                    data[3] = (byte)(0x80 | Array.IndexOf(Modes, value));
                    break;
                case Action.FanSpeed:
                    // The codes of the indoor status (CK0004): auto 0, low 2, mid 4, high 5.
                    data[0] |= ItemFanSpeed;
                    data[2] = (byte)((value == "low" ? 2 : value == "mid" ? 4 : value == "high" ? 5 : 0) << 5);
                    break;
                case Action.ACTemp:
                    data[0] |= ItemSetTemp;
                    data[2] = byte.Parse(value);
                    break;
                case Action.WaterPower:
                    data[0] |= ItemWaterPower;
                    data[6] = (byte)(value == "on" ? 1 : 0);
                    break;
                case Action.WaterMode:
                    data[0] |= ItemWaterMode;
                    data[6] = (byte)(Array.IndexOf(WaterModes, value) << 4);
                    break;
                case Action.WaterTemp:
                    data[0] |= ItemWaterTemp;
                    data[7] = byte.Parse(value);
                    break;
            }
            return CommunicationService.BuildFrame(CommunicationService.ToolAddress, address, ControlCommand, data);
        }
    }
}
