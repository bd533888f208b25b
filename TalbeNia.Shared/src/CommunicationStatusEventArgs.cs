/*
 * Event data carrying one CommunicationStatus value, exposed through a property of the same name.
 */
using System;

namespace TalbeNia.Shared
{
    public class CommunicationStatusEventArgs : EventArgs
    {
        private CommunicationStatus _commMode;

        public CommunicationStatusEventArgs(CommunicationStatus commMode)
        {
            _commMode = commMode;
        }

        public CommunicationStatus CommunicationStatus { get { return _commMode; } }
    }
}
