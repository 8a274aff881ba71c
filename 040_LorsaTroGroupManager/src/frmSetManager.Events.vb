' Handles the set manager form's buttons, the set workbook's menu items, a timer and form events,
' and hands each one to a method of the same partial class. Most handlers forward at once. Export
' first rejects an encrypted database and stores the workbook. Deleting shapes also undefines the
' input field of any deleted form control. Resizing switches between the standard and reduced
' views. Choosing a language reloads the list of sets and, in some cases, the tree.
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports MelneRia
Imports LorsaTro.Common

Partial Public Class frmSetManager

#Region "Buttons"

    Private Sub btnCancelSelection_Click(sender As Object, e As EventArgs) Handles btnCancelSelection.Click
        CancelSelection()
    End Sub

    Private Sub btnEditingView_Click(sender As Object, e As EventArgs) Handles btnEditingView.Click
        EditView()
    End Sub

    Private Sub btnReducedView_Click(sender As Object, e As EventArgs) Handles btnReducedView.Click
        ReducedView()
    End Sub

    Private Sub btnStandardView_Click(sender As Object, e As EventArgs) Handles btnStandardView.Click
        StandardView()
    End Sub

    Private Sub btnIns_Click(sender As Object, e As EventArgs) Handles btnIns.Click
        ' Both insert buttons call InsertGroups; only the flag differs, and True is the variant
        ' with replace.
        InsertGroups(False)
    End Sub

    Private Sub btnInsWithReplace_Click(sender As Object, e As EventArgs) Handles btnInsWithReplace.Click
        InsertGroups(True)
    End Sub

    Private Sub btnFindInDbase_Click(sender As Object, e As EventArgs) Handles btnFindInDbase.Click
        MenuAction(Me, AddressOf FindInDatabase)
    End Sub

    Private Sub btnSelectArtDB_Click(sender As Object, e As EventArgs) Handles btnSelectArtDB.Click
        MenuAction(Me, AddressOf SelectArticleDatabase)
    End Sub

    ''' <summary>
    ''' Exports the set database (a copy under another name); a protected database is not exported.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        ' With no set database open, the button does nothing and shows no message.
        If GroupDB Is Nothing Then Exit Sub
        If GroupDB.IsEncrypted Then
            MsgBox(My.Resources.Resources.CannotExportProtectedDb, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        ' The workbook is stored before SaveAs, so the copy is written after the current workbook
        ' contents are saved.
        StoreWorkbook()
        SaveAs()
    End Sub

#End Region

#Region "Menus of the set workbook"

    Private Sub ChartExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChartExplorerToolStripMenuItem.Click
        ChartExplorer()
    End Sub

    Private Sub ShapeExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShapeExplorerToolStripMenuItem.Click
        ShapeExplorer()
    End Sub

    Private Sub ChartToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChartToolStripMenuItem.Click
        InsertChart()
    End Sub

    Private Sub ListboxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListboxToolStripMenuItem.Click
        InsertControl(FormControlType.ListBox)
    End Sub

    Private Sub SpinnerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpinnerToolStripMenuItem.Click
        InsertControl(FormControlType.Spinner)
    End Sub

    Private Sub DefineAsInputFieldToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefineAsInputFieldToolStripMenuItem.Click
        ' Input and output fields share DefineAsInputField and differ only in the name prefix
        ' given for the selected range.
        DefineAsInputField(wbView2.RangeSelection(), "QDV_Input_")
    End Sub

    Private Sub DefineAsOutputFieldToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefineAsOutputFieldToolStripMenuItem.Click
        DefineAsInputField(wbView2.RangeSelection(), "QDV_Output_")
    End Sub

    Private Sub DefineNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefineNameToolStripMenuItem.Click
        If clMyGuiConnector2 IsNot Nothing Then
            clMyGuiConnector2.DefineName()
        End If
    End Sub

    ''' <summary>
    ''' The names of the set workbook: its input and output fields and the cells linked to controls.
    ''' </summary>
    Private Sub ManageFieldsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManageFieldsToolStripMenuItem.Click
        Try
            ' These three filters limit the name manager to input fields, output fields and
            ' control-linked cells, out of all the workbook's names.
            Dim filters() As frmNameManager.namefilters = {frmNameManager.namefilters.InputFields, frmNameManager.namefilters.OutputFields, frmNameManager.namefilters.LinkedToControl}
            Dim frm As New frmNameManager(myAPI, wbView2, filters, True, False, GlobalVars)
            frm.ShowDialog()
            ' ChangesDone is read before Dispose, and the set is marked for storing only when the
            ' dialog reports a change.
            If frm.ChangesDone Then MustBeStored = True
            frm.Dispose()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub PasteSpecialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteSpecialToolStripMenuItem.Click
        If clMyGuiConnector2 IsNot Nothing Then
            clMyGuiConnector2.PasteSpecial()
        End If
    End Sub

    Private Sub FormatCellsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles FormatCellsToolStripMenuItem1.Click
        If clMyGuiConnector2 IsNot Nothing Then
            clMyGuiConnector2.FormatCells_Executed(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected shapes; a control loses its input field with it.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Try
            ' A missing or empty shape selection exits before anything is changed or marked for
            ' storing.
            If wbView2.ShapeSelection Is Nothing OrElse wbView2.ShapeSelection.Count = 0 Then Exit Sub
            ' The selected shapes are copied into a list first, so the delete loop works from a
            ' fixed list rather than indexing the live selection while shapes are removed.
            Dim shapes As New List(Of IShape)
            For i As Integer = 0 To wbView2.ShapeSelection.Count - 1
                shapes.Add(wbView2.ShapeSelection(i))
            Next
            For Each sh As IShape In shapes
                If sh.Type = ShapeType.FormControl Then
                    ' A form control's linked cell is read and undefined before sh.Delete, while
                    ' the shape still exists to give its link; other shape types are deleted with
                    ' no field change.
                    Dim linked As IRange = Utility.GetLinkedCell(sh)
                    If linked IsNot Nothing Then UndefineAsInputField(linked, True)
                End If
                sh.Delete()
            Next
            MustBeStored = True
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' After changes in the set workbook: its formulas are calculated and the rows and columns shown
    ''' or hidden as they ask.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        ' The timer is stopped before ShowAndHide, so each Start gives exactly one run, and an
        ' error in ShowAndHide does not make it fire again.
        Timer3.Stop()
        Try
            ShowAndHide()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Minimizing the standard view gives the reduced view, maximizing the reduced view the standard
    ''' one.
    ''' </summary>
    Private Sub frmSetManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Resize events that arrive before the form is initialized are ignored.
        If Not Initialized Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized AndAlso CurrentViewMode = ViewMode.Standard Then
            ' The window state is set back to Normal before switching views, so a minimize or
            ' maximize only changes the view mode and leaves the window in its normal state.
            Me.WindowState = FormWindowState.Normal
            ReducedView()
        ElseIf Me.WindowState = FormWindowState.Maximized AndAlso CurrentViewMode = ViewMode.Reduced Then
            Me.WindowState = FormWindowState.Normal
            StandardView()
        ElseIf splitterimageleft IsNot Nothing Then
            splitterimageleft.PositionImagesInSplitters()
        End If
    End Sub

    Private Sub splitterimageleft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles splitterimageleft.Click
        ' Clicking the splitter image toggles the tree, using Panel1's current visibility as the
        ' present state.
        ShowTree(Not Panel1.Visible)
    End Sub

    ''' <summary>
    ''' The fields of the sets are shown in the language chosen.
    ''' </summary>
    Private Sub cmbLanguages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLanguages.SelectedIndexChanged
        ' While mSelectionInProgress is set, or with no database open, a language change is
        ' ignored.
        If mSelectionInProgress OrElse GroupDB Is Nothing Then Exit Sub
        Try
            MySettings.LanguageCode = DatabaseLanguage.GetLangCode(cmbLanguages)
            ReinitFlag = True
            LoadListOfSets(-1, True)
            ' The tree is rebuilt only when it was already loaded and a single language is chosen.
            ' mTreeLoaded is cleared so ShowTree treats the tree as not loaded, and mShowtree
            ' keeps its visibility.
            If mTreeLoaded AndAlso Not DatabaseLanguage.IsAllSelected(cmbLanguages) Then
                mTreeLoaded = False
                ShowTree(mShowtree)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#End Region

End Class
