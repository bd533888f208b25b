/*
 * Two event argument types that carry a time: a plain DateTime, and a seek-bar position with a
 * flag for short moves.
 */
using System;

namespace TalbeNia.Shared
{
    public class DateTimeEventArgs : EventArgs
    {
        private DateTime _dateTime;

        public DateTimeEventArgs(DateTime dateTime)
        {
            _dateTime = dateTime;
        }

        public DateTime DateTime { get { return _dateTime; } }
    }

    /// <summary>
    /// Both constructors store the time exactly as given.
    /// </summary>
    public class SeekBarMoveEventArgs : EventArgs
    {
        private DateTime _dateTime;
        private bool _shortMove;

        /// <summary>
        /// Leaves ShortMove false; use the two-argument constructor to set it.
        /// </summary>
        public SeekBarMoveEventArgs(DateTime dateTime)
        {
            _dateTime = dateTime;
            _shortMove = false;
        }

        public SeekBarMoveEventArgs(DateTime dateTime, bool shortMove)
        {
            _dateTime = dateTime;
            _shortMove = shortMove;
        }

        public DateTime DateTime { get { return _dateTime; } }

        public bool ShortMove { get { return _shortMove; } }
    }
}
