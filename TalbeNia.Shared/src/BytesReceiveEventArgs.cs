/*
 * Carries a received byte array and the time it was received to event handlers.
 */
using System;

namespace TalbeNia.Shared
{
    public class BytesReceiveEventArgs : EventArgs
    {
        private byte[] _data;
        private DateTime _timeStamp;

        /// <summary>
        /// Returns the array as it was passed in, not a copy.
        /// </summary>
        public byte[] Data { get { return _data; } }
        public DateTime TimeStamp { get { return _timeStamp; } }

        public BytesReceiveEventArgs(byte[] data, DateTime timeStamp)
        {
            _data = data;
            _timeStamp = timeStamp;
        }
    }
}
