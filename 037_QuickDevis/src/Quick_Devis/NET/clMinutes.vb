' Displays the estimate's minutes rows on a worksheet, and can show one minutes row across every
' saved version of the estimate. InitializeForShowAllVersions prepares the sheet and must run
' first, because it sets the view, sheet and estimate fields that the other routines use.
' ShowAllVersions finds the Guid of the selected minutes line and passes it to the versions
' window. ShowVersionsForGuid then clears old rows and calls AddRowsForAllVersions. That routine
' switches estimate.ProgressStatement to each version in turn, reads the row and adds it from row
' 2 down. LastRow records how far the data reaches, so that ClearData can delete it again.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports MelneRia.MyWorkbookView
Imports LorsaTroAPI

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns
    ''' <summary>
    ''' Set to True only by InitializeForShowAllVersions, which marks this instance as serving the
    ''' versions view rather than normal minutes editing.
    ''' </summary>
    Private ForAllVersions As Boolean = False

    Private estimate As QDAPI.Estimate
    Private clControls As MelneRia.clControls
    Private wsheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Points to the same worksheet as wsheet, cast to SpreadsheetGear's advanced IValues interface
    ''' for direct cell value access.
    ''' </summary>
    Private Cells As SpreadsheetGear.Advanced.Cells.IValues
    Private wbView As MelneRia.MyWorkbookView

    Friend VarColsMinutes As Dictionary(Of String, QDAPI.ColumnDefiner)
    Friend VarInfoOnPosition As SortedList(Of Integer, MelneRia.VarInfo)
    Private CollapsedCols As List(Of MelneRia.WbkViewUtility.CollapsedColInfo)
    Private Globalcoma As String
    Private ColMarker As String = "`"

    Private _ActualTaskIndex As String = ""
    Private TaskIndexTop As String
    Private TaskindexBottom As String

    Private StoredArticleName As String
    Private StoredFirstLineNr As Integer = -1
    Private StoredLastLineNr As Integer = -1
    Private SavedTaskIndexBottom As String
    ''' <summary>
    ''' Zero-based index of the last data row. A value of 1 means only the two header rows (0 and 1)
    ''' exist, and ClearData deletes from row 2 through this row.
    ''' </summary>
    Private LastRow As Integer
    Private FirstNonHeaderRow As Integer     'There can be one (or more?) top rows with format conditions, header etc.
    Private Const FirstRowToUse As Integer = 2 'There can be one top rows with format conditions, header etc.
    ''' <summary>
    ''' Columns from this index to the sheet's last column are hidden in the versions view, so only
    ''' lower columns are visible.
    ''' </summary>
    Private Const FirstSysCol As Integer = 1000
    Private Const FirstVirtualCol As Integer = 2000

    Private State As ClassState = ClassState.Init

    Private FirstVisibleColumnN As Integer = 1
    Private FirstVisibleColumnB As Integer = 1
    Private FirstVisibleColumnH As Integer = 1

    Private StoredSearchData As SearchData
    Private StoredSearchColumn As Integer = 0

    Private ReplaceBusy As Boolean = False

    Private ColumnWidthMode As Boolean = False

    Private ColumnsToPaste() As String
    Private Performancetest As Boolean = False

    ''' <summary>
    ''' One maximum column per view type (N normal, B database, H hat). Maxcol takes the largest of
    ''' the three, and MaxcolContext picks one by ActualViewType.
    ''' </summary>
    Private MaxcolN As Integer = 0
    Private MaxcolB As Integer = 0
    Private MaxcolH As Integer = 0

    Private ReinitFlag As Boolean = False

    Private RowsOnScreen As Integer = 40

    Public WithEvents clEmbed As MelneRia.clEmbeddedWorkbook
    Private EmbeddedBlob As Byte()
    Private EmbeddedTask As String
    Private EmbeddedLineNr As Integer

    Friend QuantityRep As String
    Friend QuantityReps As New List(Of String)

    Private wbViewBottom As MelneRia.MyWorkbookView
    Private StartPeriods As New Dictionary(Of String, List(Of String))

    Private GroupQtyChanged As Boolean = False

    Private CheckExtension As Boolean = False

    Private ConditionalWorkbook As IWorkbook = Nothing

    Private ConditionalColorCount As Integer = 0
    Private GlobalVarsUsedInConditionalFormatting As String = ""

    Friend controlPressedForControlClickInMinutes As Boolean = False

#Region "Row number + Variables quotes"

    'D'après Table MinutesVariableDef
    Private ColTaskId As Integer = 0
    Private ColLineNr As Integer = 0
    Private ColDbase As Integer = 0
    Private ColReferenceToBase As Integer = 0

    Private ColRowID As Integer = 0
    Private ColDepth As Integer = 0
    Private ColExcel As Integer = 0
    Private ColWord As Integer = 0

    Private ColIsGrouped As Integer = 0

    Private Coldesc As Integer = 0

    Private ColUnit As Integer = 0
    Private ColQuantity As Integer = 0
    Private ColLabel As Integer = 0

    Private Coldescs As New SortedList(Of Integer, String)
    Private ColUnits As New SortedList(Of Integer, String)

    Private ColWBSFields As New SortedList(Of Integer, String)
    Private ColWBSFieldsFoundInWBS As New Dictionary(Of Integer, String)

    Private FirstDescCol As Integer = 0
    Private FirstUnitCol As Integer = 0
#End Region

    Private AlreadySelected As Boolean = False

    ''' <summary>
    ''' Initial class state
    ''' </summary>
    Private Initialized As Boolean = False

    Private Groups As New List(Of String)

    ' Default values
    Private MinutesFontSize As Integer = 11
    Private MinutesFreezePanes As Boolean = False
    Private MinutesSplitColumns As Integer = 1
    Private MinutesGridlines As Boolean = True
    Private MinutesShowAll As Boolean = False
    Private MinutesShowFirstRow As Boolean = True
    Private MinutesShowTotal As Boolean = True
    Private MinutesTaskColor As Integer = SpreadsheetGear.Colors.AliceBlue.ToArgb
    Private MinutesGrouped As Boolean = False
    Private MinutesFontName As String = "Calibri"

    Private SumFields As Dictionary(Of String, Object)

    Private ValidationList As SortedList(Of Integer, List(Of String))
    Private StructuredList As SortedList(Of Integer, MelneRia.MyWorkbookView.StructuredListInfo)
    Private AutoFillList As SortedList(Of Integer, MelneRia.MyWorkbookView.AutoFillListInfo)

    Private WithEvents DelayTimer As New System.Windows.Forms.Timer
    Private WithEvents ExtendTimer As New System.Windows.Forms.Timer

    Friend ActualViewType As ViewType = ViewType.Normal
    Friend GanttTaskIDs As Dictionary(Of String, String)
    Friend WBSTaskIDs As Dictionary(Of String, String)


    Private OverviewFields() As String = {"MATERIAL_TotalCost", "WORKFORCE_TotalTime", "WORKFORCE_TotalCost", "TotalCost", "Description", "Manufacturer", "Reference", "Family", "UserDefinedField", "MATERIAL_KindID", "WORKFORCE_KindID"}
    Private OverviewList As SortedList(Of String, Integer)
    Private TasksLoaded As New SortedList(Of String, LoadedTaskInfo)

    Private Invalidated As Boolean = True

    Private QuantityChanged As Boolean = False
    Private QuantityChangedTaskIndex As String
    Private QuantityChangedLineNr As Integer

    ''' <summary>
    ''' Used by property handler
    ''' </summary>
    Private CurrentShape As SpreadsheetGear.Shapes.IShape
    Private CurrentCell As SpreadsheetGear.IRange

    ''' <summary>
    ''' Formats the sheet with shaded header rows 0 and 1 and a shaded column 0, which later holds
    ''' the version labels. It then loads the display options and builds the column headers.
    ''' ShowAll, ShowFirstRow and ShowTotal are forced off here whatever the global options say,
    ''' while the remaining options come from the global settings.
    ''' </summary>
    Friend Sub InitializeForShowAllVersions(viewForVersions As MelneRia.MyWorkbookView)
        Initialized = False
        Try
            ForAllVersions = True
            estimate = frmEstimate.MatchingEstimate
            wbView = viewForVersions
            wsheet = viewForVersions.ActiveWorksheet
            Cells = CType(wsheet, SpreadsheetGear.Advanced.Cells.IValues)
            viewForVersions.RangeSelection = wsheet.Cells(2, 1)
            wsheet.WindowInfo.FreezePanes = True
            wsheet.Workbook.WindowInfo.DisplayWorkbookTabs = False
            ' Hides every column from FirstSysCol up to the workbook set's last column.
            wsheet.Cells(0, FirstSysCol, 0, wsheet.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True
            wsheet.Cells.Font.Name = "Calibri"
            wsheet.Cells.Font.Size = 11
            wsheet.Cells(0, 0).EntireRow.Interior.Color = SpreadsheetGear.Colors.LightGray
            wsheet.Cells(1, 0).EntireRow.Interior.Color = SpreadsheetGear.Colors.LightSteelBlue
            wsheet.Cells(0, 0).EntireColumn.Interior.Color = SpreadsheetGear.Colors.LightGray
            wsheet.Cells(0, 0, 1, 0).Font.Bold = False
            wsheet.Cells(0, 0, 1, 0).Font.Italic = False
            Dim Behavior As New MelneRia.MyWorkbookView.ViewBehavior()
            viewForVersions.SetBehavior(Behavior)
            VarColsMinutes = GetColumnDefinitionMap()
            VarInfoOnPosition = New SortedList(Of Integer, MelneRia.VarInfo)
            MinutesFontSize = CInt(frmEstimate.GetGlobalOptionValue("MinutesFontSize", True))
            MinutesFreezePanes = CBool(frmEstimate.GetGlobalOptionValue("MinutesFreezePanes", True))
            MinutesSplitColumns = CInt(frmEstimate.GetGlobalOptionValue("MinutesSplitColumns", True))
            MinutesGridlines = CBool(frmEstimate.GetGlobalOptionValue("MinutesGridlines", True))
            MinutesShowAll = False
            MinutesShowFirstRow = False
            MinutesShowTotal = False
            MinutesTaskColor = CInt(frmEstimate.GetGlobalOptionValue("MinutesTaskColor", True))
            MinutesGrouped = CBool(frmEstimate.GetGlobalOptionValue("MinutesGrouped", True))
            MinutesFontName = frmEstimate.GetGlobalOptionText("MinutesFontName", True)
            viewForVersions.BeginUpdate()
            ReInit(False)
            FillColumnHeaders()
            ' Leaves the sheet with only header rows, so data starts at row 2, matching the start
            ' row used by ShowVersionsForGuid and ClearData.
            LastRow = 1
            wsheet.WindowInfo.DisplayHeadings = False
            viewForVersions.ContextMenuStrip = Nothing
            ' Protects with an empty password. ShowVersionsForGuid and ClearData unprotect the
            ' sheet with the same empty password before editing it.
            wsheet.Protect("")
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            viewForVersions.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per version in which the minutes row with this Guid exists, starting at
    ''' Startrow. Column 0 of each row holds the version label. The estimate's progress statement is
    ''' switched per version and restored afterwards.
    ''' </summary>
    Private Sub AddRowsForAllVersions(guid As String, Startrow As Integer)
        Dim RowsAdded As Integer = 0
        Dim Row As Integer = Startrow
        Dim cmd As New SQLiteCommand("", estimate.EstimateConnection)
        Dim da As New SQLiteDataAdapter(cmd)
        Dim dt As DataTable
        Dim Versions As New Dictionary(Of Integer, String)
        cmd.CommandText = "Select ProgressStatement, VersionID, Type from Versions order by ProgressStatement"
        ' When the estimate is itself at a progress statement, only earlier statements are listed,
        ' so later versions are not shown.
        If estimate.ProgressStatement > 0 Then
            cmd.CommandText = "Select ProgressStatement, VersionID, Type from Versions Where ProgressStatement < " & estimate.ProgressStatement & " order by ProgressStatement"
        End If
        dt = New DataTable
        da.Fill(dt)
        Dim LastColumn As Integer = -1
        Dim FirstEstimation As Boolean = True
        Dim SavedProgressStatement As Integer
        For i As Integer = 0 To dt.Rows.Count - 1
            ' In a frozen version the last listed version row is skipped.
            If estimate.VersionFrozen AndAlso i = dt.Rows.Count - 1 Then
                Exit For
            End If
            Dim VersionName As String = CStr(dt.Rows(i)(1))
            ' Type 1 versions get a suffix: the first gets " (Est)" and each later one " (Prog)".
            ' For example, types 1, 1, 0 with IDs A, B, C give "A (Est)", "B (Prog)" and "C".
            If dt.Rows(i)(2) = 1 Then
                If FirstEstimation Then
                    VersionName &= " (Est)"
                    FirstEstimation = False
                Else
                    VersionName &= " (Prog)"
                End If
            End If
            Versions.Add(CInt(dt.Rows(i)(0)), VersionName)
            ' Keeps the column number of the last version ID so the current working version can be
            ' labeled with the next one.
            LastColumn = QDAPI.Common.GetColumnAsNumber(CStr(dt.Rows(i)(1)))
        Next
        ' Key 0 stands for the current working data. If the last version ID converts to column n,
        ' its label is the letters for column n+1. A duplicate ProgressStatement, or an existing
        ' key 0, makes Dictionary.Add throw.
        Versions.Add(0, QDAPI.Common.GetColumnAsLetters(LastColumn + 1))
        SavedProgressStatement = estimate.ProgressStatement
        Try
            MdlCommonQDV.stopWatch = Stopwatch.StartNew()
            For Each VersionStatement As Integer In Versions.Keys
                cmd.CommandText = "Select TaskIndex, LineNumber From Minutes Where ProgressStatementItBelongs = " & VersionStatement & " AND Guid = @Guid"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Guid", guid)
                dt = New DataTable
                da.Fill(dt)
                ' Only a version with exactly one matching row is shown. Zero or several matches
                ' skip that version.
                If dt.Rows.Count = 1 Then
                    Dim TaskIndex As String = dt.Rows(0)(0).ToString
                    Dim LineNr As Integer = CInt(dt.Rows(0)(1))
                    Dim RowCols As Dictionary(Of String, Dictionary(Of Integer, Object)) = GetRelevantCols()
                    ' The estimate must be switched to the version and recalculated before
                    ' GetRowInfo, so that the row's values come from that version.
                    estimate.ProgressStatement = VersionStatement
                    estimate.CalcInit(False, False)
                    ' A result of 1 or more means the row was read into RowCols. Grouping applies
                    ' only when rows are not always shown expanded and minutes grouping is on, and
                    ' the VersionStatement = 0 flag marks the current working version.
                    If estimate.GetRowInfo(TaskIndex, LineNr, LineNr, RowCols, Not frmEstimate.ShowAlwaysExpanded AndAlso MinutesGrouped, False, frmEstimate.ShowAlwaysExpanded, VersionStatement = 0, CType(0, QDAPI.Estimate.KindAndNames), False, 0, False, False, False) >= 1 Then
                        AddRow(0, RowCols, Row, False, Nothing, False, False, False)
                        wsheet.Cells(Row, 0).Value = Versions(VersionStatement)
                        Row += 1
                        RowsAdded += 1
                    End If
                End If
            Next
        Finally
            ' Runs even if reading fails, so the estimate never stays on an older progress
            ' statement.
            estimate.ProgressStatement = SavedProgressStatement
            estimate.CalcInit(False, False)
            da.Dispose()
            cmd.Dispose()
        End Try
        ' Row is now the next free row. For example, starting at 2 with three rows added gives Row
        ' = 5 and a display of "1:5".
        wbView.DisplayReference = "1:" & Row
        wsheet.Cells.Locked = True
        wsheet.Cells(0, 0).EntireColumn.AutoFit()
        ' With LastRow at 1 and three rows added, LastRow becomes 4, the last data row that
        ' ClearData will delete.
        LastRow += RowsAdded
        Invalidated = False
    End Sub

    ''' <summary>
    ''' Reloads the display options on every call so that changed global settings apply, then
    ''' rebuilds the rows from row 2. The Finally block protects the sheet again and ends the update
    ''' even when an error is reported.
    ''' </summary>
    Friend Sub ShowVersionsForGuid(Guid As String)
        wbView.BeginUpdate()
        wsheet.Unprotect("")
        Try
            ClearData()
            MinutesFontSize = CInt(frmEstimate.GetGlobalOptionValue("MinutesFontSize", True))
            MinutesFreezePanes = CBool(frmEstimate.GetGlobalOptionValue("MinutesFreezePanes", True))
            MinutesSplitColumns = CInt(frmEstimate.GetGlobalOptionValue("MinutesSplitColumns", True))
            MinutesGridlines = CBool(frmEstimate.GetGlobalOptionValue("MinutesGridlines", True))
            MinutesTaskColor = CInt(frmEstimate.GetGlobalOptionValue("MinutesTaskColor", True))
            MinutesGrouped = CBool(frmEstimate.GetGlobalOptionValue("MinutesGrouped", True))
            MinutesFontName = frmEstimate.GetGlobalOptionText("MinutesFontName", True)
            AddRowsForAllVersions(Guid, 2)
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            wsheet.Protect("")
            wbView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when only header rows exist, that is when LastRow is below 2. Afterwards it
    ''' restores the earlier protection state rather than always protecting the sheet.
    ''' </summary>
    Friend Sub ClearData()
        If LastRow >= 2 Then
            Dim WasProtected As Boolean = wsheet.ProtectContents
            Try
                wsheet.Unprotect("")
                wsheet.Range(2, 0, LastRow, 0).EntireRow.Delete()
                LastRow = 1
            Finally
                If WasProtected Then
                    wsheet.Protect("")
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Classifies the current selection. Rows from the database or a wrong selection produce a
    ''' warning only while the versions window is not open; in every such case the window's data is
    ''' cleared if it exists.
    ''' </summary>
    Friend Sub ShowAllVersions()
        Dim LineNr As Integer, LastLineNr As Integer
        Dim TaskIndex As String = ""
        Dim NumberOfRows As Integer = 0
        Try
            Dim ClearAll As Boolean = False
            Select Case CheckSelection(TaskIndex, LineNr, LastLineNr, False, NumberOfRows)
                Case TypeOfSelection.FromBasePartial
                    If frmEstimate.frmAllVersions Is Nothing Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                    ClearAll = True
                Case TypeOfSelection.Wrong
                    If frmEstimate.frmAllVersions Is Nothing Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                    ClearAll = True
                Case Else
                    ' Looks up the Guid of the first selected line in the current progress
                    ' statement. The task index is passed as a parameter, and the two numbers are
                    ' concatenated as integers.
                    Dim cmd As New SQLiteCommand("Select Guid From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Taskindex = @TaskIndex AND Linenumber = " & LineNr, estimate.EstimateConnection)
                    cmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                    Dim Result As Object = cmd.ExecuteScalar()
                    cmd.Dispose()
                    ' When no Guid is found (no row, or a DBNull value), the versions window is
                    ' cleared instead of left showing another row's history.
                    If Result IsNot Nothing AndAlso Not IsDBNull(Result) Then
                        If frmEstimate.frmAllVersions Is Nothing Then
                            ' The versions window is created once on first use and then reused.
                            frmEstimate.frmAllVersions = New frmShowAllVersions(frmEstimate)
                        End If
                        frmEstimate.frmAllVersions.ShowGuid(Result.ToString)
                    Else
                        ClearAll = True
                    End If
            End Select
            If ClearAll AndAlso frmEstimate.frmAllVersions IsNot Nothing Then
                frmEstimate.frmAllVersions.ClearData()
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    Public Property ActualTaskIndex As String
        Get
            Return _ActualTaskIndex
        End Get
        Set(value As String)
            ' Acts only on a real change. Moving to another task resets StoredSearchColumn to 0
            ' unless the stored search covers the whole estimate, so a task-limited search starts
            ' over in the new task.
            If _ActualTaskIndex <> value Then
                _ActualTaskIndex = value
                If Not StoredSearchData.OptionInWholeEstimate Then
                    StoredSearchColumn = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Largest of the three per-view maximum columns, returned as Object.
    ''' </summary>
    Private ReadOnly Property Maxcol As Object
        Get
            Return Math.Max(Math.Max(MaxcolN, MaxcolB), MaxcolH)
        End Get
    End Property

    ''' <summary>
    ''' Database view uses MaxcolB, Hat view uses MaxcolH, and any other view uses MaxcolN.
    ''' </summary>
    Private ReadOnly Property MaxcolContext As Object
        Get
            Select Case ActualViewType
                Case ViewType.Database
                    Return MaxcolB
                Case ViewType.Hat
                    Return MaxcolH
                Case Else
                    Return MaxcolN
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Chooses the first visible column per view type in the same way as MaxcolContext.
    ''' </summary>
    Private ReadOnly Property FirstVisiblecolumn As Object
        Get
            Select Case ActualViewType
                Case ViewType.Database
                    Return FirstVisibleColumnB
                Case ViewType.Hat
                    Return FirstVisibleColumnH
                Case Else
                    Return FirstVisibleColumnN
            End Select
        End Get
    End Property

    ''' <summary>
    ''' True whenever clEmbed has been assigned.
    ''' </summary>
    Public ReadOnly Property IsEmbeddedWorkbook As Boolean
        Get
            If clEmbed IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property GetActualTaskIndex As String
        Get
            Return ActualTaskIndex
        End Get
    End Property

    ''' <summary>
    ''' Stores the owning estimate form and shares its clControls instance.
    ''' </summary>
    Friend Sub New(frmEstimate As frmEstimate)
        Me.frmEstimate = frmEstimate
        clControls = Me.frmEstimate.clControls
    End Sub

    ''' <summary>
    ''' Runs Initialize(True) only when the class was already initialized; before the first
    ''' initialization it does nothing. InitializeForShowAllVersions sets Initialized to False, so
    ''' after it this call does nothing until Initialized is set again.
    ''' </summary>
    Friend Sub MustInitialize()
        If Initialized Then
            Initialize(True)
        End If
    End Sub
End Class
End Namespace
