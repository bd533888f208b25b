/*
 * Event data carrying one FrameBase from the Gadget namespace, set only through the constructor.
 */
using System;

namespace TalbeNia.Shared
{
    public class FrameEventArgs : EventArgs
    {
        private Shared.Gadget.FrameBase _frame;
        public Shared.Gadget.FrameBase Frame { get { return _frame; } }

        public FrameEventArgs(Shared.Gadget.FrameBase frame) { this._frame = frame; }
    }
}
