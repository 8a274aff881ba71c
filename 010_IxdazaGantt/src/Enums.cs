namespace Ixdaza.Gantt
{
    /// <summary>
    /// Time steps of the chart. The numeric value of each member is the number of its steps per
    /// day (GranularityHelpers.GetDayFactor relies on this).
    /// </summary>
    public enum Granularities
    {
        Day = 1,
        HalfDay = 2,
        QuarterDay = 4,
        Hour = 24,
        HalfHour = 48,
        QuarterHour = 96,
        TenMinutes = 144,
        FiveMinutes = 288,
        Minute = 1440
    }

    /// <summary>
    /// How GranularityHelpers rounds a date or a time span to a granularity step.
    /// </summary>
    public enum GranularityRoundingModes
    {
        Floor,
        Ceiling,
        Round
    }

    /// <summary>
    /// Kind of a gantt item. Callers use both the long and the short names.
    /// </summary>
    public enum GanttItemType
    {
        TaskItem = 0,
        Task = TaskItem,
        GroupItem = 1,
        Group = GroupItem,
        ResourceItem = 2,
        Resource = ResourceItem,
        /// <summary>A link between items; no item of this control has this type.</summary>
        Link = 3
    }

    /// <summary>
    /// Which ends of two tasks a relation ties together (predecessor end/start to successor
    /// start/end). Callers use both naming schemes.
    /// </summary>
    public enum TaskRelationTypes
    {
        EndStart = 0,
        FinishToStart = EndStart,
        EndEnd = 1,
        FinishToFinish = EndEnd,
        StartStart = 2,
        StartToStart = StartStart,
        StartEnd = 3,
        StartToFinish = StartEnd
    }

    /// <summary>
    /// Soft relations are drawn and feed the critical path only; hard relations move dates.
    /// </summary>
    public enum TaskRelationModes
    {
        Soft = 0,
        Hard = 1
    }

    /// <summary>
    /// Direction in which a date is moved to satisfy rules and calendars.
    /// </summary>
    public enum ShiftDirections
    {
        Forward,
        Backward
    }

    /// <summary>
    /// What caused a horizontal scroll of the chart.
    /// </summary>
    public enum HorizontalScrollActions
    {
        Other,
        ScrollLeft,
        ScrollRight,
        ZoomIn,
        ZoomOut,
        ZoomToFit,
        CenterDate,
        EnsureItemVisible
    }
}
