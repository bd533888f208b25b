/*
 * Turns bus traffic and device registrations into reserved-word data entities, whose IDs begin
 * with "#", and pushes them to the display service. Packets raise send and receive counters on the
 * known devices involved. Each packet then publishes a per-device counter and a per-type total.
 * Initialize collects the "#SUM_" IDs used by display gadgets and gives each one a per-sender
 * value table. Device-added events publish the device count for each type and add a zero entry for
 * the new address to every table. UpdateSumOfEntity later replaces that entry and publishes the
 * total.
 */
using System;
using System.Collections.Generic;
using TalbeNia.Shared;
using System.Windows.Forms;
using System.Globalization;
using TalbeNia.Shared.Gadget;

namespace TalbeNia.Service
{
    public class ReservedWordService
    {
        // sum of entity values per sender address
        private Dictionary<string, Dictionary<int, double>> _sumOfEntityValuesDictionary;

        public ReservedWordService()
        {
            _sumOfEntityValuesDictionary = new Dictionary<string, Dictionary<int, double>>();

            // Subscribing here means ServiceManager's communication and device unit services must
            // already exist when this service is constructed.
            ServiceManager.CommunicationService.PacketReceived += new EventHandler<PacketReceivedEventArgs>(CommunicationService_PacketReceived);
            ServiceManager.DeviceUnitService.DeviceAdded += new EventHandler<DeviceAddedEventArgs>(DeviceUnitService_DeviceAdded);
        }

        public void Initialize()
        {
            foreach (Dictionary<int, double> d in _sumOfEntityValuesDictionary.Values)
            {
                d.Clear();
            }
            _sumOfEntityValuesDictionary.Clear();

            string entityID;
            foreach (GadgetFrame f in ServiceManager.DisplayService.Frames)
            {
                foreach (GadgetBase g in f.ChildGadgets)
                {
                    foreach (GadgetEntity entity in g.GadgetEntities)
                    {
                        if (entity.ProtocolID.ProtocolID.Contains("#SUM_"))
                        {
                            // For example, "#SUM_TEMP1" registers "TEMP1". "#SUM_#COMM_SND_X"
                            // becomes "#COMM_SND_X", which still contains "#" and is skipped
                            // because the packet handler publishes that total itself.
                            entityID = entity.ProtocolID.ProtocolID.Replace("#SUM_", "");
                            if (!_sumOfEntityValuesDictionary.ContainsKey(entityID) && !entityID.Contains("#"))
                            {
                                _sumOfEntityValuesDictionary.Add(entityID, new Dictionary<int, double>());
                            }
                        }
                    }
                }
            }
        }

        void DeviceUnitService_DeviceAdded(object sender, DeviceAddedEventArgs e)
        {
            UpdateDeviceTotalNum(e.Address, e.TimeStamp);
        }

        void CommunicationService_PacketReceived(object sender, PacketReceivedEventArgs e)
        {
            int senderAddress = e.SenderAddress;
            int destAddress = e.DestAddress;

            DeviceUnit senderUnit, destUnit;
            string entityName;
            // Packets involving addresses that are not registered devices leave the counters
            // unchanged.
            if (ServiceManager.DeviceUnitService.HasDevice(senderAddress))
            {
                senderUnit = ServiceManager.DeviceUnitService.GetDeviceUnit(senderAddress);
                senderUnit.CommSNDNum++;

                // Convert.ToInt16 throws for addresses outside the short range. Address 5 yields
                // "#COMM_SND_5".
                entityName = "#COMM_SND_" + Convert.ToString(Convert.ToInt16(senderAddress), 10);
                UpdateDataEntity(senderUnit.CommSNDNum, senderAddress, destAddress, entityName,
                    senderUnit.DeviceType, e.TimeStamp, MeasureType.None);

                // sum
                UpdateDataEntity(ServiceManager.DeviceUnitService.GetSumValues(DeviceUnitValueType.ComSendNum, senderUnit.DeviceType), senderAddress, destAddress, "#SUM_#COMM_SND_" + senderUnit.DeviceType,
                    senderUnit.DeviceType, e.TimeStamp, MeasureType.None);
            }
            if (ServiceManager.DeviceUnitService.HasDevice(destAddress))
            {
                destUnit = ServiceManager.DeviceUnitService.GetDeviceUnit(destAddress);
                destUnit.CommRCVNum++;

                entityName = "#COMM_RCV_" + Convert.ToString(Convert.ToInt16(destAddress), 10);
                UpdateDataEntity(destUnit.CommRCVNum, senderAddress, destAddress, entityName, destUnit.DeviceType, e.TimeStamp, MeasureType.None);

                // sum
                UpdateDataEntity(ServiceManager.DeviceUnitService.GetSumValues(DeviceUnitValueType.ComRcvNum, destUnit.DeviceType), senderAddress, destAddress, "#SUM_#COMM_RCV_" + destUnit.DeviceType,
                    destUnit.DeviceType, e.TimeStamp, MeasureType.None);
            }
        }

        // sum and total num
        #region
        public void UpdateSumOfEntity(DataEntity dataEntity)
        {
            // Only IDs registered by Initialize are handled, and any other entity is ignored.
            if (_sumOfEntityValuesDictionary.ContainsKey(dataEntity.ID))
            {
                double value = 0.0;
                // If parsing fails, TryParse leaves value at 0, so non-numeric data counts as
                // zero.
                double.TryParse(Convert.ToString(dataEntity.Data, CultureInfo.InvariantCulture), NumberStyles.Any, NumberFormatInfo.InvariantInfo, out value);

                // When the sender has no entry, its raw value is published under the sum ID
                // unchanged.
                if (_sumOfEntityValuesDictionary[dataEntity.ID].ContainsKey(dataEntity.SenderAddress))
                {
                    _sumOfEntityValuesDictionary[dataEntity.ID][dataEntity.SenderAddress] = value;

                    double sum = 0.0;
                    double keyValue;
                    string keyValueString;
                    foreach (double eachValue in _sumOfEntityValuesDictionary[dataEntity.ID].Values)
                    {
                        keyValue = eachValue;
                        // Each stored value is rounded to one decimal place before it is added.
                        // For example, 1.26 and 2.04 become "1.3" and "2", giving 3.3.
                        keyValueString = keyValue.ToString("0.#");
                        sum = sum + Convert.ToDouble(keyValueString);
                    }

                    value = sum;
                }

                string id = "#SUM_" + dataEntity.ID;
                // The total is published with destination address 0, and the source entity's Name
                // is passed as the name.
                UpdateDataEntity(value, dataEntity.SenderAddress, 0,
                    id, dataEntity.Name, dataEntity.TimeStamp, dataEntity.Unit);
            }
        }

        public void UpdateDeviceTotalNum(int senderAddress, DateTime timeStamp)
        {
            string id;
            int deviceTotalNum;
            // For example, two devices in group "AC" publish "#AC" with the value 2.
            foreach (string deviceType in ServiceManager.DeviceUnitService.DeviceGroups.Keys)
            {
                id = "#" + deviceType;
                deviceTotalNum = ServiceManager.DeviceUnitService.DeviceGroups[deviceType].Count;
                UpdateDataEntity(deviceTotalNum, senderAddress, 0, id, deviceType, timeStamp, MeasureType.None);
            }
            // sum
            foreach (Dictionary<int, double> dictionary in _sumOfEntityValuesDictionary.Values)
            {
                // Dictionary.Add throws if the address is already present, so each address may be
                // added only once between Initialize calls. Tables created by a later Initialize
                // start without the earlier addresses.
                dictionary.Add(senderAddress, 0.0);
            }
        }
        #endregion

        #region dataentity
        /// <summary>
        /// A new DataEntity is built for every call and handed to the display service.
        /// </summary>
        private void UpdateDataEntity(double data, int sa, int da, string id, string name, DateTime timeStamp, MeasureType unit)
        {
            DataEntity entity = new DataEntity();
            entity.Data = data;
            entity.SenderAddress = sa;
            entity.DestAddress = da;
            entity.ID = id;
            entity.Name = name;
            entity.TimeStamp = timeStamp;
            entity.Unit = unit;
            ServiceManager.DisplayService.UpdateDataEntity(entity);
        }
        #endregion
    }
}
