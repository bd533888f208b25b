using System.Collections.Generic;

namespace TalbeNia.Shared
{
	#region DeviceUnit
    /// <summary>
    /// S-NET 호환 장치(DVM net, HomeDVM net, ...)를 나타낸다.
    /// </summary>
    public class DeviceUnit
    {
		/// <summary>
		/// S-NET 장치의 고유 번호을 얻는다.
		/// </summary>
		public int Address
		{
            get { return _address; }
		}

        int _address;
        int _addressOffset;

		/// <summary>
		/// The user-facing number is counted from the offset. Outdoor units start at 1 and others
		/// at 0, so with offset 100, outdoor address 100 gives 1 and indoor address 100 gives 0.
		/// </summary>
		public int UserAddress
		{
            get
            {
                if (_deviceType == "OutdoorUnit") return _address - _addressOffset + 1;
                else return _address - _addressOffset;
            }
		}
		
		string _deviceType;
		/// <summary>
		/// S-NET의 장치 종류를 얻는다.
		/// MAC과 ODU는 모두 "IDU", "OutdoorUnit"이 반환된다.
		/// </summary>
		public string DeviceType
		{
			get { return _deviceType; }
            set { _deviceType = value; }
		}

		List<GadgetEntity> _gadgetEntities = new List<GadgetEntity>();
		/// <summary>
		/// 장치와 관련된 GadgetEntity들을 얻는다.
		/// </summary>
		public List<GadgetEntity> GadgetEntities
		{
			get { return _gadgetEntities; }
			set { _gadgetEntities = value; }
		}

		Dictionary<string, DataEntity> _dataEntities = new Dictionary<string, DataEntity>();
		/// <summary>
		/// key : DataEntity.ID / value : DataEntity
		/// </summary>
		public Dictionary<string, DataEntity> DataEntities
		{
			get { return _dataEntities; }
		}
		public bool IsHydro = false;
		int _commSNDNum = 0;
		/// <summary>
		/// 장치가 프로그램에 등록된 후 프로토콜에 대해 몇 번을 송신 했는지 얻는다.
		/// </summary>
		public int CommSNDNum 
		{
			get { return _commSNDNum; }
			set { _commSNDNum = value; }
		}

		int _commRCVNum = 0;
		/// <summary>
		/// 장치가 프로그램에 등록된 후 프로토콜에 대해 몇 번을 수신했는지 얻는다.
		/// </summary>
		public int CommRCVNum
		{
			get { return _commRCVNum; }
			set { _commRCVNum = value; }
		}

        
		public DeviceUnit(int address, int addressOffset, string deviceType)
		{
            _addressOffset = addressOffset;
			_address = address;
			_deviceType = deviceType;
			_commSNDNum = 0;
			_commRCVNum = 0;
		}

        /// <summary>
        /// 지정한 프로토콜ID에 해당하는 데이터를 관리하는 GadgetEntity를 찾는다.
        /// </summary>
        /// <param name="protocolID">검색하려는 프로토콜의 ID</param>
        /// <returns>찾은 경우, 지정한 프로토콜의 아이디에 해당하는 GadgetEntity, 아니면 null</returns>
		public GadgetEntity FindGadgetEntity(string protocolID)
        {
            foreach (GadgetEntity gadgetEntity in _gadgetEntities)
            {
                // Returns the first entity whose protocol ID matches, so if two entities share an
                // ID, the later one is never found.
                if (gadgetEntity.ProtocolID.ProtocolID == protocolID) return gadgetEntity;
            }

            return null;
        }

		/// <summary>
		/// 지정한 DataEntity를 업데이트한다.
		/// </summary>
		/// <param name="dataEntity"></param>
		public void UpdateDataEntity(DataEntity dataEntity)
		{
			// Data sent by another address is ignored without notice. For a matching sender, a
			// newer entity with the same ID replaces the stored one.
			if (_address == dataEntity.SenderAddress)
			{
				if (_dataEntities.ContainsKey(dataEntity.ID) == false)
				{
					_dataEntities.Add(dataEntity.ID, dataEntity);
				}
				else
				{
					_dataEntities[dataEntity.ID] = dataEntity;
				}
			}
		}
    }
	#endregion //DeviceUnit
}
