' Handles the extra content attached to rows of the minutes sheet. It marks one row per progress
' statement as the target row by putting a flag character at index 11 of its FreeField. It opens,
' creates and deletes a workbook embedded in a row or in a task, and creates, edits, imports,
' exports and deletes an embedded Word document. Stored row changes follow the clUndo sequence
' BeginTransaction, WriteRowInfo, CommitTransaction, with RollBackTransaction on failure, and BOQ
' protection is lifted around the write and restored in Finally. EmbeddedActivate locks the rest
' of the form, covers the sheet and creates clEmbed; EmbeddedDeactivate reverses each of those
' steps.
Imports System.Data.SQLite
Imports Elegant.Ui
Imports QDAPI
Imports MelneRia
Imports My.Resources
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns



    ''' <summary>
    ''' Toggles the target flag on the selected row. Every row of the current progress statement
    ''' whose flag is set is cleared first. If the selected row was one of them, that ends the
    ''' action. Otherwise the selected row is checked and then flagged. Example: with row A flagged,
    ''' selecting B clears A and sets B, while selecting A only clears A.
    ''' </summary>
    Friend Sub SetResetTargetValue()
        Dim TaskIndex As String = ""
        Dim LineNumber, SubNumber As Integer
        Try
            Dim TotalDirectMode As Boolean
            ' CheckSelection fills TaskIndex, LineNumber and SubNumber by reference. Rows from the
            ' base and wrong selections stop here with a warning; OnlyMinutes and any value not
            ' listed go on.
            Dim ActType As TypeOfSelection = Me.CheckSelection(TaskIndex, LineNumber, SubNumber, TotalDirectMode, 0)
            Select Case ActType
                Case TypeOfSelection.OnlyMinutes
                Case TypeOfSelection.FromBasePartial
                    MsgBox(Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, Resources.General_Warning)
                    Exit Sub
                Case TypeOfSelection.Wrong
                    MsgBox(Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, Resources.General_Warning)
                    Exit Sub
            End Select
            ' A selection whose TaskIndex equals this fixed marker is refused before any
            ' transaction starts.
            If TaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                MsgBox(Resources.ActionNotAllowedInDatabaseOfEstimate, MsgBoxStyle.Exclamation, Resources.General_Warning)
                Exit Sub
            End If
            ' SingleRow stays True unless the selected row is found among the flagged rows, and it
            ' decides whether the flag is set further down.
            Dim SingleRow As Object = True
            clUndo.BeginTransaction(Resources.Undo_SetResetTargetRow, GetPositionInfo, False)
            ' SQLite substr is 1-based, so position 12 here is the same character as index 11 in
            ' the char arrays below.
            Dim Command As New SQLiteCommand("Select TaskIndex, LineNumber, FreeField from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND substr(Freefield,12,1) = 'X'", estimate.EstimateConnection)
            Dim dbreader As SQLiteDataReader = Command.ExecuteReader
            ' One dictionary is reused for every flagged row. Besides clearing the flag, it zeroes
            ' the forced selling price and its switch and marks cost and selling data as wrong.
            Dim dict As New Dictionary(Of String, Object)
            dict.Add("FreeField", Nothing)
            dict.Add("ForcedSellingPricePerUnit", 0)
            dict.Add("TakeForcedSellingPrice", 0)
            dict.Add("DataIsWrong", 1)
            dict.Add("SellingDataIsWrong", 1)
            Dim FirstTime As Boolean = True
            Try
            If dbreader.HasRows Then
                Do While dbreader.Read
                    Dim TaskId As String = dbreader("TaskIndex")
                    Dim LineNr As Integer = dbreader("LineNumber")
                    If TaskId = TaskIndex And LineNr = LineNumber Then
                        SingleRow = False
                    End If
                    Dim NewField As String = dbreader("FreeField").ToString
                    Dim chars As Char() = NewField.ToCharArray()
                    chars(11) = " "
                    NewField = New String(chars)
                    dict("FreeField") = NewField
                    ' Only the first cleared row is written through clUndo; the rest go directly
                    ' to estimate.WriteRowInfo.
                    If FirstTime Then
                        clUndo.WriteRowInfo(dict, TaskId, LineNr, False, False, False, False)
                        FirstTime = False
                    Else
                        estimate.WriteRowInfo(dict, TaskId, LineNr, False, False, False, False, False, False, False, False)
                    End If
                Loop
            End If
            Finally
                ' Closing in Finally releases the reader even when a write throws, before the
                ' outer Catch rolls back.
                dbreader.Close()
            End Try
            If SingleRow = True Then
                ' Reuses the command with a join to Boq on the linked parent. Zero rows does
                ' nothing, more than one row shows a warning, and exactly one row is checked for
                ' quantities of 1.
                Command.CommandText = "Select Quantity, BOQInternalQuantity, FreeField from Boq b Inner Join Minutes m ON m.TaskIndex = b.BOQLinkedToParent WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
            "  AND TaskIndex = @TaskIndex AND LineNumber = " & LineNumber
                ' Only TaskIndex is bound as a parameter; the progress statement and line number
                ' are part of the text.
                Command.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                Dim dt As New DataTable
                Dim da As New SQLiteDataAdapter(Command)
                da.Fill(dt)
                If dt.Rows.Count = 1 Then
                    Dim dr As DataRow = dt.Rows(0)
                    If dr("Quantity") <> 1 Then
                        MsgBox(Resources.QuantityOfCompensationRow, MsgBoxStyle.Exclamation, Resources.General_Warning)
                    ElseIf dr("BOQInternalQuantity") <> 1 Then
                        MsgBox(Resources.QtyOfTaskOfCompensationRow, MsgBoxStyle.Exclamation, Resources.General_Warning)
                    ElseIf estimate.TargetHandling OrElse MsgBox(Resources.SetTargetValueFunction, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Resources.General_Question, MsgBoxResult.Yes) <> MsgBoxResult.No Then
                        If Not estimate.TargetHandling Then
                            frmEstimate.EstimateCalc.SetMustHandleTargetValue(True)
                        End If
                        Dim NewField As String = dr("FreeField").ToString
                        Dim chars As Char() = NewField.ToCharArray()
                        ' A FreeField shorter than 12 characters is padded with spaces to 50
                        ' characters, keeping what it held. For example, "ABC" becomes "ABC"
                        ' followed by spaces, with an 'X' at index 11.
                        If chars.Count < 12 Then
                            NewField = NewField.PadRight(50, " "c)
                            chars = NewField.ToCharArray()
                        End If
                        chars(11) = "X"
                        NewField = New String(chars)
                        ' The new dictionary holds only FreeField, so setting the flag leaves
                        ' prices and the data-wrong fields as they are.
                        dict = New Dictionary(Of String, Object)
                        dict.Add("FreeField", NewField)
                        clUndo.WriteRowInfo(dict, TaskIndex, LineNumber, False, False, False, False)
                    End If
                ElseIf dt.Rows.Count > 1 Then
                    MsgBox(Resources.LinkedTaskCannotBeCompensationRow, MsgBoxStyle.Exclamation, Resources.General_Warning)
                End If
            End If
            ' Commit is also reached after a warning where nothing was written, and the view is
            ' repainted in every case.
            clUndo.CommitTransaction(Nothing)
            RepaintView(True, Nothing)
            frmEstimate.ComputeAllIfNeeded()
        Catch ex As Exception
            ' Any exception, including one from the clearing loop, rolls back every write made in
            ' this transaction.
            clUndo.RollBackTransaction()
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Counts loaded tasks whose ParentTask equals the given index. DelayTimer uses this count to
    ''' choose between a full repaint and adapting one row.
    ''' </summary>
    Private Function GetNrOfLinkedTasksLoaded(ParentTaskIndex As String) As Integer
        Dim NrOfLinkedTasksLoaded As Integer = 0
        For Each TaskIndex As String In TasksLoaded.Keys
            If TasksLoaded.Item(TaskIndex).ParentTask = ParentTaskIndex Then
                NrOfLinkedTasksLoaded += 1
            End If
        Next
        Return NrOfLinkedTasksLoaded
    End Function

    ''' <summary>
    ''' Does work only while CheckExtension is set. Exceptions are swallowed before the flag is
    ''' cleared, so a failed extension is tried again on the next tick.
    ''' </summary>
    Private Sub ExtendTimer_Tick(sender As Object, e As EventArgs) Handles ExtendTimer.Tick
        Try
            If CheckExtension Then
                Dim Row As Integer = wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollRow
                ' A scroll row of 2 on the pane at index 3 is moved back to row 1 before the range
                ' is extended.
                If Row = 2 Then
                    Row -= 1
                End If
                ExtendVisibleRangeIfNeeded(wsheet.Cells(Row, FirstVisiblecolumn), False)
                CheckExtension = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fires once: the timer disables itself, and the row to adapt comes from its Tag.
    ''' </summary>
    Private Sub DelayTimer_Tick(sender As Object, e As EventArgs) Handles DelayTimer.Tick
        DelayTimer.Enabled = False
        Dim Row As Integer = DelayTimer.Tag
        Dim TaskIndex As String = GetParentTaskId(Row)
        ' With more than one loaded task under the same parent, the view is repainted instead, and
        ' Adaptstructure is skipped.
        If GetNrOfLinkedTasksLoaded(TaskIndex) > 1 Then
            RepaintView(False)
            Exit Sub
        End If
        Try
            frmEstimate.UnprotectBOQ()
            AdaptChangedRow(TaskIndex, GetLineNr(Row), Row, True)
        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
        Adaptstructure()
    End Sub
    ''' <summary>
    ''' Works on the active row's line. A nonzero line number creates a row workbook and needs its
    ''' own command enabled. Line number 0 creates the task's minutes workbook and also needs
    ''' Mainform version 40 or higher. Only tasks whose index starts with "001" are accepted. A
    ''' rowid of -1 and a Nothing blob mean no stored workbook is opened.
    ''' </summary>
    Friend Sub CreateInRowWorkbook()
        Dim TaskId As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNr As Integer = GetLineNr(wbView.ActiveCell.Row)
        If LineNr <> 0 AndAlso Not ApplicationCommands.CreateInRowWorkbook.Enabled Then Exit Sub
        If LineNr = 0 AndAlso (estimate.MyAPI.Mainform.Version < 40 OrElse Not ApplicationCommands.CreateInMinutesWorkbook.Enabled) Then Exit Sub
        If Not TaskId.StartsWith("001") Then
            MsgBox(Resources.CannotCreateMinutesWorkbook, MsgBoxStyle.Exclamation, Resources.General_Warning)
            Exit Sub
        End If
        EmbeddedActivate(-1, TaskId, LineNr, "", Nothing)
    End Sub
    Friend Sub CreateInMinutesWorkbook()
        If estimate.MyAPI.Mainform.Version < 40 Then Exit Sub
        Dim TaskId As String = GetParentTaskId(wbView.ActiveCell.Row)
        If Not TaskId.StartsWith("001") Then
            MsgBox(Resources.CannotCreateMinutesWorkbook, MsgBoxStyle.Exclamation, Resources.General_Warning)
            Exit Sub
        End If
        EmbeddedActivate(-1, TaskId, 0, "", Nothing)

    End Sub
    ''' <summary>
    ''' Commands are unsubscribed and the other views disabled before the embedded view is shown. If
    ''' anything throws, EmbeddedDeactivate restores them, even when clEmbed was never created.
    ''' </summary>
    Private Sub EmbeddedActivate(rowid As Long, taskindex As String, Linenumber As Integer, ReturnName As String, blob As Byte())
        Try
            frmEstimate.UnSubscribeCommandsEvents()
            frmEstimate.TabControl1.Enabled = False
            wbView.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
            frmEstimate.InfoPanelTop.Visible = True
            frmEstimate.wbViewMinutesBottom.Enabled = False
            frmEstimate.wbViewNomenBottom.Enabled = False
            frmEstimate.wbViewGanttBottom.Enabled = False
            frmEstimate.wbViewWBSMinutesBottom.Enabled = False
            If Linenumber = 0 Then
                frmEstimate.lblInfoTop.Text = Resources.MinutesWorkbook
            Else
                frmEstimate.lblInfoTop.Text = Resources.InRowWorkbook
                wbView.RangeSelection = wbView.ActiveCell.EntireRow
            End If
            wbView.ContextMenuStrip = Nothing
            ' The rectangle is 1000 by 1000000 from the top-left corner and half transparent. It
            ' is named so that EmbeddedDeactivate can find and delete it.
            Dim cover As IShape = wsheet.Shapes.AddShape(AutoShapeType.Rectangle, 0, 0, 1000, 1000000)
            cover.Name = "EmbeddedCover"
            cover.Fill.BackColor.RGB = Colors.Gray
            cover.Fill.Transparency = 0.5
            EmbeddedPosition()
            ' clEmbed gets the row identity, the blob, the current minutes zoom and the connector
            ' callback, and exists only while the embedded view is open.
            clEmbed = New MelneRia.clEmbeddedWorkbook(estimate.MyAPI, Mainform, frmEstimate, frmEstimate.wbViewEmbedded, estimate, clControls,
                                                                 rowid, taskindex, Linenumber, ReturnName, blob, frmEstimate.MinutesZoom, False, 0, 0, AddressOf frmEstimate.SetCurrentConnector, True)
            EmbeddedBlob = blob
            EmbeddedTask = taskindex
            EmbeddedLineNr = Linenumber
            frmEstimate.wbViewEmbedded.SelectAndBringToFront()
            frmEstimate.AdaptControlsToSelectedTab()
            ' With no blob, meaning a new workbook, edit mode is switched on when that command is
            ' available.
            If blob Is Nothing AndAlso ApplicationCommands.EditMode.Enabled Then
                ApplicationCommands.EditMode.Data = True
            End If
        Catch ex As Exception
            EmbeddedDeactivate()
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Places the embedded view over the minutes view and leaves 150 pixels uncovered on the left.
    ''' Width is reduced by the same amount so the right edges match. Example: Left 10 and Width 800
    ''' give Left 160 and Width 650, and both right edges end at 810.
    ''' </summary>
    Private Sub EmbeddedPosition()
        With frmEstimate.wbViewEmbedded
            .Width = wbView.Width - 150
            .Height = wbView.Height
            .Top = wbView.Top
            .Left = wbView.Left + 150
        End With
    End Sub
    Private Sub WorkbookView1_SizeChanged(sender As Object, e As EventArgs)
        ' Only the instance held by frmEstimate.clMinutes repositions, and only while an embedded
        ' workbook is open.
        If Me Is frmEstimate.clMinutes Then
            If clEmbed Is Nothing Then Exit Sub
            EmbeddedPosition()
        End If

    End Sub
    ''' <summary>
    ''' Also runs when clEmbed is Nothing, as on the error path of EmbeddedActivate. It disposes
    ''' clEmbed and then re-enables everything EmbeddedActivate disabled.
    ''' </summary>
    Friend Sub EmbeddedDeactivate()
        If Not clEmbed Is Nothing Then
            clEmbed.Dispose()
        End If
        clEmbed = Nothing
        GC.Collect()
        frmEstimate.wbViewMinutes.SelectAndBringToFront()
        frmEstimate.AdaptControlsToSelectedTab()
        frmEstimate.SubscribeCommandsEvents()
        frmEstimate.TabControl1.Enabled = True
        wbView.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = True
        frmEstimate.InfoPanelTop.Visible = False
        frmEstimate.wbViewMinutesBottom.Enabled = True
        frmEstimate.wbViewNomenBottom.Enabled = True
        frmEstimate.wbViewGanttBottom.Enabled = True
        frmEstimate.wbViewWBSMinutesBottom.Enabled = True
        Dim ColumnDefiner As ColumnDefiner = VarColsMinutes("EmbeddedExcel")
        wbView.ContextMenuStrip = frmEstimate.ContextMenuMinutes
        ' Deletes only the first shape named EmbeddedCover, since each activation adds a single
        ' cover.
        For Each shp As IShape In wsheet.Shapes
            If shp.Name = "EmbeddedCover" Then
                shp.Delete()
                Exit For
            End If
        Next
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' A row of -1 uses the active row and requires the command to be enabled. A row of -2 uses the
    ''' active row but keeps LineNumber at 0, which opens the task's minutes workbook. Any other
    ''' value uses that row without checking the command. Nothing opens when no blob is stored.
    ''' </summary>
    Friend Sub EditInRowWorkbook(Optional ReturnName As String = "", Optional row As Integer = -1)

        Dim ActiveRow As Integer = row
        If row = -1 Then
            If Not ApplicationCommands.EditInRowWorkbook.Enabled Then Exit Sub
            ActiveRow = wbView.ActiveCell.Row
        ElseIf row = -2 Then
            ActiveRow = wbView.ActiveCell.Row
        End If
        Dim TaskIndex As String = GetParentTaskId(ActiveRow)
        Dim LineNumber As Integer = 0
        If row <> -2 Then
            LineNumber = GetLineNr(ActiveRow)
        End If
        Dim Blob As Byte() = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel")
        If Not Blob Is Nothing Then
            EmbeddedActivate(-1, TaskIndex, LineNumber, ReturnName, Blob)
        End If
    End Sub
    ''' <summary>
    ''' Removes the workbook by writing Nothing to EmbeddedExcel under undo. Committed keeps a
    ''' failure in the display updates after the commit from rolling back the finished transaction.
    ''' </summary>
    Friend Sub DeleteInRowWorkbook()
        Dim TaskId As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNr As Integer = GetLineNr(wbView.ActiveCell.Row)
        Dim Committed As Boolean = False
        clUndo.BeginTransaction(Resources.DeleteWorkbook, GetPositionInfo, False)
        frmEstimate.UnprotectBOQ()
        Try
            ' Define properties to undo / redo
            Dim dict As New Dictionary(Of String, Object)
            dict.Add("EmbeddedExcel", Nothing)
            clUndo.WriteRowInfo(dict, TaskId, LineNr, True, False, False, True)
            clUndo.CommitTransaction(Nothing)
            Committed = True
            ' A task-level workbook has no row to redraw, so the loaded task's flag and the marker
            ' cells are cleared directly. A row-level workbook is redrawn through AdaptChangedRow.
            If LineNr = 0 Then
                If TasksLoaded.ContainsKey(TaskId) Then
                    TasksLoaded(TaskId).HasMinutesWbook = False
                End If
                wsheet.Cells(wbView.ActiveCell.Row, ColExcel).Value = ""
                ' The second marker cell is cleared only when the EmbeddedExcel column has a
                ' positive position.
                If VarColsMinutes("EmbeddedExcel").PositionOfField > 0 Then
                    wsheet.Cells(wbView.ActiveCell.Row, VarColsMinutes("EmbeddedExcel").PositionOfField).Value = ""
                End If
            Else
                AdaptChangedRow(TaskId, LineNr, wbView.ActiveCell.Row, False)
            End If
            AdaptRibbon()
        Catch ex As Exception
            If Not Committed Then
                clUndo.RollBackTransaction()
            End If
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
        frmEstimate.ComputeAllIfNeeded()
    End Sub
    ''' <summary>
    ''' Needs Word version 11 or higher. A row workbook, if stored, is opened from memory and passed
    ''' to PrepareMergingSourceFile, which builds the file Word merges from. The first argument to
    ''' EditFileInWord is empty, where EditInrowDocument passes the stored document.
    ''' </summary>
    Friend Sub CreateInRowDocument(ColumnID As String)
        If ColumnID = "EmbeddedWord" AndAlso Not ApplicationCommands.CreateInRowDocument.Enabled Then Exit Sub
        If MainForm.WordVersion < 11 Then Exit Sub
        Dim TaskIndex As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNumber As Integer = GetLineNr(wbView.ActiveCell.Row)

        Dim blob = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel")
        Dim ExcelSource As IWorkbook = Nothing
        If Not blob Is Nothing Then
            ExcelSource = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(blob)
        End If

        Dim FileNametoEdit As String = Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, ExcelSource, True, TaskIndex, LineNumber, MinutesGrouped, False, Nothing)
        If Not Mainform Is Nothing Then
            Mainform.EditFileInWord("", "Minutes", FileNametoEdit, False, ColumnID)
        End If
    End Sub
    ''' <summary>
    ''' Opens Excel through Mainform only when Excel version 11 or higher is present.
    ''' </summary>
    Friend Sub CreateInRowExcel(ColumnID As String)
        If MainForm.ExcelVersion < 11 Then Exit Sub
        If Not Mainform Is Nothing Then
            Mainform.EditFileInExcel("", Nothing, True)
        End If
    End Sub
    ''' <summary>
    ''' Writes the stored document to a temporary .docx file. Word then gets that file together with
    ''' a merge source built the same way as in CreateInRowDocument.
    ''' </summary>
    Friend Sub EditInrowDocument(ColumnID As String)
        If ColumnID = "EmbeddedWord" AndAlso Not ApplicationCommands.EditInRowDocument.Enabled Then Exit Sub
        Dim TaskIndex As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNumber As Integer = GetLineNr(wbView.ActiveCell.Row)

        Dim blob = estimate.GetRowInfoBlob(TaskIndex, LineNumber, ColumnID)
        Dim blob2 = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel")
        Dim FilenameForVariables As String = estimate.MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)
        estimate.MyAPI.MyBlobManager.ByteArrayToFile(blob, FilenameForVariables)
        Dim ExcelSource As IWorkbook = Nothing
        If Not blob2 Is Nothing Then
            ExcelSource = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(blob2)
        End If

        Dim FileNametoEdit As String = Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, ExcelSource, True, TaskIndex, LineNumber, MinutesGrouped, False, Nothing)

        If Not Mainform Is Nothing Then
            Mainform.EditFileInWord(FilenameForVariables, "Minutes", FileNametoEdit, False, ColumnID)
        End If
    End Sub

    ''' <summary>
    ''' Clears EmbeddedWord under undo, redraws the active row and refreshes the ribbon.
    ''' </summary>
    Friend Sub DeleteInrowDocument()
        Dim TaskId As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNr As Integer = GetLineNr(wbView.ActiveCell.Row)
        clUndo.BeginTransaction(Resources.DeleteDocument, GetPositionInfo, False)
        frmEstimate.UnprotectBOQ()
        Try
            ' Define properties to undo / redo
            Dim dict As New Dictionary(Of String, Object)
            dict.Add("EmbeddedWord", Nothing)
            clUndo.WriteRowInfo(dict, TaskId, LineNr, True, False, False, True)
            clUndo.CommitTransaction(Nothing)
            AdaptChangedRow(TaskId, LineNr, wbView.ActiveCell.Row, False)
            AdaptRibbon()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub
    Friend Sub ImportInrowDocument(ColumnID As String)
        Dim FileName As String = Utility.GetWordDocumentToImport()
        ' An empty name means no file was chosen.
        If FileName = "" Then Exit Sub
        ReImportDocument(FileName, "Minutes", ColumnID)
    End Sub
    ''' <summary>
    ''' Builds the merge source from the row workbook, if there is one. ExportWordDocument then
    ''' receives it together with the stored document bytes for the column.
    ''' </summary>
    Friend Sub ExportInrowDocument(ColumnID As String)
        Dim TaskIndex As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNumber As Integer = GetLineNr(wbView.ActiveCell.Row)

        Dim blob = estimate.GetRowInfoBlob(TaskIndex, LineNumber, ColumnID)
        Dim blob2 = estimate.GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel")

        Dim ExcelSource As IWorkbook = Nothing
        If Not blob2 Is Nothing Then
            ExcelSource = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(blob2)
        End If

        Dim FileNametoMerge As String = Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, ExcelSource, True, TaskIndex, LineNumber, MinutesGrouped, False, Nothing)
        Utility.ExportWordDocument(estimate.MyAPI, blob, FileNametoMerge)
    End Sub
    ''' <summary>
    ''' Acts only for the "Minutes" usage and when the user profile marks the column editable on the
    ''' "M" sheet. The file's bytes are stored in the column given by ColumnID.
    ''' </summary>
    Friend Sub ReImportDocument(FileName As String, WordUsage As String, ColumnID As String)
        If WordUsage <> "Minutes" Then Exit Sub
        If Not estimate.UserProfile.GetColumnProfile("M", ColumnID, "", "").Editable Then Exit Sub
        Dim TaskIndex As String = GetParentTaskId(wbView.ActiveCell.Row)
        Dim LineNumber As Integer = GetLineNr(wbView.ActiveCell.Row)
        clUndo.BeginTransaction(Resources.EditDocument, GetPositionInfo, False)
        frmEstimate.UnprotectBOQ()
        Try
            ' Define properties to undo / redo
            Dim dict As New Dictionary(Of String, Object)
            Dim blob() As Byte = estimate.MyAPI.MyBlobManager.FileToByteArray(FileName)
            dict.Add(ColumnID, blob)
            ' MustRepaint chooses between repainting the whole view and adapting only the active
            ' row after the commit.
            Dim MustRepaint As Boolean = False
            clUndo.WriteRowInfo(dict, TaskIndex, LineNumber, True, False, MustRepaint, True)
            clUndo.CommitTransaction(Nothing)
            If MustRepaint Then
                RepaintView(False)
            Else
                AdaptChangedRow(TaskIndex, LineNumber, wbView.ActiveCell.Row, False)
            End If
            AdaptRibbon()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub
    ''' <summary>
    ''' Caches how many rows fit on screen.
    ''' </summary>
    Friend Sub SizeChanged()
        RowsOnScreen = GetRowsOnScreen()
    End Sub

End Class


End Namespace
