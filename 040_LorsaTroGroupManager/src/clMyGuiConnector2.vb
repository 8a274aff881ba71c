' Guards a workbook whose first two sheets are fixed: index 0 is the article sheet and index 1 the
' data sheet. Delete, move, lock, merge and unmerge commands refuse these two sheets with a
' message. Cell formatting on them is limited to number formats, and inserting or moving never
' places a sheet among them. Importing accepts only a workbook whose first two sheets carry those
' names; it then closes the current workbook, restarts undo and lets the form adapt its global
' variables. Width commands restore the sheet's previous protection state.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports MelneRia.QData

Public Class clMyGuiConnector2
    Inherits clGuiConnector

    ''' <summary>
    ''' Form passed on to the search dialogs and refreshed after an import; its myAPI feeds the base
    ''' constructor.
    ''' </summary>
    Dim frmSetManager As frmSetManager

    ''' <summary>
    ''' Connects a sheet of the set manager to the ribbon; exports go through the temporary workbook
    ''' XLTempSets.xlsx.
    ''' </summary>
    Public Sub New(ByVal mainform As Elegant.Ui.MainForm, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2, ByVal frmSetManager As frmSetManager)
        MyBase.New(frmSetManager.myAPI, mainform, wbview, clUndo, "XLTempSets.xlsx")
        Me.frmSetManager = frmSetManager
    End Sub

    Public Overrides Function DeleteSheet() As Boolean
        ' Tabs 0 and 1 can never be deleted. The message is shown and False is returned without
        ' calling the base.
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.CannotDeleteArticleOrDataSheet, MsgBoxStyle.Exclamation)
            Return False
        Else
            Return MyBase.DeleteSheet()
        End If
    End Function

    Public Overrides Sub InsertSheet()
        ' When the article sheet is active, the data sheet is activated first so the base insert
        ' does not act on sheet 0.
        If wbview.ActiveTabIndex = 0 Then
            wbview.ActiveTabIndex = 1
        End If
        MyBase.InsertSheet()
    End Sub

    Public Overrides Function MoveSheet_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs) As Boolean
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.CannotMoveArticleOrDataSheet, MsgBoxStyle.Exclamation)
            Return False
        Else
            Dim sheets As New List(Of String)
            ' Only visible sheets from index 2 on, other than the active one, become targets, so
            ' the article and data sheets are never offered.
            For Each shee As IWorksheet In wbview.ActiveWorkbook.Worksheets
                If shee.Visible = SheetVisibility.Visible And Not shee Is wbview.ActiveWorksheet And shee.Index >= 2 Then         'only for non empty sheets
                    sheets.Add(shee.Name)
                End If
            Next
            ' The move-to-end entry is always the last item of the list.
            sheets.Add((My.Resources.Resources.Formatting_MoveToEnd))
            Dim frmMoveSheet As New frmMoveSheet(sheets)
            If frmMoveSheet.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If frmMoveSheet.SelectedSheet = My.Resources.Resources.Formatting_MoveToEnd Then
                    ' With no other listed sheet, the active sheet is already the last one.
                    If sheets.Count < 2 Then
                        frmMoveSheet.Dispose()
                        Return False
                    End If
                    ' The end entry sits at Count - 1, so Count - 2 is the last real sheet. With
                    ' {S3, S5, end}, Count is 3, and the active sheet is moved after S5.
                    Dim stringlast As String = sheets(sheets.Count - 2)             'last sheet in the view
                    wbview.ActiveWorksheet.MoveAfter(wbview.ActiveWorkbook.Worksheets(stringlast))
                Else
                    ' Any other choice moves the active sheet directly before the named sheet.
                    wbview.ActiveWorksheet.MoveBefore(wbview.ActiveWorkbook.Worksheets(frmMoveSheet.SelectedSheet))
                End If
                ChangesDone = True
                frmMoveSheet.Dispose()
                Return True
            Else
                frmMoveSheet.Dispose()
                Return False
            End If
        End If
    End Function

    Public Overrides Sub LockUnlockCells_DataChanged(ByVal Locked As Boolean)
        ' Lock, merge, center-across and unmerge all refuse the first two sheets with a message;
        ' otherwise they defer to the base.
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.CannotLockOrUnLockCellsInArticleSheet, MsgBoxStyle.Exclamation)
        Else
            MyBase.LockUnlockCells_DataChanged(Locked)
        End If
    End Sub

    Public Overrides Sub MergeAndCenter_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MergeOfCellsNotAllowedInArticleSheet, MsgBoxStyle.Exclamation)
        Else
            MyBase.MergeAndCenter_Executed(sender, e)
        End If
    End Sub

    Public Overrides Sub MergeCells_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MergeOfCellsNotAllowedInArticleSheet, MsgBoxStyle.Exclamation)
        Else
            MyBase.MergeCells_Executed(sender, e)
        End If
    End Sub

    Public Overrides Sub CenterAcross_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MergeOfCellsNotAllowedInArticleSheet, MsgBoxStyle.Exclamation)
        Else
            MyBase.CenterAcross_Executed(sender, e)
        End If
    End Sub

    Public Overrides Sub UnmergeCells_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If wbview.ActiveTabIndex < 2 Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MergeOfCellsNotAllowedInArticleSheet, MsgBoxStyle.Exclamation)
        Else
            MyBase.UnmergeCells_Executed(sender, e)
        End If
    End Sub

    Protected Overrides Sub ImportFromExcel(ByVal Filename As String, ByVal MessageBeforeImport As Boolean)
        Dim NewWorkbook As IWorkbook
        Dim thisWorkbook As IWorkbook

        ' A missing file ends the import without any message.
        If IO.File.Exists(Filename) Then
            If MessageBeforeImport Then
                If QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.DoYouWantToImportExcelFile, vbCrLf, Filename), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Warning, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If
            thisWorkbook = wbview.ActiveWorkbook
            NewWorkbook = Utility.OpenWbookFromFile(wbview, Filename)
            ' A workbook that could not be opened leaves the current one untouched.
            If NewWorkbook Is Nothing Then
                Exit Sub                        'no file or sheets found satisfying criteria
            End If
            'check for at least two sheets in the file, named as the article sheet and the data sheet
            If NewWorkbook.Worksheets.Count < 2 OrElse NewWorkbook.Worksheets(0).Name <> My.Resources.Resources.SheetNameArticles OrElse NewWorkbook.Worksheets(1).Name <> My.Resources.Resources.SheetNameData Then
                QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.WeExpectArticleAndDataSheet, My.Resources.Resources.SheetNameArticles, My.Resources.Resources.SheetNameData, vbCrLf, Filename), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                NewWorkbook.Close()
                ' When the import was announced by the question, a copy of the rejected file is
                ' written beside it with "1" added to the base name, overwriting any earlier copy.
                ' For example, Sets.xlsx is copied to Sets1.xlsx.
                If MessageBeforeImport Then
                    Dim Filename1 As String = IO.Path.Combine(IO.Path.GetDirectoryName(Filename), IO.Path.GetFileNameWithoutExtension(Filename) & "1" & IO.Path.GetExtension(Filename))
                    IO.File.Copy(Filename, Filename1, True)
                End If
                Exit Sub
            End If
            ' The current workbook is closed only after the new one has passed the checks. The
            ' undo stack is then restarted if one exists, and the connector is marked as changed.
            thisWorkbook.Close()
            If Not clUndo Is Nothing Then
                clUndo.InitUndoStack()
            End If
            ChangesDone = True
            frmSetManager.AdaptGlobalVariables()
        End If
    End Sub

    Public Overrides Sub PasteCells_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' On the article sheet with at most two used rows, the paste ignores the selection and
        ' starts at zero-based row 2, column 0, the first cell of the third row. Every other case
        ' pastes at the selection.
        If wbview.ActiveTabIndex = 0 And wbview.ActiveWorksheet.UsedRange.RowCount <= 2 Then
            MyBase.Paste(wbview.ActiveWorksheet.Cells(2, 0))
            Exit Sub
        End If
        MyBase.Paste(wbview.RangeSelection)
    End Sub

    Public Overrides Sub AutofitColumnWidth_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' The protection state is read first and restored only if the sheet was protected, so an
        ' unprotected sheet stays unprotected. ColumnWidth_Executed below follows the same rule.
        Dim [Protected] As Boolean = wbview.ActiveWorksheet.ProtectContents
        wbview.ActiveWorksheet.Unprotect("")
        MyBase.AutofitColumnWidth_Executed(sender, e)
        If [Protected] Then
            wbview.ActiveWorksheet.Protect("")
        End If
    End Sub

    Protected Overrides Sub ColumnWidth_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim [Protected] As Boolean = wbview.ActiveWorksheet.ProtectContents
        wbview.ActiveWorksheet.Unprotect("")
        MyBase.ColumnWidth_Executed(sender, e)
        If [Protected] Then
            wbview.ActiveWorksheet.Protect("")
        End If
    End Sub

    Protected Overrides Sub Find_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' Find passes False for replace mode and hands over the enabled state of the ribbon
        ' Replace command; Replace_Executed passes True for both. Both pass the form to the
        ' search.
        Search(Me.wbview, False, Elegant.Ui.ApplicationCommands.Replace.Enabled, frmSetManager)
    End Sub

    Protected Overrides Sub Replace_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Search(wbview, True, True, frmSetManager)
    End Sub

    Protected Overrides Sub Format_Cells(
        ByVal category As MelneRia.FormatCells.CategoryFlags,
        ByVal enabledCategories As MelneRia.FormatCells.CategoryFlags,
        ByVal DisabledAlignmentCategory As MelneRia.ucFormatCellsAlignment.FormatDefinedFlags,
        ByVal DisabledFontCategory As MelneRia.ucFormatCellsFont.FormatDefinedFlags)


        ' On the article and data sheets, the sheet is unprotected and only number formats are
        ' offered, whatever the caller enabled. Finally protects these sheets again on every path.
        If wbview.ActiveWorksheet.Index < 2 Then
            wbview.ActiveWorksheet.Unprotect("")
            enabledCategories = FormatCells.CategoryFlags.number
        End If
        Try
            MyBase.Format_Cells(category, enabledCategories, DisabledAlignmentCategory, DisabledFontCategory)
        Finally
            If wbview.ActiveWorksheet.Index < 2 Then
                wbview.ActiveWorksheet.Protect("")
            End If
        End Try

    End Sub

End Class
