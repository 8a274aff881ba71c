using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// List of items of one chart. It links added items to the chart, reports additions,
    /// removals and (with TrackChanges) item changes through ListChanged, and tracks whether
    /// it changed since the last ResetModified. The link to the chart is restored by
    /// FinalizeDeSerialization after loading or undo.
    /// </summary>
    [Serializable]
    public class BaseItemCollection<T> : Collection<T>, IBaseItemContainer where T : BaseItem
    {
        [NonSerialized]
        private Gantt m_GanttControl;

        [field: NonSerialized]
        public event ListChangedEventHandler ListChanged;

        private bool m_Modified;
        private bool m_TrackChanges;

        [NonSerialized]
        private bool m_RaiseEvents = true;

        public BaseItemCollection()
        {
        }

        public BaseItemCollection(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
        }

        /// <summary>
        /// The chart owning the collection, or null.
        /// </summary>
        [Browsable(false)]
        public Gantt GanttControl
        {
            get { return m_GanttControl; }
            set { m_GanttControl = value; }
        }

        /// <summary>
        /// A collection owning its items links them to itself and to its chart. A plain list
        /// (such as the selection) does not.
        /// </summary>
        protected virtual bool OwnsItems
        {
            get { return true; }
        }

        /// <summary>
        /// When set, changes of the items themselves are reported (ListChanged ItemChanged) and
        /// mark the collection modified.
        /// </summary>
        [Browsable(false)]
        public bool TrackChanges
        {
            get { return m_TrackChanges; }
            set { m_TrackChanges = value; }
        }

        [Browsable(false)]
        public bool Modified
        {
            get { return m_Modified; }
        }

        public void SetModified()
        {
            m_Modified = true;
        }

        /// <summary>
        /// Clears the modified flag of the collection and of its items.
        /// </summary>
        public virtual void ResetModified()
        {
            m_Modified = false;
            if (OwnsItems)
            {
                foreach (T item in Items) item.ResetModified();
            }
        }

        #region list maintenance

        protected override void InsertItem(int index, T item)
        {
            if (item == null) throw new ArgumentNullException("item");
            base.InsertItem(index, item);
            if (OwnsItems)
            {
                item.m_Container = this;
                if (m_GanttControl != null) item.GanttControl = m_GanttControl;
            }
            OnItemAdded(item);
            m_Modified = OwnsItems || m_Modified;
            RaiseListChanged(ListChangedType.ItemAdded, index);
        }

        protected override void RemoveItem(int index)
        {
            T item = Items[index];
            base.RemoveItem(index);
            if (OwnsItems && ReferenceEquals(item.m_Container, this)) item.m_Container = null;
            OnItemRemoved(item);
            m_Modified = OwnsItems || m_Modified;
            RaiseListChanged(ListChangedType.ItemDeleted, index);
        }

        protected override void SetItem(int index, T item)
        {
            if (item == null) throw new ArgumentNullException("item");
            T old = Items[index];
            base.SetItem(index, item);
            if (OwnsItems)
            {
                if (ReferenceEquals(old.m_Container, this)) old.m_Container = null;
                item.m_Container = this;
                if (m_GanttControl != null) item.GanttControl = m_GanttControl;
            }
            OnItemRemoved(old);
            OnItemAdded(item);
            m_Modified = OwnsItems || m_Modified;
            RaiseListChanged(ListChangedType.ItemChanged, index);
        }

        protected override void ClearItems()
        {
            List<T> old = new List<T>(Items);
            base.ClearItems();
            foreach (T item in old)
            {
                if (OwnsItems && ReferenceEquals(item.m_Container, this)) item.m_Container = null;
                OnItemRemoved(item);
            }
            if (old.Count > 0) m_Modified = OwnsItems || m_Modified;
            RaiseListChanged(ListChangedType.Reset, -1);
        }

        /// <summary>
        /// Called after an item was added.
        /// </summary>
        protected virtual void OnItemAdded(T item)
        {
        }

        /// <summary>
        /// Called after an item was removed.
        /// </summary>
        protected virtual void OnItemRemoved(T item)
        {
        }

        /// <summary>
        /// Empties the list; with RaiseEvents false no ListChanged is raised.
        /// </summary>
        public void Clear(bool RaiseEvents)
        {
            bool old = m_RaiseEvents;
            m_RaiseEvents = RaiseEvents;
            try
            {
                Clear();
            }
            finally
            {
                m_RaiseEvents = old;
            }
        }

        public void AddRange(IEnumerable<T> items)
        {
            if (items == null) return;
            foreach (T item in new List<T>(items)) Add(item);
        }

        #endregion

        #region lookup and order

        /// <summary>
        /// The item with the given key, or null.
        /// </summary>
        public T FindItemByKey(string key)
        {
            if (key == null) return null;
            foreach (T item in Items)
            {
                if (item.Key == key) return item;
            }
            return null;
        }

        public bool ContainsKey(string key)
        {
            return FindItemByKey(key) != null;
        }

        /// <summary>
        /// The item with the given key, or null.
        /// </summary>
        public T this[string key]
        {
            get { return FindItemByKey(key); }
        }

        public int IndexOfKey(string key)
        {
            for (int i = 0; i < Items.Count; i++)
            {
                if (Items[i].Key == key) return i;
            }
            return -1;
        }

        /// <summary>
        /// Sorts the list in place.
        /// </summary>
        public void Sort(IComparer<T> comparer)
        {
            List<T> list = Items as List<T>;
            if (list != null)
            {
                if (comparer == null) list.Sort();
                else list.Sort(comparer);
            }
            RaiseListChanged(ListChangedType.Reset, -1);
        }

        public void Sort(Comparison<T> comparison)
        {
            List<T> list = Items as List<T>;
            if (list != null) list.Sort(comparison);
            RaiseListChanged(ListChangedType.Reset, -1);
        }

        public T[] ToArray()
        {
            T[] array = new T[Items.Count];
            Items.CopyTo(array, 0);
            return array;
        }

        #endregion

        #region change notification

        void IBaseItemContainer.OnItemChanged(BaseItem item)
        {
            if (!m_TrackChanges) return;
            m_Modified = true;
            RaiseListChanged(ListChangedType.ItemChanged, IndexOf((T)item));
        }

        protected void RaiseListChanged(ListChangedType type, int index)
        {
            if (!m_RaiseEvents) return;
            ListChangedEventHandler handler = ListChanged;
            if (handler != null) handler(this, new ListChangedEventArgs(type, index));
        }

        #endregion

        #region load and consistency

        /// <summary>
        /// Links the collection and its items to the chart again after loading or undo.
        /// </summary>
        public virtual void FinalizeDeSerialization(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
            m_RaiseEvents = true;
            foreach (T item in Items)
            {
                if (OwnsItems) item.m_Container = this;
                item.FinalizeDeSerialization(ganttControl);
            }
        }

        /// <summary>
        /// Repairs references to items that no longer exist. The collection passed is the one to
        /// check (normally this collection itself).
        /// </summary>
        public virtual void FixConsistency(BaseItemCollection<T> collection)
        {
            if (collection == null) return;
            // Duplicate keys would make key lookups ambiguous; later duplicates get a new key.
            HashSet<string> keys = new HashSet<string>();
            foreach (T item in collection)
            {
                if (item.Key == null || !keys.Add(item.Key))
                {
                    item.Key = Guid.NewGuid().ToString();
                    keys.Add(item.Key);
                }
            }
        }

        [OnDeserialized]
        private void OnCollectionDeserialized(StreamingContext context)
        {
            m_RaiseEvents = true;
            if (OwnsItems)
            {
                foreach (T item in Items) item.m_Container = this;
            }
        }

        #endregion
    }
}
