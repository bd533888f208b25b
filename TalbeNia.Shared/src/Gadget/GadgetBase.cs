/*
 * Builds the shared state of a display gadget from the XML rule node that a DisplayRuleParser is
 * positioned on. The constructor reads, in order, the hexadecimal device address list, the
 * position, size, export flags, layout and localized name, and then an optional creation
 * condition. At runtime, incoming DataEntity values are routed by sender address and ID into the
 * gadget's entity dictionary. Selection state is not stored here; it is announced to subscribers
 * through CellSelectableChanged, and derived gadgets report changes through the protected raise
 * helpers.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;

namespace TalbeNia.Shared.Gadget
{
    public abstract class GadgetBase        
    {
        #region Event
        public event EventHandler<EventArgs> GadgetChanged;
        public event EventHandler<GagetEntityEventArgs> GadgetValueEntityAdded;
        public event EventHandler<CellSelectableEventArgs> CellSelectableChanged;
        #endregion

        #region Properties

        public abstract GadgetBase Clone();

        #region Interface from Form

        public virtual int DeviceAddress
        {
            get { return _deviceAddress; }
            set { _deviceAddress = value; }
        }

        /// <summary>
        /// A live view of the dictionary's values, so entities added later appear through it
        /// without calling the property again.
        /// </summary>
        public Dictionary<DisplayKEY, GadgetEntity>.ValueCollection GadgetEntities
		{
			get { return _valueDictionary.Values; }
        }
        
        public bool IsGridExportSelectable
        {
            get { return _isGridExportSelectable; }
        }

        public bool IsReportExport
        {
            get { return _isReportExport; }
        }

        public int LocationX
        {
            get { return _locationX; }
        }
        public int LocationY
        {
            get { return _locationY; }
        }
        public int Width
        {
            get { return _width; }
        }
        public int Height
        {
            get { return _height; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        
        public GadgetFrame ParentFrame
        {
            get { return _parentFrame; }
            set { _parentFrame = value; }
        }

        /// <summary>
        /// The match is case-sensitive. An empty string, which is what a missing Layout attribute
        /// produces, and any unknown or differently cased text all give PanelNone.
        /// </summary>
        public GadgetDockStyle Layout
        {
            get
            {
                switch (_layout)
                {
                    case "Top":
                        return GadgetDockStyle.Top;
                    case "Bottom":
                        return GadgetDockStyle.Bottom;
                    case "Left":
                        return GadgetDockStyle.Left;
                    case "Right":
                        return GadgetDockStyle.Right;
                    case "Floating":
                        return GadgetDockStyle.FrameFloating;
                    case "Main":
                        return GadgetDockStyle.FrameMain;
                    case "Fill":
                        return GadgetDockStyle.PanelFill;
                    case "None":
                        return GadgetDockStyle.PanelNone;
                    default:
                        return GadgetDockStyle.PanelNone;
                }
            }
        }

        public XPathNavigator XmlRule
        {
            // This always returns null; the rule navigator is not exposed through this property.
            get { return null; }
        }

        public CreationCondition RuntimeCreationCondition
        {
            get { return _runtimeCreationCondition; }
            set { _runtimeCreationCondition = value; }
        }
        #endregion
        #endregion

        #region Protected Member Variables
        /// <summary>
        /// A value of -1 means no fixed device address; InitializeValidDeviceAddress replaces it
        /// only when exactly one address is listed.
        /// </summary>
        protected int _deviceAddress = -1;
        /// <summary>
        /// Keyed by sender address plus data ID, the same key that GetCorrespondingGadgetEntity
        /// builds from an incoming DataEntity.
        /// </summary>
        protected Dictionary<DisplayKEY, GadgetEntity>
                                 _valueDictionary = new Dictionary<DisplayKEY, GadgetEntity>();
        protected List<int> _validDeviceAddressRange = new List<int>(256);
        protected GadgetFrame _parentFrame;
        protected int _locationX = 0;
        protected int _locationY = 0;
        protected int _width = 0;
        protected int _height = 0;
        protected string _layout = "None";
        protected string _name = "";
        protected CreationCondition _runtimeCreationCondition;
        protected DisplayRuleParser _parser;
        protected bool _isGridExportSelectable = false;
        protected bool _isReportExport = true;
        protected Metric _thisMetric;
        #endregion

        /// <summary>
        /// Reads no XML and leaves _parser null, so every field keeps its declared default.
        /// </summary>
        protected GadgetBase()
        {
        }

        /// <summary>
        /// The parser must already be positioned on this gadget's element, because both
        /// initializers read attributes from its CurrentNavigator.
        /// </summary>
        public GadgetBase(DisplayRuleParser parser, Metric thisMetric)
        {			
            _thisMetric = thisMetric;
            _parser = parser;

            InitializeValidDeviceAddress();
            InitializeAppearance();

            #region Initialize RuntimeCreationCondition
            // Each DataEntity child contributes one condition keyed by its ProtocolID attribute.
            // Dictionary.Add throws if two children share a ProtocolID. With no children, the
            // runtime condition stays null.
            XPathNodeIterator conditionIterator = _parser.Select("./ns:CreateCondition/ns:DataEntity");
            if (conditionIterator.Count != 0)
            {
                Dictionary<string, string> conditions = new Dictionary<string, string>();
                foreach (XPathNavigator condition in conditionIterator)
                {
                    conditions.Add(condition.GetAttribute("ProtocolID", ""), condition.Value);
                }
                _runtimeCreationCondition = new CreationCondition(this, conditions);
            }
            #endregion
        }        

        #region Public Methods

        /// <summary>
        /// Subscribers receive the security class, a null key, true and the list of selected
        /// entities.
        /// </summary>
        public void SetGadgetEntitySelectable(int securityClass, List<GadgetEntity> selectedList)
        {
            if (CellSelectableChanged != null)
            {
                CellSelectableChanged(this, new CellSelectableEventArgs(securityClass,
                        null, true, selectedList));
            }
        }

        /// <summary>
        /// A security class of -1 together with false and no list tells subscribers to clear the
        /// selectable state.
        /// </summary>
        public void ResetGadgetEntitySelectable()
        {
            if (CellSelectableChanged != null)
            {
                CellSelectableChanged(this, new CellSelectableEventArgs(-1,
                        null, false, null));
            }
        }

        /// <summary>
        /// Data whose sender address and ID match no entity is ignored silently. For a match, the
        /// entity's held DataEntity is replaced, not merged.
        /// </summary>
        public virtual void UpdateDataEntity(DataEntity data)
        {
            GadgetEntity item = GetCorrespondingGadgetEntity(data);
            if (item == null)
            {
                return;
            }

            item.HoldingDataEntity = data;
        }

        /// <summary>
        /// Membership is tested against the decimal values parsed from the hex DeviceRange
        /// attribute, so "1A" is stored as 26.
        /// </summary>
        public bool HasDeviceRange(int addr)
        {
            return _validDeviceAddressRange.Contains(addr);
        }

        public List<int> ValidDeviceAddressRange { get { return _validDeviceAddressRange; } }


        public  bool GetValueEntity(DisplayKEY displayID, out GadgetEntity value)
        {
            return _valueDictionary.TryGetValue(displayID, out value);
        }

        /// <summary>
        /// Only the first entity whose FullName equals deletingKey counts. The event carries that
        /// key with true, and no event is raised when nothing matches.
        /// </summary>
        public void RestoreSelectedToSelectable(int securityClass, string deletingKey)
        {
            foreach (GadgetEntity gadgetEntity in this._valueDictionary.Values)
            {
                if (gadgetEntity.FullName == deletingKey)
                {
                    if (CellSelectableChanged != null)
                    {
                        CellSelectableChanged(this, new CellSelectableEventArgs(securityClass,
                                deletingKey, true, null));
                    }

                    return;
                }
            }
        }

        /// <summary>
        /// Does nothing here; derived gadgets override it to clear their own fields.
        /// </summary>
        public virtual void ResetDataField()
        {
        }
        #endregion

        #region Private Methodss

        private GadgetEntity GetCorrespondingGadgetEntity(DataEntity data)
        {
            GadgetEntity ret;
            // The key is built in the same address-plus-ID form the dictionary was filled with, so
            // both must agree for updates to land.
            DisplayKEY key = new DisplayKEY(data.SenderAddress, data.ID);
            if (!_valueDictionary.TryGetValue(key, out ret))
            {
                return null;
            }

            return ret;
        }

        protected void OnGadgetChangedEvent()
        {
            if (GadgetChanged != null)
            {
                GadgetChanged(this, new EventArgs());
            }
        }

        protected void OnGadgetValueEntityAddedEvent(GadgetEntity gadgetValueEntity)
        {
            if (GadgetValueEntityAdded != null)
            {
                GadgetValueEntityAdded(this, new GagetEntityEventArgs(gadgetValueEntity));
            }
        }

        private void InitializeValidDeviceAddress()
        {
            // The attribute is a comma-separated list of hexadecimal entries. Each entry is either
            // a single address or an inclusive low~high range.
            string rangeStr = _parser.CurrentNavigator.GetAttribute("DeviceRange", "");
            if (rangeStr != String.Empty)
            {
                rangeStr = rangeStr.Trim();
                string[] rangeArr = rangeStr.Split(',');
                foreach (string range in rangeArr)
                {
                    if (range.Contains("~")) // 10~12
                    {
                        string[] realRange = range.Split('~');
                        // Both ends are parsed as base 16, so "10~12" adds 16, 17 and 18. If the
                        // upper end is below the lower one, the loop adds nothing.
                        int lowerRangeVal = Convert.ToInt32(realRange[0],16);
                        int upperRangeVal = Convert.ToInt32(realRange[1], 16);
                        for (int i = lowerRangeVal; i <= upperRangeVal; i++)
                        {
                            _validDeviceAddressRange.Add(i);
                        }
                    }
                    else // 10
                    {
                        // A single entry such as "A0" adds 160.
                        _validDeviceAddressRange.Add(Convert.ToInt32(range, 16));
                    }
                }
            }

            // Exactly one valid address fixes the device address to it; two or more leave it at -1
            // so the address does not change when a new period starts.
            // With no DeviceRange attribute the address keeps its default of -1.
            if (_validDeviceAddressRange.Count > 0)
            {
                // 如果有两个以上的值，则初始化的时候，设备地址置为-1，确保 startNewPerdic时，
                // _deviceAddress不会发生变化
                if (_validDeviceAddressRange.Count == 1)
                {
                    _deviceAddress = _validDeviceAddressRange[0];
                }
                else
                {
                    _deviceAddress = -1;
                }
                                
            }
        }

        private void InitializeAppearance()
        {
            // Convert.ToInt16 limits each coordinate and size to -32768..32767; larger text throws
            // an OverflowException. Missing attributes keep the zero defaults.
            string attr = _parser.CurrentNavigator.GetAttribute("LocationX", "");
            if (attr != String.Empty) _locationX = Convert.ToInt16(attr);

            attr = _parser.CurrentNavigator.GetAttribute("LocationY", "");
            if (attr != String.Empty) _locationY = Convert.ToInt16(attr);

            attr = _parser.CurrentNavigator.GetAttribute("Width", "");
            if (attr != String.Empty) _width = Convert.ToInt16(attr);

            attr = _parser.CurrentNavigator.GetAttribute("Height", "");
            if (attr != String.Empty) _height = Convert.ToInt16(attr);

			// The attribute is named ExcelExportSelectable but sets the grid export flag, which
			// defaults to false.
			attr = _parser.CurrentNavigator.GetAttribute("ExcelExportSelectable", "");
			if (attr != String.Empty)
			{
                _isGridExportSelectable = Convert.ToBoolean(attr);
            }
            // Report export defaults to true, so only an explicit false attribute turns it off.
            attr = _parser.CurrentNavigator.GetAttribute("ReportExport", "");
            if (attr != String.Empty)
            {
                _isReportExport = Convert.ToBoolean(attr);
            }

            // A missing attribute yields an empty string, which the Layout property maps to
            // PanelNone.
            _layout = _parser.CurrentNavigator.GetAttribute("Layout", "");
			
			// Only the first Name child is used, localized for the parser's current metric.
			// Without one, the gadget name is empty.
			XPathNodeIterator titleIterator = _parser.Select("ns:Name");
			if (titleIterator.Count > 0)
			{
				titleIterator.MoveNext();
				_name = DisplayRuleParser.GetLocalizedValueFromNameElement(titleIterator.Current, _parser.CurrentMetric);
			}
			else
			{
				_name = string.Empty;
			}
        }
        #endregion
    }
}
