' Hosts a SpreadsheetGear workbook view as a child window of the main ribbon form and links it to
' the main form's undo/redo menus and ribbon through a GUI connector. The constructor prepares the
' view and builds the undo helper before the connector, which needs it. Activation refreshes the
' ribbon controls and reconnects when needed, while deactivation and closing disconnect, so a
' window is connected only while it is active. Menu items add a checkbox at the active cell or
' open a shape explorer.
Imports Elegant.Ui
Imports QDAPI.Common
Imports MelneRia
Imports MelneRia.UndoRedo
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Public Class frmNativeWorkbook

    Private clundo As clUndoBase2
    Private clGuiConnector As clGuiConnector
    Private Mainform As Elegant.Ui.MainForm
    ''' <summary>
    ''' sinon le spreadsheetcontrol est caché derrière le Ribbon
    ''' </summary>
    ''' <param name="Mainform"></param>
    ''' <remarks></remarks>
    Public Sub New(Mainform As Elegant.Ui.MainForm, filename As String)
        Me.Mainform = Mainform
        InitializeComponent()

        wbView.BackgroundCalculation = False
        wbView.ContextMenu = Nothing
        wbView.ActiveWorkbook.FullName = filename
        Dim Rg = wbView.ActiveCell
        Mainform.EnableDisableControls(Rg, Rg, QDVView.wVueSS, Context.wContexteSS, Nothing, Nothing, Context.wContexteSS, "", True, 0, Nothing, "")
        ' The undo helper must exist before the connector below, which takes it as an argument.
        clundo = New MelneRia.clUndoBase2(Me, wbView,
                                                     Nothing,
                                                     ApplicationCommands.UndoMenu,
                                                     ApplicationCommands.RedoMenu)

        clGuiConnector = New MelneRia.clGuiConnector(Mainform.MyAPI, Mainform, wbView, clundo,
                                           "XLTempNative.xlsx", False, Nothing)
        clGuiConnector.ConnectAll(True)
        clundo.RefreshRibbon()
    End Sub


    Private Sub frmNativeWorkbook_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Dim Rg = wbView.ActiveCell
        Mainform.EnableDisableControls(Rg, Rg, QDAPI.Common.QDVView.wVueSS, Context.wContexteSS, Nothing, Nothing, Context.wContexteSS, "", True, 0, Nothing, "")
        ' Reconnects only after a Deactivate has disconnected it; the null check covers activation
        ' before the constructor has built the connector.
        If Not clGuiConnector Is Nothing AndAlso Not clGuiConnector.Connected Then
            clGuiConnector.ConnectAll(True)
            clundo.RefreshRibbon()
        End If

    End Sub

    Private Sub frmNativeWorkbook_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        clGuiConnector.DisConnectAll()
    End Sub

    Private Sub frmNativeWorkbook_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        clGuiConnector.DisConnectAll()
        ' The connector is disconnected first, then the form is dropped from the child-window
        ' list.
        MDIChildHandler.RemoveForm(Me)
    End Sub

    Private Sub InsertCheckboxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertCheckboxToolStripMenuItem.Click

        ' The cell's top-left corner in points; the +1 offsets put the 150 by 20 checkbox just
        ' inside it, so a column starting at 96 points gives a left edge of 97.
        Dim curX As Double = wbView.ActiveCell.Worksheet.WindowInfo.ColumnToPoints(wbView.ActiveCell.Column)
        Dim curY As Double = wbView.ActiveCell.Worksheet.WindowInfo.RowToPoints(wbView.ActiveCell.Row)
        Dim wName As String = wbView.ActiveWorksheet.Shapes.AddFormControl(Shapes.FormControlType.CheckBox, curX + 1, curY + 1, 150, 20).Name

    End Sub

    Private Sub InsertComboboxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertComboboxToolStripMenuItem.Click


    End Sub

    Private Sub ShapeExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShapeExplorerToolStripMenuItem.Click
        ' The explorer works on the whole workbook set and is shown modally, so it is disposed
        ' only after it closes.
        Dim f = New SpreadsheetGear.Windows.Forms.ShapeExplorer(wbView.ActiveWorkbookSet)
        f.ShowDialog()
        f.Dispose()
    End Sub
End Class
End Namespace
