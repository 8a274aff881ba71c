Namespace Quick_Devis.NET
''' <summary>
''' Names the estimate window reads in the overhead workbook and the ribbon: the hidden sheet of
''' the names of the overhead controls, the cells of an overhead sheet that give its kind (IV2)
''' and its list (IV5), the kinds of columns of the planner sheet (row 11: "Cash", "List",
''' "Breakdown"), the ribbon controls of the refresh of the data.
''' </summary>
Friend Module MdlQDV_NET
    Friend Const CtlNames As String = "CtlNames"
    Friend Const cIV2 As String = "IV2"
    Friend Const cIV5 As String = "IV5"
    Friend Const cCash As String = "Cash"
    Friend Const cList As String = "List"
    Friend Const cBreakdown As String = "Breakdown"
    Friend Const cPanelRefreshButton As String = "PanelRefreshButton"
    Friend Const cButtonRefreshData As String = "ButtonRefreshData"
End Module

Partial Friend Module MdlCommonQDV
    ''' <summary>The field of a minute row that holds the tasks of the Gantt chart it belongs to.</summary>
    Friend Const cTaskInGantt As String = "TaskInGantt"
End Module
End Namespace
