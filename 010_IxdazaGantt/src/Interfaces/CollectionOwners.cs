using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Owner of the task collection; the undo history swaps the collection through it.
    /// </summary>
    public interface ITaskItemCollectionOwner
    {
        TaskItemCollection TaskItemCollection { get; set; }
    }

    /// <summary>
    /// Owner of the group collection; the undo history swaps the collection through it.
    /// </summary>
    public interface IGroupItemCollectionOwner
    {
        GroupItemCollection GroupItemCollection { get; set; }
    }

    /// <summary>
    /// Owner of the resource collection; the undo history swaps the collection through it.
    /// </summary>
    public interface IResourceItemCollectionOwner
    {
        ResourceItemCollection ResourceItemCollection { get; set; }
    }

    /// <summary>
    /// Owner of the skill collection; the undo history swaps the collection through it.
    /// </summary>
    public interface ISkillItemCollectionOwner
    {
        SkillItemCollection SkillItemCollection { get; set; }
    }

    /// <summary>
    /// Owner of the calendar list; the undo history swaps the list through it.
    /// </summary>
    public interface ICalendarItemCollectionOwner
    {
        CalendarCollection CalendarItemCollection { get; set; }
    }

    /// <summary>
    /// Owner of the view state recorded for undo and redo.
    /// </summary>
    internal interface IGanttHistoryProxyOwner
    {
        GanttHistoryProxy GanttHistoryProxy { get; set; }
    }
}
