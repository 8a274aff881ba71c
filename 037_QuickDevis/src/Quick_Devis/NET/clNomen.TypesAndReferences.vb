' Copies article field values between estimate lines that share a reference, applies database
' updates to selected nomenclature rows, and refreshes the sheet afterwards. GetAllTaskRefs turns
' the current selection into de-duplicated task references by reading hidden sheet columns and the
' taskreferences table. InsertReferenceFromEstimate, UpdateRows and DbaseInsertArticleReference
' use those references and finish through UpdateSheetWithNAIfToMuchRows. That method either marks
' whole column ranges with the n/a symbol or refreshes single rows, and re-protects the BOQ. The
' selection in wbView, the estimate and VarColsNomen are shared by every step, so the selection
' must not change between collecting references and refreshing rows.
Imports SpreadsheetGear.Drawing.Printing
Imports Elegant.Ui
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Ixdaza.EditorConnector
Imports Ixdaza.Macro
Imports Ixdaza.DynamicCompilation
Imports LorsaTro.Common
Imports MelneRia.WbkViewUtility
Imports System.Windows.Forms.VisualStyles
Imports SpreadsheetGear.Serialization
Imports SpreadsheetGear.Math.XyValueSeries
Imports Microsoft.Office.Interop

Namespace Quick_Devis.NET
Partial Class clNomen
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Created on the first outline mouse-down and reused for every later click.
    ''' </summary>
    Private clShowHide As MelneRia.clShowHide

    Private Structure GroupByInfo
        Dim Level As Integer
        Dim Description As String
        Dim AlreadyShown As Boolean
    End Structure

    Private Structure FormulaInfo
        Dim StartRow As Integer
        Dim EndRow As Integer
        Dim RowToStore As Integer
    End Structure

    ''' <summary>
    ''' Undo position record that also carries a change timestamp on top of the base position data.
    ''' </summary>
    Private Class PositionInfoNomen
        Inherits MelneRia.clUndoBase2.PositionInfo

        Public ChangeDate As DateTime
    End Class

    Private Enum RowType
        NotDefined = 0
        GroupRow = 1
        ExpandedRow = 2
        TotalRow = 3
        GrandTotalRow = 4
        SpacingRow = 5
        CategoryTitle = 6
    End Enum

    Friend Structure SearchData
        Dim text As String
        Dim OptionMatch As Boolean
        Dim OptionWholeWord As Boolean
        Dim TextSearch As Boolean
        Dim ByColumns As Boolean
    End Structure

    ''' <summary>
    ''' Values 1 and 2 are not used, so stored or compared codes must keep these exact numbers
    ''' rather than rely on ordinal position.
    ''' </summary>
    Private Enum AddType
        Normal = 0
        Expand = 3
        RefreshSingleRow = 4
        RefreshGroupRow = 5
        Formulas = 6
    End Enum

    Private Enum ClassState
        Idle = 0
        Busy = 1
        Init = 2
        ''' <summary>
        ''' Normal is an alias of Idle, so both are 0 and compare equal.
        ''' </summary>
        Normal = Idle
    End Enum

    Private Enum TypeOfRange
        ''' <summary>
        ''' These are sequential codes 1 to 9 written in hex, not bit flags: CellsForCopyDown (3)
        ''' equals CellInNomenclatures Or CellInHeader (1 Or 2), so values must be compared with
        ''' equality, not combined.
        ''' </summary>
        CellInNomenclatures = &H1
        CellInHeader = &H2
        CellsForCopyDown = &H3
        RowsInNomenclatures = &H4
        RowsInHeader = &H5
        Columns = &H6
        Sheet = &H7
        RowsNotDefined = &H8
        CellsNotDefined = &H9
    End Enum

    ''' <summary>
    ''' For each selected line, finds the most recently altered other Minutes row with the same
    ''' uppercase reference (or description when the reference is empty) and copies its article
    ''' fields onto the line. DirectCall enables the hosting-field warning in GetAllTaskRefs. A
    ''' non-Nothing HandledRows means batch use: it receives each copied reference, and the
    ''' single-row information messages are suppressed.
    ''' </summary>
    Friend Sub InsertReferenceFromEstimate(DirectCall As Boolean, Optional HandledRows As List(Of QDAPI.Estimate.TaskReference) = Nothing)
        Dim baseRowId As Long
        Dim baselinenumber As Integer
        Dim TaskIndex As String
        Dim GrpInserted As Boolean = False
        Dim reference As String = ""
        Dim HandledRefs As New List(Of QDAPI.Estimate.TaskReference)
        Dim rows As New List(Of Integer)
        Dim refs As List(Of QDAPI.Estimate.TaskReference) = GetAllTaskRefs(DirectCall,, rows)
        ' Comma-joined base row ids of every selected line, e.g. ids 12 and 40 give "12,40"; the
        ' NOT IN filter uses it so a selected line can never be chosen as the source of another.
        Dim RowIDs As String = ""
        For Each taskRef As QDAPI.Estimate.TaskReference In refs
            baseRowId = taskRef.RowIDInBase
            RowIDs &= baseRowId.ToString & ","
        Next
        RowIDs = RowIDs.TrimEnd(CChar(","))

        For Each taskRef As QDAPI.Estimate.TaskReference In refs
            baseRowId = taskRef.RowIDInBase
            TaskIndex = taskRef.Taskindex
            baselinenumber = taskRef.Linenumber
            Dim sqliteCommand As New SQLite.SQLiteCommand("Select UPPER(Reference), UPPER(Description), DatabaseSource From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement.ToString & " AND RowID = " & baseRowId, estimate.EstimateConnection)

            Try
                Dim da As New SQLite.SQLiteDataAdapter(sqliteCommand)
                Dim dt As New DataTable
                da.Fill(dt)
                ' The row does not belong to the current progress statement, so there is nothing
                ' to copy from.
                If dt.Rows.Count = 0 Then Continue For
                ' A DatabaseSource ending in .grp (case-insensitive) marks an article set, which
                ' is never copied; GrpInserted is still set so the "cannot find" message below
                ' stays hidden.
                If dt.Rows(0).Item(2).ToString.ToLower.EndsWith(".grp") Then
                    ' We are handling article set
                    GrpInserted = True
                    If refs.Count = 1 AndAlso HandledRows Is Nothing Then
                        MsgBox(My.Resources.AlreadyImportedSet, MsgBoxStyle.Information, My.Resources.General_Information, Nothing)
                    End If
                    Continue For
                End If
                ' Column 0 is the uppercased reference, column 1 the uppercased description used
                ' as a fallback; a line with both empty is skipped. The last value reached is what
                ' the final "cannot find" message shows.
                reference = dt.Rows(0).Item(0)
                If reference = "" Then
                    reference = dt.Rows(0).Item(1)
                    If reference = "" Then
                        Continue For
                    End If
                End If
                ' We query the base to get the best reference (most recent) for an article with
                ' the same reference.
                sqliteCommand.CommandText = "Select TaskIndex, LineNumber From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement.ToString & " AND Taskindex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND ReferenceToInternalArticle = '' AND UPPER(Reference) = '" & reference.Replace("'", "''") & "' AND RowID NOT IN ( " & RowIDs & ") AND LOWER(DatabaseSource) NOT LIKE '%.grp' ORDER BY AlterDate DESC"
                ' The adapter still wraps the same command, so this Fill runs the second query;
                ' with AlterDate DESC, row 0 is the most recently altered candidate, excluding the
                ' fixed task index, internal-article rows, the selected rows and sets.
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count = 0 Then Continue For
                Dim TaskIndexR As String = dt.Rows(0).Item(0).ToString
                Dim LineNr As Integer = CInt(dt.Rows(0).Item(1))
                Dim ColumnsToGet As New Dictionary(Of String, Object)

                ' Only fields with ForArticles = 1 are copied; Gantt and blob fields are read and
                ' written one at a time, while all other fields are batched in ColumnsToGet for
                ' one read and one write below.
                For Each field As QDAPI.ColumnDefiner In VarColsNomen.Values
                    Dim IsArticleField As Boolean = False
                    If field.ForArticles = 1 Then IsArticleField = True

                    If IsArticleField Then
                        Select Case field.HardColumnName
                            Case "TaskInGantt"
                                Dim estimates As New Dictionary(Of String, Object)
                                estimates.Add(field.ColumnId, estimate.GetRowInfoGantt(TaskIndexR, LineNr))
                                estimate.WriteRowInfo(estimates, TaskIndex, baselinenumber, False, True, True, False, False, False, False, False)
                            Case Else
                                If field.FieldFormat = Ixdaza.CommonApi.FieldFormat.Blob Then
                                    Dim ColsForBlobs As New Dictionary(Of String, Object)
                                    ColsForBlobs.Add(field.ColumnId, estimate.GetRowInfoBlob(TaskIndexR, LineNr, field.ColumnId, Nothing))
                                    estimate.WriteRowInfo(ColsForBlobs, TaskIndex, baselinenumber, False, True, True, False, False, False, False, False)
                                Else
                                    ColumnsToGet.Add(field.ColumnId, Nothing)
                                End If
                        End Select
                    End If
                Next
                If ColumnsToGet.Count > 0 Then
                    ' Write mode fills the ColumnsToGet values from the source line, which
                    ' WriteRowInfo then writes onto the target line.
                    estimate.GetRowInfo(TaskIndexR, LineNr, QDAPI.Estimate.GetRowInfoMode.Write, ColumnsToGet, False, 0, True, False, Nothing, True)
                    estimate.WriteRowInfo(ColumnsToGet, TaskIndex, baselinenumber, False, True, True, False, False, False, False, False)
                    ' Flags planner data for every Minutes row of the current progress statement,
                    ' not only the updated line.
                    sqliteCommand.CommandText = "Update DataMinutesPL Set PlannerDataIsWrong = 1 Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement.ToString & ")"
                    sqliteCommand.ExecuteNonQuery()
                End If
                If Not HandledRows Is Nothing Then
                    HandledRows.Add(taskRef)
                End If
                HandledRefs.Add(taskRef)
                ' Set on a successful copy as well, so after the loop it means "at least one line
                ' was handled or was a set".
                GrpInserted = True
            Catch ex As Exception
                ' A failing line is reported and the loop moves on; Finally disposes the command
                ' on every pass, including Continue For exits.
                MyError(ex, True)
            Finally
                sqliteCommand.Dispose()
            End Try
        Next
        ' Shown only for an interactive single-line selection where nothing was copied and no set
        ' was met.
        If refs.Count = 1 AndAlso GrpInserted = False AndAlso HandledRows Is Nothing Then
            MsgBox(String.Format(My.Resources.CannotFindArticleInEstimate, reference), MsgBoxStyle.Information, My.Resources.General_Information, Nothing)
        End If
        ' The id list is rebuilt from copied lines only, so field synchronisation and the sheet
        ' refresh touch just those rows, while rows still holds every selected sheet row.
        If HandledRefs.Count > 0 Then
            RowIDs = ""
            For Each taskRef As QDAPI.Estimate.TaskReference In HandledRefs
                baseRowId = taskRef.RowIDInBase
                RowIDs &= baseRowId.ToString & ","
            Next
            RowIDs = RowIDs.TrimEnd(CChar(","))
            Dim HandledRowids As String = "RowID IN (" & RowIDs & ")"
            estimate.SynchronizeUniqueFields(HandledRowids, "", QDAPI.Estimate.ESynchroMode.Normal, Nothing)
            UpdateSheetWithNAIfToMuchRows(rows, estimate.GetAllArticleFields())
        End If
    End Sub

    ''' <summary>
    ''' Works on a copy of TaskRefs with every entry already in HandledRows removed, leaving the
    ''' caller's list unchanged; Remove drops the first matching entry.
    ''' </summary>
    Friend Sub DbaseInsertReference(Fields As Dictionary(Of String, Object), DbaseInfo As QDAPI.QDVDatabaseInfo, TaskRefs As List(Of QDAPI.Estimate.TaskReference), HandledRows As List(Of QDAPI.Estimate.TaskReference), rows As List(Of Integer))
        ' Synchronize Fields : Fields that should be kept equal accross nomenclature lines linked
        ' to a same reference/sub detail.
        Dim CopyTaskRefs As New List(Of QDAPI.Estimate.TaskReference)(TaskRefs)
        For Each taskDef As QDAPI.Estimate.TaskReference In HandledRows
            If CopyTaskRefs.Contains(taskDef) Then
                CopyTaskRefs.Remove(taskDef)
            End If
        Next
        ' For articles, any exception rethrown by DbaseInsertArticleReference is reported here,
        ' and the BOQ is re-protected in Finally.
        If DbaseInfo Is Nothing Then
            ' DbaseInfo is nothing, it means we handle articles.
            Try
                frmEstimate.UnprotectBOQ()
                DbaseInsertArticleReference(Fields, Nothing, CopyTaskRefs, rows)
            Catch ex As Exception
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        Else
            ' Indices databases are skipped; every other database type goes through the same
            ' article insertion with its DbaseInfo.
            If DbaseInfo.QDVDatabaseType <> QDAPI.Common.DatabaseType.IndicesDatabase Then
                DbaseInsertArticleReference(Fields, DbaseInfo, CopyTaskRefs, rows)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the selected rows from top to bottom and collects one task reference per
    ''' "TaskIndex_LineNumber" key, so a base line reached from several rows appears once. The
    ''' optional rows list gets each sheet row that produced a new reference, in ascending order.
    ''' Rows with no cell in column 1005 are skipped.
    ''' </summary>
    Private Function GetAllTaskRefs(BringMessages As Boolean, Optional FieldsToSkip As List(Of String) = Nothing, Optional rows As List(Of Integer) = Nothing) As List(Of QDAPI.Estimate.TaskReference)
        Dim taskidLine As New Dictionary(Of String, QDAPI.Estimate.TaskReference)
        Dim SomeRefsAdded As Boolean = False

        Dim startRow As Integer
        Dim endRow As Integer
        startRow = wbView.RangeSelection.Row
        endRow = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
        For RowToConsider As Integer = startRow To endRow
            ' We can have skipped address if rows have been deleted
            If Cells.Item(RowToConsider, 1005) Is Nothing Then
                Continue For
            End If
            ' Value 2 in column 1005 uses the fixed task index string; value 1 takes the task
            ' index from column 1001.
            If Cells.Item(RowToConsider, 1005).Number = 2 Then
                Dim TaskIndex As String = "YYYYYYYYYYYYYYYYYYYYYYYY"
                ' When column 1000 holds 1, the line number and base row id come from hidden
                ' columns; otherwise every reference stored in taskreferences for that row is
                ' used, and an entry for the row must exist.
                If Cells.Item(RowToConsider, 1000).Number = 1 Then
                    ' Line for which Articles database has been used, we simply add an estimate line
                    Dim linenumber As Integer = CInt(Cells.Item(RowToConsider, 1006).Number)
                    ' E.g. line number 7 gives the key "YYYYYYYYYYYYYYYYYYYYYYYY_7".
                    Dim index As String = TaskIndex & "_" & linenumber.ToString
                    If Not taskidLine.ContainsKey(index) Then
                        Dim taskref As New QDAPI.Estimate.TaskReference
                        taskref.Taskindex = TaskIndex
                        taskref.Linenumber = linenumber
                        taskref.RowIDInBase = CLng(Cells(RowToConsider, 1004).Number)
                        taskidLine.Add(index, taskref)
                        SomeRefsAdded = True
                        If Not rows Is Nothing AndAlso Not rows.Contains(RowToConsider) Then
                            rows.Add(RowToConsider)
                        End If
                    End If
                Else
                    Dim values() As QDAPI.Estimate.TaskReference = taskreferences.Item(RowToConsider).Values.ToArray
                    For Each value As QDAPI.Estimate.TaskReference In values
                        Dim BaseLineNumber As Integer = value.BaseLineNumber
                        Dim Index2 As String = TaskIndex & "_" & BaseLineNumber.ToString
                        If Not taskidLine.ContainsKey(Index2) Then
                            Dim taskref As New QDAPI.Estimate.TaskReference
                            taskref.Taskindex = TaskIndex
                            taskref.Linenumber = BaseLineNumber
                            taskref.RowIDInBase = value.RowIDInBase
                            taskidLine.Add(Index2, taskref)
                            SomeRefsAdded = True
                            If Not rows Is Nothing AndAlso Not rows.Contains(RowToConsider) Then
                                rows.Add(RowToConsider)
                            End If
                        End If
                    Next
                End If
            ElseIf Cells.Item(RowToConsider, 1005).Number = 1 Then
                If Cells.Item(RowToConsider, 1000).Number = 1 Then
                    Dim TaskIndex As String = Cells.Item(RowToConsider, 1001).Text
                    Dim linenumber As Integer = CInt(Cells.Item(RowToConsider, 1002).Number)
                    Dim index As String = TaskIndex & "_" & linenumber.ToString
                    If Not taskidLine.ContainsKey(index) Then
                        Dim taskref As New QDAPI.Estimate.TaskReference
                        taskref.Taskindex = TaskIndex
                        taskref.Linenumber = linenumber
                        taskref.RowIDInBase = CLng(Cells(RowToConsider, 1004).Number)
                        taskidLine.Add(index, taskref)
                        If Not rows Is Nothing AndAlso Not rows.Contains(RowToConsider) Then
                            rows.Add(RowToConsider)
                        End If
                    End If
                Else
                    Dim values() As QDAPI.Estimate.TaskReference = taskreferences.Item(RowToConsider).Values.ToArray
                    For Each value As QDAPI.Estimate.TaskReference In values
                        Dim TaskIndex As String = value.Taskindex
                        Dim BaseLineNumber As Integer = value.BaseLineNumber
                        Dim Index3 As String = TaskIndex & "_" & BaseLineNumber.ToString
                        If Not taskidLine.ContainsKey(Index3) Then
                            Dim taskref As New QDAPI.Estimate.TaskReference
                            taskref.Taskindex = TaskIndex
                            taskref.Linenumber = BaseLineNumber
                            taskref.RowIDInBase = value.RowIDInBase
                            taskidLine.Add(Index3, taskref)
                            If Not rows Is Nothing AndAlso Not rows.Contains(RowToConsider) Then
                                rows.Add(RowToConsider)
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' SomeRefsAdded is set only in the fixed-task-index branch, so the hosting-field check
        ' runs only when such a line was collected.
        If SomeRefsAdded Then
            Dim ListOfHostingFields As String = ""
            For Each field As QDAPI.ColumnDefiner In VarColsNomen.Values
                If field.ForArticles = 0 Then Continue For
                If Not field.IsHostingOrientedAll Then Continue For
                Select Case field.ColumnId
                    ' Gantt fields are left out of the list when the estimate's Gantt mode is
                    ' NoGantt, StartFinishOnly or Recur.
                    Case "TaskInGantt", "Gantt_SetDuration", "Gantt_SetStartDate"
                        Select Case estimate.GanttFeature
                            Case QDAPI.Estimate.EGantt.NoGantt, QDAPI.Estimate.EGantt.StartFinishOnly, QDAPI.Estimate.EGantt.Recur
                                Continue For
                        End Select
                End Select
                ListOfHostingFields &= "  " & field.ShownNameNoSlash("", False, False) & ControlChars.CrLf
                ' Hosting-oriented article fields are added to FieldsToSkip, which UpdateRows
                ' passes to its dialog.
                If Not FieldsToSkip Is Nothing Then
                    FieldsToSkip.Add(field.ColumnId)
                End If
            Next
            If BringMessages AndAlso ListOfHostingFields <> "" Then
                ListOfHostingFields = My.Resources.FollowingFieldsAreHostingOriented & ControlChars.CrLf & ListOfHostingFields
                MsgBox(ListOfHostingFields, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
            End If
        End If
        Return taskidLine.Values.ToList
    End Function

    Friend Sub DbaseInsertArticleReference(Fields As Dictionary(Of String, Object), DbaseInfo As QDAPI.QDVDatabaseInfo, TaskRefs As List(Of QDAPI.Estimate.TaskReference), rows As List(Of Integer))
        Try
            Dim HandledTaskRefs As QDAPI.QDVDatabaseInfo = Nothing
            Dim reference As String = ""
            ' And is not short-circuiting, so InsertReference runs whatever the selection size. A
            ' False result with one selected row opens the database search: with the handled info
            ' and reference for articles, or with DbaseInfo otherwise. Any other outcome refreshes
            ' the sheet.
            If Not estimate.InsertReference(TaskRefs, Fields, DbaseInfo, wbView.RangeSelection.RowCount = 1, HandledTaskRefs, reference) And wbView.RangeSelection.RowCount = 1 Then
                If DbaseInfo Is Nothing Then
                    DbaseFindCurrentRow(HandledTaskRefs, True, reference, False)
                Else
                    DbaseFindCurrentRow(DbaseInfo, True, "", False)
                End If
            Else
                UpdateSheetWithNAIfToMuchRows(rows, Fields)
            End If
        Catch ex As Exception
            ' Article errors are rethrown for DbaseInsertReference to report; database errors are
            ' reported here.
            If DbaseInfo Is Nothing Then
                Throw ex
            Else
                MyError(ex, True)
            End If
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Collects references quietly together with the hosting fields to skip, and exits when nothing
    ''' is selected. Whole preselects the whole-estimate option. The dialog's Fields are read before
    ''' Dispose, and the sheet is refreshed only on OK.
    ''' </summary>
    Friend Sub UpdateRows(Optional Whole As Boolean = False)
        Dim fieldsNoUpdate As New List(Of String)
        Dim rows As New List(Of Integer)
        Dim TaskRefs As List(Of QDAPI.Estimate.TaskReference) = GetAllTaskRefs(False, fieldsNoUpdate, rows)
        If TaskRefs.Count = 0 Then Exit Sub
        Dim allFields As Dictionary(Of String, Object)
        With New frmUpdateRows(frmEstimate, TaskRefs, fieldsNoUpdate)
            .btnWholeEstimate.Checked = Whole
            Dim result As DialogResult = .ShowDialog()
            allFields = .Fields
            .Dispose()
            If result = DialogResult.OK Then
                UpdateSheetWithNAIfToMuchRows(rows, allFields)
            End If
        End With
    End Sub

    ''' <summary>
    ''' For more than one row, writes the n/a symbol into every displayed column whose field was
    ''' updated or depends on calculated costs or selling prices, over the range from the first to
    ''' the last row, instead of recalculating each row. Rows must be ascending, as GetAllTaskRefs
    ''' produces them. Zero rows still mark a refresh and reset undo.
    ''' </summary>
    Private Sub UpdateSheetWithNAIfToMuchRows(Rows As List(Of Integer), fields As Dictionary(Of String, Object))
        Try
            frmEstimate.UnprotectBOQ()
            ' If a lot of articles get updated, then we update all selected rows to n/a.
            ' If a lot of local columns get updated, then we update all selected rows to n/a.
            If Rows.Count > 1 Then
                ' We update all selected rows columns displayed in the sheet and depending on the columns
                ' updated, to n/a.

                Dim calcfieldsDependingOnCost As SortedList = estimate.GetFieldsDependingOnCalcCosts
                Dim calcfieldsDependingOnsellingPrices As SortedList = estimate.GetFieldsDependingOnCalcSellingPrices

                Dim StartRow As Integer = Rows(0)
                Dim endRow As Integer = Rows(Rows.Count - 1)

                Dim rowtoupdatedeps As Integer = StartRow
                ' Value 2 in column 1003 makes the code walk up to the nearest row holding 1. E.g.
                ' start row 10 with row 9 at 2 and row 8 at 1 gives 8, and only row 8 gets n/a
                ' beyond the range; row 9 does not.
                If Cells(rowtoupdatedeps, 1003).Number = 2 Then
                    ' If we handle nomenclatures lines
                    ' then we force to refresh all deps
                    ' for the first row of an assembly
                    While Cells(rowtoupdatedeps, 1003).Number <> 1
                        rowtoupdatedeps -= 1
                    End While

                End If
                For Each row As Integer In Rows
                    ' A value above 1 in column 1000 extends the range, e.g. row 20 with 4 pushes
                    ' endRow to at least 24.
                    If Cells(row, 1000).Number > 1 Then
                        ' We have a nomenclature that is expanded and for which
                        ' we are selecting the children rows only.
                        ' We have to set the biggest endRow that is possible.
                        If row + Cells(row, 1000).Number > endRow Then
                            endRow = CInt(row + Cells(row, 1000).Number)
                        End If
                    End If
                Next
                For K As Integer = 1 To MaxCol
                    If VarInfoOnPosition.ContainsKey(K) Then
                        Dim index As String = VarInfoOnPosition.Item(K).ColumnID
                        If fields.ContainsKey(index) _
                            OrElse calcfieldsDependingOnCost.ContainsKey(index) _
                            OrElse calcfieldsDependingOnsellingPrices.ContainsKey(index) Then
                            ' Fills the whole column block from StartRow to endRow in one
                            ' assignment.
                            wsheet.Cells(StartRow, K, endRow, K).Value = My.Resources.General_SymbolNA
                            If rowtoupdatedeps < StartRow Then
                                Cells.SetText(rowtoupdatedeps, K, My.Resources.General_SymbolNA)
                            End If
                        End If
                    End If
                Next
            Else
                ' The selection of the boq is one row, we update this row.
                For Each row As Integer In Rows
                    ' A single row is refreshed in place; when RePaintNeeded is set, the flag is
                    ' cleared, the whole view is repainted and the remaining rows are skipped.
                    UpdateSheet(row)
                    If RePaintNeeded Then
                        MsgBox(My.Resources.Nomen_Msg_NomenclaturesWillBeRepainted, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                        RePaintNeeded = False
                        RepaintView(False, True, False)
                        Exit For ' it is useless to continue updating the other rows (if they exists). Repaint will repaint the whole sheet.
                    End If
                Next row
            End If
            ' Runs after either branch: marks the sheet for refresh, reinitialises undo and
            ' updates the ribbon before Finally re-protects the BOQ.
            NeedsRefresh = True
            clUndo.InitUndoStack()
            AdaptRibbon()
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    Friend Sub HandleMouseDownForOutlines(sender As Object, e As MouseEventArgs)
        ' The outline handler is built on first use with this view and estimate and then kept for
        ' all later clicks.
        If clShowHide Is Nothing Then
            clShowHide = New MelneRia.clShowHide(MelneRia.clShowHide.EWhichSheet.Nomen, wbView, estimate, Nothing, Nothing, Nothing, Nothing)
        End If
        clShowHide.HandleMouseDownForOutlines(sender, e)
    End Sub

    Friend Sub GoToColumn()
        Dim f1 As New MelneRia.frmGotoField
        Try
            Dim hSet As New Dictionary(Of String, String)
            For Each varcol As QDAPI.ColumnDefiner In VarColsNomen.Values
                ' Offers only fields placed on the sheet, allowed, not system-reserved, visible
                ' for the current progress state and enabled by the estimate's features; hSet.Add
                ' throws on a repeated ColumnId.
                If varcol.PositionOfField > 0 AndAlso varcol.Allowed = 1 AndAlso Not varcol.ReservedForSystem AndAlso varcol.IsVisibleRelatedToProgress(False) AndAlso FieldAllowedAccordingToFeatures(estimate, varcol) Then
                    hSet.Add(varcol.ColumnId, varcol.ShownNameCur(""))
                End If
            Next
            f1.NamesOfFields = hSet
            If f1.ShowDialog(frmEstimate) = DialogResult.OK Then
                If f1.SelectedField <> "" Then
                    If VarColsNomen.ContainsKey(f1.SelectedField) Then
                        Dim position As Integer = VarColsNomen.Item(f1.SelectedField).PositionOfField
                        If VarColsNomen.ContainsKey(f1.SelectedField) Then
                            ' Selects the chosen field's cell in the active row; if that column is
                            ' hidden, every collapsed group spanning it has the row 0 cell of its
                            ' first visible column passed to ShapeAction.
                            wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, position).Select()
                            If wbView.ActiveCell.EntireColumn.Hidden Then
                                For Each ColInfo As CollapsedColInfo In CollapsedCols
                                    If ColInfo.FirstCol <= position AndAlso ColInfo.LastCol >= position Then
                                        Dim rng As SpreadsheetGear.IRange = wbView.ActiveWorksheet.Cells(0, ColInfo.VisibleCols(0))
                                        ShapeAction(rng)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are reported rather than rethrown, and Finally disposes the dialog whether it
            ' was shown or not.
            MyError(ex, True)
        Finally
            f1.Dispose()
        End Try
    End Sub

End Class
End Namespace
