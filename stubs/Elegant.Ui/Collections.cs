// Stand-in for the Elegant.Ui ribbon library: the item collections of ribbons, backstage views,
// pin lists and quick access toolbars, which tell their owner when they change.
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Elegant.Ui
{
    /// <summary>An ordered list that reports additions and removals.</summary>
    public class NotifyingCollection<T> : System.Collections.ObjectModel.Collection<T>
    {
        public event CollectionChangeEventHandler CollectionChanged;

        public void AddRange(IEnumerable<T> items)
        {
            foreach (T item in items) Add(item);
        }

        protected virtual void OnCollectionChanged(CollectionChangeAction action, object element)
        {
            CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(action, element));
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            OnCollectionChanged(CollectionChangeAction.Add, item);
        }

        protected override void SetItem(int index, T item)
        {
            T old = this[index];
            base.SetItem(index, item);
            OnCollectionChanged(CollectionChangeAction.Remove, old);
            OnCollectionChanged(CollectionChangeAction.Add, item);
        }

        protected override void RemoveItem(int index)
        {
            T old = this[index];
            base.RemoveItem(index);
            OnCollectionChanged(CollectionChangeAction.Remove, old);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            OnCollectionChanged(CollectionChangeAction.Refresh, null);
        }
    }
}
