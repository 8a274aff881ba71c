' Keeps cell comments and cell formulas of minutes rows in step with the estimate, and imports,
' exports and opens documents held in document columns. Comment editing is split across two calls:
' EditComment makes the comment shape editable and records it in CurrentShape and CurrentCell.
' When the shape loses selection, ShapeSelectionChanged splits its text into formula and comment,
' writes both back through AdaptCommentInEstimate, and restores the view behaviour. Document
' import writes the file bytes through an undo transaction and stores the bare file name with a
' direct SQLite update. CheckCurrentDbaseView repairs set depths of a stored line range in the
' database view.
Imports LorsaTroAPI.LorsaTroAPI
Imports LorsaTro.Common.MdlColumnCollections
Imports System.IO
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    'Structure Of SearchData
    Friend Structure SearchData
        Dim text As String
        Dim OptionMatch As Boolean
        Dim OptionWholeWord As Boolean
        Dim OptionInWholeEstimate As Boolean
        Dim InUserField As Boolean
        Dim ColumnID As String
    End Structure

    'member variables for the display of varying columns

    'The sorted list has the column position as the key

    'Minutes specific acountering for db variant:
    Private Enum AddRowsType
        ''' <summary>
        ''' Values start at 1, so a variable of this type left at its default of 0 matches none of
        ''' the members.
        ''' </summary>
        FirstAdd = 1
        AddOnTop = 2
        AddOnBottom = 3
    End Enum
    ''' <summary>
    ''' No explicit values are given, so the members number from 0 upward in the order listed.
    ''' </summary>
    Private Enum KindOfRow
        CollapsedGroupHeader
        CollapsedGroupHeaderFromBase
        CollapsedSet
        CollapsedSetFromBase
        RowFromBase
        ExpandedRowFromBase
        FirstRowFromBase
        NormalRow
        ExpandedRow
    End Enum
    Private Enum ClassState
        ''' <summary>
        ''' Idle is 0, so a field of this type that was never assigned reads as Idle.
        ''' </summary>
        Idle = 0
        Busy = 1
        Init = 2
    End Enum

    'Which table are we showing: Minutes (0), Database (1) or Hat (2)
    Public Enum ViewType
        ''' <summary>
        ''' Normal is 0, so an unassigned ViewType field reads as Normal.
        ''' </summary>
        Normal = 0
        Database = 1
        Hat = 2
    End Enum

    Private Enum TypeOfRange
        ''' <summary>
        ''' Numbering starts at 1, so the default value 0 is not a valid range type.
        ''' </summary>
        CellInMinutes = 1
        CellInHeader = 2
        CellsForCopyDown = 3
        RowsInMinutes = 4
        RowsInHeader = 5
        Columns = 6
        Sheet = 7
        RowInTotal = 8
        RowInEndOfSheet = 9
        CellInTotal = 10
        CellInEndOfSheet = 11
        CellInTOPData = 12
    End Enum
    Enum TypeOfSelection
        FromBase
        FromBasePartial
        Wrong
        OK
        PartialMinutes
        OnlyMinutes
        [Partial]
        All
    End Enum
    Private Enum CheckMode
        Increase
        Decrease
        RemoveRows
        PasteRows
        AdaptSetDepth
        NoAction
    End Enum

    'Structure for return of function ShowCellLockState
    Public Structure CellInfo
        Dim TaskIndex As String
        Dim Linenumber As Integer
        Dim coldef As QDAPI.ColumnDefiner
        Dim ReferenceToBase As String
        Dim IsGroupHeader As Integer
        Dim Locked As Boolean
    End Structure

    'Inner class to save info about loaded tasks
    Private Class LoadedTaskInfo
        ''' <summary>
        ''' Per-task bookkeeping; a new instance counts one header row and no body rows.
        ''' </summary>
        Public row As Integer = 0
        Public nrRowsInHeader As Integer = 1
        Public nrOfBodyRows As Integer = 0
        Public ParentTask As String
        Public IsBranch As Boolean
        Public HasMinutesWbook As Boolean = False
        ''' <summary>
        ''' Each instance creates its own dictionary, so header fields are never shared between
        ''' tasks.
        ''' </summary>
        Public WBSHeaderFields As New Dictionary(Of String, Object)
        Public TaskInGantt As String
    End Class

    Private Class PositionInfo
        Public TaskToShow As String = ""
        Public FirstLineToShow As Integer = 0
        Public LastLineToShow As Integer = 0
        Public FirstPositionToShow As Integer = 0
        Public LastPositionToShow As Integer = 0
        ''' <summary>
        ''' The scroll column defaults to 1, while line and position values default to 0.
        ''' </summary>
        Public ColumnToScroll As Integer = 1
        Public TaskToScroll As String = ""
        Public LineToScroll As Integer = 0
        Public PositionToScroll As Integer = 0
        Public rangetype As TypeOfRange
    End Class

    Private Class PositionInfoMinutes
        Inherits MelneRia.clUndoBase2.PositionInfo
        Public TaskIndexTop As String
        Public TaskIndexBottom As String
        Public MinutesAreGrouped As Boolean    'true if minutes are grouped when selection is made. Then we will not regroup minutes at end of transaction
        Public StoredArticleName As String = ""
        ''' <summary>
        ''' Stored line numbers default to -1, below the 1 to 9999 range that this class treats as a
        ''' minutes line.
        ''' </summary>
        Public StoredFirstLineNr As Integer = -1
        Public StoredLastLineNr As Integer = -1
        Public DeltaLastLineNr As Integer = 0
    End Class

#Region "Comments and Copy/Paste-Formulas in cells"

    ''' <summary>
    ''' Only acts when the active cell has a comment; this opens the editing state that
    ''' ShapeSelectionChanged closes again.
    ''' </summary>
    Friend Sub EditComment()
        'Make comment in active cell editable
        If wbView.ActiveCell IsNot Nothing AndAlso wbView.ActiveCell.Comment IsNot Nothing Then
            Dim linenr As Integer = GetLineNr(wbView.ActiveCell.Row)
            ' Line numbers outside 1 to 9999 mean the cell is not on a minutes line, so the
            ' comment stays read-only.
            If linenr < 1 Or linenr > 9999 Then Exit Sub
            Dim ActualShape As SpreadsheetGear.Shapes.IShape = wbView.ActiveCell.Comment.Shape
            ActualShape.Visible = True
            ActualShape.Locked = False
            ActualShape.TextFrame.LockText = False
            ActualShape.Select(True)
            ' Both are remembered so that ShapeSelectionChanged knows which shape text to read and
            ' which cell to write it to.
            CurrentShape = ActualShape
            CurrentCell = wbView.ActiveCell
            ' Copy/paste shortcuts are taken away while the shape is edited; ShapeSelectionChanged
            ' adds them back.
            estimate.MyAPI.Mainform.RemoveCopyPasteShortcuts(True)
            AdaptContextMenus()
            ' The view stops handling double clicks, arrows, mouse wheel and editing itself so key
            ' and mouse input reach the shape; ShapeSelectionChanged sets these same four flags
            ' back, so the two lists must stay in sync.
            Dim tb As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior
            tb.NoDoubleClick = True
            tb.OwnArrowHandling = False
            tb.OwnMouseWheel = False
            tb.OwnEdit = False
            wbView.SetBehavior(tb)
        End If
    End Sub

    ''' <summary>
    ''' Clears formula and comment in the estimate for every commented cell in the selection. The
    ''' visible shape is deleted only when AdaptCommentInEstimate returns True, so cells outside the
    ''' minutes lines keep their comment.
    ''' </summary>
    Friend Sub DeleteComment()
        For Each cell As SpreadsheetGear.IRange In wbView.RangeSelection.Cells
            If cell.Comment IsNot Nothing Then
                Dim comment As SpreadsheetGear.IComment = cell.Comment
                If AdaptCommentInEstimate(cell, "", "") Then
                    comment.Shape.Delete()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs when the shape selection changes but acts only once no shape is selected, which is when
    ''' the user has left the comment being edited.
    ''' </summary>
    Friend Sub ShapeSelectionChanged()
        If wbView.ShapeSelection Is Nothing Then
            ' Try/Finally makes sure the editing state is undone and the view behaviour restored
            ' even if writing back fails.
            Try
                If CurrentShape IsNot Nothing Then
                    CurrentShape.Visible = False
                    If CurrentCell IsNot Nothing Then
                        Dim text As String = CurrentShape.TextFrame.Characters.Text
                        Dim OnlyComment As String = ""
                        Dim OnlyFormula As String = ""
                        ' EvaluateComment fills OnlyFormula and OnlyComment from the shape text
                        ' through its ByRef arguments.
                        QDAPI.Comments.EvaluateComment(text, OnlyFormula, OnlyComment)
                        AdaptCommentInEstimate(CurrentCell, OnlyFormula, OnlyComment)
                    End If
                End If
            Finally
                ' Clearing both fields ends the editing session, so a later selection change
                ' writes nothing.
                CurrentCell = Nothing
                CurrentShape = Nothing
                estimate.MyAPI.Mainform.AddCopyPasteShortcuts()
                AdaptContextMenus()
                Dim tb As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior
                tb.NoDoubleClick = False
                tb.OwnArrowHandling = True
                tb.OwnMouseWheel = True
                tb.OwnEdit = True
                wbView.SetBehavior(tb)
            End Try
        End If
    End Sub

    'returnvalue: false means detected inconsistency
    'only comment means: formula needs to be removed from the cell and hardcoded (with comments) in this cell
    'only formula means: formula in estimate becomes comment in cell, resulting result is hardcoded in the cell
    'both is normal
    'none is when user deletes total comment
    'return value indicates whether the future of the upper shape must be deleted (value true) or not
    'This routine also handles minutes comments.
    Private Function AdaptCommentInEstimate(ByVal cell As SpreadsheetGear.IRange, ByVal formula As String, ByVal comment As String) As Boolean
        ' Returns True for any cell on a minutes line, even when nothing was changed, and False
        ' for every other cell.
        Dim InMinutes As Boolean = True
        Dim LineNr As Integer = GetLineNr(cell.Row)
        If LineNr < 1 Or LineNr > 9999 Then InMinutes = False
        If InMinutes Then
            Dim TaskId As String = GetTaskId(cell.Row)
            Dim columnr As Integer = cell.Column
            ' The comment key is the column ID, with the column position added when it is not 0;
            ' for example, column ID "Price" at position 2 gives "Price|2".
            Dim ColID As String = VarInfoOnPosition(columnr).ColumnID
            If VarInfoOnPosition(columnr).Position <> 0 Then
                ColID = ColID & "|" & CStr(VarInfoOnPosition(columnr).Position)
            End If
            Dim RowInfo As New Dictionary(Of String, Object)
            ' The dictionary is seeded with the free-text key so that GetRowInfo fills that entry
            ' for this row.
            RowInfo.Add("NewFreeTextField", Nothing)
            estimate.GetRowInfo(TaskId, LineNr, QDAPI.Estimate.GetRowInfoMode.LoadAllFields, RowInfo, False, 0, True, True, Nothing, True)
            ' All comments and formulas of the row live in one serialized free-text field, which
            ' is deserialized here and edited per column key.
            Dim comments As QDAPI.Comments = QDAPI.Comments.DeSerialize(CStr(RowInfo("NewFreeTextField")))
            ' An empty comment removes the stored comment for this column, and a non-empty one
            ' sets it; formulas follow the same rule below.
            If comment = "" Then
                comments.RemoveComment(ColID)
            Else
                comments.AddComment(ColID, comment)
            End If
            If formula = "" Then
                comments.RemoveFormula(ColID)
            Else
                comments.AddFormula(ColID, formula)
            End If
            ' The row is written back only when the comment set really changed, which avoids
            ' needless writes.
            If comments.IsChanged Then
                RowInfo("NewFreeTextField") = comments.Serialize
                Dim MustCompleteRepaint As Boolean = False
                estimate.WriteRowInfo(RowInfo, TaskId, LineNr, False, True, True, False, False, MustCompleteRepaint, False, False)
            End If
            Return True
        End If
        Return False
    End Function
#End Region
#Region "Documents"
    ''' <summary>
    ''' Works on a single selected cell in a document column taken from DataMinutesExtended. The
    ''' "EmbeddedWord" column and in-row document columns are sent to ImportInrowDocument.
    ''' </summary>
    Friend Sub ImportDocument()
        If wbView.RangeSelection.CellCount = 1 Then
            Dim ColID As String = VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID
            If VarColsMinutes.ContainsKey(ColID) Then
                Dim coldef = VarColsMinutes.Item(ColID)
                If coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Document AndAlso coldef.FromWhichTable = QDAPI.FromWhichTableEnum.DataMinutesExtended Then
                    'Import selected Document into estimate
                    'Documents must be unique specified. This indicates we have just one cell containing the document column
                    Dim filt As String = ""
                    Dim filename As String
                    ' UseWhat picks the file filter; for in-row documents the dialog is skipped,
                    ' and any other value leaves the filter empty.
                    Select Case coldef.UseWhat
                        Case QDAPI.UseWhatEnum.Files
                            filt = My.Resources.Resources.ExcelFiles
                        Case QDAPI.UseWhatEnum.InRowDocument
                            ImportInrowDocument(ColID)
                            AdaptContextMenus()
                            Exit Sub
                        Case QDAPI.UseWhatEnum.SelectedColumns
                            filt = My.Resources.Resources.AllFiles_Filter
                    End Select
                    'import file:
                    Dim FileDlg As New OpenFileDialog()
                    With FileDlg
                        .Title = My.Resources.Resources.OpenFileToImportFrom
                        .Filter = filt
                        .CheckFileExists = True
                        .ShowDialog()
                        filename = .FileName
                        .Dispose()
                    End With
                    ' A cancelled dialog leaves FileName empty, so the method exits before any
                    ' transaction is opened.
                    If filename = "" Then Exit Sub
                    ' The transaction begins and the sheet is unprotected before writing; Finally
                    ' protects it again on success or failure.
                    clUndo.BeginTransaction(My.Resources.Resources.EditDocument, GetPositionInfo, False)
                    frmEstimate.UnprotectBOQ()
                    Try
                        ' The parent task ID and line number of the active cell identify the
                        ' minutes row that receives the file.
                        Dim taskid As String = GetParentTaskId(wbView.ActiveCell.Row)
                        Dim linenr As Integer = GetLineNr(wbView.ActiveCell.Row)
                        Dim RowInfo As New Dictionary(Of String, Object)
                        ' The whole file is read into bytes and written as the column value
                        ' through the undo layer, which also reports whether a full repaint is
                        ' needed.
                        Dim FileContent As Byte() = estimate.MyAPI.MyBlobManager.FileToByteArray(filename)
                        RowInfo.Add(coldef.ColumnId, FileContent)
                        Dim MustCompleteRepaint As Boolean
                        clUndo.WriteRowInfo(RowInfo, taskid, linenr, True, False, MustCompleteRepaint, True)
                        ' Only the file name without its folder is kept as the text value shown
                        ' for the document.
                        filename = System.IO.Path.GetFileName(filename)
                        'this must be done with SQLite, as this comes from a SQLite-table
                        Dim MySDSQL As SQLiteCommand = New SQLiteCommand(
                                "Update DataMinutesExtended Set TextValue = @TextValue Where " &
                                "IdInMinutes = (Select RowId From Minutes Where " &
                                "ProgressStatementItBelongs = @ProgressStatement AND " &
                                "TaskIndex = @TaskIndex AND " &
                                "Linenumber = @LineNumber) AND " &
                                "ColumnID = @ColumnID", estimate.EstimateConnection)
                        ' The subquery finds the Minutes row ID from progress statement, task
                        ' index and line number, and the extended row for that ID and column
                        ' receives the file name.
                        MySDSQL.Parameters.AddWithValue("@TextValue", filename)
                        MySDSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        MySDSQL.Parameters.AddWithValue("@TaskIndex", taskid)
                        MySDSQL.Parameters.AddWithValue("@LineNumber", linenr)
                        MySDSQL.Parameters.AddWithValue("@ColumnID", coldef.ColumnId)
                        MySDSQL.ExecuteNonQuery()
                        MySDSQL.Dispose()
                        ' The transaction is committed before repainting, so the repaint shows the
                        ' stored state.
                        clUndo.CommitTransaction(Nothing)
                        If MustCompleteRepaint Then
                            'repaint whole view
                            RepaintView(False)
                        Else
                            'repaint the only changed row
                            AdaptChangedRow(taskid, linenr, wbView.ActiveCell.Row, False)
                        End If
                        AdaptRibbon()
                        AdaptContextMenus()
                    Catch ex As Exception
                        ' Any failure rolls the transaction back and shows the error.
                        clUndo.RollBackTransaction()
                        ' The transaction is rolled back before the error is shown, so a failure
                        ' anywhere in the import leaves nothing half-committed in the undo layer.
                        MyError(ex, True)
                    Finally
                        frmEstimate.ProtectBOQ()
                    End Try
                ElseIf ColID = "EmbeddedWord" Then
                    'Import file in it
                    ImportInrowDocument(ColID)
                    AdaptContextMenus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the document of the single selected cell to a file the user chooses. In-row documents
    ''' and the "EmbeddedWord" column go to ExportInrowDocument, and any exception is reported
    ''' through MyError.
    ''' </summary>
    Friend Sub ExportDocument()
        Try
            If wbView.RangeSelection.CellCount = 1 Then
                Dim ColID As String = VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID
                If VarColsMinutes.ContainsKey(ColID) Then
                    Dim coldef = VarColsMinutes.Item(ColID)
                    If coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Document AndAlso coldef.FromWhichTable = QDAPI.FromWhichTableEnum.DataMinutesExtended Then
                        If coldef.UseWhat = QDAPI.UseWhatEnum.InRowDocument Then
                            ExportInrowDocument(ColID)
                        Else
                            Dim taskid As String = GetParentTaskId(wbView.ActiveCell.Row)
                            Dim linenr As Integer = GetLineNr(wbView.ActiveCell.Row)
                            Dim RowType As QDAPI.Common.RowType
                            Dim FileContent As Byte() = estimate.GetRowInfoBlob(taskid, linenr, ColID, RowType)
                            ' A row without stored content returns Nothing, and then no dialog is
                            ' shown.
                            If FileContent IsNot Nothing Then
                                Dim fn As String = estimate.MyAPI.GetFileNameFromZippedByteArray(FileContent)
                                Dim ex As String = System.IO.Path.GetExtension(fn)
                                Dim f As New SaveFileDialog
                                With f
                                    .Title = My.Resources.Resources.SaveDocumentAs
                                    ' The filter allows only the stored file's extension; for
                                    ' example, ".pdf" gives "*.pdf|*.pdf".
                                    .Filter = "*" & ex & "|*" & ex
                                    .CheckPathExists = True
                                    .ShowDialog()
                                    Dim FileName = .FileName
                                    .Dispose()
                                    ' A cancelled save dialog returns an empty name, so nothing is
                                    ' written and no message appears.
                                    If FileName <> "" Then
                                        estimate.MyAPI.MyBlobManager.ByteArrayToFile(FileContent, FileName)
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.FileIsCreated, FileName), MsgBoxStyle.Information, My.Resources.Resources.General_Information, Nothing)
                                    End If
                                End With
                            End If

                        End If
                    ElseIf ColID = "EmbeddedWord" Then
                        'Export file in it
                        ExportInrowDocument(ColID)
                    End If
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document of the single selected cell by writing it to a temporary file. In-row
    ''' documents and the "EmbeddedWord" column go to EditInrowDocument.
    ''' </summary>
    Friend Sub OpenDocument()
        Try
            If wbView.RangeSelection.CellCount = 1 Then
                Dim ColID As String = VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID
                If VarColsMinutes.ContainsKey(ColID) Then
                    Dim coldef = VarColsMinutes.Item(ColID)
                    If coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Document AndAlso coldef.FromWhichTable = QDAPI.FromWhichTableEnum.DataMinutesExtended Then
                        If coldef.UseWhat = QDAPI.UseWhatEnum.InRowDocument Then
                            EditInrowDocument(ColID)
                        Else
                            Dim taskid As String = GetParentTaskId(wbView.ActiveCell.Row)
                            Dim linenr As Integer = GetLineNr(wbView.ActiveCell.Row)
                            Dim RowType As QDAPI.Common.RowType
                            Dim FileContent As Byte() = estimate.GetRowInfoBlob(taskid, linenr, ColID, RowType)
                            If FileContent IsNot Nothing Then
                                Dim fn As String = estimate.MyAPI.GetFileNameFromZippedByteArray(FileContent)
                                Dim ex As String = System.IO.Path.GetExtension(fn)
                                ' The leading dot is removed before the extension is passed to the
                                ' temp-name helper; for example, ".docx" becomes "docx".
                                ex = ex.TrimStart(New Char() {"."c})
                                Dim FullFn As String = estimate.MyAPI.GetQdvTempFileName(ex, "QDVtemp_", False)
                                estimate.MyAPI.MyBlobManager.ByteArrayToFile(FileContent, FullFn)
                                ' Process.Start opens the temporary copy in the program associated
                                ' with its extension, so changes made there are not written back
                                ' into the estimate.
                                Process.Start(FullFn)
                            End If

                        End If
                    ElseIf ColID = "EmbeddedWord" Then
                        EditInrowDocument(ColID)
                    End If
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

#End Region
    'only during db viewing of minutes: check whether after irregular start of upper row has been completely undone
    Friend Function CheckCurrentDbaseView() As Boolean
        ' Only the database view is handled; in other views the function does nothing and still
        ' returns True.
        If ActualViewType = ViewType.Database Then
            ' A stored first line number above 0 means a line range was recorded that may need its
            ' set depths repaired.
            If StoredFirstLineNr > 0 Then
                Dim MySDSQL As SQLiteCommand
                'get current set of rows via sql string
                MySDSQL = New SQLiteCommand("", estimate.EstimateConnection)
                MySDSQL.CommandText = "Select linenumber, setdepth from Minutes Where " &
                        "ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " &
                        "TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND " &
                        "LineNumber >= " & StoredFirstLineNr & " AND " &
                        "LineNumber <= " & StoredLastLineNr
                Dim SDad = New SQLiteDataAdapter(MySDSQL)
                Dim dt As DataTable = New DataTable
                SDad.Fill(dt)
                ' Maps each line number in the stored range to the set depth it had before any
                ' update here.
                Dim l As New Dictionary(Of Integer, Integer)
                For Each row As DataRow In dt.Rows
                    l.Add(CInt(row.Item("LineNumber")), CInt(row.Item("SetDepth")))
                Next
                'Upadate setdepth and see whether an update has been done in the array
                MySDSQL.CommandText = "Update Minutes Set " &
                    "SetDepth = SetDepth - @Delta Where " &
                    "ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " &
                    "TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND " &
                    "LineNumber >= @OldLineNumberStart AND " &
                    "LineNumber <= @OldLineNumberEnd"
                QDAPI.Common.AddParameter2Cmd(MySDSQL, "@OldLineNumberStart", DbType.Int32, 4, 0)
                QDAPI.Common.AddParameter2Cmd(MySDSQL, "@OldLineNumberEnd", DbType.Int32, 4, 0)
                QDAPI.Common.AddParameter2Cmd(MySDSQL, "@Delta", DbType.Int32, 4, 0)
                ' Walks the range in runs. A run starts at a row of depth LevelStart and keeps
                ' taking rows that are deeper than LevelStart and at most one level deeper than
                ' the row before. The walk stops at the first run that starts at depth 1 or less.
                Dim lp As Integer = StoredFirstLineNr
                Do Until lp > StoredLastLineNr
                    Dim lpstart As Integer = lp
                    Dim LevelStart As Integer = l.Item(lpstart)
                    Dim LevelLast As Integer = LevelStart
                    If LevelLast <= 1 Then Exit Do
                    For lp = lp + 1 To StoredLastLineNr
                        Dim LevelNext As Integer = l.Item(lp)
                        If LevelNext <= LevelStart OrElse LevelNext > LevelLast + 1 Then Exit For
                        LevelLast = LevelNext
                    Next
                    If lp > lpstart Then
                        MySDSQL.Parameters("@OldLineNumberStart").Value = lpstart
                        MySDSQL.Parameters("@OldLineNumberEnd").Value = lp - 1
                        ' A run of one row is lowered by its full depth, so its depth becomes 0. A
                        ' longer run is lowered by LevelStart - 1, so its first row becomes depth
                        ' 1; in the example above, 3, 4, 5 becomes 1, 2, 3.
                        If lp = lpstart + 1 Then
                            MySDSQL.Parameters("@Delta").Value = LevelStart
                        Else
                            MySDSQL.Parameters("@Delta").Value = LevelStart - 1
                        End If
                        MySDSQL.ExecuteNonQuery()
                        ' The undo history is reset after every direct SQL depth change, so undo
                        ' steps recorded before it are dropped.
                        clUndo.InitUndoStack()
                    End If
                Loop
                MySDSQL.Dispose()
            End If
            'Now repaint the task-header. This is needed in order to repaint the grouping
            frmEstimate.RepaintTreeView3()
        End If
        ' The function always returns True; the repair and repaint are its only effects.
        Return True
    End Function

End Class
End Namespace
