' Hosts an editable bottom-pane workbook view, giving it a right-click menu and linking it to the
' ribbon through a GUI connector and an undo helper. Construction builds the menu, connects to the
' GUI and then snapshots the workbook as a byte array. Save and close normalises the view,
' serialises the workbook into Excelblob and raises WorkbookSavedAndClosed. Close without saving
' reloads the snapshot into the same workbook set and raises WorkbookClosed. Ribbon refreshes read
' the current selection and hold a shared busy flag while they run.
Imports System.Collections.Generic
Imports QDAPI.Common
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports SpreadsheetGear

Public Class clConfigureBottom

#Region "Declaration of event 'WorkbookClosed', 'WorkbookSavedAndClosed'"
    Public Event WorkbookClosed(ByVal sender As clConfigureBottom)
    ''' <summary>
    ''' Raised only after Excelblob has been filled, so a handler can read the saved workbook from
    ''' the sender.
    ''' </summary>
    Public Event WorkbookSavedAndClosed(ByVal sender As clConfigureBottom)
#End Region
#Region "Declaration of members"

    Private estimate As QDAPI.Estimate
    Private _mainform As Elegant.Ui.MainForm
    Private _hostingForm As Form

    Private wbView As MyWorkbookView
    ''' <summary>
    ''' Stays Nothing until save and close runs; that handler is the only place that writes it.
    ''' </summary>
    Public Excelblob As Byte()
    Private MyGuiConnector As clGuiConnectorBottom
    ''' <summary>
    ''' Created on the first connect and reused on every later reconnect, so undo history survives a
    ''' disconnect and reconnect.
    ''' </summary>
    Private clundo As clUndoBase2

    Dim SetCurrentConnector As clGuiConnector.SetCurrentConnectorDelegate
    ''' <summary>
    ''' Taken once at the end of construction; closing without saving reopens it to drop the user's
    ''' edits.
    ''' </summary>
    Private initialExcelBlob() As Byte

#End Region

    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents SaveAndCloseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuCut As ToolStripMenuItem
    Friend WithEvents ContextMenuCopy As ToolStripMenuItem
    Friend WithEvents ContextMenuPaste As ToolStripMenuItem
    Friend WithEvents ContextMenuPasteSpecial As ToolStripMenuItem
    Friend WithEvents ContextMenuErase As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    ''' <summary>
    ''' Refilled from the selected range by the parameterless AdaptRibbon and handed on to the
    ''' ribbon update.
    ''' </summary>
    Friend CurrentSettings As New QDAPI.Common.CurrentSettings
    ''' <summary>
    ''' The order matters: calculation is switched off first, the menu is built before it is
    ''' attached, the GUI is connected, and only then is the snapshot taken.
    ''' </summary>
    Sub New(ByVal Mainform As Elegant.Ui.MainForm, ByVal HostingForm As Form, ByVal wbView As MyWorkbookView, ByVal estimate As QDAPI.Estimate, SetCurrentConnector As clGuiConnector.SetCurrentConnectorDelegate)
        _mainform = Mainform
        _hostingForm = HostingForm

        Me.wbView = wbView
        Me.estimate = estimate
        Me.SetCurrentConnector = SetCurrentConnector
        wbView.BackgroundCalculation = False ' This will prevent the system from doing calculations when the setter of the worksheet formulas gets executed
        ' If multithreading is set to true, there is the risk that an exception will be thrown because no recalculation can take place because of the fact that there is no Workbookview linked with the workbook => In that case the application crashes

        Initialize()
        ' Initialize must run before this line, otherwise the view would get a Nothing menu.
        wbView.ContextMenuStrip = ContextMenuStrip1
        LoadWorkbook()
        ' Taken last so the snapshot holds the workbook as it stood when editing began.
        initialExcelBlob = wbView.ActiveWorkbook.SaveToMemory(FileFormat.SpreadsheetGear2012)

    End Sub

    ''' <summary>
    ''' Builds the right-click menu in code; the item captions come from localized resources.
    ''' </summary>
    Private Sub Initialize()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveAndCloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ContextMenuCut = New System.Windows.Forms.ToolStripMenuItem
        ContextMenuCopy = New System.Windows.Forms.ToolStripMenuItem
        ContextMenuPaste = New System.Windows.Forms.ToolStripMenuItem
        ContextMenuPasteSpecial = New System.Windows.Forms.ToolStripMenuItem
        ContextMenuErase = New System.Windows.Forms.ToolStripMenuItem
        ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()

        ' The array order is the display order: the edit commands, a separator, the name paste
        ' entry, a separator, then the two closing commands.
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuCut, Me.ContextMenuCopy, Me.ContextMenuPaste, Me.ContextMenuPasteSpecial, Me.ContextMenuErase, Me.ToolStripSeparator11, Me.PasteToolStripMenuItem, Me.ToolStripSeparator2, Me.SaveAndCloseToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(233, 258)
        'ContextMenuCut
        Me.ContextMenuCut.Name = "ContextMenuCut"
        Me.ContextMenuCut.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuCut.Text = My.Resources.General_Cut
        Me.ContextMenuCut.ShortcutKeys = Keys.X Or Keys.Control
        ' ContextMenuCopy
        Me.ContextMenuCopy.Name = "ContextMenuCopy"
        Me.ContextMenuCopy.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuCopy.Text = My.Resources.General_Copy
        Me.ContextMenuCopy.ShortcutKeys = Keys.C Or Keys.Control
        ' ContextMenuPaste
        Me.ContextMenuPaste.Name = "ContextMenuPaste"
        Me.ContextMenuPaste.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuPaste.Text = My.Resources.General_Paste
        Me.ContextMenuPaste.ShortcutKeys = Keys.V Or Keys.Control
        ' ContextMenuPasteSpecial
        Me.ContextMenuPasteSpecial.Name = "ContextMenuPasteSpecial"
        Me.ContextMenuPasteSpecial.Size = New System.Drawing.Size(232, 22)
        ' Paste special is the only edit command here without a shortcut key.
        Me.ContextMenuPasteSpecial.Text = My.Resources.ContextMenu_PasteSpecial
        ' ContextMenuErase
        Me.ContextMenuErase.Name = "ContextMenuErase"
        Me.ContextMenuErase.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuErase.Text = My.Resources.General_Erase
        Me.ContextMenuErase.ShortcutKeys = Keys.Delete

        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(229, 6)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(229, 6)
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.PasteToolStripMenuItem.Text = My.Resources.PasteName
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(229, 6)
        Me.SaveAndCloseToolStripMenuItem.Name = "SaveAndCloseToolStripMenuItem"
        Me.SaveAndCloseToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveAndCloseToolStripMenuItem.Text = My.Resources.SaveAndClose
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CloseToolStripMenuItem.Text = My.Resources.Close
    End Sub

    ''' <summary>
    ''' Can be called again after DisConnectFromGui; the undo helper and connector are built only
    ''' when still Nothing.
    ''' </summary>
    Public Sub ConnectToGUI()

        If clundo Is Nothing Then
            clundo = New clUndoBase2(_hostingForm, wbView, Nothing, Elegant.Ui.ApplicationCommands.UndoMenu, Elegant.Ui.ApplicationCommands.RedoMenu)
        End If
        If MyGuiConnector Is Nothing Then
            MyGuiConnector = New clGuiConnectorBottom(estimate, _mainform, wbView, clundo, SetCurrentConnector)
        End If
        ' The undo helper must exist before the connector, because the connector is given it.
        MyGuiConnector.ConnectAll(False)

        ' Refreshes the undo and redo buttons first, then enables the ribbon controls for the
        ' current selection.
        clundo.RefreshRibbon()
        AdaptRibbon()

    End Sub

    ''' <summary>
    ''' Relies on MyGuiConnector, which the constructor always creates through LoadWorkbook.
    ''' </summary>
    Public Sub DisConnectFromGui()
        MyGuiConnector.DisConnectAll()
    End Sub

    Private Sub SaveAndCloseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAndCloseToolStripMenuItem.Click

        ' The estimate trims the workbook's names before the view is normalised and serialised, so
        ' the saved bytes hold the trimmed names.
        estimate.OptimizeBottomPaneOfMinutesByFeedingOnlyUsedNames(wbView.ActiveWorkbook)
        ConformView()

        ' Saved after ConformView, so the stored bytes keep the hidden headings, frozen panes and
        ' moved selection.
        Excelblob = wbView.ActiveWorkbook.SaveToMemory(FileFormat.SpreadsheetGear2012)

        RaiseEvent WorkbookSavedAndClosed(Me)
    End Sub

    ''' <summary>
    ''' Puts the view into its display state: headings hidden, selection moved to the cell at row
    ''' and column index 100, first column scrolled into view and panes frozen.
    ''' </summary>
    Private Sub ConformView()
        wbView.ActiveWorksheet.Unprotect("")
        wbView.ActiveWorksheet.WindowInfo.DisplayHeadings = False
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(100, 100)
        wbView.ActiveWorksheet.WindowInfo.Panes(0).ScrollColumn = 0
        wbView.ActiveWorksheet.WindowInfo.FreezePanes = True

        ' Only the view with this name gets the extra step of flagging the estimate's names and
        ' redirecting the two quantity names.
        If wbView.Name = "wbViewMinutesBottom" Then
            estimate.namesInBottomViewOfMinutesMightBeWrong = True
            If wbView.ActiveWorkbook.Names("VALUE_QuantityInMinutes") IsNot Nothing Then wbView.ActiveWorkbook.Names("VALUE_QuantityInMinutes").RefersTo = "=""""" ' this is done to avoid that the value of 'valuemnt' can change on other pages with the wbviewbottom book
            If wbView.ActiveWorkbook.Names("VALUE_QuantityInOptions") IsNot Nothing Then wbView.ActiveWorkbook.Names("VALUE_QuantityInOptions").RefersTo = "=""""" ' this is done to avoid that the value of 'valuemnt' can change on other pages with the wbviewbottom book
        End If
    End Sub

    ''' <summary>
    ''' Applies the same view changes as ConformView, then throws away the edits by reloading the
    ''' snapshot.
    ''' </summary>
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        wbView.ActiveWorksheet.Unprotect("")
        wbView.ActiveWorksheet.WindowInfo.DisplayHeadings = False
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(100, 100)
        wbView.ActiveWorksheet.WindowInfo.Panes(0).ScrollColumn = 0
        wbView.ActiveWorksheet.WindowInfo.FreezePanes = True
        ' A snapshot of ten bytes or fewer is not used for the reload; the event is raised either
        ' way.
        If Not IsNothing(initialExcelBlob) AndAlso initialExcelBlob.Length > 10 Then
            ' The workbook set is captured before Close, because after closing the view's workbook
            ' can no longer supply it.
            Dim wbs As IWorkbookSet = wbView.ActiveWorkbook.WorkbookSet

            wbView.ActiveWorkbook.IsModified = False
            wbView.ActiveWorkbook.Close()
            ' Reopening in the same set makes the snapshot the active workbook again, and
            ' ConformView then restyles it.
            wbs.Workbooks.OpenFromMemory(initialExcelBlob)
            ConformView()
        End If
        RaiseEvent WorkbookClosed(Me)
    End Sub

    ''' <summary>
    ''' Not IDisposable, so the owner must call this itself; it disconnects from the GUI, frees the
    ''' menu and clears the view's command launcher.
    ''' </summary>
    Public Sub Dispose()
        DisConnectFromGui()
        wbView.ContextMenuStrip.Dispose()
        wbView.CommandLauncher = Nothing
    End Sub

    Private Sub LoadWorkbook()
        ConnectToGUI()
    End Sub

    ''' <summary>
    ''' Every menu handler checks the connector first and does nothing while it is Nothing.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.PasteNames()
    End Sub

    Public Sub AdaptRibbon()
        ' AndAlso binds tighter than OrElse, so the refresh runs either in that usage mode or when
        ' the hosting form is an MDI child that is also the main form's active child.
        If (UsageOfAPI = Usage.Qdv7Labs) OrElse (_hostingForm.MdiParent IsNot Nothing) AndAlso (_mainform.ActiveMdiChild Is _hostingForm) Then
            Dim CurrentRange = wbView.RangeSelection
            If Not CurrentRange Is Nothing Then
                CurrentSettings.FontName = CurrentRange.Font.Name
                ' CInt rounds half to even, so a font size of 10.5 becomes 10 and 11.5 becomes 12.
                CurrentSettings.FontSize = CInt(CurrentRange.Font.Size)
                CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CurrentRange.Interior.Color)
                CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CurrentRange.Font.Color)
                ' Passes Cell as the context, so the overload below always takes its BottomView
                ' branch, with Label as the second context.
                AdaptRibbon(CurrentRange, CurrentRange, QDAPI.Common.Context.Cell, Nothing, QDAPI.Common.Context.Label)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the shared busy flag, sets it during the update and restores the saved value in
    ''' Finally, so a nested call or an exception leaves the outer state as it was.
    ''' </summary>
    Friend Sub AdaptRibbon(ByVal CurrentRange As SpreadsheetGear.IRange, ByVal CellToCheck As SpreadsheetGear.IRange, ByVal context As QDAPI.Common.Context, Optional ByVal DisableControls As List(Of String) = Nothing, Optional context2 As QDAPI.Common.Context = QDAPI.Common.Context.Label)
        Dim OriginalAdaptRibbonBusy As Boolean = MDIChildHandler.AdaptRibbonBusy
        MDIChildHandler.AdaptRibbonBusy = True
        Try
            ' Label context targets the minutes bottom-part view; any other context targets the
            ' bottom view.
            If context = QDAPI.Common.Context.Label Then
                estimate.MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDVView.MinutesBottomPart, context, CurrentSettings, DisableControls, context2, "", True, 0, Nothing, "")
            Else
                estimate.MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDVView.BottomView, context, CurrentSettings, DisableControls, context2, "", True, 0, Nothing, "")
            End If
        Finally
            MDIChildHandler.AdaptRibbonBusy = OriginalAdaptRibbonBusy
        End Try

    End Sub

    Private Sub ContextMenuCopy_Click(sender As Object, e As EventArgs) Handles ContextMenuCopy.Click
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.Copy()
    End Sub

    Private Sub ContextMenuCut_Click(sender As Object, e As EventArgs) Handles ContextMenuCut.Click
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.Cut()
    End Sub

    Private Sub ContextMenuPaste_Click(sender As Object, e As EventArgs) Handles ContextMenuPaste.Click
        ' Paste is the only edit command that passes the current selection as its target.
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.Paste(wbView.RangeSelection)
    End Sub

    Private Sub ContextMenuPasteSpecial_Click(sender As Object, e As EventArgs) Handles ContextMenuPasteSpecial.Click
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.PasteSpecial()
    End Sub

    Private Sub ContextMenuErase_Click(sender As Object, e As EventArgs) Handles ContextMenuErase.Click
        If Not MyGuiConnector Is Nothing Then MyGuiConnector.ClearCellContents()
    End Sub

End Class
