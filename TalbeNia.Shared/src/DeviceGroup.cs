/*
 * Groups device units under a type name. TotalNum is a separate settable counter that is not
 * updated when DeviceRange changes. DeviceRange hands out the live list, so callers fill it in
 * place.
 */
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class DeviceGroup
    {
        string _typeName;
        List<DeviceUnit> _deviceRange;
        int _totalNum;

        public DeviceGroup(string typeName)
        {
            _typeName = typeName;
            _deviceRange = new List<DeviceUnit>();
            _totalNum = 0;
        }

        public string TypeName
        {
            get
            {
                return _typeName;
            }
        }

        public int TotalNum
        {
            get
            {
                return _totalNum;
            }
            set
            {
                _totalNum = value;
            }
        }

        public List<DeviceUnit> DeviceRange
        {
            get
            {
                return _deviceRange;
            }
        }
    }
}
