/*
 * Hands a sent packet's raw bytes to event handlers and reads header fields at fixed offsets.
 */
using System;

namespace TalbeNia.Shared
{
    public class PacketSentEventArgs : EventArgs
    {
        private byte[] _packet;

        public PacketSentEventArgs( byte[] packet )
        {
            _packet = packet;
        }

        public byte[] Packet
        {
            get { return _packet; }
        }

        /// <summary>
        /// Byte 3 of the packet, so reading it needs at least four bytes.
        /// </summary>
        public byte Mode
        {
            get { return _packet[3]; }
        }
        public int SenderAddress
        {
            // Byte 1 widened to int; the destination below is byte 2.
            get { return Convert.ToInt16(_packet[1]); }
        }
        public int DestAddress
        {
            get { return Convert.ToInt16(_packet[2]); }
        }
    }
}
