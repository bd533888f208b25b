/*
 * Event data pairing a run flag with a dictionary of named factor strings; the dictionary is kept
 * as passed, not copied.
 */
using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class RefrigerantFactorEventArgs : EventArgs
    {
        private bool _run;
        private Dictionary<string, string> _refrigerantFactor;

        public RefrigerantFactorEventArgs(bool run, Dictionary<string, string> factor)
        {
            _run = run;
            _refrigerantFactor = factor;
        }

        public Dictionary<string, string> RefrigerantFactor { get { return _refrigerantFactor; } }

        public bool Run { get { return _run; } }
    }
}
