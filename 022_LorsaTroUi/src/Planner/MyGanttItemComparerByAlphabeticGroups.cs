/*
 * Orders Gantt items as a tree: a group precedes any item nested under it, and other pairs are
 * compared either directly when they share a parent or through their DeepItem values. At that
 * level two tasks use their own CompareTo, while any other pair is ordered by Text, then Key.
 */
using System.Collections.Generic;
using Ixdaza.Gantt;

namespace LorsaTro.Ui.Planner;

public class MyGanttItemComparerByAlphabeticGroups : IComparer<GanttItem>
{
    public int Compare(GanttItem item1, GanttItem item2)
    {
        if (item1 == item2)
        {
            return 0;
        }

        if (item1.ParentItem == item2.ParentItem)
        {
            if (item1.ItemType == GanttItemType.TaskItem && item2.ItemType == GanttItemType.TaskItem)
            {
                return item1.CompareTo(item2);
            }

            // Ties on Text fall back to Key, so same-named siblings are still ordered.
            if (item1.Text == item2.Text)
            {
                return item1.Key.CompareTo(item2.Key);
            }
            else
            {
                return item1.Text.CompareTo(item2.Text);
            }

        }

        if (item1.ItemType == GanttItemType.GroupItem && item2.ContainsParentDeep((GroupItem)item1))
        {
            return -1;
        }

        if (item2.ItemType == GanttItemType.GroupItem && item1.ContainsParentDeep((GroupItem)item2))
        {
            return 1;
        }
        var i1 = item1.DeepItem;
        var i2 = item2.DeepItem;
        if (i1.ItemType == GanttItemType.TaskItem && i2.ItemType == GanttItemType.TaskItem)
        {
            return i1.CompareTo(i2);
        }

        if (i1.Text != i2.Text)
        {
            return i1.Text.CompareTo(i2.Text);
        }

        return i1.Key.CompareTo(i2.Key);


    }
}
