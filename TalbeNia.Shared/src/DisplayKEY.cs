using System;
using System.Linq;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Dictionary용 Struct Class
    /// 
    /// 프로토콜ID와 주소를 가지고 가상 Key를 만듬
    /// DB : (Display) (Pulse) 프로토콜로 추가가되었음
    /// </summary>
    
   
   
    public class DisplayKEY
    {
        private string _key;
        private string _protocolID;
        private int _deviceAddr;

       public DisplayKEY(int deviceAddr, string protocolID)
       {
            // An address of -1 means the key is the protocol ID alone. Example: (3, "P1") gives
            // "3_P1".
            if (deviceAddr == -1)           // protocol ID만 생성
            {
                _key = protocolID;
            }
            else                            // Protocol ID 와 주소 정보로 Key 생성
            {
                _key = System.Convert.ToString(deviceAddr, 10) + "_" + protocolID;
            }
            
            
            _protocolID = protocolID;
            _deviceAddr = deviceAddr;

            // An ID containing '#' overrides the key above. Any "ADDR" is replaced by the address,
            // so (-1, "#ADDR") gives "#-1".
            if (protocolID.Contains("#"))
            {
                _key = protocolID;
                if (_key.Contains("ADDR"))
                {
                    _key = _key.Replace("ADDR", System.Convert.ToString(deviceAddr, 10));
                }
            }
            
       }

        public string ProtocolID
        {
            get { return _protocolID; }
        }

        public int DeviceAddr
        {          
            get { return _deviceAddr; }            
        }


        public override string ToString()
        {
            return _key;
        }

        public override int GetHashCode()
        {
            return _key.GetHashCode();
        }

        public override bool Equals(object obj)
        {
           // Equal when the other object is a DisplayKEY with the same key text.
           DisplayKEY other = obj as DisplayKEY;
           return other != null && _key == other._key;
        }
    }
}
