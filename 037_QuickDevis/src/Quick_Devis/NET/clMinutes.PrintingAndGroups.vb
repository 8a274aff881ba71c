' Finds where a task's rows sit in the minutes grid, prints or previews one task, records selected
' rows as a set in a chosen database, and moves a whole task into the estimate's own database. Row
' lookups rely on line numbers: 0 marks a header row and -1 a totals row. Print, PrintPreview and
' GetWorkSheetCallBack all go through SetPageSetup. SetPageSetup copies the workbook, hides every
' row outside the active task and applies the page settings; when it is given none, it loads the
' stored settings or creates defaults. The group and move operations read the active selection and
' hand the real work to the estimate and undo objects.
Imports Microsoft.office.interop
Imports System.linq
Imports clTaxes
Imports System.ComponentModel

Imports SpreadSheetGear
Imports SpreadSheetGear.Drawing
Imports newColorsAndBorders
Imports fastMath
Imports newstuff

Imports OurPageSettings = Elegant.Ui.QDV.OurPageSettings

Imports System.Data.SQLite
Imports sharedDrawings
Imports LorsaTro.Common

Imports LorsaTro.Data

Namespace Quick_Devis.NET
Partial Class clMinutes
    Implements MelneRia.IEditColumns


#Region "Variables"

#End Region

#Region "Row information"
    ''' <summary>
    ''' Sets minrow to the first row after the task's header rows and maxrow to the task's last
    ''' content row. Both ByRef values stay unchanged when the task of the row is not loaded.
    ''' Example: a task starting at row 10 with 2 header rows gives minrow 12, and if its totals row
    ''' is 20 then maxrow is 19.
    ''' </summary>
    Private Sub GetMinMaxRow(ByVal row As Integer, ByRef minrow As Integer, ByRef maxrow As Integer)
        Dim taskId1 As String
        taskId1 = GetTaskId(row)
        Dim mytask As New LoadedTaskInfo
        If TasksLoadedContainsKey(taskId1, mytask) Then
            minrow = mytask.row + mytask.nrRowsInHeader
            If ActualViewType = ViewType.Database Then
                maxrow = LastRow - 1 ' row number where total is
            Else
                If MinutesShowTotal Then
                    maxrow = GetRowWithTotals(minrow) - 1
                Else
                    ' Without a totals row, the end is found by scanning forward from the given
                    ' row, not from minrow, until the task id changes; if it never changes, the
                    ' range runs to LastRow.
                    For z As Integer = row To LastRow
                        If GetTaskId(z) <> taskId1 Then
                            maxrow = z - 1
                            GoTo eindegetminmax
                        End If
                    Next
                    maxrow = LastRow
                End If
            End If
eindegetminmax:
        End If
    End Sub

#End Region

#Region "Display and printing"
    ''' <summary>
    ''' Returns an empty string when the database-source cell is Nothing, so callers can compare
    ''' text without a null check.
    ''' </summary>
    Private Function GetDbaseSource(ByVal row As Integer) As String
        Dim StrGetDbSource As String = ""
        If Cells(row, ColDbase) Is Nothing Then
            StrGetDbSource = ""
        Else
            StrGetDbSource = Cells(row, ColDbase).Text
        End If
        Return StrGetDbSource
    End Function

    ''' <summary>
    ''' Returns -2 when the first row is hidden by the display option. Otherwise it walks upward to
    ''' the nearest row with line number 0, and returns -1 if row 1 is passed without finding one.
    ''' </summary>
    Private Function GetRowWithHeader(ByVal row As Integer) As Integer
        If Not MinutesShowFirstRow Then Return -2
        For z As Integer = row To 1 Step -1
            If GetLineNr(z) = 0 Then
                Return z
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Walks downward to the first row whose line number is -1, the totals marker, and returns -1
    ''' if LastRow is passed without finding one.
    ''' </summary>
    Private Function GetRowWithTotals(ByVal row As Integer) As Integer

        For z As Integer = row To LastRow
            If GetLineNr(z) = -1 Then
                Return z
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Searches only from the given row to the task's maxrow. Reaching a totals row (line number
    ''' -1) ends the search with -1, so a line number past the totals is never matched.
    ''' </summary>
    Private Function GetRowWithLineNr(ByVal row As Integer, ByVal LineNr As Integer) As Integer
        Dim minrow As Integer = 0, maxrow As Integer = 0
        GetMinMaxRow(row, minrow, maxrow)
        For z As Integer = row To maxrow
            Dim ActLineNr As Integer = GetLineNr(z)
            If ActLineNr = -1 Then Return -1
            If ActLineNr = LineNr Then
                Return z
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The printable copy comes from SetPageSetup. The Finally block closes the copy's workbooks
    ''' and disposes its view even when printing throws. Nothing is printed when the active task is
    ''' not found in the grid.
    ''' </summary>
    Friend Sub Print(ByVal landscape As Boolean)

        Dim wbView2 As SpreadsheetGear.Windows.Forms.WorkbookView = SetPageSetup(Nothing) ' seemed to be required to avoid memory triggered tears... update to SpreadSheet2014

        If wbView2 IsNot Nothing Then
            Try
                wbView2.Print(SpreadsheetGear.Printing.PrintWhat.Sheet, True)
            Finally
                wbView2.ActiveWorkbookSet.Workbooks.Close()
                wbView2.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same lifecycle as Print: preview the temporary copy, then close and dispose it whatever
    ''' happens.
    ''' </summary>
    Friend Sub PrintPreview(ByVal landscape As Boolean)

        Dim wbView2 As SpreadsheetGear.Windows.Forms.WorkbookView = SetPageSetup(Nothing) ' seemed to be required to avoid memory triggered tears... update to SpreadSheet2014

        If wbView2 IsNot Nothing Then
            Try
                wbView2.PrintPreview(SpreadsheetGear.Printing.PrintWhat.Sheet)
            Finally
                wbView2.ActiveWorkbookSet.Workbooks.Close()
                wbView2.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Passes the caller's page settings through, so they are applied to the copy in place of the
    ''' stored ones.
    ''' </summary>
    Friend Function GetWorkSheetCallBack(ByVal Name As String, ByVal PageSettings As Elegant.Ui.QDV.OurPageSettings) As SpreadSheetGear.IWorksheet

        Return SetPageSetup(PageSettings).ActiveWorksheet
    End Function
    Friend Function AutoPreviewAllowedCallback() As Boolean
        ' We allow auto preview of the minutes if (a) we are in the mode at the start of a new branch (tasks # chapters) or (b) the minutes of the showing chapter contain fewer than 1000 rows
        Const MaxRowsAutoPreview As Integer = 1000

        ' case (a):
        Dim LastTaskOfBranch As String = GetLastTaskOfBranchOfActualTask()
        If TasksLoaded.ContainsKey(LastTaskOfBranch) Then Return True ' so this is case (a)

        ' Case (b):
        Dim ChapterOfActualTask As String = QDAPI.CommonFunctions.GetSignificantPart(ActualTaskIndex)
        ' The LIKE pattern is the chapter's significant part followed by "%". Every task whose
        ' index starts with that prefix in the current progress statement is therefore counted,
        ' not only the active task.
        Using CountCommand As New SQLiteCommand("Select Count(*) From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND Taskindex Like @TaskPattern", estimate.EstimateConnection)
        CountCommand.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        CountCommand.Parameters.AddWithValue("@TaskPattern", ChapterOfActualTask & "%")
        Dim CountRowsMins As Integer = CInt(CountCommand.ExecuteScalar)
        ' A strict comparison: 999 rows allows auto preview, and 1000 rows refuses it.
        Return CountRowsMins < MaxRowsAutoPreview
        End Using

    End Function

    ''' <summary>
    ''' The settings are saved in the estimate only when the user profile enables it. They are
    ''' applied to the worksheet in every case.
    ''' </summary>
    Friend Sub StorePageSettings(ByVal worksheet As IWorksheet, ByVal PageSettings As Elegant.Ui.QDV.OurPageSettings)
        If estimate.UserProfile.PageSettings Then
            Dim serialized As String = PageSettings.Serialize()
            estimate.SetInformation("Minutes_PageSettings", 0, serialized, True, True)
        End If
        PageSettings.SetPageSettings(worksheet, estimate.FullPathOnDisk)

    End Sub

    ''' <summary>
    ''' A failed read is swallowed and leaves the string empty, which falls through to the defaults.
    ''' The defaults are then stored right away, so the next call deserializes them instead of
    ''' rebuilding them.
    ''' </summary>
    Friend Function GetPageSettings() As Elegant.Ui.QDV.OurPageSettings
        Dim storedSettings As String = ""
        Try
            storedSettings = estimate.GetInformationText("Minutes_PageSettings", True)
        Catch ex As Exception
        End Try
        Dim PageSettings As Elegant.Ui.QDV.OurPageSettings
        If storedSettings <> "" Then
            PageSettings = Elegant.Ui.QDV.OurPageSettings.Deserialize(storedSettings)
        Else
            PageSettings = New Elegant.Ui.QDV.OurPageSettings()
            PageSettings.Landscape = True
            PageSettings.FitToPages = True
            PageSettings.FitToPagesWide = 1
            PageSettings.FitToPagesTall = 0
            PageSettings.CenterHeader = My.Resources.Resources.Print_MinutesTask
            PageSettings.LeftFooter = MdlCommonQDV.LeftFooter
            PageSettings.CenterFooter = MdlCommonQDV.CenterFooter
            PageSettings.RightFooter = MdlCommonQDV.Rightfooter
            Dim settings As String = PageSettings.Serialize()
            estimate.SetInformation("Minutes_PageSettings", 0, settings, True, True)
        End If
        Return PageSettings
    End Function

    ''' <summary>
    ''' Builds a separate, print-only copy so hiding rows and changing borders never touch the live
    ''' sheet. Row positions are found on the live grid, which is valid because the copy is an exact
    ''' save of it.
    ''' </summary>
    Friend Function SetPageSetup(ByVal Pagesettings As Elegant.Ui.QDV.OurPageSettings) As SpreadsheetGear.Windows.Forms.WorkbookView
        Dim HasSubChapters As Boolean
        HasSubChapters = EnsureHavingCompleteBranch() ' if we are showing a whole chapter, its subchapters are part of the minutes show

        ' make a readonly copy of the active workbook
        Dim MemStream As Byte() = wbView.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Dim wbView2 As New SpreadsheetGear.Windows.Forms.WorkbookView
        wbView2.BackgroundCalculation = False
        wbView2.ActiveWorkbookSet.Workbooks.Close()

        Dim Wb As IWorkbook = wbView2.ActiveWorkbookSet.Workbooks.OpenFromMemory(MemStream)
        wbView2.ActiveWorkbook = Wb

        Dim Taskbegin As Integer = -1
        Dim TaskEinde As Integer = -1
        ' determine firstrow en last row
        For r As Integer = 1 To LastRow
            If Cells(r, ColTaskId).Text = ActualTaskIndex Then
                Taskbegin = r

                Exit For
            End If
        Next

        If Taskbegin = -1 Then
            Return Nothing
        End If

        Dim TaskIdSig As String = QDAPI.CommonFunctions.GetSignificantPart(ActualTaskIndex)

        ' With subchapters, the range continues while the task id starts with the significant
        ' part; without them, it continues while the id matches exactly. Example: the task begins
        ' at row 5 and row 10 is the first non-matching row, so TaskEinde is 9.
        For r As Integer = Taskbegin To LastRow
            If (HasSubChapters AndAlso Not Cells(r, ColTaskId).Text.StartsWith(TaskIdSig)) OrElse (Not HasSubChapters AndAlso Cells(r, ColTaskId).Text <> ActualTaskIndex) Then
                TaskEinde = r - 1
                Exit For

            End If
        Next
        ' No non-matching row before LastRow means the task runs to the end of the sheet.
        If TaskEinde = -1 Then
            TaskEinde = LastRow
        End If
        Dim printSheet As IWorksheet = Wb.Worksheets(0)

        ' The copy is unprotected so that the row hiding and border changes below are allowed.
        printSheet.Unprotect("")

        ' Hiding starts at row index 2, so the two rows used as print titles stay visible above
        ' the task.
        If Taskbegin > 2 Then printSheet.Cells(2, 0, Taskbegin - 1, 0).entirerow.Hidden = True
        If TaskEinde < LastRow Then printSheet.Cells(TaskEinde + 1, 0, LastRow, 0).entirerow.Hidden = True

        ' The print area runs from column index 1 to Maxcol and down to the task's last row, so
        ' column 0 is left out.
        Dim myRg As IRange = printSheet.Cells(0, 1, TaskEinde, CInt(Maxcol))
        myRg.Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.None
        myRg.Borders(BordersIndex.EdgeLeft).Color = SpreadsheetGear.Colors.Black
        With printSheet.PageSetup
            .PrintArea = myRg.Address
            .printTitleRows = "$1:$2"
        End With

        If Pagesettings Is Nothing Then
            Pagesettings = GetPageSettings()
        End If
        Pagesettings.SetPageSettings(printSheet, estimate.FullPathOnDisk)

        ' Restores a saved bottom task index if one was stored and it differs from the current
        ' one, then repaints. SavedTaskIndexBottom is always cleared on this path.
        If SavedTaskIndexBottom <> "" AndAlso SavedTaskIndexBottom <> TaskindexBottom Then
            TaskindexBottom = SavedTaskIndexBottom
            RepaintView(False)

        End If
        SavedTaskIndexBottom = ""
        Return wbView2

    End Function

#End Region

#Region "Group management"

    ''' <summary>
    ''' In Normal and Hat views the environment stack is reset to one fresh environment. In Database
    ''' view the selected row ID is written into the stack element at index Count - 1; a new
    ''' environment is pushed only when UseStack is set, and otherwise the method leaves before
    ''' recording the cursor position.
    ''' </summary>
    Friend Sub SetCurrentEnvironment(ByVal UseStack As Boolean)
        Dim y As Integer
        Select Case ActualViewType
            Case ViewType.Normal, ViewType.Hat
                frmEstimate.CurrentEnvironment = New frmEstimate.MyEnvironment()
                frmEstimate.EnvironmentStack.Clear()
                frmEstimate.EnvironmentStack.Push(frmEstimate.CurrentEnvironment)
            Case ViewType.Database
                frmEstimate.EnvironmentStack(frmEstimate.EnvironmentStack.Count - 1).RowIdSelectedInBase = GetRowID(wbView.ActiveCell.Row)
                If UseStack Then
                    frmEstimate.CurrentEnvironment = New frmEstimate.MyEnvironment()
                    frmEstimate.EnvironmentStack.Push(frmEstimate.CurrentEnvironment)
                    frmEstimate.CurrentEnvironment.ArticleName = frmEstimate.WantedArticleInDatabaseView
                Else
                    Exit Sub
                End If
        End Select
        frmEstimate.CurrentEnvironment.taskindex = GetTaskId(wbView.ActiveCell.Row)
        frmEstimate.CurrentEnvironment.linenumber = GetLineNrAndPosition(wbView.ActiveCell.Row, y)
        frmEstimate.CurrentEnvironment.RowID = GetRowID(wbView.ActiveCell.Row)
        ' The set's row ID and position are captured only for a single-cell selection on a
        ' quantity or set-depth column.
        If wbView.RangeSelection.CellCount = 1 AndAlso VarInfoOnPosition.ContainsKey(wbView.ActiveCell.Column) Then 'temporary solution
            Dim VarId As String = VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID
            If VarId = "QuantityPerUnit" OrElse VarId = "SetDepth" OrElse VarId = "Quantity" Then
                frmEstimate.CurrentEnvironment.RowIdOfSet = GetRowIDOfSetAndPosition(wbView.ActiveCell.Row, frmEstimate.CurrentEnvironment.PositionInSet)
            End If
        End If

        'story hardness
        If wbView.ActiveCell.Column > 0 AndAlso VarInfoOnPosition.ContainsKey(wbView.ActiveCell.Column) Then
            frmEstimate.CurrentEnvironment.HardColumn = VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID
        End If
    End Sub

    Friend Sub RecordGroup()
        Dim mytaskindex As String = ""
        Dim firstrow As Integer, row As Integer
        Dim groupjustcreated As Boolean = False
        Try
            Dim AllowEmpty As Boolean = False
            ' CheckSelection fills mytaskindex, firstrow and row. Selections that only partly
            ' cover rows from a base, or that are not minute rows, are refused before anything
            ' changes.
            Dim SelectionType As TypeOfSelection = CheckSelection(mytaskindex, firstrow, row, AllowEmpty, 0)
            Select Case SelectionType
                Case TypeOfSelection.FromBasePartial
                    MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                Case TypeOfSelection.Wrong
                    MsgBox(My.Resources.Resources.Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
            End Select
            Dim nrrows = wbView.RangeSelection.RowCount
            ' ExpandSelection can grow nrrows to include collapsed rows. A result larger than the
            ' visible selection means collapsed rows are selected, which is refused.
            ExpandSelection(mytaskindex, firstrow, nrrows)
            If nrrows > wbView.RangeSelection.RowCount Then
                MsgBox(My.Resources.Resources.Minutes_Msg_OnlyAllowedOnExpandedRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If
            Dim OriginalNrRows As Integer = wbView.RangeSelection.RowCount
            ' A partial selection is copied into a temporary task and disconnected from its base
            ' references. The set is then built from that task starting at row 1. With
            ' OriginalNrRows set to 9999, the last row passed to the set form is 9999.
            If SelectionType = TypeOfSelection.PartialMinutes Then
                estimate.CreateTemporaryTask("AAAAAAAAAAAAAAAAAAAAAAAA")
                estimate.CopyToBufferFromDetail(mytaskindex, firstrow, nrrows, 0, False, False)
                estimate.PasteFromBufferToDetail("AAAAAAAAAAAAAAAAAAAAAAAA", 1, 0, False, False, , 0, False, False, False, 0, 0)
                ' The flag makes the Finally block remove the temporary task, also after an Exit
                ' Sub or an exception inside the Try.
                groupjustcreated = True
                If DisconnectFromBase(False, False, False, True) Then
                    mytaskindex = "AAAAAAAAAAAAAAAAAAAAAAAA"
                    firstrow = 1
                    OriginalNrRows = 9999
                Else
                    MsgBox(My.Resources.Resources.NotPossibleToDisconnectAllReferences, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
            End If


            Dim frmSelectDb As New MelneRia.frmSelectDatabase(estimate.MyAPI, MelneRia.frmSelectDatabase.EAllowedDatabaseTypes.ArticleBasesAndGroupBases, True, Elegant.Ui.MainForm.MainWaitingBar, Mainform)
            frmSelectDb.AdaptToRecordArticlesOrSets()
            ' A cancelled database choice disposes the form and stops without recording anything.
            If frmSelectDb.ShowDialog <> DialogResult.OK Then
                frmSelectDb.Dispose()
                Exit Sub
            End If
            Dim mypath As Integer = frmSelectDb.myPath
            Dim MyFileName As String = frmSelectDb.MyFileName
            frmSelectDb.Dispose()
            If MyFileName = "" Then Exit Sub
            Dim FullPathAndDatabase As String = QDAPI.Common.CombineDatabasePath(estimate.MyAPI.GetDatabasePath(mypath, False, False), MyFileName)
            Dim frmCreate As New LorsaTroGroupManager.frmCreateSet(estimate.MyAPI, Mainform, FullPathAndDatabase, estimate, mytaskindex, firstrow, firstrow + OriginalNrRows - 1, QuantityRep)
            frmCreate.ShowDialog()
            Dim KeepDepth As Boolean = frmCreate.KeepDepth
            frmCreate.Dispose()
            ' When depth is kept on a non-partial selection, the first row is tagged with the
            ' database path, source and date. The displayed row is then refreshed while the BOQ is
            ' briefly unprotected.
            If KeepDepth AndAlso SelectionType <> TypeOfSelection.PartialMinutes Then
                Dim mydic As New Dictionary(Of String, Object)
                mydic.Add("DatabasePath", mypath)
                mydic.Add("DatabaseSource", MyFileName)
                mydic.Add("ArticleDate", DateAndTime.Now)
                estimate.WriteRowInfo(mydic, mytaskindex, firstrow, False, False, False, False, False, False, False, False)
                Me.frmEstimate.UnprotectBOQ()
                AdaptChangedRow(mytaskindex, firstrow, wbView.RangeSelection.Row, False)
                Me.frmEstimate.ProtectBOQ()

            End If
            ' Signals that the group database at this path has changed once the set form has
            ' closed.
            LorsaTroGroupManager.clSetManagement.GroupDBChanged(FullPathAndDatabase)
        Catch ex As Exception
            ' Any failure is reported through MyError; the temporary task is still removed by
            ' Finally.
            MyError(ex, True)
        Finally
            If groupjustcreated Then estimate.RemoveTemporaryTask("AAAAAAAAAAAAAAAAAAAAAAAA")
        End Try

    End Sub

    Friend Sub MoveEntireMinuteToDatabaseOfEstimate()
        Dim possiblerows As Integer
        ' Runs only when the estimate has its own database and the view is neither Database nor
        ' Hat.
        If Not estimate.DatabaseOfEstimate OrElse ActualViewType = ViewType.Database OrElse ActualViewType = ViewType.Hat Then Exit Sub
        Dim Lrow As Integer = GetLineNr(wsheet.WindowInfo.RangeSelection.Row)
        ' A line number below 1 (header, totals or no minute row) cannot be moved, so the user
        ' only hears a beep.
        If Lrow < 1 Then
            Beep()
            Exit Sub
        End If
        If MsgBox(My.Resources.Resources.MoveEntireTaskToBase, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Resources.MoveEntireTaskToBaseTitle) <> MsgBoxResult.Ok Then Exit Sub
        SelectAll()

        ' is there a reference?
        Dim ActualTaskId As String = GetActualTaskIndex
        Dim numberOfRows As Integer = frmEstimate.MatchingEstimate.GetNumberOfRowsForTask(ActualTaskId)
        ' A task whose single row already references an internal article is treated as already
        ' pushed to the base.
        If numberOfRows = 1 AndAlso estimate.GetReferenceToInternalArticle(ActualTaskId, 1) <> "" Then
            MsgBox(My.Resources.Resources.ContentComesFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.ContentAlreadyPushed)
            Exit Sub
        End If

        Dim ActualMinute As String = InputBox(My.Resources.Resources.GiveAShortName, My.Resources.Resources.ShortNameInDb)
        If ActualMinute = "" Then Exit Sub
        ' Asks again until the name is unused in the base; an empty answer at any prompt cancels.
        Do While CheckIfArticleExistsInBase(ActualMinute)
            MsgBox(String.Format(My.Resources.Resources.TheNameInDbAlreadyExist, ActualMinute, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.NameAlreadyExistsInBase)
            ActualMinute = InputBox(My.Resources.Resources.GiveAShortName, My.Resources.Resources.ShortNameInDb)
            If ActualMinute = "" Then Exit Sub
        Loop
        ' Zero or a negative number of movable rows aborts before the undo transaction is opened.
        possiblerows = frmEstimate.MatchingEstimate.ensureCanMoveToDbOfEstimate(ActualTaskId)
        If possiblerows <= 0 Then Exit Sub

        ' The row information is recorded first so the move can be undone. A False return or an
        ' exception rolls back the whole transaction, and only a commit marks it as successful.
        Me.clUndo.BeginTransaction(My.Resources.Resources.MoveToDatabaseOfEstimate, GetPositionInfo, True)
        Dim SuccessfulTransaction As Boolean = False
        Try
            clUndo.WriteRowInfoBegin(ActualTaskId, 1, numberOfRows, True, True)
            If Not clUndo.MoveToDatabaseOfEstimate(ActualTaskId, possiblerows, ActualMinute, 1, numberOfRows, True, 0) Then
                clUndo.RollBackTransaction()
            Else
                clUndo.CommitTransaction(Nothing)
                SuccessfulTransaction = True

            End If
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MsgBox(My.Resources.Resources.CannotMoveRowsToBase & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "")
        End Try

        ' After a successful move, a recompute of the task "YYYYYYYYYYYYYYYYYYYYYYYY" is
        ' requested, and the database tree is repainted when one exists.
        If SuccessfulTransaction Then
            estimate.ComputeTask("YYYYYYYYYYYYYYYYYYYYYYYY", False, False)
            If estimate.DbaseTree IsNot Nothing Then
                frmEstimate.RepaintTreeView3()
            End If
        End If
        ' The view is repainted whether or not the move succeeded.
        RepaintView(False)
        If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

    End Sub

#End Region

End Class
End Namespace
