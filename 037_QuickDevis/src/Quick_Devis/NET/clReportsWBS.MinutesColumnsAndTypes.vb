' Supplies the column-editing contract for the minutes view of the WBS report and declares the
' private helper types used when the report is filled. Column lists come from WbkViewColumns,
' driven by the VarColsMinutes definition map, which GetColumnDefinitionMap also hands out.
' Inserting columns runs inside a BeginUpdate/EndUpdate pair and clears the undo stack. It then
' rebuilds the column tables and titles and, depending on the report type, either refills the
' whole report or loads the user columns into the BoQ. Spacing follows the same save-then-refill
' pattern after it validates the requested spacing.
Option Explicit On
Option Infer Off
Imports Microsoft.Office.Interop

Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes

Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns


#Region "Minutes"


#Region "User cols"

    ''' <summary>
    ''' Saves the profile and then refills the whole report. ColumnsInsert calls this for minutes
    ''' reports and for WBS or call-off reports that show detailed rows.
    ''' </summary>
    Private Sub FillUserColsInMinutes()
        SaveProfile("")
        ReFill("", True)
    End Sub

#Region "IEditColumns"


    Public Function GetAllColumns() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetAllColumns
        Dim SortedColumns As SortedList(Of String, String) = Nothing
        Try
            ' Two quantity columns are then dropped by value. IndexOfValue returns -1 when a value
            ' is absent, so each removal is skipped if that column is not in the list.
            SortedColumns = WbkViewColumns.GetAllColumns(VarColsMinutes, False, True)

            'Remove unwanted columns for WBS
            Dim i As Int32 = SortedColumns.IndexOfValue("QuantityInOptions")
            If i >= 0 Then
                SortedColumns.RemoveAt(i)
            End If
            i = SortedColumns.IndexOfValue("QuantityInMinutes")
            If i >= 0 Then
                SortedColumns.RemoveAt(i)
            End If
        Catch ex As Exception
            ' The error is reported and not rethrown, so callers can receive Nothing or a list
            ' that was only partly filtered.
            MyError(ex, True)
        End Try
        Return SortedColumns
    End Function

    Friend Function GetAllSetOfFields() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetAllSetOfFields
        Dim SortedColumns As SortedList(Of String, String) = Nothing
        Try
            SortedColumns = WbkViewColumns.GetAllSetOfFields(VarColsMinutes)
        Catch ex As Exception
            MyError(ex, True)
        End Try
        Return SortedColumns
    End Function

    Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetInvisibleColumns
        Dim SortedColumns As SortedList(Of String, String) = Nothing
        Try
            ' Starts from the filtered full list and removes every column whose title already
            ' appears on the sheet, so what remains is the set the user can still add.
            SortedColumns = GetAllColumns()
        Catch ex As Exception
            MyError(ex, True)
        End Try
        ' Scans row index 7 of ExpandedWorksheet from column index 26 to MaxCol. For example, if
        ' that row holds "Unit" at column 30 and "Unit" is a value in the list, it is removed.
        ' Blank titles are ignored.
        For j As Int32 = 26 To MaxCol
            Dim ColTitle As String = ExpandedWorksheet.Cells(7, j).Text
            If ColTitle <> "" Then
                Dim i As Int32 = SortedColumns.IndexOfValue(ColTitle)
                If i >= 0 Then
                    SortedColumns.RemoveAt(i)
                End If
            End If
        Next
        Return SortedColumns
    End Function

    Friend Function GetInvisibleSetOfFields() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetInvisibleSetOfFields
        Dim SortedColumns As SortedList(Of String, String) = Nothing
        Try
            ' Unlike GetInvisibleColumns, this does not inspect the sheet. The whole answer comes
            ' from WbkViewColumns.
            SortedColumns = WbkViewColumns.GetInvisibleSetOfFields(VarColsMinutes)
        Catch ex As Exception
            MyError(ex, True)
        End Try
        Return SortedColumns
    End Function

    Friend Sub ColumnsInsert(ByVal Columns() As String) Implements MelneRia.IEditColumns.ColumnsInsert
        ' Screen updates are suspended for the whole insertion and resumed in Finally, even when
        ' an insertion fails.
        wbView.BeginUpdate()
        ' The undo stack is reset before any column is inserted, so these insertions start from an
        ' empty undo history.
        clUndo.InitUndoStack()
        Try
            Dim j As Int32
            Dim Col As String
            ' Columns are processed from the last selected to the first. After each insertion, the
            ' column tables and native titles are rebuilt before the next column is handled.
            For j = Columns.Count() - 1 To 0 Step -1
                Col = Columns(j)
                InsertColumnswithbreakdown1(Col, "", Nothing, False, "", False, False, False, -1, False, 0, "")
                FillColumnTables()
                NativeColumnTitles(False, False, True, 0, Nothing)
            Next

            ' Minutes reports, and WBS or call-off reports with detailed rows, get a full refill.
            ' WBS and call-off reports without detailed rows load user columns into the BoQ
            ' instead. Other report types get no refill here.
            Select Case ReportSettings.ReportType
                Case clReportSettings.ReportTypes.Minutes
                    FillUserColsInMinutes()
                Case clReportSettings.ReportTypes.WBS, _
                    clReportSettings.ReportTypes.CallOffContract
                    If ReportSettings.MustReportDetailedrows Then
                        FillUserColsInMinutes()
                    Else
                        LoadUserColsInBoQ(True)
                    End If
            End Select
        Catch ex As Exception
            ' A partial merged cell is detected by its exception message text and shown as a
            ' warning. Any other exception goes to MyError.
            If ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.InsertNotPossibleOnColumnWithPartialMergedCell_Report, _
                   MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Else
                MyError(ex, True)
            End If
        Finally
            wbView.EndUpdate()
        End Try

    End Sub

    Friend Sub ColumnsRemove(ByVal cut As Boolean) Implements MelneRia.IEditColumns.ColumnsRemove


    End Sub


    Friend Sub ColumnsPaste() Implements MelneRia.IEditColumns.ColumnsPaste


    End Sub

    Friend Sub ColumnsLeftMinutes() Implements MelneRia.IEditColumns.ColumnsLeft

    End Sub

    Friend Sub ColumnsRightMinutes() Implements MelneRia.IEditColumns.ColumnsRight

    End Sub

    Friend Sub ColumnsDefaultFormat() Implements MelneRia.IEditColumns.ColumnsDefaultFormat

    End Sub

    Friend Sub ColumnsDefaultTitles() Implements MelneRia.IEditColumns.ColumnsDefaultTitles

    End Sub

    Friend Sub ColumnWidthMinutes() Implements MelneRia.IEditColumns.ColumnWidth

    End Sub

    Friend Sub ColumnsSaveLayout() Implements MelneRia.IEditColumns.ColumnsSaveLayout

    End Sub

    Friend Sub ColumnsLoadLayout() Implements MelneRia.IEditColumns.ColumnsLoadLayout

    End Sub


#End Region

#End Region

    Public Function GetColumnDefinitionMap() As System.Collections.Generic.Dictionary(Of String, Global.QDAPI.ColumnDefiner) Implements Global.MelneRia.IEditColumns.GetColumnDefinitionMap
        ' Returns the VarColsMinutes reference itself, the same map the lookups above pass to
        ' WbkViewColumns.
        Return VarColsMinutes
    End Function


    ''' <summary>
    ''' Every position starts at -1, which serves as the "not located" value until a column is
    ''' assigned.
    ''' </summary>
    Private Class NativeFieldPositions
        Friend WBS_Description As Int32 = -1
        Friend WBS_Quantity As Int32 = -1
        Friend WBS_CostPerUnit As Int32 = -1
        Friend WBS_CostTotal As Int32 = -1
        Friend WBS_Incidence As Int32 = -1
        Friend WBS_SellingPriceBeforeCoeffPerUnit As Int32 = -1
        Friend WBS_SellingPriceBeforeCoeffTotal As Int32 = -1

    End Class

    Private Structure RowInfo
        Dim FirstRowInExpanded As Int32
        Dim LastRowInExpanded As Int32
        Dim FreeArea As Int32
        Dim FreeAreaSize As Int32
    End Structure
    Private Enum KindOfRow As Int32
        CollapsedGroupHeader = 0
        CollapsedSet = 1
        CollapsedSetFromBase = 2
        RowFromBase = 3
        ExpandedRowFromBase = 4
        FirstRowFromBase = 5
        NormalRow = 6
        ExpandedRow = 7

    End Enum


    Private Enum TypeOfCols As Int32
        SellingPriceColumns = 0
        SystemColoredBackground = 1
        SystemColoredForeground = 2
    End Enum

    ''' <summary>
    ''' Groups the state carried through a fill pass. As a Structure it is copied on assignment and
    ''' when passed ByVal, so changes made to a copy do not reach the caller's value.
    ''' </summary>
    Private Structure FillVariables
        Dim ForOptions As Boolean
        Dim x As Int32
        Dim BOQBuffer() As clReportsWBS.PushOnBoQ
        Dim tbl As DataTable
        Dim RowInTbl As Int32
        Dim PosOnScreenRefs As SortedList(Of Double, Dictionary(Of Int32, Int32))
        Dim RowInPosOnScreenRefs As Int32
        Dim IsOption As Int32
        Dim Counter As Int32
        Dim LastLevel As Int32

        Dim UserColsWithSum As List(Of Int32)
        Dim UserColsWithFormula As Dictionary(Of Int32, String)
        Dim UserColsWithFormatting As List(Of Int32) 'Only used for system colored background
        Dim FirstBlock As Boolean

    End Structure

    Private Structure ExpandedRefInfo
        Dim ColInReport As Int32
        Dim ProgressStatement As Int32
        Dim ExpandedWorkbook As SpreadsheetGear.IWorkbook
        Dim ColInExpanded As Int32
        Dim AlternativColInExpanded As Int32
        Dim ColumnID As String
    End Structure


    ''' <summary>
    ''' This object is to be filled in as stock the data of the WB/PS block
    ''' on screen, when developping the BoQ, and in the end, it will help to
    ''' fill in the dedicated window for minuts.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Structure PushOnBoQ
        Dim Row As Int32
        Dim IsOption As Int32
        Dim Items As Dictionary(Of Int32, String)
        Dim ByTotal As Boolean
        Dim DataMemos As Dictionary(Of Int32, Byte()) ' To keep the memo added in some columns
        Dim Owner As String ' To keep the name of the owner when it is option (partial option eg) 
        Dim MergeId As String ' To keep the mergedId, when we change from one BoQ to another
        Dim TaskInGantt As String 'To keep the task name in GanttForceUIDXYRef where x = the level, y = theCol
        Dim GanttDuration As Double
        Dim GanttStartDate As Double
        Dim GanttEndDate As Double
        Dim ProgressPosOnScreen As Double 'for WBS only
        Dim IsWritten As Boolean 'Used to know whether the line is an empty one, and so we don't count it
        Dim BoQCoCValue00 As Double ' Value to be written in the CoC column 0
        Dim BoQCoCValue01 As Double ' Value to be written in the CoC column 1
        Dim BoQCoCValue02 As Double ' Value to be written in the CoC column 2
        Dim BoQCoCValue03 As Double ' Value to be written in the CoC column 3
        Dim BoQCoCValue04 As Double ' Value to be written in the CoC column 4
    End Structure

    Friend Overrides Async Sub Spacing(ByVal Space As Int32)
        ' A Space of -1 means "ask the user". The dialog opens on the current spacing, and if it
        ' is cancelled, Space stays -1 and the range check below leaves without changing anything.
        If Space = -1 Then
            ' Activating dialog with the right number of spaces, to run the procedure with Space
            Dim F As New frmBoQSpacing(ReportSettings.Spacing)
            If F.ShowDialog(Nothing) = System.Windows.Forms.DialogResult.OK Then
                Space = F.Spacing
            End If
            ' The form is disposed only after its Spacing value has been read.
            F.Dispose()
        End If
        ' Only 0 to 8 is accepted. For example, a dialog result of 3 sets ReportSettings.Spacing
        ' to 3, then the profile is saved and the report refilled, while 9 returns with nothing
        ' changed.
        If Space < 0 OrElse Space > 8 Then Exit Sub
        ReportSettings.Spacing = Space

        SaveProfile("")
        ReFill()
    End Sub

#End Region
End Class
End Namespace
