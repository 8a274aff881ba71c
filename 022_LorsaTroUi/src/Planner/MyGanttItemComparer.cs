/*
 * Orders Gantt items as a tree: items sharing a parent use their own CompareTo, a group precedes
 * any item nested under it at any depth, and other pairs fall back to comparing their DeepItem
 * values.
 */
using System.Collections.Generic;
using Ixdaza.Gantt;

namespace LorsaTro.Ui.Planner;

public class MyGanttItemComparer : IComparer<GanttItem>
{
    public int Compare(GanttItem item1, GanttItem item2)
    {
        if (item1 == item2)
        {
            return 0;
        }
        if (item1.ParentItem == item2.ParentItem)
        {
            return item1.CompareTo(item2);
        }

        if (item1.ItemType == GanttItemType.GroupItem && item2.ContainsParentDeep((GroupItem)item1))
        {
            return -1;
        }

        if (item2.ItemType == GanttItemType.GroupItem && item1.ContainsParentDeep((GroupItem)item2))
        {
            return 1;
        }

        return item1.DeepItem.CompareTo(item2.DeepItem);
    }


}
