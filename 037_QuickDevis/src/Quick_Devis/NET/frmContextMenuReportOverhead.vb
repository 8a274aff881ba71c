' Provides the right-click menu for an overhead report's workbook view. The menu is attached to
' and detached from the report's view, and each item is enabled or disabled to match the matching
' ribbon command. Every click handler except one passes the work to the shared GUI connector. The
' sheets-from-overhead item calls the report object itself instead. Item states only change when
' EnableAccordingToRibbon is called, so it should run before the menu is shown.
Imports MelneRia
Imports QDAPI.Estimate
Imports SpreadsheetGear
Imports QDAPI.Common

Namespace Quick_Devis.NET
Public Class frmContextMenuReportOverhead
    ''' <summary>
    ''' The connector that carries out the spreadsheet commands. Every handler except the
    ''' sheets-from-overhead one goes through it.
    ''' </summary>
    Private MyGuiconnector As clGuiConnector
    ''' <summary>
    ''' The report whose workbook view receives the menu. It also carries out the
    ''' sheets-from-overhead action.
    ''' </summary>
    Private clReport As clReportsOverhead

    ''' <summary>
    ''' Both references are stored without checks. If clReport is Nothing, Attach and Detach throw
    ''' when they access its view.
    ''' </summary>
    Public Sub New(ByVal GuiConnector As clGuiConnector, ByVal clReport As clReportsOverhead)
        MyGuiconnector = GuiConnector
        Me.clReport = clReport
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Assigning the strip replaces whatever menu the view had before.
    ''' </summary>
    Public Sub AttachContextMenu()
        clReport.wbView.ContextMenuStrip = ContextMenuHeader
    End Sub

    ''' <summary>
    ''' Setting the strip to Nothing leaves the view with no context menu at all. It does not bring
    ''' back an earlier menu.
    ''' </summary>
    Public Sub DetachContextMenu()
        clReport.wbView.ContextMenuStrip = Nothing
    End Sub

    ''' <summary>
    ''' Copies the enabled state from the ribbon's shared command objects, so the menu offers the
    ''' same commands as the ribbon. Items not set here, such as the sheets-from-overhead item, keep
    ''' the state they were last given.
    ''' </summary>
    Public Sub EnableAccordingToRibbon(ByVal context As QDAPI.Common.Context)
        CutToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CutCells.Enabled
        CopyToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CopyCells.Enabled
        PasteToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteCells.Enabled
        PasteSpecialToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteSpecial.Enabled
        EraseToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ClearCellsContent.Enabled
        DefineNameToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteName.Enabled
        PasteNameToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteName.Enabled
        NameManagerToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ManageNames.Enabled
        InsertRowsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertRowAfter.Enabled
        DeleteRowsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DeleteRows.Enabled
        EditUnderMicrosoftExcelToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.EditUnderExcel.Enabled
        ' The print-area items ignore the ribbon and follow only the context argument.
        ' Context.Publication enables both items, and any other context disables both.
        SetPrintAreaToolStripMenuItem.Enabled = (context = QDAPI.Common.Context.Publication)
        ClearPrintAreaToolStripMenuItem.Enabled = (context = QDAPI.Common.Context.Publication)
    End Sub

    Private Sub CutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CutToolStripMenuItem.Click
        MyGuiconnector.Cut()
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        MyGuiconnector.Copy()
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        MyGuiconnector.Paste()
    End Sub

    Private Sub PasteSpecialToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteSpecialToolStripMenuItem.Click
        MyGuiconnector.PasteSpecial()
    End Sub

    Private Sub EraseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EraseToolStripMenuItem.Click
        MyGuiconnector.ClearCellContents()
    End Sub

    Private Sub DefineNameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefineNameToolStripMenuItem.Click
        MyGuiconnector.DefineName()
    End Sub

    Private Sub PasteNameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteNameToolStripMenuItem.Click
        ' Every optional argument is passed as Nothing or False, so this menu supplies no preset
        ' name or flag.
        MyGuiconnector.PasteNames(Nothing, Nothing, False, Nothing, False)
    End Sub

    Private Sub NameManagerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameManagerToolStripMenuItem.Click
        ' As with Paste Name, no preset values are passed from this menu.
        MyGuiconnector.ManageNames(Nothing, False, False, Nothing)
    End Sub

    Private Sub InsertRowsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertRowsToolStripMenuItem.Click
        MyGuiconnector.InsertRows()
    End Sub

    Private Sub DeleteRowsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteRowsToolStripMenuItem.Click
        MyGuiconnector.DeleteRows()
    End Sub

    Private Sub EditUnderMicrosoftExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditUnderMicrosoftExcelToolStripMenuItem.Click
        MyGuiconnector.EditUnderExcel()
    End Sub

    ''' <summary>
    ''' The only handler that acts on the report rather than on the connector. It is always enabled,
    ''' because EnableAccordingToRibbon never touches it.
    ''' </summary>
    Private Sub SheetsFromOverheadToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SheetsFromOverheadToolStripMenuItem.Click
        clReport.SheetsFromOverhead()
    End Sub

    ''' <summary>
    ''' This item can only be clicked once EnableAccordingToRibbon has been called with the
    ''' Publication context.
    ''' </summary>
    Private Sub SetPrintAreaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SetPrintAreaToolStripMenuItem.Click
        MyGuiconnector.SetPrintArea()
    End Sub

    Private Sub ClearPrintAreaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearPrintAreaToolStripMenuItem.Click
        MyGuiconnector.ClearPrintArea()
    End Sub
End Class
End Namespace
