' Connects an estimate's overhead workbook to its workbook view and keeps the two in step.
' Initialize does the one-time wiring first: estimate, undo, view, GUI connector and event
' handlers. While Initialized is false it then loads the overhead workbook under manual
' calculation, localizes the time-unit and row-type names kept in QDV_Names, converts planner
' cells, and restores the saved calculation mode. Sheets are recognised by the tag text in their
' IV2 cell, and StoreTabIndices caches the names of the tagged summary, currency and planner
' sheets. The two shared rename helpers rewrite those tagged sheets, and dispose removes the
' handlers that Initialize added.
Imports LorsaTro.Common.Resources
Imports MelneRia
Imports LorsaTro.Common
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports QDVMacro
Imports System.CodeDom.Compiler

Imports System.Globalization.CultureInfo
Imports System.Globalization.NumberStyles
Imports System.IO
Imports LorsaTro.Common.Paths
Imports Elegant.Ui
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports System.Threading
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Drawing

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ' Declaration
    Friend estimate As QDAPI.Estimate

    ''' <summary>
    ''' Assigned once in Initialize from frmEstimate.wbViewOverhead. Every method here that touches
    ''' the selection or the active workbook depends on it.
    ''' </summary>
    Private wbView As MelneRia.MyWorkbookView

    Public clGuiConnector As clGuiConnectorOvh

    Private clShowHide As clShowHide

    ''' <summary>
    ''' Set true for the body of the workbook load and cleared in its Finally block, so it is reset
    ''' even when the load fails.
    ''' </summary>
    Private busy As Boolean = False
    Private ProtectedStatus As Boolean
    Private ReloadRequired As Boolean = True

    Private displayreference As String = ""

    Private SharedOldCalculationFlag As SpreadsheetGear.Calculation = SpreadsheetGear.Calculation.Automatic
    Public CalledFromAdditionalShape As Boolean = False
    Public FactorPropagation As Integer = 0
    Public MustPostAcknoledgeMessageOnFactorChange As Boolean = False

    Private Overheadfile As FileInfo

    ''' <summary>
    ''' FirstInitialized guards the one-time wiring of handlers and the connector. Initialized
    ''' guards the workbook load, and the load runs again only while Initialized is false.
    ''' </summary>
    Friend Initialized As Boolean = False
    Private FirstInitialized As Boolean = False

    Private WithEvents DelayTimer As New System.Windows.Forms.Timer
    Private WithEvents Editing_Timer As New System.Windows.Forms.Timer
    Private WithEvents HoverTimer As New System.Windows.Forms.Timer

    Public WithEvents ChangeCalcModeTimer As New System.Windows.Forms.Timer
    Private WithEvents HideTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Filled in Initialize from GetColumnDefinitionMap, called with the view cast from -1.
    ''' </summary>
    Private VarCols As Dictionary(Of String, QDAPI.ColumnDefiner)

    Private Currencies As List(Of String)
    Private PasteBuffer As String = ""
    Private MustStoreOverheadSheet As Boolean = False
    Friend AdaptDispRefBusy As Boolean = False

    ''' <summary>
    ''' Set by StoreTabIndices to the name of the sheet tagged SUMMARY, CURRENCIES or PLANNER in
    ''' IV2. An empty string means no such sheet was found.
    ''' </summary>
    Private TabNameSummary As String
    Private TabNameCurrency As String
    Private TabNamePlanner As String

    Private tinyCurve As QDAPI.TinyCurve
    Private RepartitionCell As IRange
    Private LastNameCurve As String = ""
    Private MyListCurve As New SortedList(Of String, String)

    Private ExportInEditingMode As Boolean = False
    Private ExportToExcelPending, ExportFull As Boolean
    Private EditInExcelPending As Boolean
    Private InsertSheetPending As Boolean
    Private AutoEnterEditMode As Boolean = False
    Private SkipConsistencyCheck As Boolean = False
    Private SheetEdited As Boolean = False

    Private WorkbookLocked As Boolean = False
    Private MustCheckHidingShowing As Boolean = False
    Private ListOfSpinnerAndScrollControls As List(Of IRange) = New List(Of IRange)
    Private BlockWriteSelectedCurve As Boolean = False

    ''' <summary>
    ''' A bound of 8 gives nine slots, filled in Initialize from the resources Overhead_Time_0 to
    ''' Overhead_Time_8.
    ''' </summary>
    Private WorkforceUnits(8) As String
    ''' <summary>
    ''' Three slots, filled from Overhead_RowType_0 to Overhead_RowType_2 and mirrored in QDV_Names
    ''' rows 10 to 12, column 3.
    ''' </summary>
    Private RowTypesForMixedTimeFrames(2) As String
    ''' <summary>
    ''' Nine entries, the same count as WorkforceUnits.
    ''' </summary>
    Private WorkforceUnitInHour() As Double = {1.0 / 3600.0, 1.0 / 100.0, 1.0 / 60.0, 1, 7, 5 * 7, 22 * 7, 200 * 8, 3.5}

    Private CurrentSheet As IWorksheet = Nothing
    Private MustCheckOutlineAndFormulas As Boolean = False

    ''' <summary>
    ''' Only stores the form. Initialize must run before any member that uses estimate or wbView.
    ''' </summary>
    Friend Sub New(ByVal frmEstimate As frmEstimate)
        Me.frmEstimate = frmEstimate
    End Sub

    Private _CurrentlyEditing As Boolean = False

    Private CurrentlyEditingNonEdit As Boolean = False
    Private PassedPaintingData As PaintFactorColumns = New PaintFactorColumns()

    Public Sub ResetLastNameCurve()
        LastNameCurve = ""
    End Sub

    ''' <summary>
    ''' Hands the top-left cell of the current selection to the goal-seek dialog. If reading the
    ''' selection throws, the dialog receives Nothing instead.
    ''' </summary>
    Public Sub GoalSeek()

        Dim rg As IRange = Nothing

        Try

            rg = wbView.RangeSelection
            ' Cells(0, 0) is relative to the range, so it picks the selection's first cell
            ' whatever its position on the sheet.
            rg = rg.Cells(0, 0)
        Catch e As Exception
            rg = Nothing
        End Try

        Dim frmGoalSeek As New frmGoalSeek(rg)

        frmGoalSeek.ShowDialog()
        frmGoalSeek.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the current WBS and quantity compensation flags in a dialog and writes back only the
    ''' flags that are allowed and actually changed. For example, with AllowCompensateWBS false, a
    ''' changed WBS choice is ignored. Any written change makes the BOQ set N/A in its selling
    ''' prices.
    ''' </summary>
    Public Sub PopUpCompensationModes(ByVal AllowCompensateWBS As Boolean, ByVal AllowCompensateMinutes As Boolean, ByRef CancelOperation As Boolean)

        Dim ActualCompensateWBS As Boolean
        Dim ActualCompensateMinutes As Boolean
        Dim ScheduleAffected As Boolean
        ActualCompensateWBS = estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.CompensateWbsFactor)
        ActualCompensateMinutes = estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.CompensateQuantityFactor)

        Dim SetCompensationForm = New frmSetCompensation(AllowCompensateWBS, AllowCompensateMinutes, ActualCompensateWBS, ActualCompensateMinutes)

        SetCompensationForm.ShowDialog(Me.frmEstimate)

        ScheduleAffected = False
        If SetCompensationForm.OKSelected Then
            If AllowCompensateWBS Then
                If SetCompensationForm.CompensateWBS <> ActualCompensateWBS Then
                    estimate.CalculationFlags.SetFlag(clCalculationFlags.FL.CompensateWbsFactor, SetCompensationForm.CompensateWBS, False)
                    ScheduleAffected = True
                End If
            End If
            If AllowCompensateMinutes Then
                If SetCompensationForm.CompensateMinutes <> ActualCompensateMinutes Then
                    estimate.CalculationFlags.SetFlag(clCalculationFlags.FL.CompensateQuantityFactor, SetCompensationForm.CompensateMinutes, False)
                    ScheduleAffected = True
                End If
            End If
            If ScheduleAffected Then
                Me.frmEstimate.clBoq.SetNAinSellingPrices()
            End If
        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        SetCompensationForm.Dispose()

    End Sub

#Region "Passing booleans between modules"

    Private ActionBusy As Boolean = False
    Private OldActionBusy As Boolean = False

#End Region

    Private FormulaMessageAlreadyGiven As Boolean = False

    ''' <summary>
    ''' For each sheet tagged TIMEFRAMEW, replaces row-type text in column 5 of the data rows that
    ''' equals oldname. The sheet is unprotected with an empty password for the edit and protected
    ''' again afterwards. An empty oldname matches nothing.
    ''' </summary>
    Public Shared Sub ChangeRowTypesForTimeFrames(ByVal estimate As QDAPI.Estimate, ByVal wbook As IWorkbook, ByVal oldname As String, ByVal newname As String)
        Dim w As IWorksheet
        Dim nbRows As Integer

        For Each w In wbook.Worksheets
            If w.Cells("IV2").Text = "TIMEFRAMEW" Then
                w.Unprotect("")
                nbRows = estimate.GetNbOfRows(w)
                ' Data rows start at zero-based row 11. With nbRows = 3 the loop visits rows 11,
                ' 12 and 13; with nbRows = 0 it visits none.
                For i As Integer = 11 To 11 + nbRows - 1
                    If oldname <> "" AndAlso w.Cells(i, 5).Text = oldname Then
                        w.Cells(i, 5).Value = newname
                    End If
                Next
                w.Protect("")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Renames a time unit on WORKFORCE and TIMEFRAMEW sheets, in column 2 of the data rows and in
    ''' the sheet's header unit cell. Column 2 is matched on Formula rather than Text, so the raw
    ''' cell content is compared, not its displayed form.
    ''' </summary>
    Public Shared Sub ChangeTimeUnits(ByVal estimate As QDAPI.Estimate, ByVal wbook As IWorkbook, ByVal oldname As String, ByVal newname As String)
        Dim w As IWorksheet
        Dim nbRows As Integer

        If oldname <> "" Then
            For Each w In wbook.Worksheets
                If w.Cells("IV2").Text = "WORKFORCE" OrElse w.Cells("IV2").Text = "TIMEFRAMEW" Then
                    w.Unprotect("")
                    nbRows = estimate.GetNbOfRows(w)
                    For i As Integer = 11 To 11 + nbRows - 1
                        If w.Cells(i, 2).Formula = oldname Then
                            w.Cells(i, 2).Value = newname
                        End If
                    Next
                    ' The header unit cell sits at I3 on WORKFORCE sheets and at H3 on TIMEFRAMEW
                    ' sheets.
                    If w.Cells("IV2").Text = "WORKFORCE" Then
                        If w.Cells("I3").Formula = oldname Then
                            w.Cells("I3").Value = newname
                        End If
                    Else
                        If w.Cells("H3").Formula = oldname Then
                            w.Cells("H3").Value = newname
                        End If
                    End If
                    w.Protect("")
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Scans every sheet's IV2 tag. If two sheets carry the same tag, the later sheet in the
    ''' workbook wins. Initialize calls this before and after OverheadUtilities.Localize, so the
    ''' cached names match the sheets as they stand after that call.
    ''' </summary>
    Private Sub StoreTabIndices()
        TabNameSummary = ""
        TabNameCurrency = ""
        TabNamePlanner = ""
        For Each ws As SpreadsheetGear.IWorksheet In wbView.ActiveWorkbook.Worksheets
            Select Case ws.Cells("IV2").Text
                Case "SUMMARY"
                    TabNameSummary = ws.Name
                Case "CURRENCIES"
                    TabNameCurrency = ws.Name
                Case "PLANNER"
                    TabNamePlanner = ws.Name
                Case Else
            End Select
        Next


        frmEstimate.EstimateCalc.StoreTabIndices()
    End Sub

    ''' <summary>
    ''' Starts from the default profile and combines the selection's columns with AND logic: if any
    ''' column is not editable, visible, row-handling or formattable, the result isn't either. User
    ''' sheets and the CUSTOM COLUMNS, CASHDATA and SUMMARY sheets take the sheet profile as a whole
    ''' instead.
    ''' </summary>
    Public Function GetColumnProfile() As QDAPI.UserProfile.Profile
        Dim OneProfile As New QDAPI.UserProfile.Profile

        OneProfile.SetDefault()

        Dim CurrentSheet As SpreadsheetGear.IWorksheet = wbView.ActiveWorksheet

        If Not IsUserSheet(CurrentSheet) Then
            Select Case CurrentSheet.Cells("IV2").Text
                Case "CUSTOM COLUMNS", "CASHDATA", "SUMMARY"
                    OneProfile = frmEstimate.clUserProfile.GetSheetProfile(CurrentSheet, False)
                Case "WBS"
                    For Each rg As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                        For c As Integer = rg.Column To rg.Column + rg.ColumnCount - 1
                            ' On WBS sheets the column definer is in row 7. For "#FreeField#"
                            ' columns, the free-field name is read from row 8.
                            Dim definer As String = CurrentSheet.Cells(7, c).Text
                            Dim freefield As String = If(definer = "#FreeField#", CurrentSheet.Cells(8, c).Text, "")
                            Dim TemplateName As String = ""
                            Dim ColumnProfile As QDAPI.UserProfile.Profile = OverheadUtilities.GetColumnProfile(estimate, CurrentSheet, definer, freefield, TemplateName, 0)
                            If Not ColumnProfile.Editable Then
                                OneProfile.Editable = False
                            End If
                            If Not ColumnProfile.Visible Then
                                OneProfile.Visible = False
                            End If
                            If Not ColumnProfile.RowHandling Then
                                OneProfile.RowHandling = False
                            End If
                            If Not ColumnProfile.Formatting Then
                                OneProfile.Formatting = False
                            End If
                        Next
                    Next
                Case Else
                    Dim LastRow As Integer = QDAPI.Estimate.GetLastRow(CurrentSheet)
                    For Each rg As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                        For c As Integer = rg.Column To rg.Column + rg.ColumnCount - 1
                            ' On other sheets the definer row sits 9 rows below the last data row.
                            ' For example, with LastRow = 20 the definer is read from zero-based
                            ' row 29.
                            Dim definer As String = CurrentSheet.Cells(LastRow + 9, c).Text
                            Dim ColumnProfile As QDAPI.UserProfile.Profile = OverheadUtilities.GetColumnProfile(estimate, CurrentSheet, definer, "", "", c)
                            If Not ColumnProfile.Editable Then
                                OneProfile.Editable = False
                            End If
                            If Not ColumnProfile.Visible Then
                                OneProfile.Visible = False
                            End If
                            If Not ColumnProfile.RowHandling Then
                                OneProfile.RowHandling = False
                            End If
                            If Not ColumnProfile.Formatting Then
                                OneProfile.Formatting = False
                            End If
                        Next
                    Next

            End Select
        Else
            OneProfile = frmEstimate.clUserProfile.GetSheetProfile(CurrentSheet, False)
        End If

        GetColumnProfile = OneProfile
    End Function

    ''' <summary>
    ''' Resets the view to a fresh behavior so it no longer calls the drag delegates set in
    ''' Initialize. It then removes the handlers added there and disconnects the GUI connector if it
    ''' is connected.
    ''' </summary>
    Friend Sub dispose()

        If estimate IsNot Nothing Then
            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
        End If
        Dim ViewBehavior As New MelneRia.MyWorkbookView.ViewBehavior
        If wbView IsNot Nothing Then
            wbView.SetBehavior(ViewBehavior)
            RemoveHandler wbView.MouseMove, AddressOf wbView_MouseMove
            RemoveHandler wbView.ShapeAction, AddressOf wbView_ShapeAction
            wbView.CommandLauncher = Nothing


        End If

        If clGuiConnector IsNot Nothing AndAlso clGuiConnector.Connected Then
            clGuiConnector.DisConnectAll()
        End If


    End Sub

    ''' <summary>
    ''' NeitherAdaptRibbonNorRefresh skips only the final display-reference and ribbon refresh. The
    ''' one-time wiring and the workbook load still run as their flags dictate.
    ''' </summary>
    Friend Sub Initialize(Optional ByVal NeitherAdaptRibbonNorRefresh As Boolean = False)
        If Not FirstInitialized Then
            estimate = frmEstimate.MatchingEstimate
            clUndo = frmEstimate.clUndo
            wbView = frmEstimate.wbViewOverhead
            ' The connector is built from the estimate, view and undo objects assigned just above,
            ' so this order must hold.
            clGuiConnector = New clGuiConnectorOvh(Me.estimate.MyAPI, frmEstimate.MdiParent, Me, wbView, clUndo)
            AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
            AddHandler wbView.MouseMove, AddressOf wbView_MouseMove
            AddHandler wbView.ShapeAction, AddressOf wbView_ShapeAction
            FirstInitialized = True
            estimate.ShowHideOverheadTaskRows(Nothing)
        End If
        If Not Initialized Then


            Dim SavOldCalculationFlag As Calculation = SpreadsheetGear.Calculation.Automatic
            Try
                busy = True
                estimate.Initialize(False)
                VarCols = estimate.GetColumnDefinitionMap(CType(-1, QDAPI.Estimate.View), False, "")
                Dim wbOverhead = estimate.GetOverheadWorkbook()

                ' If the workbook set is still locked by an earlier BeginUpdate, the lock is
                ' released before the view's workbook is swapped. Failures are ignored.
                If wbView.ActiveWorkbookSet.HasLock Then
                    Try
                        wbView.EndUpdate()
                    Catch ex As Exception
                    End Try
                End If

                wbView.ActiveWorkbook = wbOverhead
                estimate.SetOverheadWorkbook(wbOverhead)
                wbView.BackgroundCalculation = False
                wbOverhead.WindowInfo.DisplayHorizontalScrollBar = True
                wbOverhead.WindowInfo.DisplayVerticalScrollBar = True

                ' Calculation is manual during the bulk edits below. The Finally block
                ' recalculates once and restores this saved mode. If an exception occurs before
                ' this line, the saved value is still Automatic, so the workbook ends up in
                ' automatic mode.
                SavOldCalculationFlag = wbView.ActiveWorkbookSet.Calculation
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                Dim MyMyWorkbookViewBehavior As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior
                MyMyWorkbookViewBehavior.OnDragableObject = AddressOf OnDragableObject
                MyMyWorkbookViewBehavior.GetDragObject = AddressOf GetDragObject
                MyMyWorkbookViewBehavior.ConvertDateEntriesToOADate = True
                wbView.SetBehavior(MyMyWorkbookViewBehavior)
                StoreTabIndices()
                LockOnExport(False, False)

                ' Sheet and column hiding runs between two ShowHideInUserColumns calls, with True
                ' before it and False after it.
                If frmEstimate.clUserProfile.GetTabProfile("O", False).Visible Then
                    ShowHideInUserColumns(True, False)
                    OverheadUtilities.HideShowSheetsAndColumns(estimate)
                    ShowHideInUserColumns(False, False)
                End If
                OverheadUtilities.Localize(estimate, wbOverhead)
                StoreTabIndices()
                CreateCurrencyList()

                ' Only runs when the workbook has a QDV_Names sheet.
                If wbOverhead.Worksheets("QDV_Names") IsNot Nothing Then
                    For i As Integer = 0 To WorkforceUnits.Length - 1
                        wbOverhead.Worksheets("QDV_Names").Unprotect("")
                        ' Column 3, rows 0 to 8, holds the time-unit names last written. When the
                        ' current resource string differs, the cell is updated and every use on
                        ' the workforce and time-frame sheets is renamed through ChangeTimeUnits.
                        Dim OldName As String = wbOverhead.Worksheets("QDV_Names").Cells(i, 3).Text
                        Dim NewName As String = My.Resources.Resources.ResourceManager.GetString("Overhead_Time_" & i, My.Resources.Resources.Culture)
                        If OldName <> NewName Then

                            wbOverhead.Worksheets("QDV_Names").Cells(i, 3).Value = NewName
                            ChangeTimeUnits(estimate, wbOverhead, OldName, NewName)
                        End If
                        WorkforceUnits(i) = NewName
                        wbOverhead.Worksheets("QDV_Names").Protect("")
                    Next
                    For i As Integer = 0 To RowTypesForMixedTimeFrames.Length - 1
                        wbOverhead.Worksheets("QDV_Names").Unprotect("")
                        ' Row types are stored 10 rows lower, in rows 10 to 12 of the same column,
                        ' and renamed on time-frame sheets in the same way.
                        Dim OldName As String = wbOverhead.Worksheets("QDV_Names").Cells(i + 10, 3).Text
                        Dim NewName As String = My.Resources.Resources.ResourceManager.GetString("Overhead_RowType_" & i, My.Resources.Resources.Culture)
                        If OldName <> NewName Then

                            wbOverhead.Worksheets("QDV_Names").Cells(i + 10, 3).Value = NewName
                            ChangeRowTypesForTimeFrames(estimate, wbOverhead, OldName, NewName)
                        End If
                        RowTypesForMixedTimeFrames(i) = NewName
                        wbOverhead.Worksheets("QDV_Names").Protect("")

                    Next
                End If
                If TabNamePlanner <> "" Then
                    With wbOverhead.Worksheets(TabNamePlanner)
                        ' IU11 is row 10, column 254 in zero-based terms, so the loop over columns
                        ' 0 to 255 also clears that cell. After one pass the condition is false,
                        ' and the conversion of "No" to "" and "Yes" to "Cash" in row 10 does not
                        ' repeat.
                        If .Cells("IU11").Text = "No" Then
                            .Unprotect("")
                            For i As Integer = 0 To 255
                                If .Cells(10, i).Text = "No" Then
                                    .Cells(10, i).Value = ""
                                ElseIf .Cells(10, i).Text = "Yes" Then
                                    .Cells(10, i).Value = "Cash"
                                End If
                            Next
                            .Protect("")
                        End If
                    End With
                End If
                wbView.DisplayReference = ""

                OverheadUtilities.AdaptNamesAccordingToMnemonics(estimate)

                wbView.InitThumbnails(True, -1)

                frmEstimate.EstimateCalc.FillBoxes()

                InitializeListOfSpinnerAndScrollControls()
                If TabNameCurrency <> "" Then
                    ' Adds the hidden UpdateCurrencyRates button at H2 only when no shape of that
                    ' name exists, so repeated loads don't duplicate it.
                    If wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Shapes("UpdateCurrencyRates") Is Nothing Then
                        Dim UpdateCurrencyRates As SpreadsheetGear.Shapes.IShape = MelneRia.Utility.InsertControl(wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("H2"), SpreadsheetGear.Shapes.FormControlType.Button)
                        UpdateCurrencyRates.Name = "UpdateCurrencyRates"
                        UpdateCurrencyRates.TextFrame.Characters.Text = "Update currency rates..."
                        UpdateCurrencyRates.Visible = False
                    End If
                End If
                ' An imported workbook of user sheets only has no SUMMARY sheet yet (its native sheets
                ' are offered after this initialization), so there are no summary formulas to fix.
                If TabNameSummary <> "" Then fixFormulaIssues()
                Initialized = True
            Catch ex As Exception
                ' Marked initialized even on failure, so later calls skip the load rather than
                ' retrying it.
                Initialized = True
                MyError(ex, True)
            Finally

                wbView.ActiveWorkbookSet.Calculate()
                wbView.ActiveWorkbookSet.Calculation = SavOldCalculationFlag

                busy = False

            End Try

            ' Runs after the load whether or not it failed.
            ActiveTabChanged()
            FillComboBoxSelectCurve()

            frmEstimate.FillSelectCurve(MyListCurve, "")

        End If
        If Not NeitherAdaptRibbonNorRefresh Then

            AdaptDisplayReference()
            AdaptRibbon()
        End If
    End Sub


End Class
End Namespace
