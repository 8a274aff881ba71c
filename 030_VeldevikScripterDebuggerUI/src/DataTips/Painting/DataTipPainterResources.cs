namespace Veldevik.Scripter.Debugger.UI.DataTips.Painting
{
    public enum DataTipPainterBrush
    {
        PopupBackgroundNormal,
        PopupBackgroundOverlapped,
        ItemBackgroundHovered,
    }

    public enum DataTipPainterPen
    {
        PopupBorder,
        ColumnSeparator,
    }

    /// <summary>
    /// The member names are also the names of the image resources (see DataTipPainter) and of the
    /// evaluation result images (see EvaluationResultsTreeHelper.GetImageName).
    /// </summary>
    public enum DataTipPainterImage
    {
        ScrollUp,
        ScrollDown,
        ScrollUpNormal,
        ScrollDownNormal,
        ExpandArrowCollapsed,
        ExpandArrowExpanded,
        FieldPrivate,
        FieldProtected,
        FieldPublic,
        Icon,
        Namespace,
        PropertyPrivate,
        PropertyProtected,
        PropertyPublic,
    }

    /// <summary>
    /// The data tip painter uses no image lists.
    /// </summary>
    public enum DataTipPainterImageList
    {
    }

    public enum DataTipPainterTextStyle
    {
        ItemTextNormal,
        ItemTextOverlapped,
    }
}
