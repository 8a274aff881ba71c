' Fills minutes rows with article data, either copied from a matching row elsewhere in the
' estimate or taken from a chosen database, and pushes the columns of the estimate into a
' database. Most commands first check the selection with CheckSelection and refuse a wrong
' selection or rows and sets that came from a base; several then widen it with ExpandSelection.
' Row changes are wrapped in a clUndo transaction that ends with CommitTransaction, or
' RollBackTransaction when an exception is caught. Where sheet rows are rewritten, the BOQ is
' unprotected around the writes and protected again afterwards. DbaseInsertReference picks article
' insertion, set insertion or both depending on the database info it receives.
Imports System.Data.SQLite
Imports MelneRia.CommonDocs
Imports Microsoft.Office.Interop
Imports SpreadsheetGear
Imports MelneRia
Imports System.ComponentModel
Imports System.Windows.Forms
Imports QDAPI
Imports Ixdaza

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    ''' <summary>
    ''' Returns False only when the selection is refused; otherwise it returns True even if no row
    ''' was filled. When HandledRows is supplied, it collects the sheet rows that received data, and
    ''' the single-row information messages are suppressed.
    ''' </summary>
    Friend Function InsertReferenceFromEstimate(Optional HandledRows As List(Of Integer) = Nothing) As Boolean
        Dim TaskindexMinutes As String = ""
        Dim FirstLine As Integer
        Dim NrLines As Integer
        ' CheckSelection fills the three ByRef variables; only the three refusal results stop the
        ' command, and any other result carries on.
        Select Case CheckSelection(TaskindexMinutes, FirstLine, NrLines)
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            Case TypeOfSelection.FromBase
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
        End Select

        ' The task id and the line numbers of the top and bottom selected rows bound the undo
        ' snapshot and the later synchronisation, e.g. line numbers 4 to 6 give a count of
        ' LastLine - FirstLineNr + 1 = 3.
        TaskindexMinutes = GetTaskId(wbView.RangeSelection.Row)
        Dim FirstLineNr = GetLineNr(wbView.RangeSelection.Row)
        Dim LastLine = GetLineNr(wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1)
        Dim FoundArticle As Boolean = False
        Dim Reference As String = ""

        ' Every selected row id is joined into a list such as "17,18,19", so the source search
        ' below can exclude the selected rows themselves.
        Dim listrowids = ""
        For row = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
            Dim rowid As Long = GetRowID(row)
            listrowids &= rowid & ","
        Next
        listrowids = listrowids.TrimEnd(",")

        ' The transaction must be open before WriteRowInfoBegin records the rows in their state
        ' before the change; WriteRowInfoEnd closes that snapshot with the same range at the end.
        clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertReferences, GetPositionInfo, True)
        clUndo.WriteRowInfoBegin(TaskindexMinutes, FirstLineNr, LastLine - FirstLineNr + 1)

        For row = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

            Dim Rowid As Long = GetRowID(row)
            TaskindexMinutes = GetTaskId(row)
            Dim LineNumber = GetLineNr(row)
            ' Reference and description are read in upper case so that they can be compared with
            ' UPPER(Reference) in the second query, which makes the match case-insensitive.
            Using cmdsource = New SQLite.SQLiteCommand("Select UPPER(Reference), UPPER(Description), DatabaseSource From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND RowID = " & Rowid, estimate.EstimateConnection)
                Try


                    Dim dasource = New SQLiteDataAdapter(cmdsource)
                    Dim dtsource = New DataTable
                    dasource.Fill(dtsource)
                    ' A row id not found in the current progress statement is skipped without
                    ' counting as found.
                    If dtsource.Rows.Count = 0 Then Continue For

                    ' A row whose DatabaseSource ends in ".grp", in any case, is counted as found
                    ' but left untouched; for a single interactive row the user is told.
                    If dtsource.Rows(0)(2).ToString().ToLower().EndsWith(".grp") Then
                        FoundArticle = True
                        If wbView.RangeSelection.RowCount = 1 AndAlso HandledRows Is Nothing Then
                            MsgBox(My.Resources.Resources.AlreadyImportedSet, MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                        End If
                        Continue For
                    End If

                    ' An empty reference falls back to the description; a row with both empty is
                    ' skipped.
                    Reference = dtsource.Rows(0)(0)
                    If Reference = "" Then
                        Reference = dtsource.Rows(0)(1)
                        If Reference = "" Then Continue For
                    End If


                    ' Reusing cmdsource with new text makes the adapter built on it run this query
                    ' on the next Fill. The candidates exclude the selected rows, rows with an
                    ' internal article reference, ".grp" sources and the excluded task index;
                    ' ORDER BY AlterDate DESC makes the most recently altered match the source.
                    cmdsource.CommandText = "Select TaskIndex, LineNumber From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Taskindex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND ReferenceToInternalArticle = '' AND UPPER(Reference) = @Reference AND RowID NOT IN ( " & listrowids & ") AND LOWER(DatabaseSource) NOT LIKE '%.grp' ORDER BY AlterDate DESC"
                    cmdsource.Parameters.AddWithValue("@Reference", Reference)
                    dtsource = New DataTable
                    dasource.Fill(dtsource)
                    ' With no matching source the row is neither filled nor added to HandledRows.
                    If dtsource.Rows.Count = 0 Then Continue For

                    Dim TaskIndexSource As String = dtsource.Rows(0)(0).ToString()
                    Dim LineNumberSource As Integer = dtsource.Rows(0)(1)
                    Dim fields As New Dictionary(Of String, Object)
                    ' Only columns flagged ForArticles are copied. Gantt and memo columns are
                    ' fetched one by one and written at once; every other column goes into fields
                    ' with a Nothing placeholder so that all of them are read in a single
                    ' GetRowInfo call.
                    For Each colDef As ColumnDefiner In VarColsMinutes.Values
                        Dim ForArticles As Boolean = False
                        If colDef.ForArticles = 1 Then ForArticles = True

                        If ForArticles Then
                            Select Case colDef.HardColumnName
                                Case "TaskInGantt"
                                    Dim fieldsfromsource As New Dictionary(Of String, Object)
                                    fieldsfromsource.Add(colDef.ColumnId, estimate.GetRowInfoGantt(TaskIndexSource, LineNumberSource))
                                    clUndo.WriteRowInfo(fieldsfromsource, TaskindexMinutes, LineNumber, False, True, False)
                                Case Else
                                    If colDef.FieldFormat = Ixdaza.CommonApi.FieldFormat.MemoText Then
                                        Dim fieldsfromsource As New Dictionary(Of String, Object)
                                        fieldsfromsource.Add(colDef.ColumnId, estimate.GetRowInfoBlob(TaskIndexSource, LineNumberSource, colDef.ColumnId))
                                        clUndo.WriteRowInfo(fieldsfromsource, TaskindexMinutes, LineNumber, False, True, False)
                                    Else
                                        fields.Add(colDef.ColumnId, Nothing)
                                    End If
                            End Select
                        End If
                    Next
                    If fields.Count > 0 Then
                        ' The placeholder dictionary is passed to GetRowInfo for the source row,
                        ' and the same dictionary is then written to the target row through
                        ' clUndo.WriteRowInfo.
                        estimate.GetRowInfo(TaskIndexSource, LineNumberSource, Estimate.GetRowInfoMode.PlannerAndDataMinutes, fields, False, 0, True, False, , True)
                        clUndo.WriteRowInfo(fields, TaskindexMinutes, LineNumber, False, True, False)
                        ' The flag is set for every DataMinutesPL entry whose minutes row belongs
                        ' to the current progress statement, not only for the target row.
                        cmdsource.CommandText = "Update DataMinutesPL Set PlannerDataIsWrong = 1 Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")"
                        cmdsource.ExecuteNonQuery()
                    End If
                    ' The row counts as handled and found only once its write path has finished;
                    ' an exception is reported by MyError and the loop moves on to the next row.
                    If HandledRows IsNot Nothing Then HandledRows.Add(row)
                    FoundArticle = True
                Catch ex As Exception
                    MyError(ex)
                End Try
            End Using
        Next
        ' Reference holds the last value read, so for the single row it names the reference or
        ' description that was searched, or is empty if the row was skipped earlier.
        If wbView.RangeSelection.RowCount = 1 AndAlso Not FoundArticle AndAlso HandledRows Is Nothing Then
            MsgBox(String.Format(My.Resources.Resources.CannotFindArticleInEstimate, Reference), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
        End If
        ' Synchronisation uses the task index of the last row processed, together with the first
        ' and last line numbers of the selection.
        estimate.SynchronizeUniqueFields(TaskindexMinutes, FirstLineNr, LastLine, Estimate.ESynchroMode.Insert)
        ' AdaptChangedRow rewrites each row on the sheet, so the BOQ stays unprotected only for
        ' this loop.
        frmEstimate.UnprotectBOQ()

        For row = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
            TaskindexMinutes = GetTaskId(row)
            Dim LineNumber = GetLineNr(row)
            AdaptChangedRow(TaskindexMinutes, LineNumber, row)
        Next

        frmEstimate.ProtectBOQ()
        ' The snapshot closes with the same line range that was opened; the task index is again
        ' the one left by the last loop.
        clUndo.WriteRowInfoEnd(TaskindexMinutes, FirstLineNr, LastLine - FirstLineNr + 1)
        clUndo.CommitTransaction()
        Return True
    End Function


    ''' <summary>
    ''' Refuses base rows and collapsed selections, lets the user pick a database, and then calls
    ''' the overload with False as its first argument, where DbaseUpdateArticles passes True.
    ''' </summary>
    Friend Sub DbaseRecordarticles()

        Dim TaskindexMinutes As String = ""
        Dim FirstLine As Integer
        Dim NrLines As Integer
        Select Case CheckSelection(TaskindexMinutes, FirstLine, NrLines)
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBase
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
        End Select

        ' ExpandSelection may raise tojoin above the number of selected sheet rows; in that case
        ' the selection hides lines, and the command is refused before anything changes.
        Dim tojoin = wbView.RangeSelection.RowCount
        ExpandSelection(TaskindexMinutes, FirstLine, tojoin)
        If tojoin > wbView.RangeSelection.RowCount Then
            MsgBox(My.Resources.Resources.Minutes_Msg_OnlyAllowedOnExpandedRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        Try
            frmEstimate.UnprotectBOQ()


            ' The chooser offers only Dbase databases and is adapted for recording articles or
            ' sets.
            Using frm As New frmSelectDatabase(estimate.MyAPI, frmSelectDatabase.EAllowedDatabaseTypes.Dbase, True, Elegant.Ui.MainForm.MainWaitingBar, Mainform)
            frm.AdaptToRecordArticlesOrSets()
            If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' An empty file name means no database was chosen, so a warning is shown and no
                ' transaction is opened.
                If frm.MyFileName <> "" Then
                    clUndo.BeginTransaction()
                    DbaseRecordarticles(False, TaskindexMinutes, FirstLine, NrLines, wbView.RangeSelection.Row, frm.myPath, frm.MyFileName)
                    clUndo.CommitTransaction()
                Else
                    MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresDatabase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                End If
            End If
            End Using
        Catch ex As Exception
            ' Any caught failure rolls back the undo transaction and is reported through MyError,
            ' while Finally protects the BOQ again on every path.
            clUndo.RollBackTransaction()
            MyError(ex)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Needs three confirmations in turn, the database, the columns and a final OK/Cancel question,
    ''' before the estimate columns are imposed on the articles inside an undo transaction.
    ''' </summary>
    Friend Sub DbaseImposeEstimateScheme()
        Try
            Using frm As New frmSelectDatabase(estimate.MyAPI, frmSelectDatabase.EAllowedDatabaseTypes.Dbase, True, Elegant.Ui.MainForm.MainWaitingBar, Mainform)

            If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Using frmSelectColumns = New frmImposeEstimate(estimate, frm.SelectedDatabase)
                If frmSelectColumns.ShowDialog() = DialogResult.OK Then
                    ' The question text is formatted with the chosen database and two line breaks,
                    ' and OK is the default button.
                    If MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_ImposeSchemeToDB, frm.SelectedDatabase, vbCrLf & vbCrLf), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Ok) = MsgBoxResult.Ok Then
                        clUndo.BeginTransaction()
                        estimate.ImposeEstimateSchemeToArticles(frm.myPath, frm.MyFileName, frmSelectColumns.SelectedColdefs)
                        clUndo.CommitTransaction()
                    End If
                End If
                End Using
            End If
            ' The form is closed before End Using disposes of it.
            frm.Close()
            End Using
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same selection checks as recording, but shows no database dialog: the target
    ''' database is read from the row info of the first selected line.
    ''' </summary>
    Friend Sub DbaseUpdateArticles()
        Dim TaskindexMinutes As String = ""
        Dim FirstLine As Integer
        Dim NrLines As Integer
        Select Case CheckSelection(TaskindexMinutes, FirstLine, NrLines)
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBase
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
        End Select

        Dim tojoin = wbView.RangeSelection.RowCount
        ExpandSelection(TaskindexMinutes, FirstLine, tojoin)
        If tojoin > wbView.RangeSelection.RowCount Then
            MsgBox(My.Resources.Resources.Minutes_Msg_OnlyAllowedOnExpandedRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        Try
            frmEstimate.UnprotectBOQ()

            clUndo.BeginTransaction()
            ' An update writes back into the database the first selected row comes from.
            Dim SourceOfRows = estimate.GetRowInfo(TaskindexMinutes, New List(Of String) From {"DatabasePath", "DatabaseSource"})
            ' These defaults stay in place when the row info lacks the task or line, or when
            ' DatabasePath is not numeric; they are then passed on as they are.
            Dim SourcePath As Integer = 0
            Dim SourceName As String = ""
            If SourceOfRows IsNot Nothing AndAlso SourceOfRows.ContainsKey(TaskindexMinutes) AndAlso SourceOfRows(TaskindexMinutes).ContainsKey(FirstLine) Then
                Dim SourceOfRow = SourceOfRows(TaskindexMinutes)(FirstLine)
                If IsNumeric(SourceOfRow("DatabasePath")) Then SourcePath = CInt(SourceOfRow("DatabasePath"))
                If SourceOfRow("DatabaseSource") IsNot Nothing AndAlso SourceOfRow("DatabaseSource") IsNot DBNull.Value Then SourceName = CStr(SourceOfRow("DatabaseSource"))
            End If
            DbaseRecordarticles(True, TaskindexMinutes, FirstLine, NrLines, wbView.RangeSelection.Row, SourcePath, SourceName)
            clUndo.CommitTransaction()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the target task and line range according to what is selected, returning them
    ''' through ByRef parameters; WithMessages controls whether refusals are explained to the user.
    ''' </summary>
    Friend Function GetRowsForUpdate(ByRef taskindex As String, ByRef firstline As Integer, ByRef nrlines As Integer, WithMessages As Boolean) As Boolean

        Select Case RangeType()
            Case TypeOfRange.CellInMinutes, TypeOfRange.CellsForCopyDown
                Select Case CheckSelection(taskindex, firstline, nrlines)
                    Case TypeOfSelection.Wrong
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        End If
                        Return False
                End Select
                firstline = 0
                nrlines = 1

            Case TypeOfRange.CellInHeader, TypeOfRange.CellInTotal
                ' A header or total cell targets the parent task of the active cell; a task id
                ' starting with "001000" is cleared to an empty string.
                taskindex = GetParentTaskId(wbView.ActiveCell.Row)
                If taskindex.StartsWith("001000") Then taskindex = ""
                firstline = 0
                nrlines = 1

            Case TypeOfRange.RowsInMinutes
                Select Case CheckSelection(taskindex, firstline, nrlines)
                    Case TypeOfSelection.Wrong
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        End If
                        Return False
                    Case TypeOfSelection.FromBasePartial
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        End If
                        Return False
                    Case TypeOfSelection.FromBase
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        End If
                        Return False
                End Select
                ' For whole rows, the base checks apply and the range is widened to include hidden
                ' lines.
                ExpandSelection(taskindex, firstline, nrlines)
            Case Else
                ' Any other range type returns False without a message.
                Return False
        End Select
        Return True
    End Function

    Friend Sub UpdateRows(Optional Whole As Boolean = False)
        Dim TaskIndexMinutes As String = ""
        Dim firstline As Integer
        Dim filllines As Integer
        If GetRowsForUpdate(TaskIndexMinutes, firstline, filllines, True) Then
            Dim update As New frmUpdateRows(frmEstimate, TaskIndexMinutes, GetPositionInfo, firstline, firstline + filllines - 1, Nothing)
            update.btnWholeEstimate.Checked = Whole
            ' The result is kept before the dialog is disposed, so it can still be tested
            ' afterwards.
            Dim result As DialogResult = update.ShowDialog()
            update.Dispose()
            If result = System.Windows.Forms.DialogResult.OK Then
                RepaintView()
                frmEstimate.ComputeAllIfNeeded()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rows already listed in HandledRows, for example those filled from the estimate, are skipped.
    ''' HandledRows is read for every selected row, so callers must pass a list.
    ''' </summary>
    Friend Sub DbaseInsertReference(Fields As Dictionary(Of String, Object), DbaseInfo As QDVDatabaseInfo, HandledRows As List(Of Integer), Optional Implicit As Boolean = False)

        Dim TaskIndexMinutes As String = ""
        Dim FirstLine As Integer
        Dim NrLines As Integer
        Select Case CheckSelection(TaskIndexMinutes, FirstLine, NrLines)
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.FromBase
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
        End Select

        ' Taken before any expansion, so it reflects what the user actually selected.
        Dim oneRowSelected As Boolean = wbView.RangeSelection.RowCount = 1

        ' Only the line numbers of rows not yet handled are collected; if every row was handled,
        ' the list is empty.
        Dim listLineNumbers = New List(Of Integer)
        For row = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
            If HandledRows.Contains(row) Then Continue For
            listLineNumbers.Add(GetLineNr(row))
        Next

        ' Without database info, both article and set insertion are tried inside one undo
        ' transaction with the BOQ unprotected, and Implicit is forced to False.
        If DbaseInfo Is Nothing Then
            ExpandSelection(TaskIndexMinutes, FirstLine, NrLines)
            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertReferences, GetPositionInfo, True)
                DbaseInsertArticleReference(Fields, Nothing, TaskIndexMinutes, listLineNumbers, oneRowSelected, False)
                DbaseInsertSetReference(Nothing, TaskIndexMinutes, listLineNumbers, oneRowSelected, False)
                clUndo.CommitTransaction()
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        ElseIf DbaseInfo.QDVDatabaseType = Common.DatabaseType.BiFolder Then
            ' A BiFolder database takes set insertion only, without expanding the selection and
            ' without a transaction opened here.
            DbaseInsertSetReference(DbaseInfo, TaskIndexMinutes, listLineNumbers, oneRowSelected, Implicit)
        Else
            ' Any other database type expands the selection and takes article insertion only,
            ' passing Implicit on.
            ExpandSelection(TaskIndexMinutes, FirstLine, NrLines)
            DbaseInsertArticleReference(Fields, DbaseInfo, TaskIndexMinutes, listLineNumbers, oneRowSelected, Implicit)
        End If
    End Sub

End Class
End Namespace
