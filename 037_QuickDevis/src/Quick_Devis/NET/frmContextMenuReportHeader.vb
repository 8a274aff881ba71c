' Shows a right-click menu on the report's view and routes each click to one of two collaborators.
' Clipboard, cell-erase, name, row and Excel-editing items go to the GUI connector. Page-break,
' column-property and row-marking items go to the report object. AttachContextMenu must run before
' the menu appears on the view, and DetachContextMenu takes it off again.
Imports System.Windows.Forms
Namespace Quick_Devis.NET

Public Class frmContextMenuReportHeader
    ''' <summary>
    ''' Receives the editing commands; it is set once in the constructor and every editing handler
    ''' calls it.
    ''' </summary>
    Private MyGuiconnector As MelneRia.clGuiConnector
    ''' <summary>
    ''' Supplies the view that hosts the menu and the report-level commands.
    ''' </summary>
    Private clReport As clReports
    ''' <summary>
    ''' Both arguments are stored before InitializeComponent runs. The handlers and the attach and
    ''' detach methods use them without checks, so neither argument may be Nothing.
    ''' </summary>
    Public Sub New(ByVal GuiConnector As MelneRia.clGuiConnector, clReport As clReports)
        MyGuiconnector = GuiConnector
        Me.clReport = clReport
        ' Cet appel est requis par le concepteur.
        InitializeComponent()


    End Sub
    ''' <summary>
    ''' ContextMenuHeader is built by InitializeComponent, so this only works once the constructor
    ''' has finished.
    ''' </summary>
    Public Sub AttachContextMenu()

        ' Replaces any menu the view already had.
        clReport.wbView.ContextMenuStrip = ContextMenuHeader

    End Sub
    Public Sub DetachContextMenu()

        ' This clears whatever menu the view holds at the time, and it does not put back any menu
        ' that Attach replaced.
        clReport.wbView.ContextMenuStrip = Nothing

    End Sub

    Private Sub CutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutToolStripMenuItem.Click

        MyGuiconnector.Cut()

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click

        MyGuiconnector.Copy()

    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click

        MyGuiconnector.Paste()

    End Sub

    Private Sub PasteSpecialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteSpecialToolStripMenuItem.Click

        MyGuiconnector.PasteSpecial()

    End Sub

    Private Sub EraseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EraseToolStripMenuItem.Click

        MyGuiconnector.ClearCellContents()

    End Sub

    Private Sub DefineNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefineNameToolStripMenuItem.Click

        MyGuiconnector.DefineName()

    End Sub

    Private Sub PasteNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteNameToolStripMenuItem.Click

        ' Every optional argument is passed empty or False, so this menu presets nothing for the
        ' paste.
        MyGuiconnector.PasteNames(Nothing, Nothing, False, Nothing, False)

    End Sub

    Private Sub NameManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NameManagerToolStripMenuItem.Click

        ' As with pasting names, nothing is preset here.
        MyGuiconnector.ManageNames(Nothing, False, False, Nothing)

    End Sub

    Private Sub InsertRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertRowsToolStripMenuItem.Click

        MyGuiconnector.InsertRows()

    End Sub

    Private Sub DeleteRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteRowsToolStripMenuItem.Click

        MyGuiconnector.DeleteRows()

    End Sub

    Private Sub InsertPagebreakToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertPagebreakToolStripMenuItem.Click

        ' The report's command handler gets Nothing for both sender and event arguments, so it
        ' must not depend on them; the two removal items below follow the same pattern.
        clReport.ReportAddPageBreak_Executed(Nothing, Nothing)

    End Sub

    Private Sub RemovePagebreakToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemovePagebreakToolStripMenuItem.Click
        clReport.ReportRemovePageBreak_Executed(Nothing, Nothing)

    End Sub
    Private Sub RemoveAllPageBreaksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveAllPageBreaksToolStripMenuItem.Click
        clReport.ReportRemoveAllPageBreaks_Executed(Nothing, Nothing)

    End Sub
    Private Sub EditUnderMicrosoftExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditUnderMicrosoftExcelToolStripMenuItem.Click

        MyGuiconnector.EditUnderExcel()

    End Sub

    Private Sub PropertiesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PropertiesToolStripMenuItem.Click

        clReport.ColumnProperties()

    End Sub

    Private Sub MarkRowAsHeaderRow1ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkRowAsHeaderRow1ToolStripMenuItem.Click

        ' Header rows are chosen by number, with 1 here and 2 in the next handler.
        clReport.MarkRowAsHeaderRow(1)

    End Sub

    Private Sub MarkRowAsHeaderRow2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkRowAsHeaderRow2ToolStripMenuItem.Click

        clReport.MarkRowAsHeaderRow(2)

    End Sub

    Private Sub MarkRowToReceiveMnemonicsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkRowToReceiveMnemonicsToolStripMenuItem.Click

        ' The mnemonics item reuses the header-row method with the number 3, so number 3 marks the
        ' row that receives mnemonics.
        clReport.MarkRowAsHeaderRow(3)

    End Sub
End Class
End Namespace
