/*
 * Defines event data that pairs a device error history service state with an untyped parameter. It
 * also defines a plain record whose address, error code, key mode and reset count fields are all
 * strings.
 */
using System;
using TalbeNia.Service;
using TalbeNia.Shared;
using System.Windows.Forms;

namespace TalbeNia.Service
{
    #region DeviceErrorHistoryStateEventArgs
    public class DeviceErrorHistoryStateEventArgs : EventArgs
    {
        public DeviceErrorHistoryServiceState State;
        public object Parameter;
        public DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState state, object parameter)
        {
            State = state;
            Parameter = parameter;
        }
    }
    #endregion

    public class EepromHistory
    {
        /// <summary>
        /// Every field starts as an empty string rather than null.
        /// </summary>
        public string Address = "";
        public string ErrorCode = "";
        public string KeyMode = "";
        public string ResetCount = "";
    }
}
