using System;
using System.Collections.Generic;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Default row order: start, end, text, key (GanttItem.CompareTo).
    /// </summary>
    [Serializable]
    public class GanttItemComparer : IComparer<GanttItem>
    {
        public int Compare(GanttItem x, GanttItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            return x.CompareTo(y);
        }
    }

    /// <summary>
    /// Orders items by row, then by the default order.
    /// </summary>
    public class GanttItemComparerByRowIndex : IComparer<GanttItem>
    {
        public int Compare(GanttItem x, GanttItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = x.RowIndex.CompareTo(y.RowIndex);
            return c != 0 ? c : x.CompareTo(y);
        }
    }

    /// <summary>
    /// Orders items by elapsed length, shortest first.
    /// </summary>
    public class GanttItemComparerByBaseDuration : IComparer<GanttItem>
    {
        public int Compare(GanttItem x, GanttItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = x.BaseDuration.CompareTo(y.BaseDuration);
            return c != 0 ? c : x.CompareTo(y);
        }
    }

    /// <summary>
    /// Orders tasks by row, then start.
    /// </summary>
    public class TaskItemComparerByRowIndex : IComparer<TaskItem>
    {
        public int Compare(TaskItem x, TaskItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = x.RowIndex.CompareTo(y.RowIndex);
            if (c != 0) return c;
            c = x.StartDate.CompareTo(y.StartDate);
            return c != 0 ? c : string.CompareOrdinal(x.Key, y.Key);
        }
    }

    /// <summary>
    /// Orders tasks by start, then end.
    /// </summary>
    public class TaskItemComparerByDate : IComparer<TaskItem>
    {
        public int Compare(TaskItem x, TaskItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = x.StartDate.CompareTo(y.StartDate);
            if (c != 0) return c;
            c = x.EndDate.CompareTo(y.EndDate);
            return c != 0 ? c : string.CompareOrdinal(x.Key, y.Key);
        }
    }

    /// <summary>
    /// Orders tasks by topological index (predecessors first); tasks in a cycle (-1) go last.
    /// </summary>
    public class TaskItemComparerByTopoIndex : IComparer<TaskItem>
    {
        public int Compare(TaskItem x, TaskItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int a = x.topo_index < 0 ? int.MaxValue : x.topo_index;
            int b = y.topo_index < 0 ? int.MaxValue : y.topo_index;
            int c = a.CompareTo(b);
            return c != 0 ? c : string.CompareOrdinal(x.Key, y.Key);
        }
    }

    /// <summary>
    /// Reverse of TaskItemComparerByTopoIndex.
    /// </summary>
    public class TaskItemComparerByTopoIndexReverse : IComparer<TaskItem>
    {
        private readonly TaskItemComparerByTopoIndex m_Comparer = new TaskItemComparerByTopoIndex();

        public int Compare(TaskItem x, TaskItem y)
        {
            return -m_Comparer.Compare(x, y);
        }
    }

    /// <summary>
    /// Orders resources by name, then key.
    /// </summary>
    [Serializable]
    public class ResourceItemComparerByName : IComparer<ResourceItem>
    {
        public int Compare(ResourceItem x, ResourceItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = string.Compare(x.Text, y.Text, StringComparison.CurrentCultureIgnoreCase);
            return c != 0 ? c : string.CompareOrdinal(x.Key, y.Key);
        }
    }

    /// <summary>
    /// Row order of a resource plan: the row position given to groups and resources, then
    /// their text.
    /// </summary>
    public class ResourcePlanItemComparer : IComparer<GanttItem>
    {
        public int Compare(GanttItem x, GanttItem y)
        {
            if (ReferenceEquals(x, y)) return 0;
            if (x == null) return -1;
            if (y == null) return 1;
            int c = x.RowPosition.CompareTo(y.RowPosition);
            if (c != 0) return c;
            c = string.Compare(x.Text, y.Text, StringComparison.CurrentCultureIgnoreCase);
            return c != 0 ? c : string.CompareOrdinal(x.Key, y.Key);
        }
    }
}
