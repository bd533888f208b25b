using System;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 특수 패킷에 대응하는 이벤트 핸들러 아규먼트 클래스
    /// </summary>
    public class SpecialPacketEventArg : EventArgs
    {
        private SpecialPacket _specialPacket;

        /// <summary>
        /// 패킷 타입이 SpecialPacket인 객체 생성자
        /// </summary>
        /// <param name="packetType"></param>
        public SpecialPacketEventArg(SpecialPacket packetType)
        {
            // Fixed at construction. There is no setter, so handlers cannot change the packet
            // type.
            _specialPacket = packetType;
        }

        /// <summary>
        /// 패킷 타입
        /// </summary>
        public SpecialPacket PacketType
        {
            get { return _specialPacket; }
        }
    }


}
