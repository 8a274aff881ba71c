' Plain holders for where a user stands in each estimate view: WBS, minutes, BOQ, nomenclatures,
' overhead, report generator and planner. A further set info class carries a workbook, reference,
' ID and insertion point. They hold public members with no logic, so integers start at 0 and
' strings and objects at Nothing until a caller fills them. ContextSetInfo.CopyTo is the only
' behaviour and moves one set context's values onto another.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace QDAPI
#Region "Contexts"

    Public Class ContextWBS

        Public HexID As String
        Public ColID As String
        Public ColSubID As String 'Only relevant if the field is a Table Linked Field
        Public ActiveRow As Integer
        Public ActiveColumn As Integer
        Public SelectedFirstRow As Integer
        Public SelectedLastRow As Integer
        Public SelectedFirstColumn As Integer
        Public SelectedLastColumn As Integer

        Public MatchingRowInCondensed As Integer
        Public MatchingRowInExtended As Integer
        Public MatchingTotalRowInExtended As Integer

    End Class

    Public Class ContextMinutes
        Public HexID As String
        Public RowNumber As Integer
        Public ColID As String
        Public ColPosition As Integer
        Public FirstSelectedRow As Integer 'used for copy only
        Public LastSelectedRow As Integer 'used for copy only
    End Class

    Public Class ContextBOQ
        Public SelectedSheetName As String
        Public ActiveRow As Integer
        Public ActiveColumn As Integer
        Public SelectedSheetPosition As Integer
        Public SelectedFirstRow As Integer
        Public SelectedLastRow As Integer
        Public SelectedFirstColumn As Integer
        Public SelectedLastColumn As Integer
    End Class

    Public Class ContextNomenclatures
        Public SelectedFirstRow As Integer
        Public SelectedLastRow As Integer
        Public SelectedFirstColumn As Integer
        Public SelectedLastColumn As Integer
    End Class

    Public Class ContextOverhead
        Public SelectedSheetName As String
        Public SelectedSheetPosition As Integer
        Public ActiveRow As Integer
        Public ActiveColumn As Integer
        Public SelectedFirstRow As Integer
        Public SelectedLastRow As Integer
        Public SelectedFirstColumn As Integer
        Public SelectedLastColumn As Integer
    End Class

    Public Class ContextReportGenerator
        ''' <summary>
        ''' Starts at ReportGeneratorMainView, the 0 member of ViewReportGenerator.
        ''' </summary>
        Public WhichView As ViewReportGenerator
        Public ActiveRow As Integer
        Public ActiveColumn As Integer
        Public SelectedFirstRow As Integer
        Public SelectedLastRow As Integer
        Public SelectedFirstColumn As Integer
        Public SelectedLastColumn As Integer
        Public FileName As String
        Public ImageBeingPainted As Image
        Public NameOfImageBeingPainted As String
    End Class

    Public Class ContextPlanner
        Public SelectedGUID As String
    End Class

    Public Enum ViewReportGenerator
        ReportGeneratorMainView
        ReportGeneratorHeaderFirstPage
        ReportGeneratorHeaderNextPage
        ReportGeneratorHeaderOptionPage
        ReportGeneratorBottomPages
        ReportGeneratorWbsBottom
    End Enum

    ''' <summary>
    ''' Workbook, Reference and ID are plain fields, while the insertion values are auto-properties
    ''' with initial values.
    ''' </summary>
    Public Class ContextSetInfo
        Public Workbook As IWorkbook
        Public Reference As String
        Public ID As Long
        Public Property InsertionTaskHexID As String = Nothing
        ''' <summary>
        ''' Holds -1 until a caller assigns a row.
        ''' </summary>
        Public Property InsertionLineNumber As Integer = -1 'this is actually the number of the row where this item was inserted in TasksWithPendingInsertions because of which this ContextSetInfo was created.
        ''' <summary>
        ''' Overwrites all five values on an existing destination rather than returning a new
        ''' object, so anyone holding that instance sees the change. Workbook is copied as a
        ''' reference, so both contexts then share one IWorkbook. A destination of Nothing raises
        ''' NullReferenceException at the first assignment. EditorBrowsable Never only hides the
        ''' method from IntelliSense.
        ''' </summary>
        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Sub CopyTo(destination As ContextSetInfo)
            destination.Workbook = Workbook
            destination.Reference = Reference
            destination.ID = ID
            destination.InsertionTaskHexID = InsertionTaskHexID
            destination.InsertionLineNumber = InsertionLineNumber
        End Sub
    End Class

#End Region

End Namespace
