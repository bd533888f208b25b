/*
 * Builds gadget frames from a display rule file, tracks every device that sends data entities,
 * keeps a recent-files list in the current user's registry, and orders "type address" strings.
 * DisplayService fills its frames and gadgets from events its rule parser raises while parsing,
 * then pushes each data entity to them. DeviceUnitService gets entities and category rules from
 * the communication service and creates one DeviceUnit per sender address. For each new device it
 * asks DisplayService to generate content and then collect that device's gadget entities. A device
 * is created before its entity reaches the display and the reserved-word sums, in that order.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml;
using System.Xml.XPath;
using TalbeNia.Shared;
using C1.C1Excel;
using TalbeNia.Shared.Gadget;
using Microsoft.Win32;


namespace TalbeNia.Service
{
    /// <summary>
    /// Orders strings of the form "&lt;type&gt; &lt;address&gt;". Names of the same type sort by
    /// the number after the first space. Between types, OutdoorUnit comes first, IndoorUnit next
    /// and ModeChangeUnit last.
    /// </summary>
    internal class SheetCompare : IComparer<String>
    {
        #region IComparer<string> Members

        public int Compare(string x, string y)
        {
            String firstType = GetType(x);
            String secondType = GetType(y);
            // Example: "IndoorUnit 3" and "IndoorUnit 12" share a type, so the result is 3 - 12 =
            // -9 and address 3 comes first.
            if (String.Compare(firstType, secondType) == 0)
            {
                int first = GetAddress(x);
                int second = GetAddress(y);
                return first - second;
            }
            else
            {
                // Example: x = "IndoorUnit 5", y = "OutdoorUnit 1" returns 1, so the outdoor name
                // sorts first whatever the addresses are.
                switch (firstType)
                {
                    case "OutdoorUnit":
                        return -1;
                    case "IndoorUnit":
                        if (secondType == "OutdoorUnit") return 1;
                        else return -1;
                    case "ModeChangeUnit":
                        return 1;
                    default:
                        return -1;
                }
            }
        }

        #endregion

        private string GetType(String name)
        {
            // For a name without a space, IndexOf returns -1 and Substring(0, -1) throws
            // ArgumentOutOfRangeException.
            int index = name.IndexOf(" ");
            return name.Substring(0, index);
        }

        private int GetAddress(String name)
        {
            int index = name.IndexOf(" ");
            // Takes everything after the first space. Text that is not an integer leaves
            // TryParse's result at 0, so such names sort as address 0.
            string addressText = name.Substring(index + 1, name.Length - index - 1);
            int address;
            int.TryParse(addressText, out address);
            return address;
        }
    }

    /// <summary>
    /// Holds the frames and gadgets built from a display rule file and routes each incoming data
    /// entity to them. Gadgets without a runtime creation condition are placed during Start.
    /// Conditional ones wait in _conditions until a data entity satisfies them.
    /// </summary>
    public class DisplayService
    {
        /// <summary>
        /// Filled only through ParserGadgetFrameCreated while parsing; emptied by Start and Reset.
        /// </summary>
        private NotificationCollection<FrameBase> _frames;
        /// <summary>
        /// Conditions of gadgets not yet shown; each one is checked against every entity in
        /// UpdateDataEntity.
        /// </summary>
        private List<CreationCondition> _conditions = new List<CreationCondition>();
        /// <summary>
        /// Registered from outside via AddContainerGadget; these containers receive every data
        /// entity but are not part of _frames.
        /// </summary>
        private List<ContainerGadget> _containerGadgets;
        private DisplayRuleParser _ruleParser;

        public event EventHandler<GagetEntityEventArgs> GadgetEntityAdded;
        public event EventHandler<DataEntityEventArgs> DataEntityUpdated;
        public event EventHandler ServiceStarted;
        public event EventHandler StartFailed;

        public SelectionActivator Selector
        {
            get { return _thisSelectionActivator; }
        }

        /// <summary>
        /// The active selection mode; set by SetGadgetEntitySelectable and returned to None by
        /// ResetGadgetEntitySelectable and Reset.
        /// </summary>
        private SelectionActivator _thisSelectionActivator = SelectionActivator.None;

        public NotificationCollection<FrameBase> Frames
        {
            get { return _frames; }
        }

        public DisplayService()
        {
            _frames = new NotificationCollection<FrameBase>();
            _ruleParser = new DisplayRuleParser();
            // Attached once here, so frames and gadgets arrive through these handlers while Parse
            // runs inside Start.
            _ruleParser.GadgetFrameCreated += new EventHandler<CreateContentEventArgs<GadgetFrame>>(ParserGadgetFrameCreated);
            _ruleParser.GadgetCreated += new EventHandler<CreateContentEventArgs<GadgetBase>>(ParserGadgetCreated);

            _containerGadgets = new List<ContainerGadget>();
        }


        public bool Start(string displayFilePath)
        {
            // Containers are re-initialized and frames cleared before parsing, so a second Start
            // rebuilds the frame list instead of appending to the old one.
            foreach (ContainerGadget c in _containerGadgets)
            {
                c.Initialize();
            }
            _frames.Clear();
            // Parse takes the metric setting from the configuration service; during this call the
            // parser raises the frame and gadget events handled below.
            if (_ruleParser.Parse(displayFilePath, ServiceManager.ConfigService.CurrentMetric))
            {
                if (ServiceStarted != null)
                {
                    ServiceStarted(this, new EventArgs());
                }
                return true;
            }
            else
            {
                // On failure the partly built frames, the registered containers, the pending
                // conditions and the selection mode are all dropped, so containers must be added
                // again before the next Start. StartFailed receives null event args.
                Reset();
                if (StartFailed != null)
                {
                    StartFailed(this, null);
                }
                return false;
            }
        }

        public void AddContainerGadget(ContainerGadget container)
        {
            _containerGadgets.Add(container);
        }

        public void UpdateDataEntity(DataEntity thisData)
        {
            // Frames and containers see the entity before pending conditions are checked, and
            // DataEntityUpdated listeners see it last, after any gadget it caused to appear.
            foreach (FrameBase fb in _frames)
            {
                if (fb is GadgetFrame)
                {
                    (fb as GadgetFrame).UpdateDataEntity(thisData);
                }
            }

            foreach (ContainerGadget c in _containerGadgets)
            {
                c.UpdateDataEntity(thisData);
            }
            //CheckCondition
            bool toBeRemove;
            // Walks backwards so RemoveAt(i) does not shift entries that are still to be checked.
            for (int i = _conditions.Count - 1; i >= 0; --i)
            {
                // Evaluate reports through toBeRemove whether the condition is finished; when it
                // is false, the condition stays and is checked again against later entities.
                if (_conditions[i].Evaluate(thisData, out toBeRemove))
                {
                    GadgetBase newGadget = _conditions[i].Gadget;
                    newGadget.ParentFrame.ChildGadgets.Add(newGadget);
                    // Entities the gadget already holds are announced now, as for the gadgets
                    // shown at start.
                    foreach (GadgetEntity entity in newGadget.GadgetEntities)
                    {
                        newGadget_GadgetEntityAdded(this, new GagetEntityEventArgs(entity));
                    }
                    // Entities the new gadget adds later go through the same handler, which
                    // registers them with DeviceUnitService and raises GadgetEntityAdded.
                    newGadget.GadgetValueEntityAdded += new EventHandler<GagetEntityEventArgs>(newGadget_GadgetEntityAdded);
                    if (toBeRemove)
                        _conditions.RemoveAt(i);
                }
            }

            if (DataEntityUpdated != null)
            {
                DataEntityUpdated(this, new DataEntityEventArgs(thisData));
            }
        }
        
        public void ResetDataField()
        {
            foreach (FrameBase fb in _frames)
            {
                if (fb is GadgetFrame)
                {
                    foreach (GadgetBase g in (fb as GadgetFrame).ChildGadgets)
                    {
                        g.ResetDataField();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first non-null entity that a gadget in a GadgetFrame reports for the key.
        /// When none is found, the result is the out value of the last GetValueEntity call, or null
        /// if no gadget was asked.
        /// </summary>
        public GadgetEntity GetGadgetEntity(DisplayKEY key)
        {
            GadgetEntity entity = null;
            foreach (FrameBase fb in _frames)
            {
                if (fb is GadgetFrame)
                {
                    foreach (GadgetBase  g in (fb as GadgetFrame).ChildGadgets)
                    {
                        if (g.GetValueEntity(key, out entity))
                        {
                            if (entity != null)
                            {
                                return entity;
                            }
                        }
                    }
                }
            }
            return entity;
        }

        #region Event Handling

        /// <summary>
        /// Gadgets without a runtime condition join their parent frame at once; the others are kept
        /// in _conditions and added later by UpdateDataEntity.
        /// </summary>
        private void ParserGadgetCreated(object sender, CreateContentEventArgs<GadgetBase> e)
        {
            if (e.Content.RuntimeCreationCondition == null)
            {
                e.Content.ParentFrame.ChildGadgets.Add(e.Content);
                // Existing entities are announced before subscribing, so entities present now and
                // those added later both get registered.
                foreach (GadgetEntity entity in e.Content.GadgetEntities)
                {
                    newGadget_GadgetEntityAdded(this, new GagetEntityEventArgs(entity));
                }
                e.Content.GadgetValueEntityAdded += new EventHandler<GagetEntityEventArgs>(newGadget_GadgetEntityAdded);

            }
            else
            {
                _conditions.Add(e.Content.RuntimeCreationCondition);
            }
        }

        private void ParserGadgetFrameCreated(object sender, CreateContentEventArgs<GadgetFrame> e)
        {
            _frames.Add(e.Content);
        }

        /// <summary>
        /// Called only when parsing fails in Start.
        /// </summary>
        private void Reset()
        {
            _frames.Clear();
            _containerGadgets.Clear();
            _conditions.Clear();
            _thisSelectionActivator = SelectionActivator.None;

        }

        private void newGadget_GadgetEntityAdded(object sender, GagetEntityEventArgs e)
        {
            GadgetEntity value = e.Value;
            OnGagetValueEntityAdded(value);
        }

        #endregion
        
        public void GenerateDeviceContent(DeviceUnit device)
        {            
            // The foreach casts every frame to GadgetFrame, so here _frames must hold only
            // GadgetFrame objects or InvalidCastException is thrown; the other loops check the
            // type instead.
            foreach (GadgetFrame frame in _frames)
            {
                frame.AddContent(device);
            }            
        }

        public void OnGagetValueEntityAdded(GadgetEntity value)
        {
            // Registration happens before GadgetEntityAdded listeners run, so they see an entity
            // that DeviceUnitService already watches for value changes.
            ServiceManager.DeviceUnitService.RegisterGadgetEntity(value);

            if (GadgetEntityAdded != null) GadgetEntityAdded(this, new GagetEntityEventArgs(value));
        }

        /// <summary>
        /// With the Excel activator only gadgets flagged IsGridExportSelectable are offered for
        /// selection; any other activator offers every gadget. The activator is stored first, so
        /// Selector already reports it while the gadgets are updated.
        /// </summary>
        public void SetGadgetEntitySelectable(Int32 securityClass, List<GadgetEntity> selectedEntities, SelectionActivator selectionActivator)
        {
            _thisSelectionActivator = selectionActivator;

            foreach (FrameBase fb in _frames)
            {
                if (fb is GadgetFrame)
                {
                    foreach (GadgetBase g in ((GadgetFrame)fb).ChildGadgets)
                    {
                        if (selectionActivator == SelectionActivator.Excel)
                        {                            
                            if (g.IsGridExportSelectable)
                            {
                                g.SetGadgetEntitySelectable(securityClass, selectedEntities);
                            }
                        }                    
                        else
                        {
                            g.SetGadgetEntitySelectable(securityClass, selectedEntities);
                        }
                    }
                }
            }
        }

        public void ResetGadgetEntitySelectable()
        {
            _thisSelectionActivator = SelectionActivator.None;

            foreach (FrameBase fb in _frames)
            {
                if (fb is GadgetFrame)
                {
                    foreach (GadgetBase g in ((GadgetFrame)fb).ChildGadgets)
                    {
                        g.ResetGadgetEntitySelectable();
                    }
                }
            }
        }

        /// <summary>
        /// Passes the security class and key to each gadget of each GadgetFrame; each gadget
        /// decides what it restores.
        /// </summary>
        public void RestoreSelectedToSelectable(int securityClass, string deletingKey)
        {
            foreach (FrameBase frame in _frames)
            {
                if (frame is GadgetFrame)
                {
                    foreach (GadgetBase container in (frame as GadgetFrame).ChildGadgets)
                    {
                        container.RestoreSelectedToSelectable(securityClass, deletingKey);
                    }
                }
            }
        }

        private string GetThisLocaleText(XmlNodeList elementList)
        {
            // Expects at least one node whose first child carries the text; on an empty list index
            // 0 gives null and a NullReferenceException follows.
            return elementList[0].FirstChild.Value;
        }

        /// <summary>
        /// Reads the whole file and returns it unchanged when its UTF-8 text contains both the
        /// opening and the closing DisplayRule tag. Any other content is treated as encrypted and
        /// passed to CryptoAES.Decrypt with a fixed key.
        /// </summary>
        private byte[] GetBufferDisplayXml(string fileName)
        {
            FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read);
            byte[] buff = new byte[fs.Length];
            fs.Read(buff, 0, buff.Length);
            string temp = System.Text.Encoding.UTF8.GetString(buff);
            if (temp.Contains("<DisplayRule") && temp.Contains("</DisplayRule>"))
            {
                fs.Close();
                return buff;
            }
            else
            {
                fs.Close();
                byte[] decryptBuff = CryptoAES.Decrypt(buff, "DISPLAY_RULE_KEY_PLACEHOLDER");
                return decryptBuff; 
            }
        }

        /// <summary>
        /// Collects the entities whose Address equals the device address, only from table gadgets
        /// flagged IsGridExportSelectable. StoreGadgetEntity stores this list on the DeviceUnit, so
        /// content for the device must be generated before the call.
        /// </summary>
        internal List<GadgetEntity> GetGadgetEntities(int deviceAddress)
        {
            List<GadgetEntity> entities = new List<GadgetEntity>();
            foreach (FrameBase frame in _frames)
            {
                if(frame is GadgetFrame)
                    foreach(GadgetBase container in (frame as GadgetFrame).ChildGadgets)
                    {
                        if (container is TableGadgetBase && container.IsGridExportSelectable)
                            foreach (GadgetEntity entity in container.GadgetEntities)
                                if (entity.Address == deviceAddress)
                                    entities.Add(entity);
                    }
            }

            return entities;
        }

        /// <summary>
        /// Same cast rule as GenerateDeviceContent; called when a device first reports
        /// HotWaterOnOff.
        /// </summary>
        internal void GenerateHydroDeviceContent(DeviceUnit hydroUnit)
        {
            foreach (GadgetFrame frame in _frames)
            {
                frame.AddHydroContent(hydroUnit);
            }    
        }
    }

    /// <summary>
    /// Most-recently-used file list, newest first. It is loaded lazily from the current user's
    /// registry and written back in full on every Insert.
    /// </summary>
    public class RecentlyUsedProfile
    {
        const int MAX_LIST_COUNT = 10; // 최대 10개

        private List<RecentlyUsedFileInfo> _recentlyUsedList;

        public RecentlyUsedFileInfo[] RecentlyUsedList
        {
            get
            {
                // The registry is read on first use only; after that, Insert keeps the cached list
                // and the registry in step.
                if (_recentlyUsedList == null)
                    _recentlyUsedList = GetRecentlyUsedRegistry();

                return _recentlyUsedList.ToArray();
            }
        }

        /// <summary>
        /// Keeps only values that are strings naming an existing file, so deleted files drop out of
        /// the list. Any exception is swallowed and the entries read so far are returned; a missing
        /// key gives an empty list.
        /// </summary>
        private List<RecentlyUsedFileInfo> GetRecentlyUsedRegistry()
        {
            List<RecentlyUsedFileInfo> list = new List<RecentlyUsedFileInfo>();

            string ruRootKey = "Software\\S-NET pro\\Recently";

            RegistryKey ruRootRegistry = null;
            try
            {
                ruRootRegistry = Registry.CurrentUser.OpenSubKey(ruRootKey, true);
                if (ruRootRegistry != null)
                {
                    // 읽기
                    string[] names = ruRootRegistry.GetValueNames();
                    // Recently01 (the newest) first; Mono's registry gives the names in no set order.
                    Array.Sort(names, StringComparer.Ordinal);
                    // Ordinal sorting matches save order because SaveRegistry pads numbers to two
                    // digits; for example, "Recently10" comes after "Recently09".
                    foreach (String ruProfileidx in names)
                    {
                        // The value is read through ConfigurationRegistry by name, not from the
                        // key opened above.
                        object data = ConfigurationRegistry.GetData("Recently", ruProfileidx);
                        if (data is string && File.Exists(data as string))
                        {
                            RecentlyUsedFileInfo ruitem = new RecentlyUsedFileInfo(data as string);
                            list.Add(ruitem);
                        }
                    }
                }
                return list;
            }
            catch
            {
            }
            finally
            {
                if (ruRootRegistry != null)
                    ruRootRegistry.Close();
            }

            return list;
        }

        /// <summary>
        /// Example: with A, B, C stored, Insert(B) gives B, A, C. Inserting a new file into a full
        /// list of ten puts it first and drops the oldest entry.
        /// </summary>
        public void Insert(string fileName)
        {
            if (_recentlyUsedList == null)
                _recentlyUsedList = GetRecentlyUsedRegistry();

            RecentlyUsedFileInfo fileItem = new RecentlyUsedFileInfo(fileName);

            bool found = false;
            foreach (RecentlyUsedFileInfo item in _recentlyUsedList)
            {
                // The loop breaks right after changing the list, since advancing a List enumerator
                // after Remove or Insert throws InvalidOperationException.
                if (fileItem.CompareTo(item) == true)
                {
                    _recentlyUsedList.Remove(item);
                    // The stored item is moved to the front, so the existing entry object is kept
                    // rather than fileItem.
                    _recentlyUsedList.Insert(0, item);

                    found = true;
                    break;
                }
            }

            if (found == false)
            {
                _recentlyUsedList.Insert(0, fileItem);

                // Only a new entry can grow the list; index MAX_LIST_COUNT is the eleventh and
                // oldest entry.
                if (_recentlyUsedList.Count > MAX_LIST_COUNT)
                {
                    _recentlyUsedList.RemoveAt(MAX_LIST_COUNT);
                }
            }

            // The result of SaveRegistry is not checked; the cached list is updated either way.
            SaveRegistry(_recentlyUsedList.AsReadOnly());
        }

        /// <summary>
        /// Rewrites the key from scratch: all old values are deleted, then entries are written as
        /// Recently01, Recently02 and so on, in list order. For example, three files give
        /// Recently01 to Recently03, with Recently01 the newest. Returns false on any exception.
        /// </summary>
        private bool SaveRegistry(ReadOnlyCollection<RecentlyUsedFileInfo> recentlyUsedList)
        {
            RegistryKey registry = null;
            try
            {
                // Remove the exist registry
                String rootKey = "Software\\S-NET pro\\Recently";

                registry = Registry.CurrentUser.OpenSubKey(rootKey, true);
                if (registry == null)
                    registry = Registry.CurrentUser.CreateSubKey(rootKey);

                string[] names = registry.GetValueNames();

                foreach (String name in names)
                    registry.DeleteValue(name);

                // Save the RecentlyUsed list to the registry
                int idx = 0;
                foreach (RecentlyUsedFileInfo item in recentlyUsedList)
                {
                    registry.SetValue("Recently" + String.Format("{0:D2}", ++idx), item.FileName, RegistryValueKind.String);
                }

                registry.Close();

                return true;
            }
            catch
            {
                if (registry != null) registry.Close();
                return false;
            }
        }

    }

    #region  Device Unit Model

    /// <summary>
    /// Keeps one DeviceUnit per sender address, groups the units by device type, and holds the
    /// device category rules needed to build them. Everything is cleared when ServiceManager
    /// reports Ready. The constructor subscribes to ServiceManager.CommunicationService, so that
    /// service must already be available.
    /// </summary>
    public class DeviceUnitService
    {                
        /// <summary>
        /// Keyed by sender address.
        /// </summary>
        private Dictionary<int, DeviceUnit> _devices;        
        /// <summary>
        /// One list per device type, each kept sorted by address.
        /// </summary>
        private Dictionary<string, List<DeviceUnit>> _deviceGroups;
        private Dictionary<int, string> _deviceRange;
        private XPathNavigator _navigator;

        /// <summary>
        /// Within this class, only CreateDeviceUnit takes this lock.
        /// </summary>
        internal Object DevicesLock = new object();

        public event EventHandler<DeviceAddedEventArgs> DeviceAdded;

        /// <summary>
        /// Root of the category rules. Children are added by CommunicationService_RuleReceived and
        /// read by CreateDeviceUnit.
        /// </summary>
        RuleEntity _deviceCategory = new RuleEntity("DeviceCategoryRoot");

        #region Private Method
        public DeviceUnitService()
        {
            _devices = new Dictionary<int, DeviceUnit>();
            _deviceGroups = new Dictionary<string, List<DeviceUnit>>();

            ServiceManager.ServiceStateChanged += new EventHandler<ServiceStateEventArgs>(ServiceManager_ServiceStateChanged);

            ServiceManager.CommunicationService.EntityReceived += new EventHandler<DataEntityEventArgs>(CommunicationService_EntityReceived);
            ServiceManager.CommunicationService.RuleReceived += new EventHandler<RuleEntityEventArgs>(CommunicationService_RuleReceived);            
        }

        private void ServiceManager_ServiceStateChanged(object sender, ServiceStateEventArgs e)
        {
            if (e.State == ServiceState.Ready)
            {
                Initialize();
            }
        }

        /// <summary>
        /// Clears groups, devices and category rules, so rules must be received again before new
        /// devices can be created.
        /// </summary>
        public void Initialize()
        {
            _deviceGroups.Clear();
            _devices.Clear();            
            _deviceCategory.Attributes.Clear();
            _deviceCategory.ChildRules.Clear();
        }

        /// <summary>
        /// Clears devices only; _deviceGroups keeps its entries.
        /// </summary>
        public void InitDevices()
        {
            _devices.Clear();            
        } 


        /// <summary>
        /// Called from DisplayService.OnGagetValueEntityAdded for each announced gadget entity.
        /// </summary>
        public void RegisterGadgetEntity(GadgetEntity newGadget)
        {
            newGadget.ValueChanged += new EventHandler<GagetEntityEventArgs>(newGadget_ValueChanged);
        }

        #endregion
               
        public DeviceUnit GetDeviceUnit(int address)
        {
            // An unknown address throws KeyNotFoundException; check HasDevice first.
            return _devices[address];
        }

        public List<DeviceUnit> GetDeviceGroup(string deviceName)
        {
            if (_deviceGroups.ContainsKey(deviceName) == true)
                return _deviceGroups[deviceName];
            else return null;
        }


        /// <summary>
        /// Example: for a group of two units with CommRCVNum 5 and 7, ComRcvNum gives 12, while
        /// ModelNum and any other value type give the unit count, 2. An unknown device type throws
        /// KeyNotFoundException.
        /// </summary>
        public double GetSumValues(DeviceUnitValueType valueType, string deviceType)
        {
            double sum = 0.0;

            switch (valueType)
            {
                case DeviceUnitValueType.ComRcvNum:
                    foreach (DeviceUnit dv in _deviceGroups[deviceType])
                    {
                        sum += dv.CommRCVNum;
                    }
                    break;
                case DeviceUnitValueType.ComSendNum:
                    foreach (DeviceUnit dv in _deviceGroups[deviceType])
                    {
                        sum += dv.CommSNDNum;
                    }
                    break;
                case DeviceUnitValueType.ModelNum:
                    sum = _deviceGroups[deviceType].Count;
                    break;

                default:
                    sum = _deviceGroups[deviceType].Count;
                    break;
            }
            return sum;
        }

        public Dictionary<string, List<DeviceUnit>> DeviceGroups
        {
            get
            {
                return _deviceGroups;
            }
        }

        public Dictionary<int, DeviceUnit> Devices
        {
            get
            {
                return _devices;
            }
        }

        public Dictionary<int, string> DeviceRange
        {
            get
            {
                return _deviceRange;
            }
        }

        public bool HasDevice(int address)
        {
            return _devices.ContainsKey(address);
        }

        public DeviceUnit CreateDeviceUnit(DataEntity dataEntity)
        {
            lock(DevicesLock)
            { 
                string deviceType = dataEntity.DeviceType; 
                // The Min value of the type's category rule becomes the address offset, so that
                // rule must have been received before the type's first data entity.
                int addressOffset = (int)_deviceCategory.ChildRules[deviceType].ChildRules["Min"].Value;

                DeviceUnit deviceUnit = new DeviceUnit(dataEntity.SenderAddress, addressOffset, deviceType);
                // Content is generated first so that GetGadgetEntities, called by
                // StoreGadgetEntity, finds the new device's entities by address.
                ServiceManager.DisplayService.GenerateDeviceContent(deviceUnit);
                StoreGadgetEntity(deviceUnit);
                // Dictionary.Add throws on a repeated address; CommunicationService_EntityReceived
                // calls this only after HasDevice returns false.
                _devices.Add(dataEntity.SenderAddress, deviceUnit);

                if (_deviceGroups.ContainsKey(deviceType) == false)
                {
                    _deviceGroups.Add(deviceType, new List<DeviceUnit>());
                }
                _deviceGroups[deviceType].Add(deviceUnit);
                // Re-sorted after each add so the group stays in address order.
                _deviceGroups[deviceType].Sort(CompareDeviceUnit);

                return deviceUnit;
            }
        }

        /// <summary>
        /// Subtraction gives ascending address order; for example, 3 and 10 give -7.
        /// </summary>
        private static int CompareDeviceUnit(DeviceUnit first, DeviceUnit second)
        {
            return first.Address - second.Address;
        }


        void StoreGadgetEntity(DeviceUnit thisDevice)
        {
            thisDevice.GadgetEntities = ServiceManager.DisplayService.GetGadgetEntities(thisDevice.Address);
        }

        void newGadget_ValueChanged(object sender, GagetEntityEventArgs e)
        {
        }

        #region Event Handling
        /// <summary>
        /// A new sender address first gets a DeviceUnit and a DeviceAdded event carrying the
        /// entity's time stamp.
        /// </summary>
        void CommunicationService_EntityReceived(object sender, DataEntityEventArgs e)
        {
            if (HasDevice(e.DataEntity.SenderAddress) == false)
            {
                CreateDeviceUnit(e.DataEntity);
                if (DeviceAdded != null) DeviceAdded(this, new DeviceAddedEventArgs(e.DataEntity.SenderAddress, e.DataEntity.TimeStamp));
            }

            // The first HotWaterOnOff entity from a device marks it as hydro, adds hydro content
            // to every frame and collects its gadget entities again so the new ones are included.
            // The IsHydro check keeps this from repeating.
            if (e.DataEntity.ID == "HotWaterOnOff")
            {
                DeviceUnit thisDevice = this.GetDeviceUnit(e.DataEntity.SenderAddress);

                if (thisDevice.IsHydro == false)
                { 
                    thisDevice.IsHydro = true;
                    ServiceManager.DisplayService.GenerateHydroDeviceContent(thisDevice);
                    StoreGadgetEntity(thisDevice);
                }
            }

            DeviceUnit deviceUnit = _devices[e.DataEntity.SenderAddress];

            deviceUnit.UpdateDataEntity(e.DataEntity);
            // The device (and its gadgets) exists by now, so the display, its listeners and the
            // #SUM_ words see every entity.
            ServiceManager.DisplayService.UpdateDataEntity(e.DataEntity);
            ServiceManager.ReservedWordService.UpdateSumOfEntity(e.DataEntity);
        }

        void CommunicationService_RuleReceived(object sender, RuleEntityEventArgs e)
        {
            // Rules are stored under their DeviceCategory attribute, the key CreateDeviceUnit
            // later looks up with the entity's DeviceType.
            _deviceCategory.ChildRules.Add((string)e.RuleEntity.Attributes["DeviceCategory"], e.RuleEntity);
        } 
        #endregion
    }
    #endregion
}
