/*
 * Decides when to create a per-device gadget from a template by matching incoming DataEntity
 * values against configured value lists. The constructors copy the template's valid device
 * addresses and parse each condition string into a list of numbers. Evaluate is then called for
 * each message: it marks each condition whose value matched, and once all are marked it clones the
 * template for the sender's address and removes that address from the pending list. The clone is
 * read through Gadget, and hasNoMoreDevice tells the caller when no addresses remain.
 */
using System;
using System.Collections.Generic;

namespace TalbeNia.Shared.Gadget
{
    public class CreationCondition
    {
        public CreationCondition(GadgetBase gadget, string targetProtocolID, string matchValueRange)
        {
            // GetRange copies the list, so removing handled addresses later leaves the template's
            // own range untouched.
            _deviceAddressRange = gadget.ValidDeviceAddressRange.GetRange(0, gadget.ValidDeviceAddressRange.Count);
            _matchValueRange = new List<double>();

            _templateGadget =gadget;
            _targetProtocolID = targetProtocolID;
            _matchValueRange = GetMatchValueRange(matchValueRange);
        }

        public CreationCondition(GadgetBase gadget, Dictionary<string, string> createCondition)
        {
            _deviceAddressRange = gadget.ValidDeviceAddressRange.GetRange(0, gadget.ValidDeviceAddressRange.Count);
            _matchValueRange = new List<double>();

            // Each condition key starts unsatisfied, and Evaluate flips it to true.
            _createCondition = new Dictionary<string,List<double>>();
            _createResult = new Dictionary<string,bool>();
            foreach (KeyValuePair<string,string> item in createCondition)
            {
                _createCondition.Add(item.Key, GetMatchValueRange(item.Value));
                _createResult.Add(item.Key, false);
            }
            _templateGadget = gadget;
        }

        /// <summary>
        /// Parses a comma-separated list of integers and inclusive ranges, so "1~3,5" yields 1, 2,
        /// 3, 5. A reversed range such as "5~3" adds nothing, and a token that is not an integer
        /// makes Convert.ToInt32 throw.
        /// </summary>
        private List<double> GetMatchValueRange(string range)
        {
            List<double> matchRange = new List<double>();
            range.Trim();
            string[] splitedValues = range.Split(new char[] { ',' });
            foreach (string item in splitedValues)
            {
                if (item.Contains("~"))
                {
                    string[] rangeValues = item.Split(new char[] { '~' });

                    int startVal = Convert.ToInt32(rangeValues[0]);
                    int endVal = Convert.ToInt32(rangeValues[1]);

                    for (int i = startVal; i <= endVal; i++)
                    {
                        matchRange.Add(i);
                    }
                }
                else
                {
                    matchRange.Add(Convert.ToInt32(item));
                }
            }

            return matchRange;
        }

        private List<int> _deviceAddressRange;
        private List<double> _matchValueRange;
        private Dictionary<string,List<double>> _createCondition;
        private Dictionary<string, bool> _createResult;
        
        private GadgetBase _templateGadget = null;

        public GadgetBase Gadget { get { return _gadget;} }
        private GadgetBase _gadget = null;

        private string _targetProtocolID;
        public string TargetProtocolID
        {
            get { return _targetProtocolID; }
            set { _targetProtocolID = value; }
        }


        private double _matchValue;


        public double MatchValue
        {
            get { return _matchValue; }
            set { _matchValue = value; }
        }
        
        /// <summary>
        /// The flags in _createResult are shared by every address and are only ever set to true.
        /// After each condition has matched once, any later matching message from a still-pending
        /// address creates a gadget. In all other cases the method returns false and no new gadget
        /// is made.
        /// </summary>
        public bool Evaluate(DataEntity thisData, out bool hasNoMoreDevice)
        {
            hasNoMoreDevice = false;

            if (_deviceAddressRange.Contains(thisData.SenderAddress) && _createCondition.ContainsKey(thisData.ID))
            {
                if (ValidRange(thisData.ID, thisData))
                {
                    bool allSatisfied = true;
                    foreach (KeyValuePair<string, bool> item in _createResult)
                    {
                        if (!item.Value)
                        {
                            allSatisfied = false;                            
                        }
                    }

                    if (allSatisfied)
                    {
                        // Removing the address means a device gets at most one gadget from this
                        // condition.
                        _deviceAddressRange.Remove(thisData.SenderAddress);
                        if (_deviceAddressRange.Count == 0)
                        {
                            hasNoMoreDevice = true;
                        }
                        _gadget = _templateGadget.Clone();
                        _gadget.DeviceAddress = thisData.SenderAddress;
                        _gadget.ValidDeviceAddressRange.Add(thisData.SenderAddress);

                        // Example: sender address 200 gives device number 1 and the name "Addr :
                        // 01".
                        int deviceNum = thisData.SenderAddress - 199;
                        _gadget.Name = "Addr : " + string.Format("{0,2:D2}", deviceNum);
                        return allSatisfied;
                    }
                }
            }

            return false;
        }

        private bool ValidRange(double data)
        {
            if (_matchValueRange.Contains(data))
            {
                return true;
            }

            return false;
        }

        private bool ValidRange(string protocolID, DataEntity dataEntity)
        {
            // The data is converted to double and must equal one of the listed whole numbers
            // exactly, so a value of 2.5 never matches.
            if (_createCondition[protocolID].Contains(Convert.ToDouble(dataEntity.Data)))
            {
                _createResult[protocolID] = true;
                return true;
            }
            return false;
        }
    }
}
