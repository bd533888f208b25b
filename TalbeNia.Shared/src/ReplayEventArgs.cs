/*
 * Event data carrying a ReplayActionType that tells handlers which replay action occurred.
 */
using System;

namespace TalbeNia.Shared
{
    public class ReplayEventArgs : EventArgs
    {
        private ReplayActionType _eventType;

        public ReplayEventArgs(ReplayActionType eventType)
        {
            _eventType = eventType;
        }

        public ReplayActionType EventType { get { return _eventType; } }
    }
}
