namespace TalbeNia.Shared
{
    #region 하나의 인덱스의 정보(이름, 단위 등)를 저장하는 FactorInfo 클래스

    /// <summary>
    /// 하나의 인덱스의 정보(이름, 단위 등)를 저장하는 클래스입니다.
    /// </summary>
    public class FactorInfo : System.ComponentModel.INotifyPropertyChanged
    {
        #region RPC007 Action On Request에서 사용

        /// <summary>
        /// 인덱스 이름입니다.
        /// </summary>
        private string _name = null;
        /// <summary>
        /// 인덱스 이름입니다.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// 프로토콜 ID 입니다.
        /// </summary>
        private string _protocolID = null;

        /// <summary>
        /// 프로토콜 ID 입니다.
        /// </summary>
        public string ProtocolID
        {
            get { return _protocolID; }
            set { _protocolID = value; }
        }

        /// <summary>
        /// 인덱스 값의 형식입니다.
        /// 공백이면 단일 Data Object, 숫자가 있으면 다중 Data Object 로 간주합니다.
        /// </summary>
        private string _type = null;

        /// <summary>
        /// 인덱스 값의 형식입니다.
        /// 공백이면 단일 Data Object, 숫자가 있으면 다중 Data Object 로 간주합니다.
        /// </summary>
        public string Type
        {
            get { return _type; }
            set { _type = value; }
        }

        /// <summary>
        /// Type 의 다른 형태로 다중 Data Object 를 처리하기 위한 특성입니다.
        /// </summary>
        private int _multiValue = 0;

        /// <summary>
        /// Type 의 다른 형태로 다중 Data Object 를 처리하기 위한 특성입니다.
        /// </summary>
        public int MultiValue
        {
            get { return _multiValue; }
            set { _multiValue = value; }
        }

        /// <summary>
        /// 좌표 정보 X 입니다.
        /// </summary>
        private int _locationX = 0;

        /// <summary>
        /// 좌표 정보 X 입니다.
        /// </summary>
        public int LocationX
        {
            get { return _locationX; }
            set { _locationX = value; }
        }

        /// <summary>
        /// 좌표 정보 Y 입니다.
        /// </summary>
        private int _locationY = 0;

        /// <summary>
        /// 좌표 정보 Y 입니다.
        /// </summary>
        public int LocationY
        {
            get { return _locationY; }
            set { _locationY = value; }
        }

        /// <summary>
        /// 기기의 주소 입니다.
        /// </summary>
        private int _deviceAddr = 0;

        /// <summary>
        /// 기기의 주소 입니다.
        /// </summary>
        public int DeviceAddr
        {
            get { return _deviceAddr; }
            set { _deviceAddr = value; }
        }

        #endregion

        /// <summary>
        /// 단위입니다.
        /// </summary>
        private string _unit;

        /// <summary>
        /// 단위입니다.
        /// </summary>
        public string Unit
        {
            get { return _unit; }
            set { _unit = value; }
        }

        /// <summary>
        /// GadgetEntity
        /// </summary>
        private GadgetEntity _gadgetValueEntity;

        /// <summary>
        /// GadgetEntity
        /// </summary>
        public GadgetEntity Value
        {
            get { return _gadgetValueEntity; }
            set { _gadgetValueEntity = value; }
        }

        /// <summary>
        /// 표시할 Text 값입니다.
        /// </summary>
        public string TextValue
        {
            get
            {
                // Throws NullReferenceException until Value is assigned, since the constructor
                // leaves the entity null.
                return _gadgetValueEntity.ToString();
            }
        }

        /// <summary>
        /// 생성자
        /// </summary>
        /// <param name="name">Factor의 이름</param>
        public FactorInfo(string name)
        {
            _name = name;
            _protocolID = "";
            // Type starts as the word "string", not blank, so a fresh instance does not count as a
            // single Data Object under the blank rule above.
            _type = "string";
            _multiValue = 0;
            _locationX = 0;
            _locationY = 0;
            _deviceAddr = 0;
            _gadgetValueEntity = null;
        }

        /// <summary>
        /// TextValue 속성이 변경되었음을 알립니다.
        /// </summary>
        public void OnPropertyChanged()
        {
            // Always raises the change for "TextValue" only, so bound views refresh the text;
            // callers must invoke this after replacing Value.
            if (PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("TextValue"));
        }

        /// <summary>
        /// PropertyChanged 대리자
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    }
    #endregion
}
