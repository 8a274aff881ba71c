using System;
using System.Runtime.Serialization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Dependencies and resource assignments of a task.
    /// </summary>
    public partial class TaskItem
    {
        /// <summary>
        /// Makes this task depend on task (end to start, no delay). Returns the new dependency,
        /// or null when task is null, this task itself, or already a predecessor.
        /// </summary>
        public TaskRelation AddDependence(TaskItem task)
        {
            return AddDependence(task, 0);
        }

        /// <summary>
        /// Makes this task depend on task with a delay in working days.
        /// </summary>
        public TaskRelation AddDependence(TaskItem task, double delayDays)
        {
            return AddDependence(task, delayDays, TaskRelationTypes.EndStart);
        }

        public TaskRelation AddDependence(TaskItem task, double delayDays, TaskRelationTypes relationType)
        {
            if (task == null || ReferenceEquals(task, this) || task.Key == Key) return null;
            if (m_Dependencies.ContainsTask(task)) return null;
            TaskRelation rel = new TaskRelation(task, delayDays, relationType);
            m_Dependencies.Add(rel);
            return rel;
        }

        /// <summary>
        /// Removes the dependency on task; returns false when there was none.
        /// </summary>
        public bool RemoveDependence(TaskItem task)
        {
            return m_Dependencies.RemoveTask(task);
        }

        /// <summary>
        /// Assigns a resource full time (or keeps an existing assignment).
        /// </summary>
        public ResourceRelation AddResource(ResourceItem resource)
        {
            ResourceRelation rel = m_Resources.FindRelation(resource);
            if (rel != null) return rel;
            return AddResource(resource, 1.0);
        }

        /// <summary>
        /// Assigns a resource with the given units (or changes the units of the assignment).
        /// A FixedWork task takes a new duration from the new units.
        /// </summary>
        public ResourceRelation AddResource(ResourceItem resource, double unit)
        {
            ResourceRelation rel = m_Resources.Add(resource, unit);
            if (m_TaskType == TaskTypes.FixedWork) Recalculate(false);
            return rel;
        }

        public bool RemoveResource(ResourceItem resource)
        {
            bool removed = m_Resources.RemoveResource(resource);
            if (removed && m_TaskType == TaskTypes.FixedWork) Recalculate(false);
            return removed;
        }

        /// <summary>
        /// The tasks depending on this one (its successors) in the chart.
        /// </summary>
        public System.Collections.Generic.List<TaskItem> GetSuccessors()
        {
            System.Collections.Generic.List<TaskItem> result = new System.Collections.Generic.List<TaskItem>();
            if (GanttControl == null || GanttControl.Tasks == null) return result;
            foreach (TaskItem t in GanttControl.Tasks)
            {
                if (t.Dependencies.ContainsTask(this)) result.Add(t);
            }
            return result;
        }

        [OnDeserialized]
        private void OnTaskDeserialized(StreamingContext context)
        {
            if (m_Dependencies == null) m_Dependencies = new TaskRelationCollection(this);
            if (m_Resources == null) m_Resources = new ResourceRelationCollection(this);
            m_Dependencies.SetOwner(this);
            m_Resources.SetOwner(this);
            cpm_ES = DateTime.MinValue;
            cpm_LE = DateTime.MaxValue;
        }
    }
}
