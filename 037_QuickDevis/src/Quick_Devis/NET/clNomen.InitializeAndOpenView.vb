' Builds and fills a spreadsheet view that lists the items of an estimate task, in one of three
' variants: base nomenclatures, Gantt or WBS minutes, picked by the constructor from which form
' view it receives. Initialize must run first. It resets the workbook, loads the bottom overview
' workbook, installs the view behavior and the column definition map, and hooks the estimate's
' change event. Openview then rebuilds the rows when the task changes or a refresh is asked for,
' and restores the selection recorded in the form's current environment. A State field set to Busy
' makes overlapping Openview and CloseView calls return at once, and Finally blocks always restore
' protection and end the update.
Imports GemBox.Spreadsheet
Imports Ixdaza.CommonApi
Imports QDAPI.clGuiWrapper
Imports MelneRia
Imports MelneRia.clEditingOptions
Imports MelneRia.FormatCells
Imports MelneRia.VarInfo
Imports My
Imports MelneRia.WbkViewUtility
Imports System.ComponentModel
Imports MelneRia.MyWorkbookView
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Advanced.Range
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Dialogs
Imports SpreadsheetGear.Structures
Imports SpreadsheetGear.Windows.Forms
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' The column-definition view, view type and tab ID start with the base nomenclature values and
    ''' are replaced in the constructor when the view is the Gantt or WBS minutes view.
    ''' </summary>
    Private ViewForColumnDefs As QDAPI.Estimate.View = QDAPI.Estimate.View.ColumnDefinitionView
    Private ViewType As QDAPI.Estimate.ViewType = QDAPI.Estimate.ViewType.base
    Private TabID As String = "N"
    Private ColMarker As String = "`"
    ''' <summary>
    ''' Rows 0 and 1 are coloured as header rows in Initialize, so data rows start at row 2; row
    ''' deletion, scroll limits and the selection scan all use this bound.
    ''' </summary>
    Private Const FirstRowToUse As Integer = 2
    ''' <summary>
    ''' Stays Init until the first Openview reaches its Finally and sets Idle, so CloseView does
    ''' nothing before that; Busy makes a nested Openview or CloseView return at once.
    ''' </summary>
    Private State As ClassState = ClassState.Init
    Private FirstVisibleColumn As Integer = 1
    Private ColumnWidthMode As Boolean = False
    Private Performancetest As Boolean = False
    Private MaxCol As Integer = 0
    ''' <summary>
    ''' Set when the reference column changes; ReInit then reloads the column map and position
    ''' tables even if they are already filled, and clears it.
    ''' </summary>
    Private ReinitFlag As Boolean = False
    Private TaskToShow As String = ""
    Private LineToShow As Integer = 0
    Private ColumnToScroll As Integer = 1
    Private TaskToScroll As String = ""
    Private LineToScroll As Integer = 0
    Private taskreferences As New SortedList(Of Integer, SortedList(Of Integer, QDAPI.Estimate.TaskReference))
    Private BoQQuantity As Boolean = True
    Private RowToExpand As Integer = -1
    Private AlreadySelected As Boolean = False
    ''' <summary>
    ''' Set False at the start of Initialize and True only after every step succeeds, so a failed
    ''' initialization is retried on the next call.
    ''' </summary>
    Private Initialized As Boolean = False
    ''' <summary>
    ''' Set in Initialize and whenever Openview receives a different task index; Openview then
    ''' rebuilds all rows even when no refresh is requested.
    ''' </summary>
    Private Invalidated As Boolean = True
    Private RePaintNeeded As Boolean = False
    Private WBSTaskIDs As Dictionary(Of String, String)
    Private StructuredList As SortedList(Of Integer, MelneRia.MyWorkbookView.StructuredListInfo)
    Private StartPeriods As New Dictionary(Of String, List(Of String))
    Private NeedsRefresh As Boolean = False
    Private ReturnFields As Dictionary(Of Long, List(Of String)) = Nothing
    Private UseOverheadOrder As Boolean = False
    Private ShowOutline As Boolean = False
    Private LevelsByRow As New Dictionary(Of Integer, GroupByInfo)
    Private TechnicalFields() As String = {"Manufacturer", "Reference", "Family", "UserDefinedField", "Quantity", "DatabasePath", "DatabaseSource", "EmbeddedExcel", "TotalCost", "LineColor"}
    Private ColReference As Integer = -1
    Private ColLineColor As Integer = -1
    Private ColDesc As Integer = -1
    Private DescColumnID As String = ""
    Private NomenclaturesMode As QDAPI.Estimate.NomenModeIds = QDAPI.Estimate.NomenModeIds.DatabaseAndOrder
    Private ColorTranslation(,) As Integer = New Integer(,) {{0, 0}, {3, 4}, {2, 1}, {5, 5}, {4, 7}, {6, 6}, {7, 3}, {1, 2}}
    Private ColorTranslationList As Dictionary(Of Integer, Integer)
    Private NoUndoAlreadyAsked As Boolean = False

    Public ReadOnly Property GetActualTaskIndex As String
        Get
            Return ActualTaskIndex
        End Get
    End Property

    ''' <summary>
    ''' Compares the given view by reference with the form's Gantt and WBS minutes views; any other
    ''' view gets the base nomenclature settings with tab "N".
    ''' </summary>
    Friend Sub New(frmEstimate As frmEstimate, view As MelneRia.MyWorkbookView)
        Me.frmEstimate = frmEstimate
        Me.wbView = view
        If view Is frmEstimate.wbViewGantt Then
            ViewForColumnDefs = QDAPI.Estimate.View.GanttColumnDefinitionView
            ViewType = QDAPI.Estimate.ViewType.Gantt
            TabID = "P"
        ElseIf view Is frmEstimate.wbViewWBSMinutes Then
            ViewForColumnDefs = QDAPI.Estimate.View.WbsMinutesColumnDefinitionView
            ViewType = QDAPI.Estimate.ViewType.WbsMinutes
            TabID = "C"
        Else
            ViewForColumnDefs = QDAPI.Estimate.View.ColumnDefinitionView
            ViewType = QDAPI.Estimate.ViewType.base
            TabID = "N"
        End If
    End Sub

    ''' <summary>
    ''' Re-initializes with force only when initialization already succeeded; before that it does
    ''' nothing and the normal Initialize call does the work.
    ''' </summary>
    Friend Sub MustInitialize()
        If Initialized Then
            Initialize(True)
        End If
    End Sub


    ''' <summary>
    ''' Checks the stored group-by and sort-by columns against the loaded column map. An unknown
    ''' group-by falls back to "Manufacturer" and an unknown sort-by to empty, in both the estimate
    ''' and the form. If the map is not loaded, nothing is checked. The form controls are refilled
    ''' either way.
    ''' </summary>
    Friend Sub HandleNomenClaturesViewItems()
        If frmEstimate.NomenclaturesGroupBy <> "" Then

            If Not IsNothing(VarColsNomen) Then
                If Not VarColsNomen.ContainsKey(frmEstimate.NomenclaturesGroupBy) Then
                    Me.estimate.SetInformation("NomenclaturesGroupBy", 0, "Manufacturer", True, True)
                    frmEstimate.NomenclaturesGroupBy = "Manufacturer"
                End If
            End If
        End If
        frmEstimate.FillNomenGroupBy(frmEstimate.NomenclaturesGroupBy)

        If frmEstimate.NomenclaturesSortBy <> "" Then
            If Not IsNothing(VarColsNomen) Then
                If Not VarColsNomen.ContainsKey(frmEstimate.NomenclaturesSortBy) Then
                    Me.estimate.SetInformation("NomenclaturesSortBy", 0, "", True, True)
                    frmEstimate.NomenclaturesSortBy = ""
                End If
            End If

        End If
        frmEstimate.FillNomenSortBy(frmEstimate.NomenclaturesSortBy)
        frmEstimate.FillNomenColor(frmEstimate.NomenclaturesColor)
        frmEstimate.FillNomenFilter(frmEstimate.NomenclaturesFilter1)
        frmEstimate.FillNomenMode(frmEstimate.NomenclaturesMode)
        ' The main form can be absent, so the task text is pushed only when it exists.
        If MdlCommonQDV.Mainform IsNot Nothing Then
            MdlCommonQDV.Mainform.FillNomenTask(frmEstimate.NomenclaturesText)
        End If
    End Sub

    ''' <summary>
    ''' Runs when not yet initialized or when forced, and resets scroll and show targets. Each
    ''' workbook in the main view is closed and replaced by a new one. The estimate's change event
    ''' is unhooked from the old estimate before switching, so the handler re-added at the end is
    ''' never attached twice.
    ''' </summary>
    Friend Sub Initialize(Optional forced As Boolean = False)
        If Not Initialized Or forced Then
            Initialized = False
            Try
                Invalidated = True

                Me.FirstVisibleColumn = 1
                Me.TaskToShow = ""
                Me.LineToShow = 0
                Me.ColumnToScroll = 1
                Me.TaskToScroll = ""
                Me.LineToScroll = 0

                Me.wbView.ActiveWorkbookSet.Workbooks.Close()
                Dim wsheetApp As IWorkbook = Me.wbView.ActiveWorkbookSet.Workbooks.Add()


                If estimate IsNot Nothing Then
                    RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
                End If
                estimate = frmEstimate.MatchingEstimate
                clUndo = frmEstimate.clUndo
                wsheet = wbView.ActiveWorkbook.Worksheets(0)
                Cells = wsheet
                ' Holds the compressed overview workbook stored in the estimate under a key for
                ' this view type; it stays Nothing when none is stored.
                Dim OverviewArray() As Byte = Nothing

                Select Case ViewType
                    Case QDAPI.Estimate.ViewType.base
                        wsheetApp.FullName = "Nomenclatures"
                        wbViewBottom = frmEstimate.wbViewNomenBottom
                        OverviewArray = estimate.GetBlobFromEnviron("#NomenOverview#", -1, True)
                        wbView.SetCheckBox(estimate.MyAPI.MainSettings.OverviewInNomen)
                    Case QDAPI.Estimate.ViewType.Gantt
                        wsheetApp.FullName = "Gantt"
                        wbViewBottom = frmEstimate.wbViewGanttBottom
                        OverviewArray = estimate.GetBlobFromEnviron("#GanttOverview#", -1, True)
                        wbView.SetCheckBox(estimate.MyAPI.MainSettings.OverviewInGantt)
                    Case QDAPI.Estimate.ViewType.WbsMinutes
                        wsheetApp.FullName = "WBSMinutes"
                        wbViewBottom = frmEstimate.wbViewWBSMinutesBottom
                        OverviewArray = estimate.GetBlobFromEnviron("#WBSMinutesOverview#", -1, True)
                        wbView.SetCheckBox(estimate.MyAPI.MainSettings.OverviewInWBSMinutes)
                End Select


                ' When nothing is stored for this view type, the shared minutes overview is tried,
                ' with the third argument False instead of True.
                If OverviewArray Is Nothing Then
                    OverviewArray = estimate.GetBlobFromEnviron("#MinutesOverview#", -1, False)
                End If


                Me.wbViewBottom.ActiveWorkbookSet.Workbooks.Close()

                ' With no stored blob, an Overview.xlsx beside the application is opened if
                ' present, otherwise a blank workbook; a stored blob is inflated first and opened
                ' from memory.
                If OverviewArray Is Nothing Then

                    If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Overview.xlsx") Then
                        Me.wbViewBottom.ActiveWorkbookSet.Workbooks.Open(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Overview.xlsx")
                    Else
                        Me.wbViewBottom.ActiveWorkbookSet.Workbooks.Add()
                    End If
                Else
                    Dim UnpackedArray() As Byte
                    UnpackedArray = estimate.MyAPI.InflateByteArray(OverviewArray)
                    Me.wbViewBottom.ActiveWorkbookSet.Workbooks.OpenFromMemory(UnpackedArray)
                End If


                ' Errors while setting up the bottom overview are ignored, so a damaged overview
                ' workbook does not stop the main view from initializing.
                Try
                    Me.wbViewBottom.ActiveWorksheet.Unprotect("")
                    Me.wbViewBottom.ActiveWorksheet.WindowInfo.DisplayHeadings = False
                    Me.wbViewBottom.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
                    Me.wbViewBottom.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = False
                    Me.wbViewBottom.RangeSelection = Me.wbViewBottom.ActiveWorksheet.Cells(100, 100)
                    Me.wbViewBottom.ActiveWorksheet.WindowInfo.Panes(0).ScrollColumn = 0
                    Me.wbViewBottom.ActiveWorksheet.WindowInfo.FreezePanes = True
                    ' Adds a MultiLang object for this estimate's API to the bottom workbook set,
                    ' then forces a full recalculation of it.
                    Me.wbViewBottom.ActiveWorkbookSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
                    Me.wbViewBottom.ActiveWorkbookSet.CalculateFullRebuild()
                Catch ex As Exception

                End Try

                wbView.RangeSelection = wsheet.Cells(FirstRowToUse, 1)
                wsheet.WindowInfo.FreezePanes = True
                wsheet.Workbook.WindowInfo.DisplayWorkbookTabs = False
                ' Hides every column from 1000 to the last sheet column; the row scan in Openview
                ' reads values stored in these hidden columns.
                wsheet.Cells(0, 1000, 0, wsheet.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True

                wsheet.Cells.Font.Name = "Calibri"
                wsheet.Cells.Font.Size = 11
                wsheet.Cells(0, 0).EntireRow.Interior.Color = Colors.LightGray

                wsheet.Cells(1, 0).EntireRow.Interior.Color = Colors.LightSteelBlue
                wsheet.Cells(0, 0).EntireColumn.Interior.Color = Colors.LightGray
                wsheet.Cells(0, 0, 1, 0).Font.Bold = False
                wsheet.Cells(0, 0, 1, 0).Font.Italic = False

                ' Edits are handled by the view's own code, the cursor moves after Enter as the
                ' estimate's editing options say, and drag and drop goes through this class's
                ' callbacks. MinRowForScrollUp keeps scrolling from going above the first data
                ' row.
                Dim behavior As New ViewBehavior
                behavior.OwnEdit = True
                behavior.MoveCursorDown = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.MoveDownAfterEnter)
                behavior.MoveCursorRight = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.MoveRightAfterEnter)
                behavior.OwnArrowHandling = False
                behavior.OwnMouseWheel = False
                behavior.ShowCheckBox = True
                behavior.OnDragableObject = AddressOf OnDragableObject
                behavior.OnDropableDestination = AddressOf OnDropableDestination
                behavior.GetDragObject = AddressOf GetDragObject
                behavior.MinRowForScrollUp = FirstRowToUse
                wbView.SetBehavior(behavior)

                ' The column map must be loaded before HandleNomenClaturesViewItems, which checks
                ' the group-by and sort-by names against it.
                VarColsNomen = estimate.GetColumnDefinitionMap(ViewForColumnDefs, True, "")

                VarInfoOnPosition = New SortedList(Of Integer, VarInfo)
                HandleNomenClaturesViewItems()
                AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
                Initialized = True
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Detaches from the estimate and gives the view a default behavior, so the view drops the
    ''' behavior that holds this instance's drag callbacks.
    ''' </summary>
    Friend Overloads Sub dispose()
        If estimate IsNot Nothing Then
            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
        End If
        Dim behavior As New ViewBehavior
        If wbView IsNot Nothing Then
            wbView.SetBehavior(behavior)
        End If
    End Sub

    ''' <summary>
    ''' Ends any edit in progress, then does its work only when Idle, inside an update block with
    ''' the estimate unprotected; protection and update are restored in Finally even on error.
    ''' </summary>
    Friend Overloads Sub CloseView()
        If Initialized Then
            StartEditEndEdit(False)
        End If
        If State <> ClassState.Idle Then
            Exit Sub
        End If
        wbView.BeginUpdate()
        frmEstimate.UnprotectBOQ()
        State = ClassState.Busy
        Try

            LastMajorChange = Date.Now
        Catch ex As Exception
            MyError(ex, True)
        Finally
            State = ClassState.Idle
            frmEstimate.ProtectBOQ()
            wbView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing until Initialize has created VarInfoOnPosition. Column definitions and position
    ''' tables are reloaded only when forced, flagged or empty, but group-by info is rebuilt on
    ''' every call.
    ''' </summary>
    Friend Sub ReInit(Optional forced As Boolean = False)
        If Not VarInfoOnPosition Is Nothing Then
            If forced Or ReinitFlag Or VarInfoOnPosition.Count = 0 Then
                VarColsNomen = estimate.GetColumnDefinitionMap(ViewForColumnDefs, True, "")
                FillInfoOnPositionTables()
                ReinitFlag = False
            End If

            FillGroupByInfo()
        End If
    End Sub

    ''' <summary>
    ''' A different reference column forces a refresh and sets ReinitFlag, so the column map is
    ''' reloaded before the rows are rebuilt for the reference value.
    ''' </summary>
    Friend Overloads Sub Openview(info As QDAPI.Estimate.FormulaInfo, refresh As Boolean)
        If ReferenceColumnID <> info.Reference Then
            refresh = True
            ReinitFlag = True
        End If
        ReferenceColumnID = info.Reference
        Openview(info.RefValue, refresh)
    End Sub

    ''' <summary>
    ''' Returns at once for a Nothing task index or while Busy. A task index different from the
    ''' current one marks the view invalid, so its rows are rebuilt even when Refresh is False.
    ''' </summary>
    Friend Overloads Sub Openview(taskindex As String, Refresh As Boolean)
        If taskindex Is Nothing Then
            Exit Sub
        End If
        If State = ClassState.Busy Then
            Exit Sub
        End If
        frmEstimate.UnprotectBOQ()
        State = ClassState.Busy

        wsheet.WindowInfo.DisplayHeadings = False


        If ColumnWidthMode Then
            ColumnWidthMode = False
            frmEstimate.ProtectBOQ()
        End If
        Performancetest = False

        ' The display mode is copied from the form only for the base view; other views keep their
        ' current value, which the selection scan below checks.
        If ViewType = QDAPI.Estimate.ViewType.base Then
            NomenclaturesMode = frmEstimate.NomenclaturesMode
        End If

        If ActualTaskIndex <> taskindex Then
            Invalidated = True
            ActualTaskIndex = taskindex
        End If


        wbView.BeginUpdate()

        Try
            AlreadySelected = False
            stopWatch = Stopwatch.StartNew

            MainWaitingBar.StartProcess(My.Resources.Resources.LoadNomenclatures, 100, True, False)

            ' The full rebuild deletes all data rows, reloads return fields, column map, headers
            ' and overview names, then refills rows from row 2 with LastRow reset to 1.
            If Refresh Or Invalidated Then


                If LastRow >= FirstRowToUse Then
                    wsheet.Range(FirstRowToUse, 0, LastRow, 0).EntireRow.Delete()
                End If

                ReturnFields = GetReturnFields()

                ReInit(False)

                If ViewType = QDAPI.Estimate.ViewType.base Then
                    HandleNomenClaturesViewItems()

                End If
                FillColumnHeaders()

                FillOverviewWithNames()

                LastRow = 1
                AddRowsFromMinutes(taskindex, FirstRowToUse, AddType.Normal, True, 0)
                NeedsRefresh = False
                ' Outline thumbnails are rebuilt when ShowOutline is set and removed otherwise.
                If ShowOutline Then

                    wbView.InitThumbnails(True, -1)
                    wbView.AdaptThumbNails()
                Else
                    wbView.RemoveThumbNails()
                End If

            End If

            Dim curEnv = frmEstimate.CurrentEnvironment

            ' Restores the selection only when the environment's task index has 24 characters, a
            ' line number is set, and the mode is neither Database nor DatabaseAndCalculation.
            ' Rows are scanned from the bottom up to the first data row.
            If curEnv.taskIndex.Length = 24 And curEnv.lineNumber > 0 AndAlso NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.Database AndAlso NomenclaturesMode <> QDAPI.Estimate.NomenModeIds.DatabaseAndCalculation Then
                For i = LastRow To 2 Step -1
                    ' Rows whose hidden column 1003 holds 1 and column 1000 holds more than 1 are
                    ' matched through RowContainsReference; all other rows are compared directly
                    ' on the hidden columns below.
                    If Cells(i, 1003).Number = 1 AndAlso
                            Cells(i, 1000).Number > 1 Then
                        If RowContainsReference(i, curEnv.taskIndex, curEnv.lineNumber, curEnv.RowID, curEnv.RowIdSelectedInBase) Then
                            Dim col

                            col = 1

                            ' The column of the environment's HardColumn is used when its position
                            ' lies between 1 and 999; otherwise the first visible column up to
                            ' MaxCol is taken, and if all are hidden the loop leaves col at MaxCol
                            ' + 1.
                            If Not curEnv.HardColumn Is Nothing AndAlso VarColsNomen.ContainsKey(curEnv.HardColumn) Then
                                Dim cdef = VarColsNomen(curEnv.HardColumn)
                                If cdef.PositionOfField > 0 And cdef.PositionOfField < 1000 Then
                                    col = cdef.PositionOfField
                                End If
                            End If

                            If col = 1 Then
                                For col = 1 To MaxCol
                                    If wsheet.Cells(i, col).EntireColumn.Hidden = False Then
                                        Exit For
                                    End If
                                Next
                            End If

                            wbView.RangeSelection = wsheet.Cells(i, col)
                            wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                            AdaptHorizontalScrollPos()
                            ' Centres the selected row on screen without going above the first
                            ' data row: for row 50 and 30 visible rows it scrolls to 35, and for
                            ' row 10 to max(2, -5) = 2.
                            wsheet.WindowInfo.Panes(3).ScrollRow = Math.Max(FirstRowToUse, wbView.ActiveCell.Row - RowsOnScreen() / 2)
                            SetCurrentEnvironment(True)
                            AlreadySelected = True
                            Exit For
                        End If
                    ElseIf Cells(i, 1003).Number = 1 Or (Cells(i, 1003).Number = 2 And Not curEnv.HeaderSelected) Then

                        ' Without a base row ID, task index (column 1008), line number (1002) and
                        ' row ID (1004) must all match; with a base row ID, only column 1004 is
                        ' compared to it.
                        If (curEnv.RowIdSelectedInBase = 0 AndAlso curEnv.taskIndex = Cells(i, 1008).Text AndAlso curEnv.lineNumber = Cells(i, 1002).Number AndAlso curEnv.RowID = Cells(i, 1004).Number) OrElse (curEnv.RowIdSelectedInBase <> 0 AndAlso curEnv.RowIdSelectedInBase = Cells(i, 1004).Number) Then
                            Dim fld

                            fld = 1

                            If Not curEnv.HardColumn Is Nothing AndAlso VarColsNomen.ContainsKey(curEnv.HardColumn) Then
                                Dim cdef = VarColsNomen(curEnv.HardColumn)
                                If cdef.PositionOfField > 0 And cdef.PositionOfField < 1000 Then
                                    fld = cdef.PositionOfField
                                End If
                            End If

                            If fld = 1 Then
                                For fld = 1 To MaxCol
                                    If wsheet.Cells(i, fld).EntireColumn.Hidden = False Then
                                        Exit For
                                    End If
                                Next
                            End If

                            wbView.RangeSelection = wsheet.Cells(i, fld)
                            wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                            AdaptHorizontalScrollPos()
                            wsheet.WindowInfo.Panes(3).ScrollRow = Math.Max(FirstRowToUse, wbView.ActiveCell.Row - RowsOnScreen() / 2)
                            SetCurrentEnvironment(True)
                            AlreadySelected = True
                            ' For a 1003 = 2 row, the scan walks up to the nearest row with 1003 =
                            ' 1; if that row shows the plus symbol in column 0, the scan continues
                            ' upward and a higher matching row can take the selection.
                            If Cells(i, 1003).Number = 2 Then

                                Dim RowOfHeader As Integer = i

                                While Cells(RowOfHeader, 1003).Number <> 1
                                    RowOfHeader -= 1
                                End While

                                If Cells(RowOfHeader, 0).Text = My.Resources.Resources.General_SymbolPlus Then
                                    Continue For

                                End If
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
            ' The addition is done before the concatenation, so with LastRow 40 the displayed
            ' range is "1:41".
            wbView.DisplayReference = "1:" & LastRow + 1
            ' When no refresh was requested and nothing matched, the view goes back to cell (1,
            ' 1), scrolled to the split column and the first data row.
            If Not Refresh AndAlso Not AlreadySelected Then
                wbView.RangeSelection = wsheet.Cells(FirstRowToUse - 1, FirstRowToUse - 1)
                wsheet.WindowInfo.Panes(3).ScrollColumn = wsheet.WindowInfo.SplitColumns
                wsheet.WindowInfo.Panes(3).ScrollRow = FirstRowToUse
            End If
            ' The form's vertical scroll bar is set up only when there is more than one data row,
            ' with half a screen as its large step.
            If LastRow > FirstRowToUse Then

                frmEstimate.VScrollInit(LastRow, FirstRowToUse, RowsOnScreen() / 2, 1, wsheet.WindowInfo.Panes(3).ScrollRow)
            End If

            FillOverview()

            AdaptRibbon()


            ' Both F2 editing columns are reset to -1 first, so they stay disabled unless the
            ' estimate asks for the quantity formula and set variables columns.
            frmEstimate.wbViewNomen.QuantityFormulaColumnForEditOutsideUsingF2 = -1
            frmEstimate.wbViewNomen.VariablesForSetColumnForEditOutsideUsingF2 = -1

            If estimate.mustHandleFormulaOnQuantity Then
                Dim ColDef As QDAPI.ColumnDefiner
                ColDef = Me.VarColsNomen("FORMULA_FOR_QUANTITY")
                frmEstimate.wbViewNomen.QuantityFormulaColumnForEditOutsideUsingF2 = ColDef.PositionOfField
                If estimate.mustHandleVariablesForSets Then
                    ColDef = Me.VarColsNomen("VARIABLES_FOR_SETS")
                    frmEstimate.wbViewNomen.VariablesForSetColumnForEditOutsideUsingF2 = ColDef.PositionOfField
                End If
            End If

            ' Collects, by column position, the default values of placed fields marked to show
            ' them, skipping zero numbers and empty text; Nothing is passed when the list is
            ' empty.
            Dim defaultValues As New Dictionary(Of Integer, String)

            For Each VarDef In Me.VarColsNomen.Values
                If VarDef.PositionOfField > 0 Then
                    If VarDef.ShowDefaultValue = 1 Then
                        Select Case VarDef.FieldFormat
                            Case Ixdaza.CommonApi.FieldFormat.ffDouble
                                If Not IsNothing(VarDef.DefaultValue) AndAlso VarDef.DefaultValue <> 0 Then
                                    defaultValues.Add(VarDef.PositionOfField, CDbl(VarDef.DefaultValue).ToString)
                                End If
                            Case Ixdaza.CommonApi.FieldFormat.ffInteger
                                If Not IsNothing(VarDef.DefaultValue) AndAlso VarDef.DefaultValue <> 0 Then
                                    defaultValues.Add(VarDef.PositionOfField, CInt(VarDef.DefaultValue).ToString)
                                End If
                            Case Ixdaza.CommonApi.FieldFormat.ffText
                                If Not IsNothing(VarDef.DefaultValue) AndAlso VarDef.DefaultValue <> "" Then
                                    defaultValues.Add(VarDef.PositionOfField, CStr(VarDef.DefaultValue))
                                End If
                        End Select

                    End If
                End If

            Next

            If defaultValues.Count > 0 Then
                frmEstimate.wbViewNomen.DefaultValesForColumns = defaultValues
            Else
                frmEstimate.wbViewNomen.DefaultValesForColumns = Nothing
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally

            State = ClassState.Idle
            frmEstimate.ProtectBOQ()
            wbView.EndUpdate()
            MainWaitingBar.StopAllProcesses()
        End Try

        ' Checked after the Finally, so the warning box appears once updating has ended and State
        ' is Idle again; the flag is cleared before the view is repainted.
        If RePaintNeeded Then
            MsgBox(My.Resources.Resources.Nomen_Msg_NomenclaturesWillBeRepainted,
                   MsgBoxStyle.Exclamation,
                   My.Resources.Resources.General_Warning)
            RePaintNeeded = False
            RepaintView(False, False, False)
        End If
    End Sub

End Class
End Namespace
