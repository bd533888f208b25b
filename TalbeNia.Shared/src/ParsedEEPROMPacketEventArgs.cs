using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 처리 된 EEPROM DATA에 대응하는 이벤트 핸들러 아규먼트 클래스
    /// </summary>
    public class ParsedEEPROMPacketEventArgs : EventArgs
    {
        private Dictionary<string, string> _eeprom;

        /// <summary>
        /// Data가 EEPROM값을 가진 객체 생성자 
        /// </summary>
        /// <param name="data"></param>
        public ParsedEEPROMPacketEventArgs(Dictionary<string, string> data)
        {
            // Stored by reference, and ParsedErrorHistoryPacket returns this same dictionary.
            // Changes the sender makes after raising the event show through.
            _eeprom = data;
        }
        
        /// <summary>
        /// 처리 된 EEPROM DATA
        /// </summary>
        public Dictionary<string, string> ParsedErrorHistoryPacket
        {
            get { return _eeprom; }
        }
    }
}
