/*
 * Keeps each dependency as the predecessor's key and resolves it to a TaskItem on demand through
 * the owning task's chart, keeping the found task in an unserialized cache. TaskRelationCollection
 * sets each relation's m_Owner when it is added and clears it when it is removed. Every setting
 * change, and every add or remove in the collection, calls OnChanged on the owning task. After
 * deserialization or cloning, SetOwner must run before ResolveTasks, because the Task lookup goes
 * through m_Owner.GanttControl.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Dependency of a task on another task (its predecessor), named by the predecessor's key:
    /// which ends are tied (type), whether it moves dates (mode) and the delay between them.
    /// </summary>
    [Serializable]
    public class TaskRelation
    {
        /// <summary>
        /// The key is the lasting identity of the predecessor. m_Task is only a cache, rebuilt from
        /// the key.
        /// </summary>
        private string m_TaskKey;
        private TaskRelationTypes m_TaskRelationType = TaskRelationTypes.EndStart;
        private TaskRelationModes m_TaskRelationMode = TaskRelationModes.Hard;
        private double m_DelayDays;
        private TaskItem.DurationTypes m_DelayDurationType = TaskItem.DurationTypes.FullWorkingDays;

        /// <summary>
        /// Not serialized, so it is null after loading until Resolve or the Task getter fills it
        /// from the key.
        /// </summary>
        [NonSerialized]
        private TaskItem m_Task;

        /// <summary>The task holding this dependency (the successor).</summary>
        [NonSerialized]
        internal TaskItem m_Owner;

        /// <summary>
        /// Set from outside by the scheduling and never saved.
        /// </summary>
        [NonSerialized]
        private bool m_IsCriticalPath;

        public TaskRelation()
        {
        }

        public TaskRelation(TaskItem task)
        {
            Task = task;
        }

        /// <summary>
        /// The delay is counted in DelayDurationType, which stays FullWorkingDays unless it is set
        /// later.
        /// </summary>
        public TaskRelation(TaskItem task, double delayDays, TaskRelationTypes relationType)
            : this(task)
        {
            m_DelayDays = delayDays;
            m_TaskRelationType = relationType;
        }

        /// <summary>
        /// Key of the predecessor task.
        /// </summary>
        public string TaskKey
        {
            get { return m_TaskKey; }
            set
            {
                if (m_TaskKey != value)
                {
                    m_TaskKey = value;
                    // Dropping the cached task makes the next read of Task look the new key up in
                    // the chart.
                    m_Task = null;
                    Changed();
                }
            }
        }

        /// <summary>
        /// The predecessor task, looked up by key in the chart of the owning task.
        /// </summary>
        public TaskItem Task
        {
            get
            {
                // A relation with no owner, or whose owner is in no chart, just returns whatever
                // task was cached or set.
                Gantt gantt = m_Owner == null ? null : m_Owner.GanttControl;
                if (gantt == null || gantt.Tasks == null) return m_Task;
                // The cache is used only while its key still matches and it lives in this chart's
                // own Tasks container. This catches a task whose key was changed or that belongs
                // to another chart.
                if (m_Task != null && m_Task.Key == m_TaskKey && ReferenceEquals(m_Task.m_Container, gantt.Tasks)) return m_Task;
                TaskItem found = m_TaskKey == null ? null : gantt.Tasks.FindItemByKey(m_TaskKey);
                if (found != null) m_Task = found;
                else if (m_Task != null && m_Task.m_Container != null && !ReferenceEquals(m_Task.m_Container, gantt.Tasks)) m_Task = null;
                return found ?? m_Task;
            }
            set
            {
                // The given task is cached even without a chart. Changed fires only when the
                // derived key differs, so setting the same task again does not notify the owner.
                m_Task = value;
                string key = value == null ? null : value.Key;
                if (m_TaskKey != key)
                {
                    m_TaskKey = key;
                    Changed();
                }
            }
        }

        public TaskRelationTypes TaskRelationType
        {
            get { return m_TaskRelationType; }
            set
            {
                if (m_TaskRelationType != value)
                {
                    m_TaskRelationType = value;
                    Changed();
                }
            }
        }

        public TaskRelationModes TaskRelationMode
        {
            get { return m_TaskRelationMode; }
            set
            {
                if (m_TaskRelationMode != value)
                {
                    m_TaskRelationMode = value;
                    Changed();
                }
            }
        }

        /// <summary>
        /// Delay between the tied ends, in the unit of DelayDurationType (days of work, hours of
        /// work or elapsed days); negative values overlap the tasks.
        /// </summary>
        public double DelayDays
        {
            get { return m_DelayDays; }
            set
            {
                if (m_DelayDays != value)
                {
                    m_DelayDays = value;
                    Changed();
                }
            }
        }

        public TaskItem.DurationTypes DelayDurationType
        {
            get { return m_DelayDurationType; }
            set
            {
                if (m_DelayDurationType != value)
                {
                    m_DelayDurationType = value;
                    Changed();
                }
            }
        }

        /// <summary>
        /// True when the relation drives a task of the critical path (last scheduling).
        /// </summary>
        public bool IsCriticalPath
        {
            get { return m_IsCriticalPath; }
            set { m_IsCriticalPath = value; }
        }

        /// <summary>
        /// The task holding this dependency.
        /// </summary>
        public TaskItem OwnerTask
        {
            get { return m_Owner; }
        }

        internal void Resolve()
        {
            m_Task = null;
            // Reading Task is what refills the cache. Clearing m_Task first forces a fresh lookup
            // by key.
            TaskItem t = Task;
        }

        private void Changed()
        {
            // A detached relation, such as a fresh Clone, notifies no one.
            if (m_Owner != null) m_Owner.OnChanged();
        }

        /// <summary>
        /// Copy with the same predecessor and settings, not attached to a task.
        /// </summary>
        public TaskRelation Clone()
        {
            // This is a shallow copy, so it shares the key, settings and cached predecessor.
            // Clearing the owner stops edits to the copy from notifying the original's task.
            TaskRelation copy = (TaskRelation)MemberwiseClone();
            copy.m_Owner = null;
            return copy;
        }

        public override string ToString()
        {
            TaskItem t = Task;
            // Falls back to the raw key when the task cannot be resolved, and to an empty string
            // when there is no key either.
            return t == null ? (m_TaskKey ?? "") : t.Text;
        }
    }

    /// <summary>
    /// The dependencies of one task.
    /// </summary>
    [Serializable]
    public class TaskRelationCollection : IEnumerable<TaskRelation>
    {
        /// <summary>
        /// Relations keep the order they were added in. Index access follows that order.
        /// </summary>
        private List<TaskRelation> m_List = new List<TaskRelation>();

        [NonSerialized]
        private TaskItem m_Owner;

        public TaskRelationCollection()
        {
        }

        public TaskRelationCollection(TaskItem owner)
        {
            m_Owner = owner;
        }

        public TaskItem Owner
        {
            get { return m_Owner; }
        }

        internal void SetOwner(TaskItem owner)
        {
            m_Owner = owner;
            // m_Owner is not serialized on either class, so every relation is reattached here, not
            // only the collection.
            foreach (TaskRelation rel in m_List) rel.m_Owner = owner;
        }

        internal void ResolveTasks()
        {
            foreach (TaskRelation rel in m_List) rel.Resolve();
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public TaskRelation this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>
        /// The dependency on the task with the given key, or null.
        /// </summary>
        public TaskRelation this[string taskKey]
        {
            get
            {
                // Returns the first relation with that key. Add does not reject duplicate keys, so
                // later ones are never found here.
                foreach (TaskRelation rel in m_List)
                {
                    if (rel.TaskKey == taskKey) return rel;
                }
                return null;
            }
        }

        public void Add(TaskRelation relation)
        {
            if (relation == null) throw new ArgumentNullException("relation");
            // Add performs no duplicate or self-dependency check. The relation is taken over by
            // this owner even if another collection already held it.
            relation.m_Owner = m_Owner;
            m_List.Add(relation);
            Changed();
        }

        /// <summary>
        /// Adds copies of the given dependencies, leaving out dependencies on the owning task
        /// itself and on tasks already depended on.
        /// </summary>
        public void AddRange(IEnumerable<TaskRelation> relations)
        {
            if (relations == null) return;
            // Taking a snapshot lets this collection itself be passed without enumerating a list
            // while it changes. In that case every key is already present, so nothing is added.
            List<TaskRelation> source = new List<TaskRelation>(relations);
            foreach (TaskRelation rel in source)
            {
                if (rel == null || rel.TaskKey == null) continue;
                if (m_Owner != null && rel.TaskKey == m_Owner.Key) continue;
                // Duplicates inside the source are also dropped. Example: owner key "T1", existing
                // "A", source "A", "T1", "C", "C" adds exactly one copy of "C".
                if (this[rel.TaskKey] != null) continue;
                TaskRelation copy = rel.Clone();
                copy.m_Owner = m_Owner;
                m_List.Add(copy);
            }
            // Notifies once per call, even when every relation was skipped.
            Changed();
        }

        public bool Remove(TaskRelation relation)
        {
            bool removed = m_List.Remove(relation);
            if (removed)
            {
                // Detaching keeps the removed relation from notifying this task when it is edited
                // later.
                relation.m_Owner = null;
                Changed();
            }
            return removed;
        }

        public void RemoveAt(int index)
        {
            // An index out of range throws from the list before anything is changed or notified.
            TaskRelation rel = m_List[index];
            m_List.RemoveAt(index);
            rel.m_Owner = null;
            Changed();
        }

        public void Clear()
        {
            // Clearing an empty collection raises no change notification.
            if (m_List.Count == 0) return;
            foreach (TaskRelation rel in m_List) rel.m_Owner = null;
            m_List.Clear();
            Changed();
        }

        public bool Contains(TaskRelation relation)
        {
            // TaskRelation does not override Equals, so this tests for that exact instance, not an
            // equal predecessor.
            return m_List.Contains(relation);
        }

        public bool ContainsTask(TaskItem task)
        {
            return FindTask(task) != null;
        }

        public TaskRelation FindTask(TaskItem task)
        {
            if (task == null) return null;
            foreach (TaskRelation rel in m_List)
            {
                // Matching is by key, so a different TaskItem instance with the same key also
                // counts.
                if (rel.TaskKey == task.Key) return rel;
            }
            return null;
        }

        public bool RemoveTask(TaskItem task)
        {
            TaskRelation rel = FindTask(task);
            // Only the first relation with the task's key is removed.
            return rel != null && Remove(rel);
        }

        public IEnumerator<TaskRelation> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        private void Changed()
        {
            if (m_Owner != null) m_Owner.OnChanged();
        }
    }
}
