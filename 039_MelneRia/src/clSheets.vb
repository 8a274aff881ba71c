''' <summary>
''' The kinds of the sheets of an overhead workbook: the text each sheet holds in its cell IV2.
''' </summary>
Public NotInheritable Class clSheets
    Public Const cSummary As String = "SUMMARY"
    Public Const cMaterial As String = "MATERIAL"
    Public Const cWorkforce As String = "WORKFORCE"
    Public Const cTimeFrameM As String = "TIMEFRAMEM"
    Public Const cTimeFrameW As String = "TIMEFRAMEW"
    Public Const cCurrencies As String = "CURRENCIES"
    Public Const cFamilies As String = "FAMILIES"
    Public Const cManufacturers As String = "MANUFACTURERS"
    Public Const cSuppliers As String = "SUPPLIERS"
    Public Const cPlanner As String = "PLANNER"
    Public Const cCASHData As String = "CASHDATA"
    Public Const cWBS As String = "WBS"

    Private Sub New()
    End Sub
End Class

''' <summary>
''' Names a sheet of an overhead workbook may hold to set how it is shown: a name that refers to =1
''' switches the item on. They are protected names of the program (prefix QDV_System_).
''' </summary>
Public NotInheritable Class clNames
    Public Const cShowHeader As String = "QDV_System_ShowHeader"
    Public Const cShowFormulaBar As String = "QDV_System_ShowFormulaBar"

    Private Sub New()
    End Sub
End Class
