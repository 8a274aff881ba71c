' Inserts article and set references from databases into rows of the minutes sheet, finds the
' database file behind the selected row, and builds the data object for dragging minutes cells.
' Both insert methods unprotect the BOQ, open one undo transaction, and commit it only if every
' step succeeds; otherwise they roll it back, and the Finally block re-protects the BOQ. Article
' insertion passes the work to clUndo.InsertReference and then refreshes each changed row. Set
' insertion loops over line numbers and resolves each reference to a group database. It then
' queries the Groups table and either sends the row to DbaseFindCurrentRow or calls CreateGroups,
' shifting the remaining line numbers after each inserted set. When no database info was passed,
' general exceptions are rethrown to the caller instead of being reported through MyError.
Imports System.IO
Imports System.Windows.Forms
Imports QDAPI.QDAPI
Imports LorsaTro.Data

Imports System.Data.Common
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI
Imports QDAPI.ArticleDatabase
Imports System.ComponentModel
Imports QDVGroupManager.QDVGroupManager

Imports LorsaTro.Common
Imports Ixdaza.EditorConnector
Imports GemBox.Spreadsheet
Imports LorsaTro.WorkbookView
Imports LorsaTro.ManagementBridge

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Inserts article references for the given line numbers of one task. When DbaseInfo is
    ''' Nothing, InsertReference returns the database info and reference text it worked with through
    ''' RetDBInfo and RetDBInfoText.
    ''' </summary>
    Friend Sub DbaseInsertArticleReference(ByVal Fields As Dictionary(Of String, Object), ByVal DbaseInfo As QDVDatabaseInfo, ByVal Taskindex As String, ByVal LineNrs As List(Of Integer), ByVal SingleRow As Boolean, Optional ByVal Implicit As Boolean = False)
        Try
            Me.frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertReferences, GetPositionInfo(), True)
            Dim RetDBInfoText As String = ""
            Dim RetDBInfo As QDVDatabaseInfo = Nothing
            ' And does not short-circuit, so InsertReference always runs. The rollback branch is
            ' taken only when it fails for a single row; when several rows are processed, a False
            ' result still goes to the commit branch.
            If Not clUndo.InsertReference(Taskindex, LineNrs, Fields, DbaseInfo, RetDBInfo, RetDBInfoText) And SingleRow Then
                clUndo.RollBackTransaction()
                If Not Implicit Then
                    ' Without a caller-supplied database, the lookup dialog is opened on the
                    ' database and reference text that InsertReference reported back.
                    If DbaseInfo Is Nothing Then
                        Me.DbaseFindCurrentRow(RetDBInfo, True, RetDBInfoText, False)
                    Else
                        Me.DbaseFindCurrentRow(DbaseInfo, True, "", False)

                    End If
                Else
                    ' Implicit insertions never open the lookup dialog; at most they show a
                    ' warning, and only when the editing option flag is set.
                    If estimate.EditingOptions.GetFlag(clEditingOptions.FL.ShowMessageHiddenReference) Then
                        MsgBox(String.Format(My.Resources.Resources.TheReferenceCouldNotBeFound, RetDBInfoText), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    End If
                End If
            Else
                clUndo.CommitTransaction(Nothing)
                ' The selection row serves as the starting point for GetRowWithLineNr, which maps
                ' each line number back to a sheet row.
                Dim old_SP_row As Integer = wbView.RangeSelection.Row
                Dim New_SP_Row As Integer
                For Each LineNr As Integer In LineNrs
                    ' We could use return value of undo, but a bit easier this way
                    New_SP_Row = GetRowWithLineNr(old_SP_row, LineNr)
                    ' A line number with no matching sheet row (negative result) is skipped rather
                    ' than refreshed.
                    If New_SP_Row >= 0 Then AdaptChangedRow(Taskindex, LineNr, New_SP_Row, False)
                Next
            End If

        Catch ex As QDAPIException
            ' When inserting multiple references it's possible we try inserting a Set-reference
            clUndo.RollBackTransaction()
            ' Error 30176 is reduced to a warning only for implicit insertions; any other API
            ' error, or an explicit insertion, goes to MyError.
            If ex.ContainsErrorNumber(30176) AndAlso Implicit Then ' The Article Database could not be opened -> Just a warning
                MsgBox(My.Resources.Resources.ArticleDatabaseCouldNotBeOpened, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Else
                MyError(ex, True)
            End If

        Catch ex As Exception
            clUndo.RollBackTransaction()
            ' With no database info, the exception is rethrown so the caller handles it after the
            ' rollback.
            If DbaseInfo Is Nothing Then
                Throw
            Else
                MyError(ex, True)
            End If
        Finally
            ' Runs on every exit path, including the rethrow above, so the BOQ is re-protected
            ' even on failure.
            Me.frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Selects the rows of the set that starts at row, across the active column and the next one,
    ''' and returns the set's line count as reported by the estimate.
    ''' </summary>
    Private Function SelectEntireSet(ByVal row As Integer) As Integer
        Dim myrow As Integer = row
        Dim depthcol As Integer = VarColsMinutes("SetDepth").SystemPositionOfField
        Dim actcellintdepth As Integer = CType(wsheet.Cells(row, depthcol).Value, Integer)
        Dim actdepth As Integer = actcellintdepth

        ' Single-clicking on the '+' will not select the entire set
        If wsheet.Cells(row, 0).Text = My.Resources.Resources.General_SymbolPlus OrElse actcellintdepth = 0 Then
            wbView.RangeSelection = wsheet.Cells(row, wbView.ActiveCell.Column, row, wbView.ActiveCell.Column + 1)
        Else
            Do
                myrow += 1
                Dim newdepth As Integer = CType(wsheet.Cells(myrow, depthcol).Value, Integer)
                ' Stops at the first row that is not deeper than the start or that jumps more than
                ' one level past the previous row. Example: start depth 1, then rows of depth 2,
                ' 3, 2, 1; the walk stops on the depth-1 row, and the selection covers the start
                ' row plus three rows.
                If newdepth <= actcellintdepth Or newdepth > actdepth + 1 Then Exit Do
                actdepth = newdepth
            Loop
            wbView.RangeSelection = wsheet.Cells(row, wbView.ActiveCell.Column, myrow - 1, wbView.ActiveCell.Column + 1)
        End If
        Dim TaskId As String = GetTaskId(row)
        Dim Il As String = GetLineNr(row)
        Return CInt(estimate.GetLastLineOfSet(actcellintdepth, TaskId, CInt(Il)) - CDbl(Il) + 1)
    End Function
    ''' <summary>
    ''' Inserts set (group) references for each line number. Either DbaseInfo names the group
    ''' database, or each reference carries a prefix that is looked up in the estimate's prefix
    ''' list. Passing TheReferenceOfSet replaces the reference and quantity otherwise read from each
    ''' row.
    ''' </summary>
    Friend Sub DbaseInsertSetReference(ByVal DbaseInfo As QDVDatabaseInfo, ByVal Taskindex As String, ByVal LineNrs As List(Of Integer), ByVal SingleRow As Boolean, Optional ByVal Implicit As Boolean = False, Optional ByVal ForInsertionFromUserAPI As Boolean = False, Optional ByVal TheReferenceOfSet As String = "", Optional ByVal TheQuantityOfSet As Double = 0)
        Dim db As GroupDatabase = Nothing

        Dim GroupDatabases As New Dictionary(Of String, GroupDatabase)
        Dim DatabaseList As New Dictionary(Of String, QDVDatabaseInfo)
        ' This call comes before the Try, so a failure here propagates without starting the undo
        ' transaction or unprotecting the BOQ.
        If DbaseInfo IsNot Nothing Then
            db = estimate.MyAPI.OpenGroupDatabase(DbaseInfo, False)
        Else
            DatabaseList = estimate.GetPrefixList ' the key contains the prefix, the associated data is the database Info
        End If

        Try
            Me.frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertReferences, GetPositionInfo(), True)
            Dim actRow As Integer = wbView.RangeSelection.Row
            ' Only line numbers greater than prevLinenr are processed. prevLinenr is passed to
            ' CreateGroups and feeds the shift applied to later line numbers.
            Dim prevLinenr As Integer = 0
            For is_row As Integer = 0 To LineNrs.Count - 1
                Dim rowNr As Integer = LineNrs(is_row)
                If rowNr > prevLinenr Then
                    If Not ForInsertionFromUserAPI Then
                        ' actRow is both the search hint and the result, so each lookup starts
                        ' from the row found for the previous line.
                        actRow = GetRowWithLineNr(actRow, rowNr)
                        ' A missing row aborts the whole call: all work done in this transaction
                        ' is rolled back and the view is repainted.
                        If actRow = -1 Then
                            MsgBox("Development Info: The currentrow could not be found!", MsgBoxStyle.Exclamation, "")
                            clUndo.RollBackTransaction()
                            RepaintView(False)
                            If ActualViewType = ViewType.Hat Then
                                frmEstimate.RepaintTreeView4()
                            End If
                            Exit Sub
                        End If
                    End If
                    Dim Reference As String = ""
                    Dim Quantity As Double = 1
                    ' Without an explicit reference, the row's Reference is used, falling back to
                    ' its Description when empty, along with its Quantity.
                    If TheReferenceOfSet = "" Then
                        Dim Fields As New Dictionary(Of String, Object)
                        Fields.Add("Description", Nothing)
                        Fields.Add("Reference", Nothing)
                        Fields.Add("Quantity", Nothing)

                        estimate.GetRowInfo(Taskindex, rowNr, QDAPI.Estimate.GetRowInfoMode.RowInfo, Fields, MinutesGrouped, 0, True, True)
                        Reference = CStr(Fields("Reference"))
                        If Reference = "" Then Reference = CStr(Fields("Description"))
                        Quantity = CDbl(Fields("Quantity"))
                    Else
                        Reference = TheReferenceOfSet
                        Quantity = TheQuantityOfSet
                    End If

                    If Reference <> "" Then
                        ' Upper-cased to match the Upper(Reference) comparison in the query below.
                        Reference = Reference.ToUpper
                        ' Find the info of the database:
                        Dim DatabaseNr As QDVDatabaseInfo = Nothing
                        Dim EntireSetInt As Integer = 1
                        If DbaseInfo Is Nothing Then
                            ' Without fixed database info, the reference must have exactly one
                            ' dot: "AB.X1" gives prefix "AB" and reference "X1". "X1" or "AB.X.1"
                            ' is skipped silently.
                            Dim PreRef() As String = Reference.Split("."c)
                            If PreRef.Length = 2 Then
                                Dim Prefix = PreRef(0)
                                Reference = PreRef(1)
                                Dim AssociatedData As QDVDatabaseInfo
                                If DatabaseList.ContainsKey(Prefix) Then
                                    AssociatedData = DatabaseList(Prefix)
                                Else
                                    Continue For
                                End If

                                DatabaseNr = AssociatedData
                                ' Only databases whose name ends in .grp, in any case, are used
                                ' for sets; any other prefix skips the row.
                                If Not DatabaseNr.Name.ToLower.EndsWith(".grp") Then Continue For

                                If Not ForInsertionFromUserAPI Then
                                    ' Selection happens before the database is opened and is not
                                    ' undone if the open then fails.
                                    EntireSetInt = SelectEntireSet(actRow)
                                End If

                                ' Each prefix is opened at most once per call and cached; the
                                ' Finally block closes every cached database.
                                If Not GroupDatabases.ContainsKey(Prefix) Then
                                    Try
                                        Dim NewDbase As GroupDatabase = estimate.MyAPI.OpenGroupDatabase(DatabaseNr, False)
                                        GroupDatabases.Add(Prefix, NewDbase)
                                    Catch ex As Exception
                                        ' The warning tells apart a file that exists but cannot be
                                        ' opened from one that is missing. Either way the row is
                                        ' skipped and the loop continues.
                                        If IO.File.Exists(DatabaseNr.FullName) Then
                                            MsgBox(String.Format(My.Resources.Resources.TheDatabaseCannotBeOpened, DatabaseNr.FullName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                        Else
                                            MsgBox(String.Format(My.Resources.Resources.TheDatabaseDoesNotExit, DatabaseNr.FullName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                        End If
                                        Continue For
                                    End Try
                                End If
                            Else
                                Continue For
                            End If
                        Else
                            DatabaseNr = DbaseInfo
                            If Not ForInsertionFromUserAPI Then
                                EntireSetInt = SelectEntireSet(actRow)
                            End If
                        End If

                        Dim ds As New DataSet
                        ' Single quotes in the reference are doubled so they stay inside the SQL
                        ' string literal. Only the first matching row is used below.
                        Dim da As DbDataAdapter = DatabaseNr.ConnectionManager.CreateDataAdapter("Select * from Groups Where Upper(Reference) = '" & Reference.Replace("'", "''") & "'")
                        da.Fill(ds)
                        da.Dispose()

                        ' No match: for a single row, an implicit call may only warn, while an
                        ' explicit one opens the lookup dialog. With several rows, a message is
                        ' shown and the loop goes on.
                        If ds.Tables(0).Rows.Count = 0 Then
                            If SingleRow Then
                                If Implicit Then
                                    ' Sets cannot be inserted implicitly
                                    If estimate.EditingOptions.GetFlag(clEditingOptions.FL.ShowMessageHiddenReference) Then
                                        MsgBox(String.Format(My.Resources.Resources.TheReferenceCouldNotBeFound, Reference), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    End If
                                Else
                                    Me.DbaseFindCurrentRow(DatabaseNr, True, Reference, False)
                                End If
                            Else
                                MsgBox(String.Format(My.Resources.Resources.TheReferenceHasNotBeenFound, Reference), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            End If
                        Else
                            Dim myRow As DataRow = ds.Tables(0).Rows(0)
                            ' The set is stored as compressed workbook bytes. They are inflated
                            ' and opened in memory with SpreadsheetGear so its defined names can
                            ' be inspected.
                            Dim TheByteSet() As Byte = CType(myRow.Item("SetImage"), Byte())
                            Dim newBytes() As Byte = estimate.MyAPI.InflateByteArray(TheByteSet)
                            Dim NoInputsBook As IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(System.Windows.Forms.Application.CurrentCulture).Workbooks.OpenFromMemory(newBytes)

                            Dim hasInputs As Boolean = False
                            ' A set needs user input if any worksheet has a QDV_System_VisibleArea
                            ' name that refers to a range.
                            For Each sheet As IWorksheet In NoInputsBook.Worksheets
                                Dim myName As IName = sheet.Names.Item("QDV_System_VisibleArea")
                                If myName IsNot Nothing AndAlso myName.RefersToRange IsNot Nothing Then
                                    hasInputs = True
                                    Exit For
                                End If
                            Next

                            ' Sets that need input are never inserted here. A single row opens the
                            ' dialog on that reference; with several rows, only a message is
                            ' shown.
                            If hasInputs Then
                                ' The dialog needs input
                                If SingleRow Then
                                    Me.DbaseFindCurrentRow(DatabaseNr, True, CStr(myRow.Item("Reference")), True)
                                Else
                                    MsgBox(String.Format(My.Resources.Resources.TheReferenceNeedsInput, myRow.Item("Reference")), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                End If
                            Else
                                ' Builds a one-article image from the Groups row, carrying the
                                ' quantity chosen above and the database's path number and name.
                                Dim newArticle As New ArticlesImage, anArt As New ArticlesImage.ArticlesImg
                                anArt.Description = CStr(myRow("Description"))
                                anArt.Reference = CStr(myRow("Reference"))
                                anArt.Manufacturer = CStr(myRow("Manufacturer"))
                                anArt.UserDefinedField = CStr(myRow("UserDefinedField"))
                                anArt.Family = CStr(myRow("Family"))
                                anArt.Quantity = Quantity
                                anArt.RowID = CLng(myRow("RowID"))
                                anArt.Path = DatabaseNr.PathNo
                                anArt.DatabaseName = DatabaseNr.Name
                                newArticle.Articles.Add(anArt)
                                If Not ForInsertionFromUserAPI Then
                                    ' UI calls pass prevLinenr and repaint on failure, while API
                                    ' calls pass -1 and only roll back. Either failure rolls back
                                    ' every set inserted earlier in this call.
                                    If Not CreateGroups(newArticle, Taskindex, rowNr, True, prevLinenr, True, False, True, False) Then
                                        clUndo.RollBackTransaction()
                                        RepaintView(False)
                                        If ActualViewType = ViewType.Hat Then
                                            frmEstimate.RepaintTreeView4()
                                        End If
                                        Exit Sub
                                    End If
                                Else
                                    If Not CreateGroups(newArticle, Taskindex, rowNr, False, -1, True, False, True, False) Then
                                        clUndo.RollBackTransaction()
                                        Exit Sub
                                    End If
                                End If

                                If Not ForInsertionFromUserAPI Then
                                    If is_row < LineNrs.Count - 1 Then
                                        Dim LineNrAdd As Integer = (prevLinenr - LineNrs(is_row)) - (EntireSetInt - 1)
                                        For i As Integer = is_row + 1 To LineNrs.Count - 1
                                            LineNrs(i) += LineNrAdd
                                        Next
                                    End If
                                Else
                                    ' API insertions do not track sheet rows, so the selection
                                    ' simply collapses back to the active cell.
                                    wbView.RangeSelection = wbView.ActiveCell
                                End If

                            End If
                        End If
                    End If
                End If
            Next
            ' One commit covers every set inserted in the loop, so a single undo step reverts them
            ' all.
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            If DbaseInfo Is Nothing Then
                Throw
            Else
                MyError(ex, True)
            End If
        Finally
            ' Runs on every exit path, including the early Exit Sub returns, so every opened
            ' database is closed.
            If db IsNot Nothing Then db.Close()
            For Each FollowingPrefix As String In GroupDatabases.Keys
                GroupDatabases(FollowingPrefix).Close()
            Next
            Me.frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full file path of the database recorded on the selected row, or "" after a
    ''' warning. The path index and file name are also returned through the ByRef parameters.
    ''' </summary>
    Friend Function GetDatabase(Optional ByRef path As Integer = 0, Optional ByRef filename As String = "") As String
        Dim row As Integer = wbView.RangeSelection.Row
        path = CInt(Cells(row, VarColsMinutes.Item("DatabasePath").SystemPositionOfField).Number)
        ' Only path indexes 1 to 100 are accepted; anything else, including an empty cell read as
        ' 0, means the row has no database.
        If path < 1 Or path > 100 Then
            ' No valid path
            MsgBox(My.Resources.Resources.Minutes_Msg_SelectedRowHasNoDbase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return ""
        End If
        Dim Directory As String = estimate.MyAPI.GetDatabasePath(path, False, False)
        filename = Cells(row, VarColsMinutes.Item("DatabaseSource").SystemPositionOfField).Text
        If QDVDatabaseInfo.Exists(Directory, filename) Then
            Return Directory & filename
        Else
            ' Remote locations get no fallback search; a missing file there ends with a warning.
            If QdvDatabasePath.IsRemotePath(Directory) Then
                MsgBox(My.Resources.Resources.Minutes_Msg_DatabaseDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return ""
            Else
                ' search for a more recent database with a different timestamp
                If Not Directory.EndsWith("\") Then Directory = Directory & "\"
                ' For a local directory, the latest matching database is searched for, based on
                ' the recorded file name. The filename output is updated even if that file then
                ' fails the existence check.
                Dim LatestDatabase As String = QDAPI.Common.GetLatestDatabaseInDirectory(Directory & filename)
                filename = IO.Path.GetFileName(LatestDatabase)
                If QDVDatabaseInfo.Exists(Directory, filename) Then
                    Return Directory & filename
                Else
                    MsgBox(My.Resources.Resources.Minutes_Msg_DatabaseDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return ""
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Drag data carries the workbook view itself under the DragMinutesCell format, so a drop
    ''' target reads the source view rather than copied cell values.
    ''' </summary>
    Friend Function GetDragObject() As DataObject
        Dim retObject = New DataObject
        Dim df As DataFormats.Format = DataFormats.GetFormat(MelneRia.DragDrop.DragMinutesCell)
        retObject.SetData(df.Name, wbView)
        Return retObject
    End Function


End Class
End Namespace
