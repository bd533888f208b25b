/*
 * Holds report fields for one outdoor unit as string pairs and keeps a derived Switch field in
 * step with the DIP-switch fields. Twenty switch flags start true. Writing a key that contains
 * DipSwitch_K updates one flag and rebuilds Switch as the list of switch numbers that are off.
 */
using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class ReportOutdoorData
    {
        int _outdoorAddr;
        bool[] _switches;
        Dictionary<string, string> _data;
        public Dictionary<string, string> ReportData
        {
            get
            {
                return _data;
            }
        }
        public int OutdoorAddr
        {
            get
            {
                return _outdoorAddr;
            }
            set
            {
                _outdoorAddr = value;
            }
        }

        public ReportOutdoorData()
        {
            _data = new Dictionary<string, string>();
            _switches = new bool[20];

            for (int i = 0; i < _switches.Length; i++)
            {
                _switches[i] = true;
            }
        }

        public ReportOutdoorData( int addr )
        {
            _outdoorAddr = addr;
            _data = new Dictionary<string, string>();
            _switches = new bool[20];

            for (int i = 0; i < _switches.Length; i++)
            {
                _switches[i] = true;
            }
        }

        /// <summary>
        /// Missing keys read as a dash.
        /// </summary>
        public string GetReportData(string key)
        {
            if (_data.ContainsKey(key))
            {
                return _data[key].ToString();
            }
            return "-";
        }

        public void SetReportData(string key, string value)
        {
            if (_data.ContainsKey(key))
            {
                _data[key] = value;
            }
            else
            {
                _data.Add(key, value);
            }

            // Setting Switch comes back through here, but its key holds no switch keyword, so the
            // recursion stops after one level.
            SetSwitchData(key, value);
        }

        private void SetSwitchData(string key, string value)
        {
            int startSwitchNumber = 5;
            int switchNumber = ExtractSwitchNumber(key);

            if (switchNumber == -1)
            {
                return;
            }

            // Switch numbers start at 5, so K5 maps to index 0 and only K5 through K24 fit the
            // twenty flags. The value must be an integer string, and nonzero means on. Example:
            // DipSwitch_K7 with "0" clears index 2 and Switch becomes "7, ".
            int idx = switchNumber - startSwitchNumber;
            _switches[idx] = Convert.ToBoolean(Convert.ToInt32(value));

            string switchValue = GetSwitchData();
            SetReportData("Switch", switchValue);
        }

        private string GetSwitchData()
        {
            int startSwitchNumber = 5;
            string result = "";

            for (int i = 0; i < _switches.Length; i++)
            {
                if (!_switches[i])
                {
                    result += ((i + startSwitchNumber).ToString() + ", ");
                }
            }

            // With every switch on, the summary is a dash, the same value GetReportData gives for
            // a missing key.
            if (result == "")
            {
                result = "-";
            }

            return result;
        }

        /// <summary>
        /// Parses everything after the first DipSwitch_K as the number, so Outdoor_DipSwitch_K12
        /// gives 12; a key without the keyword gives -1.
        /// </summary>
        private int ExtractSwitchNumber(string protocolID)
        {
            string switchKeyWord = "DipSwitch_K";
            string bufStr = protocolID;
            int errorValue = -1;
            if (bufStr.Contains(switchKeyWord))
            {
                int startIdx = bufStr.IndexOf(switchKeyWord);
                startIdx += switchKeyWord.Length;
                protocolID = bufStr.Substring(startIdx);

                return Convert.ToInt32(protocolID);
            }
            return errorValue;
        }
    }
}
