/*
 * Wraps a List<T> so that each Add, each successful Remove and each Clear raises ItemChanged
 * synchronously after the list has changed, so handlers see the new contents. Readers use Count,
 * the indexer, Contains or enumeration.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    /// <summary>
    /// An ordered collection that raises ItemChanged for every item added or removed, and once
    /// when it is cleared.
    /// </summary>
    public class NotificationCollection<T> : IEnumerable<T>
    {
        private List<T> _items = new List<T>();

        public event EventHandler<NotificationCollectionItemChangedEventArgs<T>> ItemChanged;

        public int Count
        {
            get { return _items.Count; }
        }

        public T this[int index]
        {
            get { return _items[index]; }
        }

        public void Add(T item)
        {
            _items.Add(item);
            OnItemChanged(ChangeType.Added, item);
        }

        public bool Remove(T item)
        {
            // List.Remove drops only the first equal item, so with duplicates each call raises one
            // event; an item not found raises nothing.
            if (_items.Remove(item) == false) return false;
            OnItemChanged(ChangeType.Removed, item);
            return true;
        }

        public void Clear()
        {
            _items.Clear();
            // Raised even when the list was already empty, with ChangedItem as default(T), which
            // is null for reference types.
            OnItemChanged(ChangeType.Cleared, default(T));
        }

        public bool Contains(T item)
        {
            return _items.Contains(item);
        }

        public IEnumerator<T> GetEnumerator()
        {
            // Changing the collection while this enumerator is in use, for example from an
            // ItemChanged handler, makes its next MoveNext throw InvalidOperationException.
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        private void OnItemChanged(ChangeType changeType, T item)
        {
            if (ItemChanged != null) ItemChanged(this, new NotificationCollectionItemChangedEventArgs<T>(changeType, item));
        }
    }

    public class NotificationCollectionItemChangedEventArgs<T> : EventArgs
    {
        private ChangeType _changeType;
        private T _changedItem;

        public NotificationCollectionItemChangedEventArgs(ChangeType changeType, T changedItem)
        {
            _changeType = changeType;
            _changedItem = changedItem;
        }

        public ChangeType ChangeType
        {
            get { return _changeType; }
        }

        public T ChangedItem
        {
            get { return _changedItem; }
        }
    }
}
