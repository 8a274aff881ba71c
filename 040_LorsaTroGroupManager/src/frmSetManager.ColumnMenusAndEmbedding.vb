' Handles the set manager form's column context menu, the filter combo box, messages raised by the
' two workbook views, function buttons that run macros, and Word documents or workbooks embedded
' in a set's row. Most menu handlers hand off to column routines or to the GUI connector. The
' embedded document and workbook routines read the active row's group id from the RowID column of
' GroupValues and read or write a blob through GroupDB with a "RowID" key. They then put "x" in
' the row's marker cell or clear it, and refresh the ribbon. Embedding a workbook is a paired
' sequence: EmbeddedActivate detaches commands and connectors, covers the list and shows the
' embedded view, and EmbeddedDeactivate undoes each step when that workbook closes.
' mSelectionInProgress is shared state that keeps the filter and language combos from re-entering
' their change handlers.
Option Strict Off
Option Explicit On

Imports System.Array
Imports Elegant.Ui
Imports System.Linq

Imports System.ComponentModel.Design
Imports System.Data.SqlClient


Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms
Imports System.Collections.Generic
Imports MelneRia

Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEditColumns
    Implements MelneRia.IMultipleSets
    Implements QDVUserAPI.IExecutionContextProvider

    'translate column numbers of cell area to name of variables.

    Public Sub ColumnsAdd()

        ' Stop before building the dialog when the current selection does not allow columns to be
        ' inserted.
        If WbkViewColumns.CheckIsColumnsInsertAllowed(wbView1.RangeSelection) = False Then
            Exit Sub
        End If

        ' The form passes itself as IEditColumns so the insert dialog can call back into this
        ' form's column routines.
        Dim [Interface] As IEditColumns = Me

        'frmInsertColumns does its own checking of source and destination tables
        Dim frmicolumns As New frmInsertColumns([Interface], frmInsertColumns.InsertType.UserFields, Nothing)
        ' The dialog opens at the mouse pointer only when it has at least one field to offer, and
        ' it is disposed in both cases.
        If frmicolumns.ListByName.Count > 0 Then
            frmicolumns.Location = System.Windows.Forms.Cursor.Position
            frmicolumns.ShowDialog()
        End If
        frmicolumns.Dispose()

    End Sub

    Private Sub InsertColumnToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertColumnToolStripMenuItem.Click
        ColumnsAdd()
    End Sub

    Private Sub RemoveColumnToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RemoveColumnToolStripMenuItem.Click
        ColumnsRemove(False)
    End Sub

    Private Sub CutColumnToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CutColumnToolStripMenuItem.Click
        ColumnsRemove(True)
    End Sub

    Private Sub PasteColumnsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasteColumnsToolStripMenuItem.Click
        ColumnsPaste()
    End Sub

    Private Sub ColumnWidthToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ColumnWidthToolStripMenuItem.Click
        If Not clMyguiconnector1 Is Nothing Then
            clMyguiconnector1.ColumnWidth()
        End If
    End Sub

    Private Sub QtyColumnWidthToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles QtyColumnWidthToolStripMenuItem.Click
        ' The sheet is unprotected with an empty password so the column can be resized, and the
        ' Finally block protects it again after an error or a cancel.
        wbView1.ActiveWorksheet.Unprotect("")
        Try
            If VarCols.ContainsKey("Quantity") Then
                Dim VarColOld As QDAPI.ColumnDefiner = VarCols("Quantity")

                ' The entry is limited to 1 through 409 and starts from the stored width.
                Dim frmWidth As New frmEnterNumber(My.Resources.Resources.QuantityColumnWidth, VarColOld.Width, 1, 409)
                Dim DialogResult As System.Windows.Forms.DialogResult = frmWidth.ShowDialog()
                If DialogResult = System.Windows.Forms.DialogResult.OK Then
                    Dim NewWidth As Double = frmWidth.NewValue
                    ' Nothing is written when the value is unchanged. A fractional entry goes
                    ' through CInt, which rounds to even, so 12.5 becomes 12 and 13.5 becomes 14.
                    If NewWidth <> VarColOld.Width Then
                        VarColOld.Width = CInt(NewWidth)

                        ' Put the updated definer back under the same key so VarCols holds the new
                        ' width.
                        VarCols("Quantity") = VarColOld

                        ' Persist the definition, then apply the width to sheet column 1, which
                        ' stays hidden after resizing.
                        GroupDB.SetColumnDefinition(VarColOld, False, False)
                        wbView1.ActiveWorksheet.Cells(0, 1).EntireColumn.ColumnWidth = VarColOld.Width
                        wbView1.ActiveWorksheet.Cells(0, 1).EntireColumn.Hidden = True
                    End If
                End If
                frmWidth.Dispose()

            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            wbView1.ActiveWorksheet.Protect("")
        End Try
    End Sub

    Private Sub FormatCellsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FormatCellsToolStripMenuItem.Click
        If Not clMyguiconnector1 Is Nothing Then
            clMyguiconnector1.FormatCells_Executed(Nothing, Nothing)
        End If
    End Sub

    Private Sub MoveColumnLeftToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveColumnLeftToolStripMenuItem.Click
        ColumnsLeft()
    End Sub

    Private Sub MoveColumnRightToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveColumnRightToolStripMenuItem.Click
        ColumnsRight()
    End Sub

    Private Sub DefaultColumnsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DefaultColumnsToolStripMenuItem.Click
        ColumnsDefaultFormat()
    End Sub

    Private Sub DefaultColumnTitlesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DefaultColumnTitlesToolStripMenuItem.Click
        ColumnsDefaultTitles()
    End Sub

    Private Sub SortToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SortToolStripMenuItem.Click
        ' The sort column is the variable mapped to the active cell's column, and
        ' NormalSortColumnID receives the same value before SortGroups reorders the list.
        SortColumnID = VarInfoOnPosition(wbView1.ActiveCell.Column)
        NormalSortColumnID = SortColumnID
        SortGroups()
    End Sub

    Private Sub FieldManagerMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles FieldManagerMenuItem1.Click, FieldManagerToolStripMenuItem.Click
        FieldManagerLaunch()
    End Sub

    Friend Sub CreateInRowDocument()
        ' Nothing happens when the Word version is below 11.
        If MainForm.WordVersion >= 11 Then
            ' Build a merge source from the second view's workbook, then open Word with an empty
            ' file name for the "Sets" usage.
            Dim SourceFip As String = Utility.PrepareMergingSourceFile(myAPI, ActiveEstimate, wbView2.ActiveWorkbook)
            MainForm.EditFileInWord("", "Sets", SourceFip, False, "")
        End If
    End Sub

    Friend Sub EditInrowDocument()
        ' The group id comes from the RowID column of the active row, and its stored blob is
        ' written to a temporary .docx that Word opens.
        Dim GroupID As Long = GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number
        Dim blob As Byte() = GroupDB.GetGroupInfoBlob(GroupID, "EmbeddedWord")
        Dim ImportFile As String = myAPI.GetQdvTempFileName("docx", "QDVtemp_")
        myAPI.MyBlobManager.ByteArrayToFile(blob, ImportFile)

        Dim SourceFip As String = Utility.PrepareMergingSourceFile(myAPI, ActiveEstimate, wbView2.ActiveWorkbook, False)
        MainForm.EditFileInWord(ImportFile, "Sets", SourceFip, False, "")
    End Sub

    Friend Sub DeleteInrowDocument()

        Dim GroupID As Long = GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number
        Dim Parameters As New Dictionary(Of String, Object)
        ' Passing Nothing for EmbeddedWord clears the row's stored document, after which the Word
        ' marker cell is emptied and the ribbon refreshed.
        Parameters.Add("RowID", GroupID)
        Parameters.Add("EmbeddedWord", Nothing)
        GroupDB.WriteGroupInfo(Parameters)

        GroupValues.SetText(wbView1.ActiveCell.Row, ColWord, "")
        AdaptRibbon()
    End Sub

    Friend Sub ImportInrowDocument()
        Dim Path As String = Utility.GetWordDocumentToImport

        ' An empty path, such as when no file was chosen, imports nothing.
        If Path <> "" Then
            ReImportDocument(Path, "Sets")
        End If
    End Sub

    Friend Sub ExportInrowDocument()
        Dim GroupID As Long = GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number
        Dim blob As Byte() = GroupDB.GetGroupInfoBlob(GroupID, "EmbeddedWord")

        ' The stored blob and a freshly prepared merge source are both handed to the export
        ' routine.
        Dim SourceFip As String = Utility.PrepareMergingSourceFile(myAPI, ActiveEstimate, wbView2.ActiveWorkbook, False, "", 0, False, False, Nothing)

        Utility.ExportWordDocument(myAPI, blob, SourceFip)
    End Sub

    Friend Sub ReImportDocument(ByVal FileName As Object, ByVal WordUsage As Object)

        ' Only the "Sets" usage is handled here. Under Option Strict Off, the Object argument is
        ' compared with the string late-bound.
        If WordUsage <> "Sets" Then Exit Sub

        Dim GroupID As Long = GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number

        Dim Parameters As New Dictionary(Of String, Object)
        ' The file's bytes replace the row's EmbeddedWord blob, and the marker cell gets "x" so
        ' the ribbon shows that a document exists.
        Dim NewBlob As Byte() = myAPI.MyBlobManager.FileToByteArray(FileName)
        Parameters.Add("EmbeddedWord", NewBlob)
        Parameters.Add("RowID", GroupID)

        GroupDB.WriteGroupInfo(Parameters)
        GroupValues.SetText(wbView1.ActiveCell.Row, ColWord, "x")
        AdaptRibbon()
    End Sub

    Private Sub btnFilter_Click(sender As System.Object, e As System.EventArgs) Handles btnFilter.Click
        Try
            ' The filter button resets the combo's history to the single all-sets entry.
            ClearFiltersList()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub ClearFiltersList()

        With cmbFilter
            .Items.Clear()
            ' The all-sets entry sits at index 0, and the history trimming in
            ' cmbFilter_SelectedIndexChanged relies on that slot staying first.
            .Items.Add(My.Resources.Resources.SelectDatabase_Filter_AllSets)
            .SelectedIndex = 0
        End With

    End Sub

    Private Sub cmbFilter_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFilter.KeyPress
        ' Enter (character 13) is swallowed here, and KeyUp applies the filter instead.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Private Sub cmbFilter_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbFilter.KeyUp
        Try
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                ' Enter applies the typed text by calling the selection handler directly.
                cmbFilter_SelectedIndexChanged(Nothing, EventArgs.Empty)
                Exit Sub
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub cmbFilter_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmbFilter.MouseDown
        ' Clicking into the combo while it shows the all-sets text clears it so a filter can be
        ' typed.
        If cmbFilter.Text = My.Resources.Resources.SelectDatabase_Filter_AllSets Then cmbFilter.Text = ""
    End Sub

    Private Sub cmbFilter_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbFilter.SelectedIndexChanged

        ' Changes are ignored while the tree view has focus or while another selection runs, and
        ' the Finally block always resets the flag.
        If treeView.Focused = True Then Exit Sub
        If mSelectionInProgress = True Then Exit Sub

        Try
            mSelectionInProgress = True
            Filter = cmbFilter.Text
            FilterOnTree = False

            ' An empty filter shows the all-sets text in the combo while Filter itself stays
            ' empty. The flag set above keeps this text change from re-entering the handler.
            If String.IsNullOrEmpty(Filter) Then
                cmbFilter.Text = My.Resources.Resources.SelectDatabase_Filter_AllSets
            End If
            wbView1.Select()
            ' When LoadListOfSets reports success, a non-empty filter that is not yet listed is
            ' added to the combo's history.
            If LoadListOfSets(-1, False) = True Then
                If Not String.IsNullOrEmpty(Filter) Then
                    If cmbFilter.Items.Contains(Filter) = False Then
                        cmbFilter.Items.Add(Filter)
                        ' The history is capped: once a new filter pushes the count past 26, the
                        ' earliest filter at index 1 is dropped. That leaves the all-sets entry
                        ' plus 25 filters.
                        If cmbFilter.Items.Count > 26 Then
                            cmbFilter.Items.RemoveAt(1)
                        End If
                    End If
                End If

                ' The selection moves to row 2 of the sort column, set through WindowInfo in
                ' inline embedded view and as the whole row otherwise.
                Dim Top As IRange = GroupSheet.Cells(2, SortColumn)
                If CurrentViewMode = LorsaTro.Common.ViewMode.InlineEmbedded Then
                    GroupSheet.WindowInfo.SetSelection(Top, Top, 0)
                Else

                    wbView1.RangeSelection = Top.EntireRow

                End If

            Else
                ' When loading fails for a real filter, a warning names the filter text and sort
                ' column, and both the combo and Filter go back to all-sets.
                If Filter <> My.Resources.Resources.SelectDatabase_Filter_AllSets Then
                    Dim Msg As String = String.Format(My.Resources.Resources.MSGBOX_FILTER_NO_Sets, cmbFilter.Text, SortColumnID)
                    MessageBox.Show(Msg, My.Resources.Resources.MSGBOX_FILTER_NO_Sets_Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    cmbFilter.Text = My.Resources.Resources.SelectDatabase_Filter_AllSets
                    Filter = cmbFilter.Text
                End If

            End If

        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mSelectionInProgress = False
        End Try

    End Sub

#Region "Interface IMultiplesets"
    Friend Function GetSetReferences() As String()

        ' Slot 5 is never filled here and stays empty.
        Dim References() As String = {"", "", "", "", "", ""}
        ' Rows below 2 or above MaxRow are not set rows, so the empty array is returned.
        If wbView1.ActiveCell.Row < 2 Or wbView1.ActiveCell.Row > MaxRow Then Return References

        ' A column index below zero leaves its slot empty, and the others take the displayed text
        ' of the active row.
        If ColDescription >= 0 Then References(0) = GroupSheet.Cells(wbView1.ActiveCell.Row, ColDescription).Text
        If ColReference >= 0 Then References(1) = GroupSheet.Cells(wbView1.ActiveCell.Row, ColReference).Text
        If ColFamily >= 0 Then References(2) = GroupSheet.Cells(wbView1.ActiveCell.Row, ColFamily).Text
        If ColUserField >= 0 Then References(3) = GroupSheet.Cells(wbView1.ActiveCell.Row, ColUserField).Text
        If ColManufacturer >= 0 Then References(4) = GroupSheet.Cells(wbView1.ActiveCell.Row, ColManufacturer).Text


        Return References
    End Function

#End Region

#Region "Common Workbook Events"
    Private Sub wbView1_ShowError(sender As Object, e As ShowErrorEventArgs) Handles wbView1.ShowError, wbView2.ShowError
        Dim wbView As WorkbookView = DirectCast(sender, WorkbookView)
        ' Errors already handled elsewhere are left alone, and messages matching none of the texts
        ' below stay unhandled.
        If e.Handled Then Exit Sub

        ' InStr returns a 1-based position that converts to True when non-zero. These two checks
        ' are case-sensitive, unlike the lowercase check for invalid formulas.
        If InStr(e.Message, "Locked cells cannot be modified") Then
            QDAPI.Common.MsgBox(My.Resources.Resources.Estimate_Msg_CannotEdit, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            e.Handled = True
            Exit Sub
        ElseIf InStr(e.Message, "Operation is not valid on locked cells") Then
            QDAPI.Common.MsgBox(My.Resources.Resources.OperationNotValidOnLocked, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            e.Handled = True
            Exit Sub
        ElseIf e.Message.ToLower.Contains("invalid formula") Then
            QDAPI.Common.MsgBox(My.Resources.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            e.Handled = True
        End If
    End Sub


#End Region

#Region "Key Events"

    Private Sub frmSetManager_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        ' Turning the wheel while the input box has focus moves focus back to the list view.
        If txtInput.Focused Then wbView1.Select()

    End Sub

    Friend Function CheckIfDateColumns() As String
        Dim DateColumns As Boolean = False
        Dim OtherColumns As Boolean = False

        ' Each selected column counts as a date column when its variable has Date format, and as
        ' another column when it has no variable or no definition. Only date columns gives
        ' "DateAllowed", a mix gives "NotAllowed", and no date column (an empty selection
        ' included) gives "Allowed".
        For Each Area As IRange In wbView1.RangeSelection.Areas
            For nCol As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                If VarInfoOnPosition.ContainsKey(nCol) Then
                    If VarCols.ContainsKey(VarInfoOnPosition(nCol)) Then
                        If VarCols.Item(VarInfoOnPosition(nCol)).FieldFormat = Ixdaza.CommonApi.FieldFormat.Date Then
                            DateColumns = True
                        Else
                            OtherColumns = True
                        End If
                    Else
                        OtherColumns = True
                    End If
                Else
                    OtherColumns = True
                End If
            Next
        Next
        If DateColumns And Not OtherColumns Then
            Return "DateAllowed"
        ElseIf DateColumns And OtherColumns Then
            Return "NotAllowed"
        Else
            Return "Allowed"
        End If


    End Function

    Friend Sub BackgroundColorChanged(ByVal Color As Drawing.Color)
        ' Each selected column with a definition gets the new back color and is saved at once, and
        ' unmapped columns are skipped. A column covered by two areas is saved twice.
        For Each Area As IRange In wbView1.RangeSelection.Areas
            For nCol As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                If VarInfoOnPosition.ContainsKey(nCol) Then
                    Dim VarName As String = VarInfoOnPosition(nCol)
                    If VarCols.ContainsKey(VarName) Then
                        Dim ColDef As QDAPI.ColumnDefiner = VarCols(VarName)
                        ColDef.BackColor = Color
                        GroupDB.SetColumnDefinition(ColDef, True, True)
                    End If
                End If
            Next
        Next
    End Sub

#End Region

#Region "Buttons with function"
    Private Sub ButtonWithFunctionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ButtonWithFunctionToolStripMenuItem.Click
        InsertControl(FormControlType.Button)
    End Sub


    Private Sub ButtonFunctionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ButtonFunctionsToolStripMenuItem.Click
        ' ShapeExplorerBusy blocks a second dialog while one is open, and the Finally block clears
        ' it.
        If ShapeExplorerBusy Then Exit Sub
        Try
            ShapeExplorerBusy = True
            ' The dialog opens only for exactly one selected shape in the second view, and it gets
            ' that shape, the "_SETMANAGER" key and all known macros.
            If wbView2.ShapeSelection IsNot Nothing AndAlso wbView2.ShapeSelection.Count = 1 Then
                Dim AllMacros As Dictionary(Of String, String) = SetDbMacroOwner.GetAllMacros()

                Dim FunctionSelection As New MelneRia.frmBuiltInFunctions(wbView2.ShapeSelection.Item(0), "_SETMANAGER", wbView2.ActiveWorkbook, AllMacros)
                FunctionSelection.ShowDialog(wbView2)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ShapeExplorerBusy = False
        End Try

    End Sub

    Public Sub RunMacroFromFunctionButton(ByVal MacroID As String)
        Dim bMDBmacro As Boolean = False

        Dim macroOwner As QDVUserAPI.IMacroOwner = SetDbMacroOwner
        Dim MacroList As Dictionary(Of String, String) = macroOwner.GetAllMacros()

        Dim MacroString As String = ""
        ' The "#EXTERNAL#" prefix is 10 characters long. The rest is trimmed and adapted as a
        ' path, so "#EXTERNAL# macro.dll" gives "macro.dll".
        If MacroID.StartsWith("#EXTERNAL#") Then
            MacroString = MacroID.Substring(10).Trim
            MacroString = LorsaTro.Common.CommonUtility.AdaptPathWithUserNameAndOtherStuff(MacroString)
            bMDBmacro = True
        Else
            ' Any other identifier must match a macro key exactly, and its value with every "|"
            ' removed becomes the macro string, so "a|b" gives "ab".
            For Each Macro As KeyValuePair(Of String, String) In MacroList
                If Macro.Key = MacroID Then
                    MacroString = Macro.Value.ToString.Replace("|", "")
                    'Project macro
                    bMDBmacro = True
                    Exit For
                End If
            Next
        End If

        ' When no macro was found by either route, a message is shown and nothing runs.
        If bMDBmacro = False Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MacroDoesntExist, MsgBoxStyle.Critical, My.Resources.Resources.MacroNotFound)
            Exit Sub
        End If


        Dim context As Ixdaza.UserApi.ICommonCallingContext = macroOwner.GetContextForUserMacros("", False, False)
        Dim err As New Ixdaza.UserApi.MacroExecutionError

        ' Only identifiers starting with "#NORMAL#" or "#EXTERNAL#" run as compiled macros, and
        ' any other identifier shows a message instead.
        If MacroID.StartsWith("#NORMAL#") Then
            macroOwner.RunCompiledMacro(MacroString, err, context)
        ElseIf MacroID.StartsWith("#EXTERNAL#") Then
            macroOwner.RunCompiledMacro(MacroString, err, context)
        Else
            QDAPI.Common.MsgBox("Macro identifier is not recognized!", MsgBoxStyle.Critical, "")
        End If
        ' An error is shown only when both a positive number and a non-empty message are set, and
        ' And evaluates both sides.
        If err.ErrorNumber > 0 And err.ErrorMessage <> "" Then
            QDAPI.Common.MsgBox(My.Resources.Resources.MessageError & " " & err.ErrorNumber.ToString() & vbCrLf & err.ErrorMessage, MsgBoxStyle.Critical, My.Resources.Resources.ErrorExecutingMacro)
        End If

    End Sub


#End Region


#Region "Embedded workbook in row"

    Friend Sub CreateInRowWorkbook()
        ' Passing Nothing as the blob makes EmbeddedActivate treat this as a new workbook and
        ' switch on edit mode when it is enabled.
        Dim GroupID As Long = CLng(GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number)
        EmbeddedActivate(GroupID, "", Nothing)

    End Sub

    Private Sub EmbeddedActivate(ByVal rowid As Long, ByVal ReturnName As String, ByVal blob As Byte())
        Try
            ' Commands and connectors are detached before the embedded view takes focus, and
            ' EmbeddedDeactivate reattaches them.
            UnSubscribeCommandsEvents()
            DisconnectConnectors()
            EmbeddedMode = True


            wbView1.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False

            ' The panel caption is kept so EmbeddedDeactivate can restore it.
            OldPanelText = lblPanel3Top.Text
            lblPanel3Top.Text = My.Resources.Resources.InRowWorkbook

            wbView1.RangeSelection = wbView1.ActiveCell.EntireRow
            wbView1.ContextMenuStrip = Nothing


            '''''''Create image to give feeling of embeddedness
            Dim EmbeddedImage As IShape
            ' A 1000 by 1000 gray rectangle at half transparency covers the list, and
            ' EmbeddedDeactivate finds it by the name "EmbeddedCover" and deletes it.
            EmbeddedImage = wbView1.ActiveWorksheet.Shapes.AddShape(AutoShapeType.Rectangle, Left:=0, Top:=0, Width:=1000, Height:=1000)
            EmbeddedImage.Name = "EmbeddedCover"
            EmbeddedImage.Fill.BackColor.RGB = Colors.Gray
            EmbeddedImage.Fill.Transparency = 0.5D

            ' The embedded workbook receives the row id, the stored blob and the second view's
            ' zoom, and the blob is also kept in EmbeddedBlob.
            clEmbed = New clEmbeddedWorkbook(myAPI, MainForm, Me, wbViewEmbedded, GroupDB, ActiveEstimate, rowid, blob, wbView2.ActiveWorksheetWindowInfo.Zoom)
            EmbeddedBlob = blob

            wbViewEmbedded.Visible = True
            wbViewEmbedded.Select()
            wbViewEmbedded.BringToFront()

            If blob Is Nothing Then
                'new workbook in project
                If ApplicationCommands.EditMode.Enabled Then
                    ApplicationCommands.EditMode.Data = True
                End If
            End If
        Catch ex As Exception
            ' A failure during activation rolls back through EmbeddedDeactivate. That includes
            ' deleting the cover when it was already laid.
            EmbeddedDeactivate()
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub EmbeddedDeactivate()
        'deactivate embedded workbook
        If Not clEmbed Is Nothing Then
            ' The embedded wrapper is disposed and cleared before the main views take focus again.
            clEmbed.Dispose()
        End If
        clEmbed = Nothing
        EmbeddedMode = False
        GC.Collect()

        wbView2.Select()
        wbView2.BringToFront()

        ' Commands, connectors, scroll bar and caption are restored in turn, reversing what
        ' EmbeddedActivate changed.
        SubscribeCommandsEvents()

        ConnectConnector()
        wbView1.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = True

        lblPanel3Top.Text = OldPanelText

        ' The selection returns to the row's embedded-workbook cell when that field's position is
        ' above zero.
        Dim ColExcel As Integer = VarCols("EmbeddedExcel").PositionOfField
        If ColExcel > 0 Then
            wbView1.RangeSelection = GroupSheet.Cells(wbView1.ActiveCell.Row, ColExcel)
        End If

        wbView1.ContextMenuStrip = SetMenuStrip
        wbView1.Select()

        ChangeLastSelectedView(wbView1)

        ' Only the first shape named "EmbeddedCover" is deleted, which is the one EmbeddedActivate
        ' lays.
        For Each shp As IShape In GroupSheet.Shapes
            If shp.Name = "EmbeddedCover" Then
                shp.Delete()
                Exit For
            End If
        Next
        AdaptRibbon()


    End Sub

    Friend Sub EditInRowWorkbook(Optional ByVal ReturnName As String = "")
        Dim GroupID As Long = CLng(GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number)
        Dim Blob As Byte() = GroupDB.GetGroupInfoBlob(GroupID, "EmbeddedExcel")

        ' A row without a stored workbook opens nothing.
        If Blob Is Nothing Then Exit Sub

        EmbeddedActivate(GroupID, ReturnName, Blob)
    End Sub

    Friend Sub DeleteInRowWorkbook()
        Dim GroupID As Long = CLng(GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number)
        Try
            Dim Parameters As New Dictionary(Of String, Object)
            ' Passing Nothing for EmbeddedExcel clears the stored workbook, and the marker cell is
            ' emptied so the ribbon no longer offers editing.
            Parameters.Add("EmbeddedExcel", Nothing)
            Parameters.Add("RowID", GroupID)
            GroupDB.WriteGroupInfo(Parameters)
            GroupValues.SetText(wbView1.ActiveCell.Row, ColExcel, "")
            AdaptRibbon()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub
#End Region


#Region "clEmbed Events"

    Private Sub EmbeddedWorkbookClosed(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookClosed
        EmbeddedDeactivate()
    End Sub

    Private Sub EmbeddedWorkbookSavedAndClosed(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookSavedAndClosed
        ' The blob is read from clEmbed before EmbeddedDeactivate disposes it, and deactivation
        ' still runs when the write fails.
        Dim GroupID As Long = CLng(GroupValues.Item(wbView1.ActiveCell.Row, ColRowID).Number)
        Try
            Dim Parameters As New Dictionary(Of String, Object)
            Parameters.Add("EmbeddedExcel", clEmbed.Excelblob)
            Parameters.Add("RowID", GroupID)
            GroupDB.WriteGroupInfo(Parameters)
            GroupValues.SetText(wbView1.ActiveCell.Row, ColExcel, "x")
            AdaptRibbon()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        EmbeddedDeactivate()
    End Sub

    Private Sub EmbeddedWorkbookChanged(clEmbedded As clEmbeddedWorkbook) Handles clEmbed.WorkbookChanged
        'Do nothing
    End Sub
#End Region

    Private Sub FillLanguageComboBox(ByVal langCode As String)
        Try
            ' The flag is set while the combo is refilled so handlers that check it ignore these
            ' changes. The label's visibility then follows the combo's.
            mSelectionInProgress = True

            DatabaseLanguage.FillLanguageComboBox(cmbLanguages, DatabaseLanguage.GetLanguages(VarCols), langCode)

            lblLang.Visible = cmbLanguages.Visible
        Finally
            mSelectionInProgress = False
        End Try
    End Sub


End Class
