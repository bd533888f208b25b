/*
 * Event data carrying one GadgetEntity, exposed through Value and set only in the constructor.
 */
using System;

namespace TalbeNia.Shared
{
    public class GagetEntityEventArgs : EventArgs
    {
        private GadgetEntity _gagetValueEntity;

        public GagetEntityEventArgs(GadgetEntity gagetValueEntity)
        {
            _gagetValueEntity = gagetValueEntity;
        }

        public GadgetEntity Value { get { return _gagetValueEntity; } }
    }
}
