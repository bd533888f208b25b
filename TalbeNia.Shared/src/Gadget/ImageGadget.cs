/*
 * Builds an image gadget from the parser's current XML element: an optional bitmap loaded from
 * ImgPath, plus one FactorInfo per Factor child holding a name, device address, protocol ID, value
 * type, unit and position. Every factor gets a GadgetEntity, registered in the value dictionary
 * under its device and protocol key. Setting DeviceAddress rebuilds these entries for the new
 * address, and UpdateDataEntity notifies the factors whose protocol matches. Clone re-reads the
 * saved XML element to produce a fresh copy.
 */
using System;
using System.Collections;
using System.Linq;
using System.Drawing;
using System.Xml.XPath;
using System.IO;

namespace TalbeNia.Shared.Gadget
{
    /// <summary>
    /// 이미지 될 Gadget
    /// </summary>
    public class ImageGadget : GadgetBase
    {
        private ArrayList _factorInfos;
        private System.Drawing.Image _image;

        public ImageGadget(DisplayRuleParser parser, Metric thisMetric)
            : base(parser, thisMetric)
        {
            // 지금 Measure 정보를 가지고 있는 Xml Element
            _rootXml = parser.CurrentNavigator;

            _image = null;
            _factorInfos = new ArrayList();

            // DisplayAnalyze moves the parser's navigator onto each Factor, so the starting
            // element has to be saved before it runs; Clone relies on that saved element.
            this.DisplayAnalyze();

            foreach (FactorInfo info in _factorInfos)
            {
                DisplayKEY key = new DisplayKEY(info.DeviceAddr, info.ProtocolID);
                GadgetEntity entity = new GadgetEntity(key, _thisMetric, true);
                info.Value = entity;
                entity.Name = info.Name;

                entity.FlagValueShowMax = info.MultiValue;

                entity.Type = MeasureConverter.ConvertToValueType(info.Type);

                // When two factors share a device and protocol, only the first entity goes into
                // the dictionary, though the second factor still keeps its own entity in Value.
                if (!_valueDictionary.ContainsKey(key))
                {
                    _valueDictionary.Add(key, entity);
                }
            }

            this.OnGadgetChangedEvent();
        }

        public override int DeviceAddress
        {
            get
            {
                return base.DeviceAddress;
            }
            set
            {
                base.DeviceAddress = value;

                // Clear removes every entry before the rebuild, and each FactorInfo is updated in
                // place with the new address.
                _valueDictionary.Clear();
                foreach (FactorInfo info in _factorInfos)
                {
                    info.DeviceAddr = _deviceAddress;

                    DisplayKEY key = new DisplayKEY(info.DeviceAddr, info.ProtocolID);
                    GadgetEntity entity = new GadgetEntity(key, _thisMetric, true);
                    info.Value = entity;
                    entity.Name = info.Name;

                    entity.FlagValueShowMax = info.MultiValue;

                    entity.Type = MeasureConverter.ConvertToValueType(info.Type);

                    if (!_valueDictionary.ContainsKey(key))
                    {
                        _valueDictionary.Add(key, entity);
                    }
                }
            }
        }

        /// <summary>
        /// 이미지 정보를 리턴합니다.
        /// </summary>
        public System.Drawing.Image DataSource
        {
            get
            {
                return _image;
            }
        }

        /// <summary>
        /// 요인정보를 리턴합니다.
        /// </summary>
        public ArrayList FactorInfos
        {
            get
            {
                return _factorInfos;
            }
        }

        /// <summary>
        /// FactorInfos의 개수를 리턴합니다
        /// </summary>
        public int ValueNum
        {
            get
            {
                return _factorInfos.Count;
            }
        }

        public override void UpdateDataEntity(DataEntity data)
        {
            base.UpdateDataEntity(data);

            foreach (FactorInfo info in _factorInfos)
            {
                // Matches on protocol ID only, not on the sender's address.
                if (info.ProtocolID == data.ID) info.OnPropertyChanged();
            }
        }

        /// <summary>
        /// image Gadget에 필요한 정보들을 Xml파일로부터 읽어서 초기화해 줍니다.
        /// </summary>
        protected void DisplayAnalyze()
        {
            string imgPath = _parser.CurrentNavigator.GetAttribute("ImgPath", "");
            if (imgPath != string.Empty && File.Exists(imgPath))
            {
                // A copy is kept, so the file is closed at once. An empty or missing path leaves
                // DataSource null.
                using (System.Drawing.Image file = System.Drawing.Image.FromFile(imgPath))
                    _image = new System.Drawing.Bitmap(file);
            }

            XPathNodeIterator itrFactor = _parser.Select("./ns:Factor");

            foreach (XPathNavigator item in itrFactor)
            {
                // Each Factor becomes the current node so that the relative selects that follow
                // read its own children.
                _parser.CurrentNavigator = item;
                XPathNodeIterator iterator = _parser.Select("./ns:Name");
                iterator.MoveNext();
                string name = DisplayRuleParser.GetLocalizedValueFromNameElement(iterator.Current, _parser.CurrentMetric);
                FactorInfo newInfo = new FactorInfo(name);

                if (item.GetAttribute("Device", "") != string.Empty)
                {
                    // The Device attribute is read as hexadecimal, so "C8" gives 200. Without that
                    // attribute, the factor takes the gadget's own address when that address is
                    // zero or more.
                    newInfo.DeviceAddr = Convert.ToInt32(item.GetAttribute("Device", ""), 16);
                }
                else
                {
                    if (DeviceAddress >= 0) newInfo.DeviceAddr = DeviceAddress;
                }
                newInfo.ProtocolID = item.GetAttribute("ProtocolID", "");

                // MultiValue, Type and Unit are optional; when one is missing, the FactorInfo
                // keeps its own default for it.
                iterator = _parser.Select("./ns:Value/ns:MultiValue");
                if (iterator.Count > 0)
                {
                    iterator.MoveNext();
                    newInfo.MultiValue = Convert.ToInt16(iterator.Current.Value);
                }

                iterator = _parser.Select("./ns:Value/ns:Type");
                if (iterator.Count > 0)
                {
                    iterator.MoveNext();
                    newInfo.Type = iterator.Current.Value;
                }

                iterator = _parser.Select("./ns:Value/ns:Unit");
                if (iterator.Count > 0)
                {
                    iterator.MoveNext();
                    newInfo.Unit = iterator.Current.Value;
                }

                // LocationX and LocationY must be present as integers, because a missing attribute
                // yields an empty string and Convert.ToInt16 throws on it.
                newInfo.LocationX = Convert.ToInt16(item.GetAttribute("LocationX", ""));
                newInfo.LocationY = Convert.ToInt16(item.GetAttribute("LocationY", ""));

                _factorInfos.Add(newInfo);
            }
        }

        /// <summary>
        /// 이 인스턴스의 새로운 복사본을 생성합니다.
        /// </summary>
        /// <returns>ImageGadget의 새로운 복사본</returns>
        public override GadgetBase Clone()
        {
            // Resets the shared parser to this gadget's element, because building the copy reads
            // from the parser's current position.
            _parser.CurrentNavigator = _rootXml;

            ImageGadget temp = new ImageGadget(_parser, _thisMetric);
            // Apart from what the XML provides, only ParentFrame is copied across.
            temp.ParentFrame = this.ParentFrame;

            return temp;
        }

        private XPathNavigator _rootXml;
    }
}
