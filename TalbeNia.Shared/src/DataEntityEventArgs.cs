/*
 * Event data wrapping one DataEntity, handed to handlers unchanged through the DataEntity
 * property.
 */
using System;

namespace TalbeNia.Shared
{
    public class DataEntityEventArgs : EventArgs
    {
        private DataEntity _dataEntity;

        public DataEntityEventArgs(DataEntity dataEntity)
        {
            _dataEntity = dataEntity;
        }

        public DataEntity DataEntity { get { return _dataEntity; } }
    }
}
