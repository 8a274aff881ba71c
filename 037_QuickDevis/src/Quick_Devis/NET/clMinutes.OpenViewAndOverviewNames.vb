' Rebuilds or repositions the minutes worksheet and keeps the defined names of its bottom pane
' workbook in step with the column definitions. OpenView either scrolls to a task that is already
' loaded, or clears and reloads every row from a task index. On a refresh it then restores the
' selection and scroll position by matching task id, line number and position rather than row
' numbers. Work inside OpenView is wrapped in State = Busy and BeginUpdate/EndUpdate, and a full
' reload calls FillOverviewWithNames. FillOverviewWithNames works only while the estimate flags
' the bottom names as possibly wrong, and it clears that flag when it finishes.
Imports System.ComponentModel
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells


Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Both paths end in the same shared tail: the display reference, the scroll bar, the overview,
    ''' the ribbon, the F2 edit columns and the column default values.
    ''' </summary>
    Private Sub OpenView(taskindex As String, Refresh As Boolean, MustHaveTask As String, Posinfo As PositionInfo, UseNomenclaturesPos As Boolean, Optional ArticleName As String = "")
        ' A call made while another is in progress returns at once; the Busy state set below is
        ' cleared again in Finally.
        If State = ClassState.Busy Then Return
        If wbView Is Nothing Then Return

        ' Unprotecting happens before the Try, and Finally reprotects on every path that gets past
        ' the two early returns, including exceptions.
        frmEstimate.UnprotectBOQ()

        State = ClassState.Busy
        wsheet.WindowInfo.DisplayHeadings = False

        If ColumnWidthMode = True Then
            ColumnWidthMode = False
            frmEstimate.ProtectBOQ()

        End If

        stopWatch = Stopwatch.StartNew

        ' Repainting is suspended until EndUpdate in Finally, so the row deletion and reload below
        ' appear as one change.
        wbView.BeginUpdate()
        Try
            ' Snapshot taken before the reload, because row indices change after it: the active
            ' cell's task, the first and last line of the selection with their positions (as out
            ' parameters), and pane 3's scroll row and column.
            If Refresh = True And Posinfo Is Nothing Then
                Posinfo = New PositionInfo
                Posinfo.rangetype = RangeType(Nothing)
                Posinfo.TaskToShow = GetTaskId(wbView.ActiveCell.Row)
                Posinfo.FirstLineToShow = GetLineNrAndPosition((wbView.RangeSelection.Row), Posinfo.FirstPositionToShow)
                Posinfo.LastLineToShow = GetLineNrAndPosition((wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1), Posinfo.LastPositionToShow)
                Posinfo.ColumnToScroll = wsheet.WindowInfo.Panes(3).ScrollColumn
                Posinfo.TaskToScroll = GetTaskId(wsheet.WindowInfo.Panes(3).ScrollRow)
                Posinfo.LineToScroll = GetLineNrAndPosition((wsheet.WindowInfo.Panes(3).ScrollRow), Posinfo.PositionToScroll)
            End If

            Dim lti As New LoadedTaskInfo

            ' VB evaluates And and AndAlso left to right at the same level, so
            ' TasksLoadedContainsKey (which fills lti) runs only when neither Refresh nor
            ' Invalidated is set.
            If Refresh = False And Invalidated = False AndAlso TasksLoadedContainsKey(taskindex, lti) AndAlso
                ActualViewType <> ViewType.Database Then

                Dim lineToGetTo As Integer

                Dim CurrentTaskindex As String = frmEstimate.CurrentEnvironment.taskindex
                Dim linenumber As Integer = frmEstimate.CurrentEnvironment.linenumber
                Dim RowId As Long = frmEstimate.CurrentEnvironment.RowID
                lineToGetTo = 0

                If ActualViewType = ViewType.Database Then
                    estimate.GetTaskAndLineNr(RowId, CurrentTaskindex, linenumber)
                End If
                ' Scans only the body rows of the current task, from row + nrRowsInHeader over
                ' nrOfBodyRows rows.
                If UseNomenclaturesPos And TasksLoaded.ContainsKey(CurrentTaskindex) Then
                    For j = TasksLoaded(CurrentTaskindex).row + TasksLoaded(CurrentTaskindex).nrRowsInHeader To TasksLoaded(CurrentTaskindex).row + TasksLoaded(CurrentTaskindex).nrRowsInHeader + TasksLoaded(CurrentTaskindex).nrOfBodyRows - 1
                        Dim linenumber2 As Integer = GetLineNr(j)
                        If linenumber2 <= linenumber Then
                            lineToGetTo = j
                        Else
                            If lineToGetTo > 0 And linenumber2 <> 100000 Then Exit For
                            If lineToGetTo > 0 And GetRowID(j) = RowId Then
                                lineToGetTo = j
                                Exit For
                            End If

                        End If

                    Next

                    If lineToGetTo > 0 Then
                        Dim ColumnToGet As Object = 1
                        Dim targetCol As String = frmEstimate.CurrentEnvironment.HardColumn
                        ' Both quantity variants are positioned on the plain Quantity column.
                        If targetCol = "QuantityInOptions" OrElse targetCol = "QuantityInMinutes" Then
                            targetCol = "Quantity"
                        End If
                        ' VB treats Nothing as an empty string here, so an empty HardColumn also
                        ' leaves column 1.
                        If targetCol <> Nothing Then
                            Dim qdef = VarColsMinutes(targetCol)
                            ' A definer position is used only when it lies before the system
                            ' columns; otherwise the first non-hidden column is searched from 1 up
                            ' to Maxcol.
                            If qdef.PositionOfField > 0 And qdef.PositionOfField < FirstSysCol Then
                                ColumnToGet = qdef.PositionOfField
                            Else
                                'Zoek naar eerste zichtbare kolom
                                For ColumnToGet = 1 To Maxcol
                                    If wsheet.Cells(lineToGetTo, CInt(ColumnToGet)).EntireColumn.Hidden = False Then
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        wbView.RangeSelection = wsheet.Cells(lineToGetTo, CInt(ColumnToGet))
                        ' The reload path below reads this flag and moves the selection to row
                        ' index 2 only while it is still False.
                        AlreadySelected = True

                        ActualTaskIndex = CurrentTaskindex
                        wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                        AdaptHorizontalScrollPos()
                        RowsOnScreen = GetRowsOnScreen()
                        ' Centres the active row, but never scrolls above row index 2. Example:
                        ' active row 40 with 31 rows on screen gives 40 - 15.5 = 24.5, which CInt
                        ' rounds to 24. Active row 10 gives Max(2, -5.5) = 2.
                        wsheet.WindowInfo.Panes(3).ScrollRow = CInt(Math.Max(2, wbView.ActiveCell.Row - RowsOnScreen / 2))

                    End If
                Else
                    ' Without the nomenclature position, the view jumps to the task's first row
                    ' and keeps the current column.
                    wsheet.WindowInfo.Panes(3).ScrollRow = lti.row
                    wbView.RangeSelection = wsheet.Cells(lti.row, wbView.RangeSelection.Column)
                    AdaptVerticalScrollPos()
                    ActualTaskIndex = taskindex
                End If
                ' A positive result repaints the view with State already set back to Idle, ahead
                ' of the Finally block.
                If ExtendVisibleRangeIfNeeded(wbView.ActiveCell, True) > 0 Then
                    State = ClassState.Idle
                    RepaintView(False, Nothing)
                End If
            Else

                ' Full reload: the loaded-task map is emptied and rows from index 2 to LastRow are
                ' deleted, so only the rows above index 2 survive.
                TasksLoaded.Clear()

                ' With LastRow below 2 there are no data rows, so nothing is deleted.
                If LastRow >= 2 Then wsheet.Range(2, 0, LastRow, 0).EntireRow.Delete()

                ReInit(False)

                FillColumnHeaders()
                FillOverviewWithNames()
                If estimate.PerformanceList IsNot Nothing Then
                    ' Timing is logged only when the estimate keeps a performance list.
                    estimate.PerformanceList.Add(Format(estimate.stopWatch.ElapsedMilliseconds, "00000") & "      After Fill ColumnHeaders")
                End If

                ' The view bounds are reset so that AddRowsFromMinutes appends from row index 2
                ' and advances LastRow.
                TaskIndexTop = taskindex
                TaskindexBottom = ""
                LastRow = 1

                AddRowsFromMinutes(taskindex, 2, MustHaveTask, UseNomenclaturesPos, ArticleName)


                ' On a plain open with nothing preselected, row index 2 becomes the selection and
                ' its task the active task.
                If Refresh = False AndAlso AlreadySelected = False Then
                    wbView.RangeSelection = wsheet.Cells(2, wbView.RangeSelection.Column)
                    ActualTaskIndex = GetTaskId(2)
                End If

                If Refresh = False Then
                    If AlreadySelected = False Then
                    End If
                Else

                    ' The scroll row is reset first, so it stays at 2 when no row matches the
                    ' snapshot.
                    wsheet.WindowInfo.Panes(3).ScrollRow = 2

                    Dim fromIndex As Integer = 0
                    Dim ToIndex As Integer = 0
                    Dim PositionOfLine As Integer
                    Dim PositionOfLine2 As Integer


                    ' Row indices 2 to LastRow are scanned in order, so for each match the last
                    ' qualifying row found is the one kept.
                    For i = 2 To LastRow
                        If GetTaskId(i) = Posinfo.TaskToScroll Then
                            If GetLineNrAndPosition(i, PositionOfLine) = Posinfo.LineToScroll And PositionOfLine = Posinfo.PositionToScroll Then
                                wsheet.WindowInfo.Panes(3).ScrollRow = i
                            End If
                        End If
                        ' Whole-sheet and whole-column selections are not narrowed to rows:
                        ' fromIndex stays 0 and the current selection is kept.
                        If Not (Posinfo.rangetype = TypeOfRange.Sheet Or Posinfo.rangetype = TypeOfRange.Columns) Then
                            If GetTaskId(i) = Posinfo.TaskToShow Then

                                Dim lnp1 As Integer = GetLineNrAndPosition(i, PositionOfLine2)
                                If lnp1 = Posinfo.FirstLineToShow AndAlso PositionOfLine2 = Posinfo.FirstPositionToShow OrElse
                                lnp1 > 0 AndAlso (lnp1 < Posinfo.FirstLineToShow OrElse lnp1 = Posinfo.FirstLineToShow AndAlso PositionOfLine2 < Posinfo.FirstPositionToShow) Then
                                    fromIndex = i
                                End If
                                If lnp1 = Posinfo.LastLineToShow AndAlso PositionOfLine2 = Posinfo.LastPositionToShow OrElse lnp1 > 0 AndAlso (lnp1 < Posinfo.LastLineToShow OrElse lnp1 = Posinfo.LastLineToShow AndAlso PositionOfLine2 < Posinfo.LastPositionToShow) Then
                                    ToIndex = i
                                End If

                            End If
                        End If
                    Next
                    ' The row span is reselected with the previous column span kept, and the
                    ' horizontal scroll is restored.
                    If fromIndex > 0 AndAlso ToIndex > 0 Then
                        Dim FromCol As Integer = wbView.RangeSelection.Column
                        Dim ToCol As Integer = FromCol + wbView.RangeSelection.ColumnCount - 1
                        wbView.RangeSelection = wsheet.Cells(fromIndex, FromCol, ToIndex, ToCol)
                        wsheet.WindowInfo.Panes(3).ScrollColumn = Posinfo.ColumnToScroll
                        AdaptVerticalScrollPos()
                    End If
                    RangeSelectionChanged1()
                End If
            End If
            ' A1 notation is 1-based, so LastRow 50 gives "1:51", which covers row indices 0 to
            ' 50.
            wbView.DisplayReference = "1:" & CStr(LastRow + 1)

            RowsOnScreen = GetRowsOnScreen()


            ' The scroll bar is rebuilt from the new LastRow and pane 3's current scroll row, with
            ' half the visible rows passed as the step.
            frmEstimate.VScrollInit(LastRow, 2, CInt(RowsOnScreen / 2), 1, wsheet.WindowInfo.Panes(3).ScrollRow)

            FillOverview()
            Adaptstructure()
            AdaptRibbon()
            ' Both F2 edit columns reset to -1. The variables-for-sets column is set only when
            ' quantity formulas are also handled, because its check is nested inside that one.
            frmEstimate.wbViewMinutes.QuantityFormulaColumnForEditOutsideUsingF2 = -1
            frmEstimate.wbViewMinutes.VariablesForSetColumnForEditOutsideUsingF2 = -1
            If estimate.mustHandleFormulaOnQuantity Then
                Dim cd As QDAPI.ColumnDefiner = VarColsMinutes("FORMULA_FOR_QUANTITY")
                frmEstimate.wbViewMinutes.QuantityFormulaColumnForEditOutsideUsingF2 = cd.PositionOfField

                If estimate.mustHandleVariablesForSets Then
                    Dim cd2 As QDAPI.ColumnDefiner = VarColsMinutes("VARIABLES_FOR_SETS")
                    frmEstimate.wbViewMinutes.VariablesForSetColumnForEditOutsideUsingF2 = cd2.PositionOfField
                End If
            End If


            ' Maps each shown column position to its default text for the editor. Zero numeric
            ' defaults and empty string defaults are skipped, and a second definer at the same
            ' position makes Add throw, which the Catch reports.
            Dim defaultValues As New Dictionary(Of Integer, String)
            For Each cd As QDAPI.ColumnDefiner In VarColsMinutes.Values
                If cd.PositionOfField > 0 AndAlso cd.ShowDefaultValue = 1 Then
                    Select Case cd.FieldFormat
                        Case Ixdaza.CommonApi.FieldFormat.DOUBLE
                            If Not IsNothing(cd.DefaultValue) AndAlso cd.DefaultValue <> 0 Then
                                defaultValues.Add(cd.PositionOfField, CDbl(cd.DefaultValue).ToString)
                            End If
                        Case Ixdaza.CommonApi.FieldFormat.INTEGER
                            If Not IsNothing(cd.DefaultValue) AndAlso cd.DefaultValue <> 0 Then
                                defaultValues.Add(cd.PositionOfField, CInt(cd.DefaultValue).ToString)
                            End If
                        Case Ixdaza.CommonApi.FieldFormat.STRING
                            If Not IsNothing(cd.DefaultValue) AndAlso cd.DefaultValue <> "" Then
                                defaultValues.Add(cd.PositionOfField, CStr(cd.DefaultValue))
                            End If
                    End Select
                End If
            Next
            ' An empty map is passed as Nothing rather than as an empty dictionary.
            If defaultValues.Count > 0 Then
                frmEstimate.wbViewMinutes.DefaultValesForColumns = defaultValues
            Else
                frmEstimate.wbViewMinutes.DefaultValesForColumns = Nothing
            End If

        Catch ex As Exception
            ' Errors are reported rather than rethrown; Finally still restores Idle, reprotects
            ' the sheet and ends the update.
            MyError(ex, True)
        Finally
            State = ClassState.Idle
            frmEstimate.ProtectBOQ()

            wbView.EndUpdate()
        End Try


    End Sub
    ''' <summary>
    ''' Deletes every defined name in the bottom workbook and re-adds only those listed on its
    ''' second sheet. It runs only when the estimate flags the names and a bottom view exists.
    ''' </summary>
    Friend Sub FillOverviewWithNames()
        If estimate.namesInBottomViewOfMinutesMightBeWrong = True AndAlso wbViewBottom IsNot Nothing Then

            Dim iNames As SpreadsheetGear.INames = wbViewBottom.ActiveWorkbook.Names
            Dim nameList As New List(Of String)

            ' Names are copied to a list first, so the collection is not modified while it is
            ' being enumerated.
            For Each existingName As IName In iNames
                nameList.Add(existingName.Name)
            Next
            For Each name As String In nameList
                iNames(name).Delete()
            Next

            Dim optimizeBottom As Boolean = False
            ' The listing is recognised by the marker text in cell A1 of the worksheet at index 1.
            If wbViewBottom.ActiveWorkbook.Worksheets.Count > 1 AndAlso wbViewBottom.ActiveWorkbook.Worksheets(1).Cells(0, 0).Text = "[ONLYUSEDNAMESARELISTED]" Then
                optimizeBottom = True
            End If
            If optimizeBottom = False Then
                ' Without the marker, the estimate is asked to build the listing, and the workbook
                ' blob is saved only if the marker then appears.
                estimate.OptimizeBottomPaneOfMinutesByFeedingOnlyUsedNames(wbViewBottom.ActiveWorkbook)
                If wbViewBottom.ActiveWorkbook.Worksheets.Count > 1 AndAlso wbViewBottom.ActiveWorkbook.Worksheets(1).Cells(0, 0).Text = "[ONLYUSEDNAMESARELISTED]" Then
                    estimate.saveBottomOfMinutesBlob(wbViewBottom.ActiveWorkbook)
                    optimizeBottom = True
                End If
            End If
            Dim namesToInit As New List(Of String)
            If optimizeBottom = True Then
                ' The names are read from column A below the marker row, trimmed, and blank cells
                ' are ignored. If the marker never appears, namesToInit stays empty and the
                ' workbook ends with no names.
                For i = 1 To wbViewBottom.ActiveWorkbook.Worksheets(1).UsedRange.RowCount - 1
                    Dim name As String = wbViewBottom.ActiveWorkbook.Worksheets(1).Cells(i, 0).Text
                    If name.Trim <> "" Then
                        namesToInit.Add(name.Trim)
                    End If
                Next
            End If

            wbViewBottom.ActiveWorksheet.Unprotect("")
            Dim estimateOverheadSheet As IWorkbook = estimate.GetOverheadWorkbook
            ' Contains is case-sensitive and is always passed an upper-cased name, so the listed
            ' names must be upper case. The names themselves are added with the ColumnId's
            ' original case.
            For Each cd As QDAPI.ColumnDefiner In VarColsMinutes.Values

                If cd.TreeStructure <> 2 Then

                    If cd.AllowedInBottom = 1 And cd.PositionOfField > 0 And cd.FromWhichTable <> QDAPI.FromWhichTableEnum.Position Then
                        If namesToInit.Contains("VALUE_" & cd.ColumnId.ToUpper) Then iNames.Add("VALUE_" & cd.ColumnId, "")
                        If namesToInit.Contains("HEADINGVALUE_" & cd.ColumnId.ToUpper) Then iNames.Add("HEADINGVALUE_" & cd.ColumnId, "")
                        If namesToInit.Contains("BOTTOMVALUE_" & cd.ColumnId.ToUpper) Then iNames.Add("BOTTOMVALUE_" & cd.ColumnId, "")
                        If namesToInit.Contains("HEADINGOFSET_" & cd.ColumnId.ToUpper) Then iNames.Add("HEADINGOFSET_" & cd.ColumnId, "")
                        If namesToInit.Contains("HEADINGOFGROUP_" & cd.ColumnId.ToUpper) Then iNames.Add("HEADINGOFGROUP_" & cd.ColumnId, "")
                        ' Label and parent names hold string-literal formulas with embedded quotes
                        ' doubled, so a label Size "A" becomes ="Size ""A""".
                        If namesToInit.Contains("LABEL_" & cd.ColumnId.ToUpper) Then iNames.Add("LABEL_" & cd.ColumnId, "=""" & cd.ShownFieldNameL("").Replace("""", """""") & """")
                        If cd.SetOfFields = "" AndAlso cd.ParentNameL("") <> "" Then
                            If namesToInit.Contains("PARENT_" & cd.ColumnId.ToUpper) Then iNames.Add("PARENT_" & cd.ColumnId, "=""" & cd.ParentNameL("").Replace("""", """""") & """")
                        End If
                    End If
                    ' For material, time and planner kind columns, the PARENT name is keyed by
                    ' SetOfFields instead of ColumnId.
                    If cd.FromWhichTable = QDAPI.FromWhichTableEnum.ARTICLEMATERIAL And cd.HardColumnName = "MaterialKindID" Then
                        If cd.ParentNameL("") <> "" Then
                            If namesToInit.Contains("PARENT_" & cd.SetOfFields.ToUpper) Then iNames.Add("PARENT_" & cd.SetOfFields, "=""" & cd.ParentNameL("").Replace("""", """""") & """")
                        End If

                    ElseIf cd.FromWhichTable = QDAPI.FromWhichTableEnum.WORKTIMEPERCENTAGE And cd.HardColumnName = "TimeKindID" OrElse cd.FromWhichTable = QDAPI.FromWhichTableEnum.PlanCode And cd.HardColumnName = "PlannerKindID" Then

                        If cd.ParentNameL("") <> "" Then
                            If namesToInit.Contains("PARENT_" & cd.SetOfFields.ToUpper) Then iNames.Add("PARENT_" & cd.SetOfFields, "=""" & cd.ParentNameL("").Replace("""", """""") & """")
                        End If
                        ' Overhead sheets marked TEMPLATE in IV3 are skipped. The first WORKFORCE
                        ' or TIMEFRAMEW sheet whose IV4 equals the set name ends the loop, whether
                        ' or not its unit label is wanted.
                        For Each ws As IWorksheet In estimateOverheadSheet.Worksheets
                            If ws.Cells("IV3").Text <> "TEMPLATE" Then
                                If ws.Cells("IV2").Text = "WORKFORCE" OrElse ws.Cells("IV2").Text = "TIMEFRAMEW" Then
                                    Dim setname As String = ws.Cells("IV4").Text
                                    If setname <> cd.SetOfFields Then
                                        Continue For
                                    End If
                                    If ws.Cells("IV2").Text = "WORKFORCE" Then
                                        If Not namesToInit.Contains("LABEL_" & setname.ToUpper & "_UnitOfTheList".ToUpper) Then
                                            Exit For
                                        End If
                                        ' Workforce sheets take the unit label from I3; time-frame
                                        ' sheets take it from H3.
                                        iNames.Add("LABEL_" & setname & "_UnitOfTheList", "=""" & ws.Cells("I3").Text.Replace("""", """""") & """")
                                        Exit For
                                    Else
                                        If Not namesToInit.Contains("LABEL_" & setname.ToUpper & "_UnitOfTheList".ToUpper) Then
                                            Exit For
                                        End If
                                        iNames.Add("LABEL_" & setname & "_UnitOfTheList", "=""" & ws.Cells("H3").Text.Replace("""", """""") & """")
                                        Exit For
                                    End If

                                End If
                            End If
                        Next

                    End If
                End If
            Next
            If namesToInit.Contains("LABEL_CurrencyOfEstimate".ToUpper) Then
                iNames.Add("LABEL_CurrencyOfEstimate", "=""" & estimate.GetDefaultCurrency & """")
            End If
            ' Evaluation quantity names exist only when evaluated quantities are handled, and they
            ' start at 0.
            If (estimate.mustHandleEvaluatedQuantity) Then
                If namesToInit.Contains("VALUE_QuantityForEvaluationSet".ToUpper) Then
                    iNames.Add("VALUE_QuantityForEvaluationSet", "=0")
                End If
                If namesToInit.Contains("VALUE_QuantityForEvaluationWBS".ToUpper) Then
                    iNames.Add("VALUE_QuantityForEvaluationWBS", "=0")
                End If

            End If

            ' Listed global variables are added with a type-matched start value: string globals
            ' get an empty text formula, all others =0.
            Dim globals As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)

            For Each [global] As String In globals.Keys
                Dim add As Boolean = False
                If namesToInit.Contains([global].ToUpper) Then add = True

                If add = True Then
                    Select Case globals([global]).VarType
                        Case QDAPI.Estimate.EGlobalVarType.isstring
                            iNames.Add([global], "=""""")
                        Case Else
                            iNames.Add([global], "=0")

                    End Select
                End If
            Next

            ' The flag is cleared only after every name has been rebuilt. An exception before this
            ' point leaves it set, so the next call tries again.
            estimate.namesInBottomViewOfMinutesMightBeWrong = False

        End If
    End Sub

End Class
End Namespace
