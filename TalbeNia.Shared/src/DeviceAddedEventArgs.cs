/*
 * Event data carrying a device address as an integer together with a timestamp, both set once by
 * the constructor.
 */
using System;

namespace TalbeNia.Shared
{
    public class DeviceAddedEventArgs : EventArgs
    {
        private int _address;
        private DateTime _timeStamp;

        public DeviceAddedEventArgs(int address, DateTime timeStamp)
        {
            _address = address;
            _timeStamp = timeStamp;
        }

        public DateTime TimeStamp { get { return _timeStamp; } }

        public int Address { get { return _address; } }
    }
}
