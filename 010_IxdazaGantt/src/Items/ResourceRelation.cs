/*
 * Keeps each task's resource assignments by resource key and looks the resource up lazily in the
 * resource collection of the owning task's chart, caching the item it finds. Each relation and the
 * collection reach the chart through a non-serialized owner task. The collection sets that owner
 * when a relation is added and clears it when one is removed, so any later change calls the task's
 * OnChanged. A change of units on a FixedWork task also recalculates that task. After
 * deserialization, SetOwner must run before changes notify again or the lookup can reach the
 * chart.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Assignment of a resource to a task with a number of units (1 = the resource full time).
    /// The resource is named by its key and looked up in the chart.
    /// </summary>
    [Serializable]
    public class ResourceRelation
    {
        /// <summary>
        /// The key is the serialized identity of the assignment; m_Resource only caches the item it
        /// names.
        /// </summary>
        private string m_ResourceKey;
        private double m_Unit = 1.0;

        /// <summary>
        /// Not serialized; after loading, the getter finds it again from the key.
        /// </summary>
        [NonSerialized]
        private ResourceItem m_Resource;

        /// <summary>
        /// Set by the collection on Add, AddRange and SetOwner, and reset to null on removal; while
        /// it is null, changes notify nobody and the lookup keeps the cached item.
        /// </summary>
        [NonSerialized]
        internal TaskItem m_Owner;

        public ResourceRelation()
        {
        }

        public ResourceRelation(ResourceItem resource)
            : this(resource, 1.0)
        {
        }

        /// <summary>
        /// The owner is still null here, so setting Resource notifies nothing, and the unit is
        /// stored without the clamping done by the Unit setter.
        /// </summary>
        public ResourceRelation(ResourceItem resource, double unit)
        {
            Resource = resource;
            m_Unit = unit;
        }

        public string ResourceKey
        {
            get { return m_ResourceKey; }
            set
            {
                // Only a real change drops the cached item, so the next read of Resource looks it
                // up by the new key.
                if (m_ResourceKey != value)
                {
                    m_ResourceKey = value;
                    m_Resource = null;
                    Changed();
                }
            }
        }

        /// <summary>
        /// The assigned resource, looked up by key in the chart of the owning task.
        /// </summary>
        public ResourceItem Resource
        {
            // Without a chart the cached item is returned. A cached item with a matching key that
            // belongs to this chart's resources is returned as is; otherwise the key is looked up.
            // Example: a relation moved to a task in another chart whose resources lack its key
            // has its cached item dropped, and null is returned.
            get
            {
                Gantt gantt = m_Owner == null ? null : m_Owner.GanttControl;
                if (gantt == null || gantt.Resources == null) return m_Resource;
                if (m_Resource != null && m_Resource.Key == m_ResourceKey && ReferenceEquals(m_Resource.m_Container, gantt.Resources)) return m_Resource;
                ResourceItem found = m_ResourceKey == null ? null : gantt.Resources.FindItemByKey(m_ResourceKey);
                if (found != null) m_Resource = found;
                else if (m_Resource != null && m_Resource.m_Container != null && !ReferenceEquals(m_Resource.m_Container, gantt.Resources)) m_Resource = null;
                return found ?? m_Resource;
            }
            set
            {
                // The reference is stored even when the key is unchanged; only a key change
                // notifies the owner.
                m_Resource = value;
                string key = value == null ? null : value.Key;
                if (m_ResourceKey != key)
                {
                    m_ResourceKey = key;
                    Changed();
                }
            }
        }

        /// <summary>
        /// Share of the resource working on the task: 1 = full time, 0.5 = half time.
        /// </summary>
        public double Unit
        {
            get { return m_Unit; }
            set
            {
                // NaN and negative values become 0, so -0.5 is stored as 0.
                if (double.IsNaN(value) || value < 0) value = 0;
                if (m_Unit != value)
                {
                    m_Unit = value;
                    Changed();
                    // For FixedWork the owner takes its duration again as work divided by the
                    // summed units.
                    if (m_Owner != null && m_Owner.TaskType == TaskItem.TaskTypes.FixedWork) m_Owner.Recalculate(false);
                }
            }
        }

        /// <summary>
        /// The units as a percentage, e.g. "50%".
        /// </summary>
        public string UnitDisplayString
        {
            // Up to two decimals in the current culture: 0.5 gives "50%" and 0.33333 gives
            // "33.33%".
            get { return (m_Unit * 100).ToString("0.##", CultureInfo.CurrentCulture) + "%"; }
        }

        public TaskItem OwnerTask
        {
            get { return m_Owner; }
        }

        /// <summary>
        /// Clears the cache and reads Resource only for its side effect of caching the item found
        /// again; the local is not used.
        /// </summary>
        internal void Resolve()
        {
            m_Resource = null;
            ResourceItem r = Resource;
        }

        private void Changed()
        {
            if (m_Owner != null) m_Owner.OnChanged();
        }

        public ResourceRelation Clone()
        {
            // The copy shares the key, units and cached item, but has no owner until a collection
            // adopts it.
            ResourceRelation copy = (ResourceRelation)MemberwiseClone();
            copy.m_Owner = null;
            return copy;
        }

        public override string ToString()
        {
            ResourceItem r = Resource;
            return (r == null ? (m_ResourceKey ?? "") : r.Text) + " (" + UnitDisplayString + ")";
        }
    }

    /// <summary>
    /// The resource assignments of one task.
    /// </summary>
    [Serializable]
    public class ResourceRelationCollection : IEnumerable<ResourceRelation>
    {
        /// <summary>
        /// Kept in insertion order; Add(ResourceRelation) does not check for a duplicate key, while
        /// the other Add and AddRange do.
        /// </summary>
        private List<ResourceRelation> m_List = new List<ResourceRelation>();

        [NonSerialized]
        private TaskItem m_Owner;

        public ResourceRelationCollection()
        {
        }

        public ResourceRelationCollection(TaskItem owner)
        {
            m_Owner = owner;
        }

        public TaskItem Owner
        {
            get { return m_Owner; }
        }

        /// <summary>
        /// Needed after deserialization because neither this owner nor the relations' owners are
        /// serialized.
        /// </summary>
        internal void SetOwner(TaskItem owner)
        {
            m_Owner = owner;
            foreach (ResourceRelation rel in m_List) rel.m_Owner = owner;
        }

        internal void ResolveResources()
        {
            foreach (ResourceRelation rel in m_List) rel.Resolve();
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public ResourceRelation this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>
        /// The assignment of the resource with the given key, or null.
        /// </summary>
        public ResourceRelation this[string resourceKey]
        {
            get
            {
                // Linear search returning the first match; a null key matches a relation whose key
                // is null.
                foreach (ResourceRelation rel in m_List)
                {
                    if (rel.ResourceKey == resourceKey) return rel;
                }
                return null;
            }
        }

        public void Add(ResourceRelation relation)
        {
            if (relation == null) throw new ArgumentNullException("relation");
            // The owner is set first so later changes to the relation reach the task.
            relation.m_Owner = m_Owner;
            m_List.Add(relation);
            Changed();
        }

        /// <summary>
        /// Assigns a resource with the given units, or changes the units of an existing
        /// assignment. Returns the assignment.
        /// </summary>
        public ResourceRelation Add(ResourceItem resource, double unit)
        {
            if (resource == null) throw new ArgumentNullException("resource");
            // An existing assignment goes through the Unit setter, which notifies the owner and
            // may recalculate it.
            ResourceRelation rel = FindRelation(resource);
            if (rel != null)
            {
                rel.Unit = unit;
                return rel;
            }
            rel = new ResourceRelation(resource, unit);
            Add(rel);
            return rel;
        }

        public void AddRange(IEnumerable<ResourceRelation> relations)
        {
            if (relations == null) return;
            // Iterates a copy, so this collection itself can be passed. Null entries and keys
            // already present are skipped, including keys added earlier in the same call, so the
            // first of each key wins. The owner is notified once even when nothing is added.
            foreach (ResourceRelation rel in new List<ResourceRelation>(relations))
            {
                if (rel == null || this[rel.ResourceKey] != null) continue;
                ResourceRelation copy = rel.Clone();
                copy.m_Owner = m_Owner;
                m_List.Add(copy);
            }
            Changed();
        }

        public bool Remove(ResourceRelation relation)
        {
            // Matching uses the default equality, which is reference equality here.
            bool removed = m_List.Remove(relation);
            if (removed)
            {
                relation.m_Owner = null;
                Changed();
            }
            return removed;
        }

        public bool RemoveResource(ResourceItem resource)
        {
            ResourceRelation rel = FindRelation(resource);
            return rel != null && Remove(rel);
        }

        public void RemoveAt(int index)
        {
            // A bad index throws here before anything changes.
            ResourceRelation rel = m_List[index];
            m_List.RemoveAt(index);
            rel.m_Owner = null;
            Changed();
        }

        public void Clear()
        {
            if (m_List.Count == 0) return;
            foreach (ResourceRelation rel in m_List) rel.m_Owner = null;
            m_List.Clear();
            Changed();
        }

        /// <summary>
        /// The assignment of the given resource (compared by key), or null.
        /// </summary>
        public ResourceRelation FindRelation(ResourceItem resource)
        {
            if (resource == null) return null;
            foreach (ResourceRelation rel in m_List)
            {
                // Compared by key, so a different ResourceItem instance with the same key also
                // matches.
                if (rel.ResourceKey == resource.Key) return rel;
            }
            return null;
        }

        public bool ContainsResource(ResourceItem resource)
        {
            return FindRelation(resource) != null;
        }

        public IEnumerator<ResourceRelation> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        private void Changed()
        {
            if (m_Owner != null)
            {
                m_Owner.OnChanged();
            }
        }
    }
}
