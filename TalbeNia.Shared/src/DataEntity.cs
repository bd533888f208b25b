/*
 * Holds one unit of data that a device collects or that is sent for control, along with its sender
 * and destination addresses, timestamp, unit, entity type, device type and security settings. Most
 * members are plain get/set wrappers over private fields, with no validation, so callers read and
 * write values freely. PresentData lets a display value override the raw Data without replacing
 * it. Clone copies most fields into a new instance so the copy can be changed without touching the
 * source.
 */
using System;
using System.Text;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.ComponentModel.Design;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 장치의 수집/제어 대상데이터 단위
    /// </summary>
    public class DataEntity
    {
        /// <summary>
        /// The security target defaults to null and the class to 0; Clone carries both over, but
        /// ToString does not show them.
        /// </summary>
        private String _securityOptionTarget;
        private int _securityClass = 0;
        /// <summary>
        /// NumericValue stays at -1 and IsFixed stays false until a caller sets them.
        /// </summary>
        private double _numericValue = -1;
        private bool _isFixed = false;

        /// <summary>
        /// Starts with an empty id and name, both addresses at -1, no data, no unit, the NUMERIC
        /// type and DateTime.MinValue as the timestamp; PresentData and DeviceType stay null.
        /// </summary>
        public DataEntity()
        {
            _id = "";
            _senderAddress = -1;
            _destAddress = -1;
            _data = null;
            _name = "";
            _unit = MeasureType.None;
            _type = DataEntityType.NUMERIC;
            _timeStamp = DateTime.MinValue;
        }

        #region 대리기능을 위한 필드
        private String _id;
        private DateTime _timeStamp;
        private int _senderAddress;
        private int _destAddress;
        /// <summary>
        /// _data is the raw value, and a non-null _presentData replaces it only when PresentData is
        /// read.
        /// </summary>
        private object _data;
        private object _presentData;
        private string _name;
        private MeasureType _unit;
        private String _deviceType;
        private DataEntityType _type;

        public object PresentData
        {
            get 
            {
                // Falls back to Data while no present value is set, so assigning null to
                // PresentData restores Data as the visible value; e.g. with Data = 5 and
                // PresentData unset it reads 5, and after PresentData = "five" it reads "five".
                if (_presentData == null)
                {
                    return _data;
                }
                else
                {
                    return _presentData;
                }
            }
            set
            {
                _presentData = value;
            }
        }
        #endregion

        /// <summary>
        /// This is a public field rather than a property, and Clone does not copy it, so a clone's
        /// DeviceUnit is null.
        /// </summary>
        public DeviceUnit DeviceUnit;

        /// <summary>
        /// 값이 결정된 Entity인지 여부(예약어 처리를 위함)
        /// </summary>
        public bool IsFixed
        {
            get { return _isFixed; }
            set { _isFixed = value; }
        }

        /// <summary>
        /// 숫자형식의 값(예약어 처리를 위함)
        /// </summary>
        public double NumericValue
        {
            get { return _numericValue; }
            set { _numericValue = value; }
        }

        /// <summary>
        /// 보안 속성 지정(서버에서만 사용)
        /// </summary>
        public String SecurityOptionTarget
        {
            get { return _securityOptionTarget; }
            set { _securityOptionTarget = value; }
        }

        /// <summary>
        /// DataEntity 의 ID(Entity 모아보기를 위해서 입력된 id(@@get(s)로 입력한 id) != 실제 DataEntity의 ID값
        /// </summary>
        public String ID
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// 수집/측정 Time
        /// </summary>
        public DateTime TimeStamp
        {
            get { return _timeStamp; }
            set { _timeStamp = value; }
        }

        /// <summary>
        /// 송신자 Address.
        /// -2 : 서버, -1 : ~ , 0~100 : Master Device, 101~ : Slave Device
        /// </summary>
        public int SenderAddress
        {
            get { return _senderAddress; }
            set { _senderAddress = value; }
        }

        /// <summary>
        /// 수신자 Address.
        /// -2 : 서버, -1 : ~ , 0~100 : Master Device, 101~ : Slave Device
        /// </summary>
        public int DestAddress
        {
            get { return _destAddress; }
            set { _destAddress = value; }
        }

        /// <summary>
        /// 수집/저장/제어 데이터
        /// </summary>
        public object Data
        {
            get { return _data; }
            set { _data = value; }
        }

        /// <summary>
        /// Entity Name
        /// </summary>
        public String Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Entity 데이터의 단위
        /// </summary>
        public MeasureType Unit
        {
            get { return _unit; }
            set { _unit = value; }
        }
        
        /// <summary>
        /// 장치 유형
        /// </summary>
        public String DeviceType
        {
            get { return _deviceType; }
            set { _deviceType = value; }
        }

        /// <summary>
        /// DataEntity 수집/등록/제어 형태
        /// </summary>
        public DataEntityType Type
        {
            get { return _type; }
            set { _type = value; }
        }

        /// <summary>
        /// 보안 등급
        /// </summary>
        public int SecurityClass
        {
            get { return _securityClass; }
            set { _securityClass = value; }
        }

        /// <summary>
        /// Builds a one-line summary of only the id, the addresses, the name and the data; e.g. id
        /// "T1", sender 3, destination -2, name "Temp" and data 21.5 give "ID : T1   Sender : 3
        /// Destination : -2   Name : Temp   Data : 21.5", and a null Data leaves nothing after its
        /// label.
        /// </summary>
        public override string ToString()
        {
            StringBuilder strBuilder = new StringBuilder();
            strBuilder.Append("ID : " + _id);
            strBuilder.Append("   Sender : " + _senderAddress);
            strBuilder.Append("   Destination : " + _destAddress);
            strBuilder.Append("   Name : " + _name);
            strBuilder.Append("   Data : " + _data);
            return strBuilder.ToString();
        }

        /// <summary>
        /// Assigns fields directly, so a reference-type Data object is shared by the original and
        /// the clone rather than duplicated; _presentData and DeviceUnit are not copied, so the
        /// clone's PresentData falls back to its Data.
        /// </summary>
        public DataEntity Clone()
        {
            DataEntity clone = new DataEntity();

            clone._securityClass = _securityClass;
            clone._securityOptionTarget = _securityOptionTarget;

            clone._id = _id;
            clone._senderAddress = _senderAddress;
            clone._destAddress = _destAddress;
            clone._deviceType = _deviceType;
            clone._timeStamp = _timeStamp;
            clone._data = _data;
            clone._name = _name;
            clone._unit = _unit;
            clone._type = _type;
            clone._numericValue = _numericValue;
            clone._isFixed = _isFixed;

            return clone;
        }
    }
}
