/*
 * Stores a resource's skills as a list of keys and turns each key into the skill item of the
 * owning resource's chart whenever the skills are read. Resolve looks the key up in the chart's
 * skill collection. It caches each item it finds and falls back to that cached item when no chart
 * is reachable or the lookup fails. Reads such as Count, the indexer and enumeration rebuild the
 * resolved list every time. Add, Remove and Clear notify the owner resource.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A skill resources can have (used by the resource planning).
    /// </summary>
    [Serializable]
    public class SkillItem : BaseItemText
    {
        public SkillItem()
        {
        }

        public SkillItem(string text)
            : base(text)
        {
        }
    }

    /// <summary>
    /// The skills of one resource. Skills are kept by key and looked up in the chart's skill
    /// list, so a renamed skill shows its new name everywhere.
    /// </summary>
    [Serializable]
    public class SkillItemList : IEnumerable<SkillItem>
    {
        /// <summary>
        /// Serialized, in insertion order and without duplicates, because Add skips known keys.
        /// </summary>
        private List<string> m_Keys = new List<string>();

        /// <summary>
        /// Not serialized and created on first use, so after loading only a chart lookup can
        /// resolve a key.
        /// </summary>
        [NonSerialized]
        private Dictionary<string, SkillItem> m_Cache;

        [NonSerialized]
        private ResourceItem m_Owner;

        internal void SetOwner(ResourceItem owner)
        {
            m_Owner = owner;
        }

        private Dictionary<string, SkillItem> Cache
        {
            get
            {
                if (m_Cache == null) m_Cache = new Dictionary<string, SkillItem>();
                return m_Cache;
            }
        }

        /// <summary>
        /// The chart's item wins and refreshes the cache. Otherwise the last cached item for the
        /// key is returned, or null.
        /// </summary>
        private SkillItem Resolve(string key)
        {
            Gantt gantt = m_Owner == null ? null : m_Owner.GanttControl;
            if (gantt != null && gantt.Skills != null)
            {
                SkillItem s = gantt.Skills.FindItemByKey(key);
                if (s != null)
                {
                    Cache[key] = s;
                    return s;
                }
            }
            SkillItem cached;
            return Cache.TryGetValue(key, out cached) ? cached : null;
        }

        /// <summary>
        /// The skills that still exist (a skill removed from the chart is left out).
        /// </summary>
        private List<SkillItem> Items
        {
            // Keys that resolve to nothing are left out, so indexes can differ from Keys. Example:
            // with keys a, b and c where b resolves to nothing, this[1] returns the skill for c.
            get
            {
                List<SkillItem> list = new List<SkillItem>();
                foreach (string key in m_Keys)
                {
                    SkillItem s = Resolve(key);
                    if (s != null) list.Add(s);
                }
                return list;
            }
        }

        public int Count
        {
            get { return Items.Count; }
        }

        public SkillItem this[int index]
        {
            get { return Items[index]; }
        }

        public List<string> Keys
        {
            // Returns a copy, so changing it leaves this list unchanged.
            get { return new List<string>(m_Keys); }
        }

        public void Add(SkillItem skill)
        {
            if (skill == null) throw new ArgumentNullException("skill");
            // A key that is already present is ignored without notifying the owner.
            if (m_Keys.Contains(skill.Key)) return;
            m_Keys.Add(skill.Key);
            Cache[skill.Key] = skill;
            Changed();
        }

        public bool Remove(SkillItem skill)
        {
            if (skill == null || !m_Keys.Remove(skill.Key)) return false;
            Cache.Remove(skill.Key);
            Changed();
            return true;
        }

        public bool Contains(SkillItem skill)
        {
            return skill != null && m_Keys.Contains(skill.Key);
        }

        public void Clear()
        {
            if (m_Keys.Count == 0) return;
            m_Keys.Clear();
            Cache.Clear();
            Changed();
        }

        /// <summary>
        /// Drops keys naming no skill of the chart.
        /// </summary>
        internal void FixConsistency(SkillItemCollection skills)
        {
            if (skills == null) return;
            // Cache entries for dropped keys stay, but nothing reads them because only keys in
            // m_Keys are resolved.
            m_Keys.RemoveAll(k => skills.FindItemByKey(k) == null);
        }

        public IEnumerator<SkillItem> GetEnumerator()
        {
            return Items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Items.GetEnumerator();
        }

        private void Changed()
        {
            if (m_Owner != null) m_Owner.OnChanged();
        }
    }
}
