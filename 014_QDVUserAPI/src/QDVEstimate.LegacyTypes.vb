''' <summary>
''' The types the legacy estimate API (QDVEstimate) takes and gives; the user API 2 has its own
''' (Ixdaza.UserApi.MacroExecutionError, IconType, GanttMode, ...).
''' </summary>
Partial Public Class QDVEstimate

    ''' <summary>
    ''' The error a macro or request run reports (filled ByRef by RunQDVMacro, RunQDVRequest,
    ''' RunEXCELMacro); ErrorNumber 0 when the run went well.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.MacroExecutionError instead.")>
    Public Structure RunMacroEvent
        Public ErrorMessage As String
        Public ErrorNumber As Integer
    End Structure

    ''' <summary>
    ''' The workbooks of the estimate a legacy call reads from or locks.
    ''' </summary>
    Public Enum SelectWorkbook
        OverheadWorkbook
        WBSWorkbook
        BOQWorkbook
        OriginalBOQWorkbook
        OriginalBOQWorkbookWithFormulas
    End Enum

    ''' <summary>
    ''' What drives the planner of the estimate (GetGanttMode).
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.GanttMode instead.")>
    Public Enum GanttMode
        NoGantt
        GanttControlledOnlyByMinutes
        GanttControlledByMinutesAndDatabaseOfEstimate
        GanttControlledByWBS
        GanttControlledByWBSWithPriorityToMinutes
    End Enum

    ''' <summary>
    ''' How GetWorkbookFromProfile fills the workbook.
    ''' </summary>
    <Obsolete("Use QDAPI.IExportType with Qdv.UserApi.IEstimate.GetReportWorkbook instead.")>
    Public Enum ExportType
        WithFormulas
        WithoutFormulas
        RawData
    End Enum

    ''' <summary>
    ''' The icon PostMessageWithIcon shows before the message (None: no icon).
    ''' </summary>
    Public Enum IconType
        None = 0
        Critical = 1
        Information = 2
        Question = 3
        Exclamation = 4
    End Enum

End Class
