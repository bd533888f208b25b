using System;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Byte 0 is the sender, byte 1 the destination and byte 2 the mode. Mode, SenderAddress and
    /// DestAddress throw IndexOutOfRangeException for packets shorter than three bytes.
    /// </summary>
    public class PacketReceivedEventArgs : System.EventArgs
    {
        private byte[] _packet;
        private DateTime _timeStamp;

        /// <summary>
        ///  packet과 timestamp를 인자로하는 클래스 생성자
        /// </summary>
        /// <param name="packet">받아들인 byte array 정보</param>
        /// <param name="timeStamp">packet이 받아들여진 시간</param>
        public PacketReceivedEventArgs(byte[] packet, DateTime timeStamp)
        {
            _timeStamp = timeStamp;
            // Kept by reference, so later changes to the array show in the properties.
            _packet = packet;
        }

        /// <summary>
        /// 받아들인 정보의 timestamp
        /// </summary>
        public DateTime TimeStamp { get { return _timeStamp; } }

        /// <summary>
        /// 받아들인 packet
        /// </summary>
        public byte[] Packet { get { return _packet; } }

        /// <summary>
        /// packet의 Mode 바이트 반환
        /// </summary>
        public byte Mode { get { return _packet[2]; } }

        /// <summary>
        /// 받은 정보에서 송신자의 주소 return
        /// </summary>
        public int SenderAddress { get { return Convert.ToInt16(_packet[0]); } }

         /// <summary>
         /// 받은 정보에서 수신자의 주소을 return
         /// </summary>
        public int DestAddress { get { return Convert.ToInt16(_packet[1]); } }        
    }
}
