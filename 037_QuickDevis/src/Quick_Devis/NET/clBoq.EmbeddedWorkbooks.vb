' Lets a spreadsheet workbook be attached to one task row of the BoQ grid and edited in place. A
' second workbook view opens over a gray cover on the grid. EmbeddedActivate locks the main form,
' covers the active sheet and creates clEmbed. When the workbook is saved and closed,
' EmbeddedWorkbookSavedAndClosed stores it in the database or through the undo layer. Either way,
' EmbeddedDeactivate must then undo every change EmbeddedActivate made. The clEmbed, EmbeddedBlob
' and MinutesWorkbook fields carry the session state between these steps. The file also resets
' minutes derogations for one cell and builds the list of archived versions.
Imports SpreadsheetGear
Imports System.Data.SQLite
Imports Ixdaza
Imports Ixdaza.CommonApi
Imports QDAPI
Imports QDAPI.Common
Imports MelneRia
Imports LorsaTro.ManagementBridge
Imports LorsaTro.Data
Imports LorsaTro.Common
Imports LorsaTro.WorkbookView
Imports Elegant.Ui
Imports GemBox.Spreadsheet
Imports GemBox.Document

Namespace Quick_Devis.NET
''' <summary>
''' Bordereau des Prix Unitaires / Bordereau de consultation
''' Méthodes et propriétés pour le bordereau des quantités
''' </summary>
Partial Public Class clBoq
    Implements ISpecialCommands

    ''' <summary>
    ''' Returns the task index of the active row. On tab 1 (the detailed sheet) it is read from
    ''' column 0; on the condensed sheet it is read from column 220.
    ''' </summary>
    Private Function GetTaskIndex() As String

        If wbView.ActiveTabIndex = 1 Then
            Return DetailedValues(wbView.ActiveCell.Row, 0).Text
        Else
            Return CondensedValues(wbView.ActiveCell.Row, 220).Text
        End If

    End Function
    ''' <summary>
    ''' Always opens a new, empty in-row workbook: no stored blob, no return name, and not in
    ''' minutes mode.
    ''' </summary>
    Friend Sub CreateInRowWorkbook()

        EmbeddedActivate(GetTaskIndex, "", Nothing, False)

    End Sub
    ''' <summary>
    ''' The UI changes made here are undone in reverse by EmbeddedDeactivate. The catch block calls
    ''' it so that a failure part-way through does not leave the form locked.
    ''' </summary>
    Private Sub EmbeddedActivate(taskindex As String, ReturnName As String, blob() As Byte, MinutesWorkbook As Boolean)
        Try
            ' Command events are unsubscribed and the tab control is disabled. This keeps the
            ' active tab fixed while the cover exists, because EmbeddedDeactivate looks for the
            ' cover only on the sheet of the current tab.
            frmEstimate.UnSubscribeCommandsEvents()
            frmEstimate.TabControl1.Enabled = False
            wbView.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
            frmEstimate.InfoPanelTop.Visible = True
            If MinutesWorkbook Then
                frmEstimate.lblInfoTop.Text = My.Resources.Resources.MinutesWorkbook
            Else
                frmEstimate.lblInfoTop.Text = My.Resources.Resources.InRowWorkbook
            End If
            wbView.RangeSelection = wbView.ActiveCell.EntireRow
            wbView.ContextMenuStrip = Nothing

            Dim shape As SpreadsheetGear.Shapes.IShape = Nothing
            Dim Line As Integer
            If wbView.ActiveTabIndex = 1 Then
                ' The rectangle spans far beyond any visible area, so it greys out the whole
                ' sheet. It is added to whichever sheet is showing.
                shape = ExpandedWorksheet.Shapes.AddShape(SpreadsheetGear.Shapes.AutoShapeType.Rectangle, 0, 0, 1000, 1000000)
                ' The condensed row is needed on both tabs, because the linked positions in
                ' columns 226 and 228 live only on the condensed sheet.
                Line = GetRowInCondensed(wbView.ActiveCell.Row)
            Else
                shape = CondensedWorksheet.Shapes.AddShape(SpreadsheetGear.Shapes.AutoShapeType.Rectangle, 0, 0, 1000, 1000000)
                Line = wbView.ActiveCell.Row
            End If
            ' EmbeddedDeactivate finds the cover again by this exact name and deletes it.
            shape.Name = "EmbeddedCover"
            shape.Fill.BackColor.RGB = SpreadsheetGear.Colors.Gray
            shape.Fill.Transparency = 0.5
            EmbeddedPosition()


            ' Columns 226 and 228 hold 1-based positions, turned into 0-based here. For example, a
            ' stored 15 gives 14. An empty cell in column 228 gives -1, so the range falls back to
            ' a single position.
            Dim StartColumn As Integer = CondensedWorksheet.Cells(Line, 226).Value - 1
            Dim EndColumn As Integer = CondensedWorksheet.Cells(Line, 228).Value - 1
            If EndColumn = -1 Then EndColumn = StartColumn

            If MinutesWorkbook Then
                ' Minutes mode passes False and zero positions instead of StartColumn and
                ' EndColumn, and always restricts commands.
                clEmbed = New clEmbeddedWorkbook(estimate.MyAPI, MdlCommonQDV.Mainform, frmEstimate, frmEstimate.wbViewEmbedded, estimate, frmEstimate.clControls, 0, taskindex, 0, ReturnName, blob, frmEstimate.BoQZoomB, False, 0, 0, New clGuiConnector.SetCurrentConnectorDelegate(AddressOf frmEstimate.SetCurrentConnector), True)
            Else
                Dim restrict As Boolean = True
                ' Restriction is decided only when the estimate has a user path. Otherwise
                ' restrict keeps its default of True.
                If estimate.UserPath <> "" Then
                    Select Case GetContext2(Nothing, False, False)
                        Case Context.SetAdmin, Context.SetVersion, Context.SetCollaborator
                            'Commands stay restricted
                        Case Context.UserAdmin, Context.UserVersion, Context.UserCollaborator, Context.UserReadOnly, Context.UserReviewer, Context.UserGuest
                            restrict = Not (Not frmEstimate.AllInParentEnabled) 'double not because AllowInsertingRows means "totally enabled"
                        Case Else
                            restrict = False
                            'Restrict the availability of commands only for authorized contexts
                    End Select
                End If
                clEmbed = New clEmbeddedWorkbook(estimate.MyAPI, MdlCommonQDV.Mainform, frmEstimate, frmEstimate.wbViewEmbedded, estimate, frmEstimate.clControls, 0, taskindex, 0, ReturnName, blob, frmEstimate.BoQZoomB, True, StartColumn, EndColumn, New clGuiConnector.SetCurrentConnectorDelegate(AddressOf frmEstimate.SetCurrentConnector), restrict)
            End If
            ' The blob is kept so that the save handler can tell whether a workbook was created or
            ' edited.
            EmbeddedBlob = blob
            Me.MinutesWorkbook = MinutesWorkbook
            frmEstimate.wbViewEmbedded.SelectAndBringToFront()
            frmEstimate.AdaptControlsToSelectedTab()
            ' A brand-new workbook is opened straight in edit mode, but only when the edit-mode
            ' command is available.
            If blob Is Nothing AndAlso ApplicationCommands.EditMode.Enabled Then ApplicationCommands.EditMode.Data = True
        Catch ex As Exception
            EmbeddedDeactivate()
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Places the embedded view over the main grid, leaving a 150-pixel strip on the left. For
    ''' example, a 1200-pixel-wide grid at Left 10 gives an embedded view 1050 wide at Left 160.
    ''' </summary>
    Private Sub EmbeddedPosition()
        With frmEstimate.wbViewEmbedded
            .Width = wbView.Width - 150
            .Height = wbView.Height
            .Top = wbView.Top
            .Left = wbView.Left + 150
        End With
    End Sub
    ''' <summary>
    ''' Keeps the embedded view aligned when the grid is resized. It acts only for the clBoq
    ''' currently shown on the form, and only while a workbook is open.
    ''' </summary>
    Private Sub WorkbookView1_SizeChanged(sender As Object, e As EventArgs)
        If Me Is frmEstimate.clBoq AndAlso clEmbed IsNot Nothing Then
            EmbeddedPosition()
        End If
    End Sub
    ''' <summary>
    ''' Can be called even when nothing is embedded, because each step is a reset. It is reached
    ''' from the close and save events, from the toggle and from the error path of EmbeddedActivate.
    ''' </summary>
    Friend Sub EmbeddedDeactivate()
        If clEmbed IsNot Nothing Then clEmbed.Dispose()
        clEmbed = Nothing
        GC.Collect()
        frmEstimate.wbViewBoQ.SelectAndBringToFront()
        frmEstimate.AdaptControlsToSelectedTab()
        frmEstimate.SubscribeCommandsEvents()
        frmEstimate.TabControl1.Enabled = True
        wbView.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = True
        frmEstimate.InfoPanelTop.Visible = False
        ' On the detailed tab, the selection goes back to the workbook column of the same row.
        ' Without this, the whole-row selection made at activation would remain.
        If ColumnWorkbook > 0 AndAlso wbView.ActiveTabIndex = 1 Then
            wbView.RangeSelection = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, ColumnWorkbook)
        End If
        wbView.ContextMenuStrip = frmEstimate.ContextMenuBoQ
        For Each shp As SpreadsheetGear.Shapes.IShape In If(wbView.ActiveTabIndex = 1, ExpandedWorksheet, CondensedWorksheet).Shapes
            If shp.Name = "EmbeddedCover" Then
                shp.Delete()
                ' Only the first cover found is removed, since activation adds one per session.
                Exit For
            End If
        Next
        AdaptRibbon()
    End Sub
    ''' <summary>
    ''' Loads the workbook stored for the active task and opens it. ReturnName is passed through to
    ''' the embedded workbook.
    ''' </summary>
    Friend Sub EditInRowWorkbook(Optional ReturnName As String = "")
        Dim tasklevel As String = GetTaskIndex()
        Dim where As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ColumnID = '_Workbook'"
        If tasklevel <> "" Then
            where = where & " AND BOQHexIndex = @BOQHexIndex"
        End If
        Dim cmd As New SQLiteCommand("Select Anydocument from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ " & where, estimate.EstimateConnection)
        ' The parameter is added only when the clause that uses it was appended.
        If tasklevel <> "" Then cmd.Parameters.AddWithValue("@BOQHexIndex", tasklevel)
        Dim dAdapter As New SQLiteDataAdapter(cmd)
        Dim dTable As New DataTable
        Try
            dAdapter.Fill(dTable)
        Finally
            dAdapter.Dispose()
            cmd.Dispose()
        End Try
        ' If no row is found or the stored document is NULL, a new workbook is opened only when
        ' the create command is enabled. Otherwise nothing happens.
        If dTable.Rows.Count = 0 OrElse IsDBNull(dTable.Rows(0)("Anydocument")) Then
            If ApplicationCommands.CreateInWBSWorkbook.Enabled Then EmbeddedActivate(tasklevel, "", Nothing, False)
        Else
            Dim blob() As Byte
            blob = dTable.Rows(0)("Anydocument")
            EmbeddedActivate(tasklevel, ReturnName, blob, False)
        End If
    End Sub
    ''' <summary>
    ''' Only task indexes of exactly 24 characters are handled. Anything else, such as an empty
    ''' index, leaves without querying.
    ''' </summary>
    Friend Sub DeleteInrowWorkbook()
        Dim strIndex As String = GetTaskIndex()
        If strIndex.Length <> 24 Then Exit Sub
        Dim cmd As New SQLiteCommand("Select Count(*) From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @BoQHexIndex) AND ColumnID = '_Workbook'", estimate.EstimateConnection)
        cmd.Parameters.AddWithValue("@BoQHexIndex", strIndex)
        ' The user is asked to confirm only when a workbook record actually exists, so an empty
        ' row deletes nothing silently.
        If CInt(cmd.ExecuteScalar) > 0 AndAlso MdlCommonQDV.MsgBox(My.Resources.Resources.NoUndoPossibleContinue, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            cmd.CommandText = "Delete From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @BoQHexIndex) AND ColumnID = '_Workbook'"
            cmd.ExecuteNonQuery()
            ' The delete runs straight on the database and bypasses the undo layer. For that
            ' reason the undo stack is reset afterwards rather than given a transaction.
            estimate.mustrecord = True
            If ColumnWorkbook <> -1 Then
                Dim condensedrow As Integer
                If wbView.ActiveTabIndex = 1 Then
                    condensedrow = GetRowInCondensed(wbView.ActiveCell.Row)
                Else
                    condensedrow = wbView.ActiveCell.Row
                End If
                ' The marker text is cleared on the detailed row linked through column 226 of the
                ' condensed row.
                Dim line As Integer = CondensedWorksheet.Cells(condensedrow, 226).Value - 1
                StoreTextInExpandedCell(line, ColumnWorkbook, "")
            End If
            AdaptRibbon()
            clUndo.InitUndoStack()
        End If
    End Sub
    ''' <summary>
    ''' Printable items are refreshed only for the clBoq that owns the form, since the event is
    ''' bound to this instance's clEmbed.
    ''' </summary>
    Private Sub EmbeddedWorkbookChanged(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookChanged
        If frmEstimate.clBoq Is Me Then frmEstimate.AdaptPrintables()
    End Sub
    Private Sub EmbeddedWorkbookClosed(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookClosed
        If frmEstimate.clBoq Is Me Then EmbeddedDeactivate()
    End Sub
    ''' <summary>
    ''' Writes a marker to the workbook column of the detailed sheet. Row 9 of that column holds
    ''' letters that decide which rows may receive a non-empty value, while an empty value is always
    ''' written.
    ''' </summary>
    Private Sub StoreTextInExpandedCell(Row As Integer, column As Integer, value As String)
        If column = -1 Then Exit Sub
        Dim condensedrow As Integer = GetRowInCondensed(Row)
        ' A value of 1 in column 1 means the row itself is the target, and letter M is checked.
        ' Otherwise the target rows are the two linked through the condensed row's columns 226 and
        ' 228, checked against letters B and T.
        Dim Mode As Boolean = ExpandedWorksheet.Cells(Row, 1).Value = 1
        If Mode Then
            If ExpandedWorksheet.Cells(9, column).Text.ToUpper.Contains("M") Or value = "" Then
                DetailedValues.SetText(Row, column, value)
            End If
        Else
            Dim RowBDPU As Integer = CondensedWorksheet.Cells(condensedrow, 226).Value - 1
            Dim RowBDC As Integer = CondensedWorksheet.Cells(condensedrow, 228).Value - 1
            If ExpandedWorksheet.Cells(9, column).Text.ToUpper.Contains("B") Or value = "" Then
                DetailedValues.SetText(RowBDPU, column, value)
            End If
            ' If column 228 is empty it gives -1, and a position of 0 also counts as no second
            ' row. In either case the second write is skipped.
            If RowBDC > 0 AndAlso (ExpandedWorksheet.Cells(9, column).Text.ToUpper.Contains("T") Or value = "") Then
                DetailedValues.SetText(RowBDC, column, value)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the saved workbook and then always closes the embedded view. The exception is the
    ''' case where the task index is not 24 characters, which returns at once.
    ''' </summary>
    Friend Sub EmbeddedWorkbookSavedAndClosed(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookSavedAndClosed
        If Me Is frmEstimate.clBoq Then
            Dim taskindex = GetTaskIndex()
            If taskindex.Length <> 24 Then Exit Sub
            Try
                ' The grid is unprotected so that marker cells can be written. The Finally block
                ' puts the protection back even if storing fails.
                frmEstimate.UnprotectBOQ()

                If MinutesWorkbook Then
                    ' A NULL blob at activation means the workbook did not exist before, so the
                    ' undo entry is labelled as a creation rather than an edit.
                    If EmbeddedBlob Is Nothing Then
                        clUndo.BeginTransaction(My.Resources.Resources.CreateWorkbook, GetPositionInfo(), False)
                    Else
                        clUndo.BeginTransaction(My.Resources.Resources.EditWorkbook, GetPositionInfo(), False)
                    End If
                    Dim columninfo As New Dictionary(Of String, Object)
                    columninfo.Add("EmbeddedExcel", clEmbed.Excelblob)
                    clUndo.WriteRowInfo(columninfo, taskindex, 0, True, False, False, False)
                    clUndo.CommitTransaction(Nothing)
                Else
                    Dim cmd As New SQLiteCommand("Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @BoQHexIndex", estimate.EstimateConnection)
                    cmd.Parameters.AddWithValue("@BoQHexIndex", taskindex)
                    Dim rowid As Long = cmd.ExecuteScalar
                    cmd.Parameters.Clear()
                    ' The row is updated first, and a new row is inserted only when no row was
                    ' affected. This way each task keeps a single workbook record. The 'x' text
                    ' flags that a workbook exists.
                    cmd.CommandText = "Update DataBoQFreeCols Set Anydocument = @Anydocument, TextValue = 'x' Where IDInBoQ = " & rowid & " AND ColumnID = '_Workbook'"
                    QDAPI.Common.AddParameter2Cmd(cmd, "@Anydocument", DbType.Object, 8, clEmbed.Excelblob)
                    If cmd.ExecuteNonQuery = 0 Then 'No record in free cols
                        cmd.CommandText = "Insert Into DataBoQFreeCols (IdInBoQ, ColumnID, Anydocument, TextValue) Values (" & rowid & ", '_Workbook', @AnyDocument, 'x')"
                        cmd.ExecuteNonQuery()
                    End If

                    ' Writing the same 'x' into the grid's workbook column keeps the sheet in line
                    ' with the database flag. DeleteInrowWorkbook clears it again.
                    If ColumnWorkbook <> -1 Then
                        Dim condensedrow As Integer
                        If wbView.ActiveTabIndex = 1 Then
                            condensedrow = GetRowInCondensed(wbView.ActiveCell.Row)
                        Else
                            condensedrow = wbView.ActiveCell.Row
                        End If
                        Dim line As Integer = CondensedWorksheet.Cells(condensedrow, 226).Value - 1
                        StoreTextInExpandedCell(line, ColumnWorkbook, "x")
                    End If

                End If

                AdaptRibbon()


            Catch ex As Exception
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
            EmbeddedDeactivate()
        End If
    End Sub
    Friend Sub SwitchToMinutesWorkbookOrMinutes()
        If Not IsEmbeddedWorkbook Then
            If estimate.EditingOptions.GetFlag(clEditingOptions.FL.mwb) Then
                Dim taskindex = GetTaskIndex()
                Dim cmd As New SQLiteCommand("Select EmbeddedExcel From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " And TaskIndex = @TaskIndex AND LineNumber = 0", estimate.EstimateConnection)
                cmd.Parameters.AddWithValue("@TaskIndex", taskindex)
                Dim blob = cmd.ExecuteScalar
                ' ExecuteScalar gives Nothing when no row matches and DBNull when the column is
                ' empty. Both lead to the tab switch instead.
                If blob IsNot Nothing AndAlso Not IsDBNull(blob) Then
                    EmbeddedActivate(taskindex, "", CType(blob, Byte()), True)
                    Exit Sub
                End If
            End If
            If frmEstimate.Tabs.ContainsKey("M") Then frmEstimate.TabControl1.SelectedIndex = frmEstimate.Tabs.Item("M")
        Else
            EmbeddedDeactivate()
        End If
    End Sub
    ''' <summary>
    ''' Resets, on every minutes line of the task, the minutes field shown in the selected detailed
    ''' cell, and clears that cell's highlight. Without a single selected cell on tab 1, tasklevel
    ''' stays empty and the method normally does nothing.
    ''' </summary>
    Friend Sub RemoveAllDerogations()

        Dim tasklevel As String = ""
        Dim mnesocode As String = ""
        If wbView.ActiveTabIndex = 1 AndAlso wbView.RangeSelection.CellCount = 1 Then
            tasklevel = wbView.RangeSelection.EntireRow.Cells(0, 0).Text
            ' Row 7 of the selected column holds the code of the minutes field that the column
            ' shows.
            mnesocode = wbView.RangeSelection.EntireColumn.Cells(7, 0).Text
        End If
        ' Work goes ahead only when the column is listed in WBSMinutesPrio for this task and the
        ' code is a known minutes field.
        If WBSMinutesPrio.ContainsKey(wbView.RangeSelection.Column) AndAlso WBSMinutesPrio.Item(wbView.RangeSelection.Column).Contains(tasklevel) AndAlso MinutesFields.ContainsKey(mnesocode) Then
            Dim cmd As New SQLiteCommand("", estimate.EstimateConnection)
            Dim dAdapter As New SQLiteDataAdapter(cmd)
            Dim dTable As New DataTable
            ' Gantt values sit in a separate table with no ColumnID, so that query filters only by
            ' task.
            If mnesocode = "TaskInGantt" Then
                cmd.CommandText = "Select LineNumber From Minutes m Inner Join DataMinutesGantt d ON m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.TaskIndex = @TaskIndex"
            Else
                cmd.CommandText = "Select LineNumber From Minutes m Inner Join DataMinutesExtended d ON m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.TaskIndex = @TaskIndex AND d.ColumnID = @ColumnID"
                cmd.Parameters.AddWithValue("@ColumnID", mnesocode)
            End If
            cmd.Parameters.AddWithValue("@TaskIndex", tasklevel)
            dAdapter.Fill(dTable)
            ' When no minutes lines carry the value, only the cell highlight and the
            ' WBSMinutesPrio entry are cleared, without asking the user and without an undo
            ' transaction.
            If dTable.Rows.Count > 0 Then
                If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ConfirmRemoveDerogations, dTable.Rows.Count, vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    clUndo.BeginTransaction(My.Resources.Resources.RemoveDerogations, GetPositionInfo(), False)
                    Try
                        For Each dr As DataRow In dTable.Rows
                            Dim RowInfo As New Dictionary(Of String, Object)
                            ' Each format has its own reset value: 0 for numbers and currency, an
                            ' empty string for long text, and 1 January 1900 for dates. Any other
                            ' format adds nothing, so the write is skipped.
                            Select Case MinutesFields(mnesocode).FieldFormat
                                Case FieldFormat.Currency, FieldFormat.Number
                                    RowInfo.Add(mnesocode, 0)
                                Case FieldFormat.LongText
                                    RowInfo.Add(mnesocode, "")
                                Case FieldFormat.DateFormat
                                    RowInfo.Add(mnesocode, New DateTime(1900, 1, 1))
                            End Select
                            If RowInfo.Count > 0 Then clUndo.WriteRowInfo(RowInfo, tasklevel, CInt(dr(0)), False, False, False, True)
                        Next
                        frmEstimate.UnprotectBOQ()
                        ' The cell takes back the default colours kept in row 12 of the column's
                        ' template image.
                        wbView.RangeSelection.Interior.Color = CellsImageDetailed.Item(12, wbView.RangeSelection.Column).Interior.Color
                        wbView.RangeSelection.Font.Color = CellsImageDetailed.Item(12, wbView.RangeSelection.Column).Font.Color
                        frmEstimate.ProtectBOQ()
                        ' The entry is removed only after every write succeeded. On error the
                        ' transaction is rolled back and the entry stays.
                        WBSMinutesPrio(wbView.RangeSelection.Column).Remove(tasklevel)
                        clUndo.CommitTransaction(Nothing)
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                    End Try
                End If
            Else
                frmEstimate.UnprotectBOQ()
                wbView.RangeSelection.Interior.Color = CellsImageDetailed.Item(12, wbView.RangeSelection.Column).Interior.Color
                wbView.RangeSelection.Font.Color = CellsImageDetailed.Item(12, wbView.RangeSelection.Column).Font.Color
                frmEstimate.ProtectBOQ()
                WBSMinutesPrio(wbView.RangeSelection.Column).Remove(tasklevel)
            End If
            cmd.Dispose()
            dAdapter.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Fills Progresslevels, which maps each archived progress statement to a display label, and
    ''' sets the sheet and view later used to show all versions.
    ''' </summary>
    Friend Sub InitializeForShowAllVersions(ByVal wbviewAll As MyWorkbookView)
        wsheet = wbviewAll.ActiveWorksheet
        'Get the list of archived ProgressStatement to list them in the page and eventually reproduce them
        Me.wbviewAll = wbviewAll
        Progresslevels = New Dictionary(Of Integer, String)
        Dim cmd As New SQLiteCommand("", estimate.EstimateConnection)
        Dim dAdapter As New SQLiteDataAdapter(cmd)
        cmd.CommandText = "Select ProgressStatement, VersionID, Type from Versions order by ProgressStatement"
        ' With a current progress statement above 0, only earlier statements are listed.
        If estimate.ProgressStatement > 0 Then
            cmd.CommandText = "Select ProgressStatement, VersionID, Type from Versions Where ProgressStatement < " & estimate.ProgressStatement & " order by ProgressStatement"
        End If
        Dim dTable As New DataTable
        dAdapter.Fill(dTable)
        Dim LastColumn As Integer = -1
        Dim First As Boolean = True
        For i As Integer = 0 To dTable.Rows.Count - 1
            ' When the version is frozen, the last row returned is left out of the labels.
            If estimate.VersionFrozen AndAlso i = dTable.Rows.Count - 1 Then Exit For
            Dim name As String = dTable.Rows(i)(1)
            ' Among versions of type 1, the first gets the suffix " (Est)" and each later one gets
            ' " (Prog)".
            If dTable.Rows(i)(2) = 1 Then
                If First Then
                    name = name & " (Est)"
                    First = False
                Else
                    name = name & " (Prog)"
                End If
            End If
            Dim ps As Integer = dTable.Rows(i)(0)
            Progresslevels.Add(ps, name)
            ' VersionID is read as column letters. After the loop, LastColumn holds the position
            ' of the last VersionID listed.
            LastColumn = GetColumnAsNumber(dTable.Rows(i)(1))
        Next
        ' Key 0 gets the letters of the column after the last version. With no versions listed,
        ' LastColumn stays -1, so position 0 is used.
        Progresslevels.Add(0, GetColumnAsLetters(LastColumn + 1))
        ' The version info table is filled only when at least one archived version was added
        ' besides key 0.
        If Progresslevels.Count > 1 Then estimate.FillVersionWBSInfoTable()
        cmd.Dispose()
    End Sub
End Class

End Namespace
