' Connects one workbook view and the ribbon commands of its main form to the spreadsheet
' operations behind them. ConnectAll fills two tables on first use, one from command to Executed
' handler and one from command to DataChanged handler. It attaches every entry plus the view's
' selection, edit, change, shape and error events; DisConnectAll detaches them again, and an
' optional callback tells the host which connector is current. Most handlers read
' wbview.RangeSelection, sometimes ask the user through a dialog, then pass the work to a
' clCommandLauncher built around the undo object, and set ChangesDone when it reports success. The
' shared MDIChildHandler.AdaptRibbonBusy flag stops ribbon controls that are being refreshed from
' the active cell from writing back into the cells.
Imports System.IO
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Drawing
Imports Elegant.Ui
Imports MelneRia.FormatCells
Imports LorsaTro.Common
Imports MelneRia.clGridOps
Imports LorsaTro.Data

'''<summary>Class connecting the Gui commands to code in modules and classes</summary>
'''<remarks>The clGui connector is used to connect all Gui commands to the writing code in the different modules and classes.</remarks>
Public Class clGuiConnector

   ''' <summary>
   ''' Ribbon host; may be Nothing. Most members check it first, but Search and EditUnderExcel use
   ''' it directly and so need a main form.
   ''' </summary>
   Protected Mainform As Elegant.Ui.MainForm
   ''' <summary>
   ''' Handed to the name manager form, and read for the interface language code in PasteNames.
   ''' </summary>
   Protected MyAPI As QDAPI.Common
   ''' <summary>
   ''' Undo object shared with the command launcher and the search form. The undo and redo helpers
   ''' skip their call when it is Nothing, and a successful import reinitializes its stack.
   ''' </summary>
   Protected clUndo As clUndoBase2
   ''' <summary>
   ''' The single view this connector drives; the handlers act on its current selection, active
   ''' cell, active sheet or active workbook.
   ''' </summary>
   Protected wbview As MyWorkbookView
   ''' <summary>
   ''' A bare file name, not a path: EditUnderExcel joins it to a temporary directory, and its
   ''' extension chooses the default extension of the import dialog. The constructor always replaces
   ''' this default with its argument, possibly shortened.
   ''' </summary>
   Protected TemporaryFileNameForExport As String = "QDVTemp.xlsx"
   ''' <summary>
   ''' Passed on to Utility.StoreWorkbookWithoutLocalFormulas when exporting.
   ''' </summary>
   Protected CheckForMultiLanguageOnExport As Boolean = False
   Private AutoImport As Boolean = False
   ''' <summary>
   ''' Declared WithEvents so that SearchForm_Disposed can clear it. Search opens a new form only
   ''' while it is Nothing, so there is at most one search window per connector.
   ''' </summary>
   Private WithEvents SearchForm As frmSearch
   ''' <summary>
   ''' Created once per connector and reused by every import, so settings applied in
   ''' ImportFromExcel_Executed stay in place between imports.
   ''' </summary>
   Private WithEvents OpenFileDialog1 As New OpenFileDialog()
   ''' <summary>
   ''' Command-to-handler tables built by InitializeEventTables and walked by ConnectAll and
   ''' DisConnectAll. Both stay Nothing until the first connect or disconnect call.
   ''' </summary>
   Protected ExecuteHandlers As Dictionary(Of Command, CommandExecutedEventHandler)
   Protected DataChangedHandlers As Dictionary(Of Command, CommandDataEventHandler)
   ''' <summary>
   ''' Optional host callback. It is called with Me when connecting and with Nothing when
   ''' disconnecting, so the host can track which connector is active.
   ''' </summary>
   Private SetCurrentConnector As SetCurrentConnectorDelegate

   ''' <summary>
   ''' Created in the constructor around clUndo, and the view is given the same instance. The
   ''' Boolean that each Excel* call returns decides whether ChangesDone is set.
   ''' </summary>
   Public ReadOnly Property commandLauncher As clCommandLauncher

   ''' <summary>
   ''' True from a ConnectAll call that attached the handlers until the next DisConnectAll.
   ''' ConnectAll checks it, so handlers are never attached twice in a row.
   ''' </summary>
   Protected _Connected As Boolean
   Public ReadOnly Property Connected As Boolean
      Get
         Return _Connected
      End Get
   End Property
   Private _ChangesDone As Boolean
   ''' <summary>
   ''' Dirty flag for the workbook. Code in this class only ever sets it to True, even after merely
   ''' selecting a shape; clearing it is left to callers.
   ''' </summary>
   Public Property ChangesDone As Boolean
      Get
         Return _ChangesDone
      End Get
      Set(value As Boolean)
         _ChangesDone = value
      End Set
   End Property

   ''' <summary>
   ''' Signature of the callback stored in SetCurrentConnector; Nothing is passed when this
   ''' connector stops being current.
   ''' </summary>
   Public Delegate Sub SetCurrentConnectorDelegate(ByVal Connector As clGuiConnector)

   ''' <summary>
   ''' Stores the collaborators and builds the command launcher, but attaches no handlers, so
   ''' ConnectAll must be called before ribbon commands reach this view. The view's
   ''' ActiveWorkbookSet is read here, so the view must already have one.
   ''' </summary>
   Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal mainform As Elegant.Ui.MainForm, ByVal wbview As MyWorkbookView, ByVal clUndo As clUndoBase2, ByVal TemporaryFileNameForExport As String, _
                  Optional ByVal CheckForMultiLanguageOnExport As Boolean = False, _
                  Optional ByVal SetCurrentConnector As SetCurrentConnectorDelegate = Nothing)
      Me.MyAPI = MyAPI
      Me.Mainform = mainform
      Me.wbview = wbview
      Me.clUndo = clUndo
      Me.SetCurrentConnector = SetCurrentConnector
      ' Example: with ExcelVersion 11, the name QDVTemp.xlsx loses its last character and becomes
      ' QDVTemp.xls. Names ending in .xls, or any other ExcelVersion, stay as given. The extension
      ' test ignores letter case.
      If Elegant.Ui.MainForm.ExcelVersion = 11 And TemporaryFileNameForExport.ToLower.EndsWith(".xlsx") Then TemporaryFileNameForExport = _
        TemporaryFileNameForExport.Substring(0, TemporaryFileNameForExport.Length - 1)
      Me.TemporaryFileNameForExport = TemporaryFileNameForExport
      Me.CheckForMultiLanguageOnExport = CheckForMultiLanguageOnExport
      ' The launcher shares the view's workbook set, and the view gets a reference back to this
      ' launcher.
      _commandLauncher = New clCommandLauncher(clUndo)
      _commandLauncher.Workbookset = wbview.ActiveWorkbookSet
      wbview.CommandLauncher = _commandLauncher
      OpenFileDialog1.FileName = "OpenFileDialog1"
   End Sub

   ''' <summary>
   ''' Refreshes the font and alignment controls for the newly active cell, and lets an open search
   ''' window react to the new selection.
   ''' </summary>
   Private Sub RangeselectionChanged(ByVal sender As Object, ByVal e As RangeSelectionChangedEventArgs)
      AdaptFontControlsData()
      If SearchForm IsNot Nothing Then SearchForm.RangeselectionChanged()
   End Sub

   ''' <summary>
   ''' Both end-of-edit events end up in EndEdit; this one takes the cell and the text from the
   ''' event arguments.
   ''' </summary>
   Protected Overridable Sub CellEndEdit(ByVal sender As Object, ByVal e As CellEndEditEventArgs)
      EndEdit(e.ActiveCell, e.Entry)
   End Sub

   ''' <summary>
   ''' Only the entered text comes from the arguments here; the cell is whatever the view reports as
   ''' active at that moment.
   ''' </summary>
   Protected Overridable Sub MyEndEdit(ByVal sender As MyWorkbookView, ByVal e As MyWorkbookView.myEventParams)
      EndEdit(wbview.ActiveCell, e.entry)
   End Sub

   ''' <summary>
   ''' Writes the entry through the command launcher and returns whether the cell was changed.
   ''' HasValidationProblem is passed on by reference, so callers learn about validation trouble. A
   ''' successful edit sets ChangesDone even when the result is an error value.
   ''' </summary>
   Public Overridable Function EndEdit(ByVal cell As SpreadsheetGear.IRange, ByVal entry As String, Optional ByRef HasValidationProblem As Boolean = False) As Boolean
      If commandLauncher.ExcelEditCell(cell, entry, HasValidationProblem) Then
         ChangesDone = True
         'Global variable in formula is sometimes not recognized in Excel.
         'An accepted workaround is here http://www.java2s.com/Code/VB-NET/Office-Excel/Catchwhenapplicationpropertyofareferencedworkbookisamacro.htm
         'This problem seems to be solved now (I even do not know how it was solved!)
         'As it has no 'big' impact on error, only a warning is displayed
         If cell.ValueType = SpreadsheetGear.ValueType.Error Then
            ' Example: entering =GLV_Rate*2 with an unresolved name gives a #NAME? error; the
            ' uppercased formula contains GLV_, so the information message is shown. A #NAME?
            ' error from any other name, or any other kind of error, stays silent.
            If cell.Value = SpreadsheetGear.ValueError.Name Then
               Dim formu As String = cell.Formula.ToUpper
               If formu.Contains("GLV_") OrElse formu.Contains("SYS_") OrElse formu.Contains("PMP_") OrElse formu.Contains("MGT_") Then
                  MsgBox(My.Resources.BoQ_Msg_GlobalVariableInFormula, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
               End If
            End If
         End If
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Attached in ConnectAll but does nothing here; subclasses override it to react to range
   ''' changes.
   ''' </summary>
   Protected Overridable Sub RangeChanged(ByVal sender As Object, ByVal e As RangeChangedEventArgs)
   End Sub

   ''' <summary>
   ''' Marks the workbook as changed whenever the shape selection changes, even if no shape was
   ''' altered.
   ''' </summary>
   Private Sub ShapeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ShapeSelectionChangedEventArgs)
      ChangesDone = True
   End Sub

   ''' <summary>
   ''' Recognises two errors by their message text, shows a localized warning instead and sets
   ''' Handled, so the view does not show its own message. Errors already handled, or with any other
   ''' text, pass through untouched. The first text match is case-sensitive; the second is not.
   ''' </summary>
   Private Sub ShowError(ByVal sender As Object, ByVal e As ShowErrorEventArgs)
      If Not e.Handled Then
         If InStr(e.Message, "Locked cells cannot be modified") <> 0 Then
            MsgBox(My.Resources.Estimate_Msg_CannotEdit, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            e.Handled = True
         ElseIf e.Message.ToLower.Contains("invalid formula") Then
            MsgBox(My.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            e.Handled = True
         End If
      End If
   End Sub

   ''' <summary>
   ''' Pushes the active cell's formatting into the ribbon. The shared busy flag stays raised for
   ''' the duration. Every DataChanged handler exits while it is set, so the ribbon refresh does not
   ''' turn into edits of the selection. A nested call also returns at once.
   ''' </summary>
   Protected Sub AdaptFontControlsData()
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      MDIChildHandler.AdaptRibbonBusy = True
      If Mainform IsNot Nothing Then Mainform.AdaptFontControlsData(wbview.ActiveCell())
      MDIChildHandler.AdaptRibbonBusy = False
   End Sub

   ''' <summary>
   ''' Maps each application command to its handler. Dictionary.Add throws on a duplicate key, so an
   ''' override that calls this base method must add only commands not already present. Toggle and
   ''' picker commands go into DataChangedHandlers and push commands into ExecuteHandlers. Several
   ''' toggles can share one handler because that handler inspects the invoking button.
   ''' </summary>
   Protected Overridable Sub InitializeEventTables()
      ExecuteHandlers = New Dictionary(Of Command, CommandExecutedEventHandler)
      DataChangedHandlers = New Dictionary(Of Command, CommandDataEventHandler)
      DataChangedHandlers.Add(ApplicationCommands.FontFamily, AddressOf FontFamily_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.FontSize, AddressOf FontSize_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.Bold, AddressOf Button_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.Italic, AddressOf Button_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.Underline, AddressOf Button_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.StrikeThrough, AddressOf Button_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.AlignCenter, AddressOf HorAlignment_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.AlignJustify, AddressOf HorAlignment_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.AlignLeft, AddressOf HorAlignment_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.AlignRight, AddressOf HorAlignment_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.MergeAndCenter, AddressOf MergeAndCenter_Executed)
      ExecuteHandlers.Add(ApplicationCommands.CenterAcross, AddressOf CenterAcross_Executed)
      ExecuteHandlers.Add(ApplicationCommands.MergeCells, AddressOf MergeCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.UnmergeCells, AddressOf UnmergeCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.RowHeight, AddressOf RowHeight_Executed)
      ExecuteHandlers.Add(ApplicationCommands.AutofitRowHeight, AddressOf AutofitRowHeight_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ColumnWidth, AddressOf ColumnWidth_Executed)
      ExecuteHandlers.Add(ApplicationCommands.AutofitColumnWidth, AddressOf AutofitColumnWidth_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DefaultWidth, AddressOf DefaultWidth_Executed)
      ExecuteHandlers.Add(ApplicationCommands.HideRows, AddressOf HideRows_Executed)
      ExecuteHandlers.Add(ApplicationCommands.HideColumns, AddressOf HideColumns_Executed)
      ExecuteHandlers.Add(ApplicationCommands.HideSheet, AddressOf HideSheet_Executed)
      ExecuteHandlers.Add(ApplicationCommands.UnhideRows, AddressOf UnhideRows_Executed)
      ExecuteHandlers.Add(ApplicationCommands.UnhideColumns, AddressOf UnhideColumns_Executed)
      ExecuteHandlers.Add(ApplicationCommands.UnhideSheet, AddressOf UnhideSheet_Executed)
      ExecuteHandlers.Add(ApplicationCommands.SetVisibleArea, AddressOf SetVisibleArea_Executed)
      ExecuteHandlers.Add(ApplicationCommands.EraseVisibleArea, AddressOf EraseVisibleArea_Executed)
      ExecuteHandlers.Add(ApplicationCommands.RenameSheet, AddressOf RenameSheet_Executed)
      ExecuteHandlers.Add(ApplicationCommands.MoveSheet, AddressOf MoveSheet_Executed)

      DataChangedHandlers.Add(ApplicationCommands.LockUnlockCells, AddressOf LockUnlockCells_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.FormatCells, AddressOf FormatCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ConditionalFormat, AddressOf ConditionalFormat_Executed)
      ExecuteHandlers.Add(ApplicationCommands.FontLauncher, AddressOf FontLauncher_Executed)
      ExecuteHandlers.Add(ApplicationCommands.AlignmentLauncher, AddressOf AlignmentLauncher_Executed)
      ExecuteHandlers.Add(ApplicationCommands.Border, AddressOf Border_Executed)
      ExecuteHandlers.Add(ApplicationCommands.MoreBorders, AddressOf MoreBorders_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertCells, AddressOf InsertCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertRowAfter, AddressOf InsertRowAfter_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertRowBefore, AddressOf InsertRowBefore_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertColumns, AddressOf InsertColumns_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertSheet, AddressOf InsertSheet_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertGeneral, AddressOf InsertGeneral_executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteCells, AddressOf DeleteCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteRows, AddressOf DeleteRows_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteColumns, AddressOf DeleteColumns_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteSheet, AddressOf DeleteSheet_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteGeneral, AddressOf DeleteGeneral_executed)
      ExecuteHandlers.Add(ApplicationCommands.ClearAll, AddressOf ClearAll_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ClearCellsContent, AddressOf ClearCellsContent_Executed)
      ExecuteHandlers.Add(ApplicationCommands.InsertHyperlink, AddressOf InsertHyperlink_Executed)
      ExecuteHandlers.Add(ApplicationCommands.DeleteHyperlink, AddressOf DeleteHyperlink_Executed)

      DataChangedHandlers.Add(ApplicationCommands.LastFontColor, AddressOf LastFontColor_DataChanged)
      DataChangedHandlers.Add(ApplicationCommands.PaintBackgrounLastColor, AddressOf PaintBackgrounLastColor_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.Undo, AddressOf Undo_Executed)
      ExecuteHandlers.Add(ApplicationCommands.Redo, AddressOf Redo_Executed)
      ExecuteHandlers.Add(ApplicationCommands.UndoMenu, AddressOf UndoMenu_Executed)
      ExecuteHandlers.Add(ApplicationCommands.RedoMenu, AddressOf RedoMenu_Executed)
      ExecuteHandlers.Add(ApplicationCommands.CutCells, AddressOf CutCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.CopyCells, AddressOf CopyCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.PasteCells, AddressOf PasteCells_Executed)
      ExecuteHandlers.Add(ApplicationCommands.PasteSpecial, AddressOf PasteSpecial_Executed)
      DataChangedHandlers.Add(ApplicationCommands.FormatPainter, AddressOf FormatPainter_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.ExportToExcel, AddressOf ExportToExcel_Executed)
      ExecuteHandlers.Add(ApplicationCommands.EditUnderExcel, AddressOf EditUnderExcel_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ReImportFromExcel, AddressOf ReImportFromExcel_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ImportFromExcel, AddressOf ImportFromExcel_Executed)
      DataChangedHandlers.Add(ApplicationCommands.Gridlines, AddressOf Gridlines_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.FreezePanes, AddressOf FreezePanes_Executed)
      ExecuteHandlers.Add(ApplicationCommands.Find, AddressOf Find_Executed)
      ExecuteHandlers.Add(ApplicationCommands.Replace, AddressOf Replace_Executed)
      ExecuteHandlers.Add(ApplicationCommands.Print, AddressOf Print_Executed)
      ExecuteHandlers.Add(ApplicationCommands.PrintPreview, AddressOf PrintPreview_Executed)
      ExecuteHandlers.Add(ApplicationCommands.PageSetup, AddressOf PageSetup_Executed)
      ExecuteHandlers.Add(ApplicationCommands.ManageNames, AddressOf ManageNames_executed)
      ExecuteHandlers.Add(ApplicationCommands.PasteName, AddressOf PasteName_Executed)
      DataChangedHandlers.Add(ApplicationCommands.EditMode, AddressOf EditMode_DataChanged)
      ExecuteHandlers.Add(ApplicationCommands.Save, AddressOf Save_Executed)
      ExecuteHandlers.Add(ApplicationCommands.SaveAs, AddressOf SaveAs_Executed)
   End Sub

   ''' <summary>
   ''' Attaches every table entry and every view event once; a second call while connected does
   ''' nothing. Passing AlsoSave as False leaves Save and SaveAs unattached, so those two commands
   ''' do nothing through this connector.
   ''' </summary>
   Public Overridable Sub ConnectAll(Optional ByVal AlsoSave As Boolean = True)
      If ExecuteHandlers Is Nothing Then InitializeEventTables()
      If Not _Connected Then
         _Connected = True
         If SetCurrentConnector IsNot Nothing Then SetCurrentConnector.Invoke(Me)
         For Each CurrentCommand As Command In ExecuteHandlers.Keys
            If CurrentCommand Is ApplicationCommands.Save OrElse CurrentCommand Is ApplicationCommands.SaveAs Then
               If AlsoSave Then
                  AddHandler CurrentCommand.Executed, ExecuteHandlers(CurrentCommand)
               End If
            Else
               AddHandler CurrentCommand.Executed, ExecuteHandlers(CurrentCommand)
            End If
         Next
         For Each CurrentCommand As Command In DataChangedHandlers.Keys
            AddHandler CurrentCommand.DataChanged, DataChangedHandlers(CurrentCommand)
         Next
         ' The zoom control belongs to the main form, so its event is hooked only when a main form
         ' was supplied.
         If Mainform IsNot Nothing Then AddHandler Mainform.ZoomFactorChanged, AddressOf ZoomFactor_Changed
         AddHandler wbview.RangeSelectionChanged, AddressOf RangeselectionChanged
         AddHandler wbview.CellEndEdit, AddressOf CellEndEdit
         AddHandler wbview.MyEndEdit, AddressOf MyEndEdit
         AddHandler wbview.RangeChanged, AddressOf RangeChanged
         AddHandler wbview.ShapeSelectionChanged, AddressOf ShapeSelectionChanged
         AddHandler wbview.ShowError, AddressOf ShowError
      End If
   End Sub

   ''' <summary>
   ''' Detaches everything ConnectAll may have attached, including Save and SaveAs whether or not
   ''' they were added, without checking _Connected first. It also closes the search window, which
   ''' was built on this view.
   ''' </summary>
   Public Overridable Sub DisConnectAll()
      If ExecuteHandlers Is Nothing Then InitializeEventTables()
      For Each CurrentCommand As Command In ExecuteHandlers.Keys
         RemoveHandler CurrentCommand.Executed, ExecuteHandlers(CurrentCommand)
      Next
      For Each CurrentCommand As Command In DataChangedHandlers.Keys
         RemoveHandler CurrentCommand.DataChanged, DataChangedHandlers(CurrentCommand)
      Next
      If Mainform IsNot Nothing Then RemoveHandler Mainform.ZoomFactorChanged, AddressOf ZoomFactor_Changed
      RemoveHandler wbview.RangeSelectionChanged, AddressOf RangeselectionChanged
      RemoveHandler wbview.CellEndEdit, AddressOf CellEndEdit
      RemoveHandler wbview.MyEndEdit, AddressOf MyEndEdit
      RemoveHandler wbview.RangeChanged, AddressOf RangeChanged
      RemoveHandler wbview.ShapeSelectionChanged, AddressOf ShapeSelectionChanged
      RemoveHandler wbview.ShowError, AddressOf ShowError
      If SearchForm IsNot Nothing Then
         SearchForm.Dispose()
         SearchForm = Nothing
      End If
      _Connected = False
      ' The host is told that no connector is current only after this connector's state has been
      ' cleared.
      If SetCurrentConnector IsNot Nothing Then SetCurrentConnector.Invoke(Nothing)
   End Sub

   ''' <summary>
   ''' Ribbon font-name picker. It is ignored while the ribbon is refreshed from the cell; otherwise
   ''' it applies the chosen name to the selection. Conversion and launcher errors are reported
   ''' through Utility.MyError instead of escaping to the ribbon.
   ''' </summary>
   Protected Sub FontFamily_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      Try
         SetFontName(e.Command.Data.ToString)
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   Public Overridable Sub SetFontName(ByVal FontName As String)
      If commandLauncher.ExcelFontName(wbview.RangeSelection, FontName) Then ChangesDone = True
   End Sub

   Protected Sub FontSize_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      Try
         ' CDbl accepts the picker's value as text or as a number. Text that is not a number
         ' raises an error, which the Catch reports.
         SetFontSize(CDbl(e.Command.Data))
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   Public Overridable Sub SetFontSize(ByVal FontSize As Double)
      If commandLauncher.ExcelFontSize(wbview.RangeSelection, FontSize) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Shared by the Bold, Italic, Underline and StrikeThrough toggles. The button's Tag tells
   ''' SetFont which attribute to change, and the command data gives the new checked state.
   ''' </summary>
   Protected Sub Button_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      Try
         Dim thisbutton As ToggleButton = CType(e.Invoker, ToggleButton)
         SetFont(thisbutton.Tag, e.Command.Data)
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   Public Overridable Sub SetFont(ByVal ButtonID As String, ByVal Checked As Boolean)
      If commandLauncher.ExcelFont(wbview.RangeSelection, ButtonID, Checked) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Turns the state of one alignment toggle into a horizontal alignment. Switching a toggle off,
   ''' or a Tag not listed below, gives HAlign.General; for example, switching JustifyRight on gives
   ''' HAlign.Right.
   ''' </summary>
   Protected Sub HorAlignment_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      Dim newHorAlign As HAlign
      Dim thisCommand As Command
      Dim thisbutton As ToggleButton
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      Try
         thisCommand = CType(sender, Command)
         thisbutton = CType(e.Invoker, ToggleButton)
         newHorAlign = HAlign.General
         ' Select Case True runs the first Case whose string comparison of the Tag holds.
         If e.Command.Data Then
            Select Case True
               Case thisbutton.Tag = "JustifyLeft"
                  newHorAlign = HAlign.Left
               Case thisbutton.Tag = "JustifyRight"
                  newHorAlign = HAlign.Right
               Case thisbutton.Tag = "JustifyCenter"
                  newHorAlign = HAlign.Center
               Case thisbutton.Tag = "JustifyFill"
                  newHorAlign = HAlign.Fill
            End Select
         End If
         SetHorizontalAlignment(newHorAlign)
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   ''' <summary>
   ''' After the alignment is applied, the ribbon is refreshed from the active cell, so all
   ''' alignment toggles are reset from the cell's actual state.
   ''' </summary>
   Public Overridable Sub SetHorizontalAlignment(ByVal HorAlign As HAlign)
      If commandLauncher.ExcelHorAlign(wbview.RangeSelection, HorAlign) Then ChangesDone = True
      AdaptFontControlsData()
   End Sub


   ''' <summary>
   ''' Merging is refused with a warning for whole rows or columns; otherwise the launcher merges
   ''' and centers the selection. CenterAcross_Executed and MergeCells_Executed use the same guard.
   ''' </summary>
   Public Overridable Sub MergeAndCenter_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.RangeSelection.IsEntireColumns OrElse wbview.RangeSelection.IsEntireRows Then
         MsgBox(String.Format(My.Resources.MergingEntireRowsOrColumnsNotAllowed, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If
      If commandLauncher.ExcelMergeAndCenter(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Public Overridable Sub CenterAcross_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.RangeSelection.IsEntireColumns OrElse wbview.RangeSelection.IsEntireRows Then
         MsgBox(String.Format(My.Resources.MergingEntireRowsOrColumnsNotAllowed, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If

      If commandLauncher.ExcelCenterAcross(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Public Overridable Sub MergeCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.RangeSelection.IsEntireColumns OrElse wbview.RangeSelection.IsEntireRows Then
         MsgBox(String.Format(My.Resources.MergingEntireRowsOrColumnsNotAllowed, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If

      If commandLauncher.ExcelMerge(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Public Overridable Sub UnmergeCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelUnMerge(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Asks for a new height, starting from the current one, and applies it to the selected rows
   ''' only when the dialog returns OK.
   ''' </summary>
   Protected Overridable Sub RowHeight_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim OldValue As Double = -1
      Dim NewValueForm As frmEnterNumber
      ' RowHeightDefined is False when the selected rows differ in height; the form then gets -1
      ' instead of a height.
      If wbview.RangeSelection.RowHeightDefined Then OldValue = wbview.RangeSelection.RowHeight

      NewValueForm = New frmEnterNumber(My.Resources.Formatting_RowHeight, OldValue, 0, 409)
      If NewValueForm.ShowDialog() = DialogResult.OK Then SetRowHeight(NewValueForm.NewValue)

      NewValueForm.Dispose()
   End Sub

   Sub SetRowHeight(ByVal RowHeight As Double)
      If commandLauncher.ExcelRowHeight(wbview.RangeSelection, RowHeight) Then ChangesDone = True
   End Sub

   Public Overridable Sub AutofitRowHeight_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelAutoFitRowHeight(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Protected Overridable Sub ColumnWidth_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ColumnWidth()
   End Sub

   ''' <summary>
   ''' Same flow as RowHeight_Executed, for columns, but it returns the dialog result so callers can
   ''' tell whether a width was applied. A mixed selection again starts from -1.
   ''' </summary>
   Public Overridable Function ColumnWidth() As DialogResult
      Dim OldValue As Double = -1
      Dim NewValueForm As frmEnterNumber
      Dim res As DialogResult
      If wbview.RangeSelection.ColumnWidthDefined Then OldValue = wbview.RangeSelection.ColumnWidth
      NewValueForm = New frmEnterNumber(My.Resources.Formatting_ColumnWidth, OldValue, 1, 409)
      res = NewValueForm.ShowDialog()
      If res = DialogResult.OK Then SetColumnWidth(NewValueForm.NewValue)
      NewValueForm.Dispose()
      Return res
   End Function

   Sub SetColumnWidth(ByVal ColumnWidth As Double)
      If commandLauncher.ExcelColumnWidth(wbview.RangeSelection, ColumnWidth) Then ChangesDone = True
   End Sub

   Public Overridable Sub AutofitColumnWidth_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelAutoFitColumnWidth(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Starts from the StandardWidth of the selection's worksheet rather than from the selected
   ''' columns.
   ''' </summary>
   Protected Overridable Sub DefaultWidth_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim OldValue As Double = wbview.RangeSelection.Worksheet.StandardWidth
      Dim NewValueForm As frmEnterNumber
      NewValueForm = New frmEnterNumber(My.Resources.Formatting_DefaultWidth, OldValue, 0, 409)
      If NewValueForm.ShowDialog() = DialogResult.OK Then SetDefaultWidth(NewValueForm.NewValue)
      NewValueForm.Dispose()
   End Sub

   Public Overridable Sub SetDefaultWidth(ByVal Width As Double)
      If commandLauncher.ExcelDefaultWidth(wbview.RangeSelection, Width) Then ChangesDone = True
   End Sub

   Public Overridable Sub HideRows_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelHideRows(wbview.RangeSelection, True) Then ChangesDone = True
   End Sub

   Public Overridable Sub HideColumns_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelHideColumns(wbview.RangeSelection, True) Then ChangesDone = True
   End Sub

   Public Overridable Sub HideSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ' The launcher works on ranges, so the sheet to hide is identified by its A1 cell.
      If commandLauncher.ExcelHideSheet(wbview.ActiveWorksheet.Cells.Item("A1"), True) Then ChangesDone = True
   End Sub

   Public Overridable Sub UnhideRows_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelHideRows(wbview.RangeSelection, False) Then ChangesDone = True
   End Sub

   Public Overridable Sub UnhideColumns_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelHideColumns(wbview.RangeSelection, False) Then ChangesDone = True
   End Sub

   Protected Overridable Sub UnhideSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim form As frmUnhideSheet = New frmUnhideSheet(GetHiddenSheets())
      If form.ShowDialog() = DialogResult.OK Then
         UnhideSheet(form.SelectedSheet)
      End If
      form.Dispose()
   End Sub

   ''' <summary>
   ''' Collects every worksheet whose visibility is anything other than Visible, in workbook order,
   ''' so both hidden and very hidden sheets appear in the unhide dialog.
   ''' </summary>
   Public Overridable Function GetHiddenSheets() As List(Of String)
      Dim sheetlist As New List(Of String)
      For Each Sheet As SpreadsheetGear.IWorksheet In wbview.ActiveWorkbook.Worksheets
         If Sheet.Visible = SheetVisibility.Visible Then
         Else
            sheetlist.Add(Sheet.Name)
         End If
      Next
      Return sheetlist
   End Function

   Public Overridable Sub UnhideSheet(ByVal SheetName As String)
      ' Cells(0, 0) is the zero-based top-left cell of the named sheet, which identifies that
      ' sheet to the launcher.
      If commandLauncher.ExcelHideSheet(wbview.ActiveWorkbook.Worksheets(SheetName).Cells(0, 0), False) Then ChangesDone = True
   End Sub

   Public Overridable Sub SetVisibleArea_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelSetVisibleArea(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Public Overridable Sub EraseVisibleArea_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If commandLauncher.ExcelRemoveVisibleArea(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Protected Overridable Sub RenameSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      RenameSheet()
   End Sub

   ''' <summary>
   ''' InputBox returns an empty string both when cancelled and when the text is cleared, so either
   ''' case leaves the sheet name unchanged.
   ''' </summary>
   Public Overridable Sub RenameSheet()
      Dim newname As String
      newname = InputBox(String.Format(My.Resources.Overhead_Msg_EnterNewName, wbview.ActiveWorksheet().Name), My.Resources.Overhead_Msg_RenameSheet, wbview.ActiveWorksheet().Name)
      If Not newname = "" Then
         If commandLauncher.ExcelRenameSheet(wbview.RangeSelection, newname) Then ChangesDone = True
      End If
   End Sub

   ''' <summary>
   ''' Offers every other visible sheet plus a final move-to-end entry. It then moves the active
   ''' sheet before the chosen sheet, or after the last visible one. It returns True only when a
   ''' move was made, and the form is disposed on every path.
   ''' </summary>
   Public Overridable Function MoveSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs) As Boolean
      Dim sheetlist As New List(Of String)
      For Each Sheet As SpreadsheetGear.IWorksheet In wbview.ActiveWorkbook.Worksheets
         If (Sheet.Visible = SheetVisibility.Visible) And (Not Sheet Is wbview.ActiveWorksheet) Then sheetlist.Add(Sheet.Name)
      Next
      sheetlist.Add(My.Resources.Formatting_MoveToEnd)
      Dim form As frmMoveSheet
      form = New frmMoveSheet(sheetlist)

      If form.ShowDialog() = DialogResult.OK Then
         If form.SelectedSheet = My.Resources.Formatting_MoveToEnd Then
            ' With no other visible sheet, the active sheet is already the last visible one.
            If sheetlist.Count < 2 Then
               form.Dispose()
               Return False
            End If
            ' Example: visible sheets A (active), B and C give the list B, C, end entry. Count is
            ' 3, index 1 is C, and A is moved after C. With A alone, the list holds only the end
            ' entry and nothing moves.
            Dim lastsheetname As String = sheetlist(sheetlist.Count - 2)
            wbview.ActiveWorksheet().MoveAfter(wbview.ActiveWorkbook.Worksheets(lastsheetname))
         Else
            wbview.ActiveWorksheet().MoveBefore(wbview.ActiveWorkbook.Worksheets(form.SelectedSheet))
         End If
         ChangesDone = True
         form.Dispose()
         Return True
      Else
         form.Dispose()
         Return False
      End If
   End Function

   ''' <summary>
   ''' Ribbon toggle for cell locking. Unless the ribbon is being refreshed, it forwards its checked
   ''' state to the public overload of the same name.
   ''' </summary>
   Protected Sub LockUnlockCells_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      LockUnlockCells_DataChanged(e.Command.Data)
   End Sub

   Public Overridable Sub LockUnlockCells_DataChanged(ByVal Locked As Boolean)
      If commandLauncher.ExcelLockCells(wbview.RangeSelection, Locked) Then ChangesDone = True
   End Sub

   Public Overridable Sub FormatCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Format_Cells(FormatCells.CategoryFlags.None, FormatCells.CategoryFlags.All, ucFormatCellsAlignment.FormatDefinedFlags.None, ucFormatCellsFont.FormatDefinedFlags.None)
   End Sub

   Public Overridable Sub ConditionalFormat_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
   End Sub

   Protected Overridable Sub FontLauncher_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Format_Cells(FormatCells.CategoryFlags.Font, FormatCells.CategoryFlags.All, Nothing, Nothing)
   End Sub

   Protected Overridable Sub AlignmentLauncher_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Format_Cells(FormatCells.CategoryFlags.Alignment, FormatCells.CategoryFlags.All, Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Opens the format-cells dialog on a chosen or remembered page and applies its result to the
   ''' selection in one launcher call. On a protected sheet, nothing opens when the selection is
   ''' locked or its lock state is mixed. Exceptions from the dialog or the launcher are reported
   ''' rather than thrown.
   ''' </summary>
   Protected Overridable Sub Format_Cells(ByVal category As CategoryFlags, ByVal enabledCategories As CategoryFlags, ByVal DisabledAlignmentCategory As ucFormatCellsAlignment.FormatDefinedFlags, ByVal DisabledFontCategory As ucFormatCellsFont.FormatDefinedFlags)
      ' A Static local in an instance method keeps its value per connector between calls. It
      ' starts on the Number page and then follows the page the user last closed the dialog on
      ' with OK.
      Static LastCategory As CategoryFlags = FormatCells.CategoryFlags.Number

      Dim CellsFormatData As FormatCellsData
      Dim ThisRange As SpreadsheetGear.IRange
      If wbview.ActiveWorksheet.ProtectContents Then
         'check for locked cells
         If ((Not wbview.RangeSelection.LockedDefined) OrElse wbview.RangeSelection.Locked) Then Exit Sub
      End If

      ' A non-zero category such as Font, Alignment or Border becomes the opening page.
      ' CategoryFlags.None converts to False and keeps the remembered page, which is how
      ' FormatCells_Executed reopens where the user left off.
      If category Then LastCategory = category

      Try
         ThisRange = wbview.RangeSelection
         Dim dlog As FormatCells.FormatCellsDialog = New FormatCells.FormatCellsDialog(wbview.RangeSelection, enabledCategories, LastCategory)
         ' Whole-row or whole-column selections also get merging disabled on the alignment page,
         ' matching the refusal in the merge handlers. The Nothing passed by the launcher handlers
         ' is the enum's zero value, so the Or only adds this flag.
         If wbview.RangeSelection.IsEntireColumns OrElse wbview.RangeSelection.IsEntireRows Then DisabledAlignmentCategory = DisabledAlignmentCategory Or ucFormatCellsAlignment.FormatDefinedFlags.MergeCells
         dlog.DisabledAlignmentCategory = DisabledAlignmentCategory
         dlog.DisabledFontCategory = DisabledFontCategory
         With dlog
            If .ShowDialog = DialogResult.OK Then
               LastCategory = .SelectedCategory
               CellsFormatData = .OutputFields
               ' The dialog's output is copied out before disposal and applied afterwards, so the
               ' dialog is gone while the launcher runs.
               .Dispose()
               If commandLauncher.ExcelFormatCells(wbview.RangeSelection, CellsFormatData) Then
                  AdaptFontControlsData()
                  ChangesDone = True
               End If
            Else
               .Dispose()
            End If
         End With
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   ''' <summary>
   ''' The invoking control's Tag names the border style. When the control is a button, its image
   ''' and Tag are copied onto the borders drop-down, which then shows the last border used.
   ''' </summary>
   Protected Sub Border_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim Border As String = e.Invoker.Tag
      Dim thisbutton As Elegant.Ui.Button
      If TypeOf e.Invoker Is Elegant.Ui.Button Then
         thisbutton = CType(e.Invoker, Elegant.Ui.Button)
         If Mainform IsNot Nothing Then Mainform.DropDownBorders.DefaultSmallImage = thisbutton.DefaultSmallImage
         If Mainform IsNot Nothing Then Mainform.DropDownBorders.Tag = thisbutton.Tag
      End If
      SetBorder(Border)
   End Sub

   Public Overridable Sub SetBorder(ByVal Border As String)
      If commandLauncher.ExcelBorders(wbview.RangeSelection, Border) Then ChangesDone = True
   End Sub

   Protected Overridable Sub MoreBorders_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Format_Cells(FormatCells.CategoryFlags.Border, FormatCells.CategoryFlags.All, Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' The chosen mode is read from the form before it is disposed. Cancel stops here; any other
   ''' result goes on to InsertCells with that mode, and DeleteCells_Executed follows the same
   ''' steps.
   ''' </summary>
   Protected Overridable Sub InsertCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim dialog As frmInsertDeleteCells = New frmInsertDeleteCells(True, wbview.RangeSelection)
      Dim result As DialogResult = dialog.ShowDialog()
      Dim outcome As frmInsertDeleteCells.InsertDeleteType = dialog.ResultMode
      dialog.Dispose()
      If result = DialogResult.Cancel Then Exit Sub
      InsertCells(outcome)
   End Sub

   ''' <summary>
   ''' The whole-row and whole-column modes pass the selection's full rows or columns to the
   ''' launcher. The two cell modes share one call, whose Boolean tells the launcher whether the
   ''' mode was CellsVertical.
   ''' </summary>
   Public Overridable Sub InsertCells(ByVal Direction As frmInsertDeleteCells.InsertDeleteType)
      Select Case Direction
         Case frmInsertDeleteCells.InsertDeleteType.EntireRow
            If commandLauncher.ExcelInsert(wbview.RangeSelection.EntireRow) Then ChangesDone = True
         Case frmInsertDeleteCells.InsertDeleteType.EntireColumn
            If commandLauncher.ExcelInsert(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
         Case frmInsertDeleteCells.InsertDeleteType.CellsVertical, frmInsertDeleteCells.InsertDeleteType.CellsHorizontal
            If commandLauncher.ExcelInsertCells(wbview.RangeSelection, Direction = frmInsertDeleteCells.InsertDeleteType.CellsVertical) Then ChangesDone = True
      End Select
   End Sub

   Protected Overridable Sub DeleteCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim dialog As frmInsertDeleteCells = New frmInsertDeleteCells(False, wbview.RangeSelection)
      Dim result As DialogResult = dialog.ShowDialog()
      Dim outcome As frmInsertDeleteCells.InsertDeleteType = dialog.ResultMode
      dialog.Dispose()
      If result = DialogResult.Cancel Then Exit Sub
      DeleteCells(outcome)
   End Sub

   Public Overridable Sub DeleteCells(ByVal Direction As frmInsertDeleteCells.InsertDeleteType)
      Select Case Direction
         Case frmInsertDeleteCells.InsertDeleteType.EntireRow
            If commandLauncher.ExcelDelete(wbview.RangeSelection.EntireRow) Then ChangesDone = True
         Case frmInsertDeleteCells.InsertDeleteType.EntireColumn
            If commandLauncher.ExcelDelete(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
         Case frmInsertDeleteCells.InsertDeleteType.CellsVertical, frmInsertDeleteCells.InsertDeleteType.CellsHorizontal
            If commandLauncher.ExcelDeleteCells(wbview.RangeSelection, Direction = frmInsertDeleteCells.InsertDeleteType.CellsVertical) Then ChangesDone = True
      End Select
   End Sub

   ''' <summary>
   ''' Chooses the kind of insert from the shape of the selection: entire columns, entire rows,
   ''' otherwise cells. DeleteGeneral_executed makes the same choice for deletion.
   ''' </summary>
   Public Overridable Sub InsertGeneral_executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.RangeSelection.IsEntireColumns Then
         InsertColumns()
      ElseIf wbview.RangeSelection.IsEntireRows Then
         InsertRows()
      Else
         ' Example: a selection of 5 rows by 2 columns is taller than it is wide and passes False;
         ' a 2 by 5 or a 3 by 3 selection passes True. The Boolean literal selects the
         ' InsertCells(Boolean) overload, not the InsertDeleteType one.
         If wbview.RangeSelection.RowCount > wbview.RangeSelection.ColumnCount Then
            InsertCells(False)
         Else
            InsertCells(True)
         End If
      End If
   End Sub

   Protected Sub InsertRowBefore_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      InsertRows()
   End Sub

   ''' <summary>
   ''' Moves the selection to the same number of whole rows just below it and inserts there.
   ''' Example: rows 3 to 5 (Row 3, RowCount 3) give firstrow 3, lastrow 5 and NumberOfrows 3. Rows
   ''' 6 to 8 are then selected, and three rows go in below the original block. The selection stays
   ''' on the new rows.
   ''' </summary>
   Public Sub InsertRowAfter_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim firstrow As Integer = wbview.RangeSelection.Row
      Dim lastrow As Integer = wbview.RangeSelection.Row + wbview.RangeSelection.RowCount - 1
      Dim NumberOfrows As Integer = lastrow - firstrow + 1
      wbview.RangeSelection = wbview.RangeSelection.Worksheet.Cells(firstrow + NumberOfrows, 0, lastrow + NumberOfrows, 0).EntireRow()
      InsertRows()
   End Sub

   ''' <summary>
   ''' Refuses with a warning when whole columns are selected; otherwise it passes the entire rows
   ''' of the selection to the launcher.
   ''' </summary>
   Public Overridable Sub InsertRows()
      If wbview.RangeSelection.IsEntireColumns Then
         MsgBox(My.Resources.InsertRowsNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If
      If commandLauncher.ExcelInsert(wbview.RangeSelection.EntireRow) Then ChangesDone = True
   End Sub

   Public Overridable Sub InsertCells(ByVal down As Boolean)
      If commandLauncher.ExcelInsertCells(wbview.RangeSelection, down) Then ChangesDone = True
   End Sub

   Protected Sub InsertColumns_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      InsertColumns()
   End Sub

   Public Overridable Sub InsertColumns()
      If wbview.RangeSelection.IsEntireRows Then
         MsgBox(My.Resources.InsertColumnsNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If
      If commandLauncher.ExcelInsert(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
   End Sub

   Protected Sub DeleteRows_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      DeleteRows()
   End Sub

   Public Overridable Sub DeleteRows()
      If wbview.RangeSelection.IsEntireColumns Then
         MsgBox(My.Resources.DeleteRowsNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If
      If commandLauncher.ExcelDelete(wbview.RangeSelection.EntireRow) Then ChangesDone = True
   End Sub

   Public Overridable Sub DeleteCells(ByVal up As Boolean)
      If commandLauncher.ExcelDeleteCells(wbview.RangeSelection, up) Then ChangesDone = True
   End Sub

   Protected Sub DeleteColumns_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      DeleteColumns()
   End Sub

   Public Overridable Sub DeleteColumns()
      If wbview.RangeSelection.IsEntireRows Then
         MsgBox(My.Resources.DeleteColumnsNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End If
      If commandLauncher.ExcelDelete(wbview.RangeSelection.EntireColumn) Then ChangesDone = True
   End Sub

   Public Overridable Sub DeleteGeneral_executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.RangeSelection.IsEntireColumns Then
         DeleteColumns()
      ElseIf wbview.RangeSelection.IsEntireRows Then
         DeleteRows()
      Else
         If wbview.RangeSelection.RowCount > wbview.RangeSelection.ColumnCount Then
            DeleteCells(False)
         Else
            DeleteCells(True)
         End If
      End If
   End Sub

   Protected Sub InsertSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      InsertSheet()
   End Sub

   ''' <summary>
   ''' Adds a sheet right after the active one and gives all its cells Calibri 11. This goes
   ''' straight to the workbook instead of through commandLauncher, unlike most edits here.
   ''' </summary>
   Public Overridable Sub InsertSheet()
      Dim TempSheet As SpreadsheetGear.IWorksheet = wbview.ActiveWorkbook.Worksheets.AddAfter(wbview.ActiveWorksheet)
      TempSheet.Cells.Font.Name = "Calibri"
      TempSheet.Cells.Font.Size = 11
      ChangesDone = True
   End Sub

   Protected Sub DeleteSheet_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      DeleteSheet()
   End Sub

   ''' <summary>
   ''' Asks for confirmation first, with Cancel as the default button. It returns True only when the
   ''' active sheet was deleted; a failed delete is reported and returns False.
   ''' </summary>
   Public Overridable Function DeleteSheet() As Boolean
      If MsgBox(My.Resources.Overhead_Msg_DoYouWishToDeleteSheet, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.Overhead_Msg_DeleteSheet, MsgBoxResult.Ok) = MsgBoxResult.Ok Then
         Try
            wbview.ActiveWorksheet().Delete()
            ChangesDone = True
            Return True
         Catch ex As Exception
            Utility.MyError(ex, True)
            Return False
         End Try
      Else
         Return False
      End If
   End Function

   Public Overridable Sub ClearAll_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ClearAll()
   End Sub

   Public Overridable Sub ClearAll()
      If commandLauncher.ExcelClear(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   Public Overridable Sub ClearCellsContent_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ClearCellContents()
   End Sub

   ''' <summary>
   ''' When shapes are selected, those shapes are deleted and the cells are left alone; ChangesDone
   ''' is not set on that path. Only without a shape selection are the cell contents cleared.
   ''' </summary>
   Public Overridable Sub ClearCellContents()
      If wbview.ShapeSelection IsNot Nothing AndAlso wbview.ShapeSelection.Count > 0 Then
         wbview.ShapeSelection.Delete()
         Exit Sub
      End If
      If commandLauncher.ExcelClearContents(wbview.RangeSelection) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Applies the picker's color to the font only when it differs from the previous selection, so
   ''' picking the same color again does nothing. Cast and data errors are reported through
   ''' Utility.MyError.
   ''' </summary>
   Protected Sub LastFontColor_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

      Try
         Dim thisbutton As DropDownColorPicker = CType(e.Invoker, DropDownColorPicker)
         Dim MyData As ColorPickerCommandData = CType(e.Command.Data, ColorPickerCommandData)
         Dim oldData As ColorPickerCommandData = CType(e.OldData, ColorPickerCommandData)
         Dim color As System.Drawing.Color = MyData.SelectedColor
         Dim recentcolors As New List(Of System.Drawing.Color)
         For Each item As Object In thisbutton.Items
            Dim currentcolor As ColorItem = CType(item, ColorItem)
            If currentcolor.CategoryName = "RecentColors" Then recentcolors.Add(currentcolor.Color)
         Next
         If Not color = oldData.SelectedColor Then SetForegroundColor(color)
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try
   End Sub

   Public Overridable Sub SetForegroundColor(ByVal color As System.Drawing.Color)
      If commandLauncher.ExcelForecolor(wbview.RangeSelection, color) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' Same flow as LastFontColor_DataChanged, applied to the cell background.
   ''' </summary>
   Protected Sub PaintBackgrounLastColor_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

      Try
         Dim thisbutton As DropDownColorPicker = CType(e.Invoker, DropDownColorPicker)
         Dim MyData As ColorPickerCommandData = CType(e.Command.Data, ColorPickerCommandData)
         Dim oldData As ColorPickerCommandData = CType(e.OldData, ColorPickerCommandData)
         Dim color As System.Drawing.Color = MyData.SelectedColor
         Dim recentcolors As New List(Of System.Drawing.Color)
         For Each item As Object In thisbutton.Items
            Dim currentcolor As ColorItem = CType(item, ColorItem)
            If currentcolor.CategoryName = "RecentColors" Then recentcolors.Add(currentcolor.Color)
         Next
         If Not color = oldData.SelectedColor Then SetBackgroundColor(color)
      Catch ex As Exception
         Utility.MyError(ex, True)
      End Try

   End Sub

   Public Overridable Sub SetBackgroundColor(ByVal color As System.Drawing.Color)
      If commandLauncher.ExcelBackcolor(wbview.RangeSelection, color) Then ChangesDone = True
   End Sub

   ''' <summary>
   ''' The menu item's Tag holds the target level and is converted to Integer implicitly, so a Tag
   ''' that is not numeric raises an error. The ribbon is refreshed afterwards because undo or redo
   ''' may change the active cell's format.
   ''' </summary>
   Protected Overridable Sub RedoMenu_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim tag = CType(e.Invoker, Elegant.Ui.Button).Tag
      Dim level As Integer = tag
      RedoTillLevel(level)
      AdaptFontControlsData()
   End Sub

   Protected Overridable Sub UndoMenu_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim tag = CType(e.Invoker, Elegant.Ui.Button).Tag
      Dim level As Integer = tag
      UndoTillLevel(level)
      AdaptFontControlsData()
   End Sub

   Protected Overridable Sub Undo_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Undo()
      AdaptFontControlsData()
   End Sub

   Protected Overridable Sub Redo_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Redo()
      AdaptFontControlsData()
   End Sub

   ''' <summary>
   ''' All four undo and redo helpers do nothing when no undo object was given.
   ''' </summary>
   Public Sub RedoTillLevel(ByVal level As Integer)
      If Not clUndo Is Nothing Then clUndo.Redo(level)
   End Sub

   Public Sub UndoTillLevel(ByVal level As Integer)
      If Not clUndo Is Nothing Then clUndo.Undo(level)
   End Sub

   Public Sub Undo()
      If Not clUndo Is Nothing Then clUndo.Undo()
   End Sub

   Public Sub Redo()
      If Not clUndo Is Nothing Then clUndo.Redo()
   End Sub

   Protected Overridable Sub CutCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Cut()
   End Sub

   ''' <summary>
   ''' Copies the selection, then clears it as ClearCellContents does. With shapes selected, the
   ''' cell range is copied but only the shapes are deleted.
   ''' </summary>
   Public Overridable Sub Cut()
      Copy()
      ClearCellContents()
   End Sub

   Protected Overridable Sub CopyCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Copy()
   End Sub

   Public Overridable Sub Copy()
      commandLauncher.ExcelCopy(wbview.RangeSelection)
   End Sub

   Public Overridable Sub PasteCells_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Paste()
   End Sub

   ''' <summary>
   ''' Turning the format painter on copies the selection and sets the shared painter flags,
   ''' resetting the clicked flag for a fresh pick. Turning it off clears the system clipboard as
   ''' well as the active flag.
   ''' </summary>
   Private Sub FormatPainter_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      If e.Command.Data Then
         Copy()
         Elegant.Ui.MainForm.FormatPainterActive = True
         Elegant.Ui.MainForm.FormatPainterCellClicked = False
      Else
         Clipboard.Clear()
         Elegant.Ui.MainForm.FormatPainterActive = False
      End If
   End Sub

   Public Overridable Sub Paste()
      Paste(wbview.RangeSelection)
   End Sub

   ''' <summary>
   ''' Both paste overloads end here, and ChangesDone follows the launcher's result.
   ''' </summary>
   Public Overridable Sub Paste(ByVal range As IRange)
      If commandLauncher.ExcelPaste(range) Then ChangesDone = True
   End Sub


   ''' <summary>
   ''' Opens the new-name dialog with empty defaults and the name manager's prefixes; closing it
   ''' with OK counts as a change.
   ''' </summary>
   Public Overridable Sub DefineName()
      Dim newnameform As frmNewName = New frmNewName("", wbview.ActiveWorkbook, frmNameManager.GetPrefixes, "")
      If newnameform.ShowDialog = DialogResult.OK Then
         ChangesDone = True
      End If
      newnameform.Dispose()
   End Sub

   Protected Overridable Sub PasteSpecial_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      PasteSpecial()
   End Sub

   ''' <summary>
   ''' All four options are read from the dialog before it is disposed; a cancelled dialog pastes
   ''' nothing.
   ''' </summary>
   Public Overridable Sub PasteSpecial()
      Dim pasteType As SpreadsheetGear.PasteType
      Dim pasteOperation As SpreadsheetGear.PasteOperation
      Dim skipBlanks As Boolean
      Dim transpose As Boolean
      Dim psform As frmPasteSpecial = New frmPasteSpecial()
      If psform.ShowDialog = DialogResult.OK Then
         pasteType = psform.PasteType
         pasteOperation = psform.PasteOperation
         skipBlanks = psform.SkipBlanks
         transpose = psform.Transpose
         psform.Dispose()
         PasteSpecial(wbview.RangeSelection, pasteType, pasteOperation, skipBlanks, transpose)
      Else
         psform.Dispose()
      End If
   End Sub

   Public Overridable Sub PasteSpecial(ByVal range As SpreadsheetGear.IRange, ByVal pasteType As SpreadsheetGear.PasteType, ByVal pasteOperation As SpreadsheetGear.PasteOperation, ByVal skipBlanks As Boolean, ByVal transpose As Boolean)
      If commandLauncher.ExcelPasteSpecial(range, pasteType, pasteOperation, skipBlanks, transpose) Then ChangesDone = True
   End Sub

   Public Overridable Sub PasteSpecial(ByVal pasteType As SpreadsheetGear.PasteType, ByVal pasteOperation As SpreadsheetGear.PasteOperation, ByVal skipBlanks As Boolean, ByVal transpose As Boolean)
      PasteSpecial(wbview.RangeSelection, pasteType, pasteOperation, skipBlanks, transpose)
   End Sub

   Protected Overridable Sub Gridlines_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      SetShowGridlines(e.Command.Data)
   End Sub

   ''' <summary>
   ''' Gridline display is a setting of the selection's worksheet window, so only the sheet being
   ''' viewed changes.
   ''' </summary>
   Public Overridable Sub SetShowGridlines(ByVal ShowGridLines As Boolean)
      wbview.RangeSelection.Worksheet.WindowInfo.DisplayGridlines = ShowGridLines
      ChangesDone = True
   End Sub

   ''' <summary>
   ''' Toggles frozen panes on the active sheet and passes the new state to the main form, so its
   ''' control shows the same state.
   ''' </summary>
   Protected Overridable Sub FreezePanes_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      wbview.ActiveWorksheetWindowInfo.FreezePanes() = Not wbview.ActiveWorksheetWindowInfo.FreezePanes
      If Mainform IsNot Nothing Then Mainform.AdaptFreezePanesData(wbview.ActiveWorksheetWindowInfo.FreezePanes)
      ChangesDone = True
   End Sub

   ''' <summary>
   ''' The same toggle, without the ribbon guard and without updating the main form.
   ''' </summary>
   Public Overridable Sub FreezeOrUnfreezePanes()
      wbview.ActiveWorksheetWindowInfo.FreezePanes() = Not wbview.ActiveWorksheetWindowInfo.FreezePanes
      ChangesDone = True
   End Sub

   ''' <summary>
   ''' Applies the main form's zoom to the active sheet's window unless the ribbon is being
   ''' refreshed.
   ''' </summary>
   Protected Overridable Sub ZoomFactor_Changed(ByVal sender As Object, ByVal Zoomfactor As Integer)
      If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
      wbview.ActiveWorksheetWindowInfo.Zoom() = Zoomfactor
   End Sub

   Public Overridable Sub SetZoomFactor(ByVal ZoomFactor As Integer)
      wbview.ActiveWorksheetWindowInfo.Zoom() = ZoomFactor
   End Sub

   ''' <summary>
   ''' Opens the search in find mode; replacing is allowed only if the Replace command is currently
   ''' enabled.
   ''' </summary>
   Protected Overridable Sub Find_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Search(wbview, False, ApplicationCommands.Replace.Enabled, Nothing)
   End Sub

   Protected Overridable Sub Replace_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

      Search(wbview, True, True, Nothing)
   End Sub


   ''' <summary>
   ''' Keeps one window per connector: while SearchForm exists this does nothing, and does not even
   ''' switch an open window between find and replace. The form is shown modeless, owned by the main
   ''' form.
   ''' </summary>
   Protected Overridable Sub Search(ByVal wbview As MyWorkbookView, ByVal Replace As Boolean, ByVal ReplaceAllowed As Boolean, ByVal MultipleSetInterface As IMultipleSets)
      If SearchForm Is Nothing Then
         SearchForm = New frmSearch(wbview, Replace, Mainform.MyAPI, ReplaceAllowed, MultipleSetInterface, clUndo, Nothing, "")
         SearchForm.Show(Mainform)
      End If
   End Sub


   ''' <summary>
   ''' Clearing the field when the window is disposed lets the next Find or Replace open a fresh
   ''' window.
   ''' </summary>
   Private Sub SearchForm_Disposed(ByVal sender As Object, ByVal e As EventArgs) _
      Handles SearchForm.Disposed

      SearchForm = Nothing
   End Sub


   ''' <summary>
   ''' The orientation dialog receives the view and does the work; its result is not used here.
   ''' </summary>
   Protected Overridable Sub Print_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim PrintOrientationForm As frmPrintOrientation
      PrintOrientationForm = New frmPrintOrientation(wbview)
      PrintOrientationForm.ShowDialog()
      PrintOrientationForm.Dispose()
   End Sub

   Protected Overridable Sub PrintPreview_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      MsgBox("TODO", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
   End Sub

   Protected Overridable Sub PageSetup_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      MsgBox("TODO", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
   End Sub

   Protected Overridable Sub ManageNames_executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ManageNames()
   End Sub

   Protected Overridable Sub PasteName_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      PasteNames()
   End Sub

   ''' <summary>
   ''' An empty FullName routes to the Save As dialog; otherwise the workbook is written back under
   ''' its current full name.
   ''' </summary>
   Protected Overridable Sub Save_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      If wbview.ActiveWorkbook.FullName <> "" Then
         Save(wbview.ActiveWorkbook.FullName)
      Else
         SaveAs_Executed(sender, e)
      End If
   End Sub

   ''' <summary>
   ''' Defaults to the first filter and the xlsx extension. Only an OK result leads to Save, which
   ''' picks the file format from the chosen name.
   ''' </summary>
   Protected Overridable Sub SaveAs_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim filename As String = ""
      Dim Saveform As SaveFileDialog = New SaveFileDialog()
      Saveform.Title = My.Resources.SaveAs
      Saveform.Filter = My.Resources.XLS_XLSX_Filter
      Saveform.DefaultExt = "xlsx"
      Saveform.FilterIndex = 1
      If Saveform.ShowDialog = DialogResult.OK Then
         filename = Saveform.FileName
         Saveform.Dispose()
         Save(filename)
      Else
         Saveform.Dispose()
         Exit Sub
      End If
   End Sub

   Public Overridable Sub Save(ByVal FileName As String)
      ' Only names ending in ".xls", in any letter case, use the binary format; every other name
      ' is written as Open XML.
      If FileName.EndsWith(".xls", StringComparison.OrdinalIgnoreCase) Then
         wbview.ActiveWorkbook.SaveAs(FileName, FileFormat.Excel8)
      Else
         wbview.ActiveWorkbook.SaveAs(FileName, FileFormat.OpenXMLWorkbook)
      End If

   End Sub

   ''' <summary>
   ''' Shows the name manager modally; the view is marked as changed only if the form reports
   ''' changes.
   ''' </summary>
   Public Overridable Sub ManageNames(Optional ByVal Filters() As frmNameManager.namefilters = Nothing, _
                                          Optional ByVal AlwaysAllowDeletion As Boolean = False, _
                                          Optional ByVal AllowDeletionOfGlobalVarsIn As Boolean = False, _
                                          Optional ByVal globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing)
      Dim namemanagerform As frmNameManager = New frmNameManager(MyAPI, wbview, Filters, AlwaysAllowDeletion, AllowDeletionOfGlobalVarsIn, globalVars)
      namemanagerform.ShowDialog()
      If namemanagerform.ChangesDone Then ChangesDone = True
      namemanagerform.Dispose()
   End Sub

   ''' <summary>
   ''' Builds a name-to-value table for the paste-name dialog from the workbook's names, from
   ''' optional global variables, and from fixed entries when PredefinedForSet is among the filters.
   ''' Workbook names are stored with Nothing as their value, and global variables with their own
   ''' value. ChangesDone is set whether or not anything was pasted.
   ''' </summary>
   Public Overridable Sub PasteNames(Optional ByVal Filters() As frmNameManager.namefilters = Nothing, _
                                          Optional ByVal globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing, _
                                          Optional ByVal ExcludeReportNames As Boolean = False, _
                                          Optional ByVal SetReferences() As String = Nothing, _
                                          Optional ByVal AllowProgressStatement As Boolean = False)
      Dim FilteredNames As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
      Dim Names As SpreadsheetGear.INames = wbview.ActiveWorkbook.Names
      Dim desc As String

      For Each ThisName As SpreadsheetGear.IName In Names
         desc = ThisName.Name
         ' Without filters, every workbook name is considered; with filters, names rejected by
         ' frmNameManager.IsValidName are skipped.
         If Filters IsNot Nothing AndAlso Not frmNameManager.IsValidName(desc, Filters) Then Continue For
         ' Example: a name Rate with the comment Hourly becomes the key Rate, then five spaces,
         ' then [Hourly]. Such a key can never match a global variable key later.
         If ThisName.Comment <> "" Then desc = desc & "     [" & ThisName.Comment & "]"

         ' Names starting with Parent_ or Set_, in any letter case, are left out here; the
         ' PredefinedForSet block adds its own entries with those prefixes.
         If Not desc.ToUpper.StartsWith("Parent_".ToUpper) AndAlso Not desc.ToUpper.StartsWith("Set_".ToUpper) Then  ' Set_ in global variables seems to be outdated (in this class)
            FilteredNames.Add(desc, Nothing)
         End If
      Next

      'For the case where globalvars are not directly obtained from the Common API, like in the Updater class', also System vars are used
      If Not globalVars Is Nothing Then
         For Each key In globalVars.Keys
            ' When ExcludeReportNames is True, the three report variables, compared in upper case,
            ' are dropped; when it is False, every key passes this test.
            If ((key.ToUpper <> "SYS_LANG_REPORT") AndAlso _
               (key.ToUpper <> "SYS_REPORT_PATH") AndAlso _
               (key.ToUpper <> "SYS_REPORT_NAME")) _
               Or Not ExcludeReportNames Then
               ' And binds tighter than OrElse, so each prefix pairs with its own filter: GLV_
               ' needs GlobalVarsIn, PMP_ or MGT_ need ProjectIn, and SYS_ needs System. The
               ' prefix test is case-sensitive. Because And does not short-circuit,
               ' Filters.Contains runs for every key, so Filters must not be Nothing whenever
               ' globalVars is given.
               If key.StartsWith("GLV_") And Filters.Contains(frmNameManager.namefilters.GlobalVarsIn) OrElse _
                  (key.StartsWith("PMP_") OrElse key.StartsWith("MGT_")) And Filters.Contains(frmNameManager.namefilters.ProjectIn) OrElse _
                  key.StartsWith("SYS_") And Filters.Contains(frmNameManager.namefilters.System) Then

                  ' A workbook name equal to the key was stored earlier with the value Nothing.
                  ' The global variable's value then overwrites that entry, instead of a second
                  ' Add that Dictionary would reject.
                  If Not FilteredNames.ContainsKey(key) Then
                     FilteredNames.Add(key, globalVars(key).Value)
                  Else
                     FilteredNames(key) = globalVars(key).Value '  if the key is already there, then the globlalvar is set/replaced
                  End If
               End If
            End If
         Next
      Else
         ' Without a globalVars table, two system entries are supplied when System is among the
         ' filters: the interface language from the API settings and the Windows user name. Each
         ' is added only if not already present.
         If Not Filters Is Nothing AndAlso Filters.Contains(frmNameManager.namefilters.System) Then
            ' Global vars are not read from Common API. So System vars have to be completed
            If Not FilteredNames.ContainsKey("SYS_Lang_UI") Then FilteredNames.Add("SYS_Lang_UI", MyAPI.CommonSettings.UserInterfaceLanguageCode)
            If Not FilteredNames.ContainsKey("SYS_UserName") Then FilteredNames.Add("SYS_UserName", Environment.UserName)
         End If
      End If


      'in the case of SET conversion (soit ns clicked On "modify set definitions..." ou on "add or replace set" in the "connector/writer/Updater" frames")
      'some Set_ and Parent_ names (redefined in frmParamètres) are added with « Nothing » because they contain the number of values of each column, which are informed in frmParambètres2
      If Not Filters Is Nothing AndAlso Filters.Contains(frmNameManager.namefilters.PredefinedForSet) Then
         ' Each fixed entry is added only when absent, so an existing entry with that spelling
         ' keeps its value. The Parent_ entries get a bracketed copy of their own name as their
         ' value.
         If Not FilteredNames.ContainsKey("Parent_Description") Then FilteredNames.Add("Parent_Description", "<Parent_Description>")
         If Not FilteredNames.ContainsKey("Parent_Reference") Then FilteredNames.Add("Parent_Reference", "<Parent_Reference>")
         If Not FilteredNames.ContainsKey("Parent_Family") Then FilteredNames.Add("Parent_Family", "<Parent_Family>")
         If Not FilteredNames.ContainsKey("Parent_UserField") Then FilteredNames.Add("Parent_UserField", "<Parent_UserField>")
         If Not FilteredNames.ContainsKey("Parent_Manufacturer") Then FilteredNames.Add("Parent_Manufacturer", "<Parent_Manufacturer>")
         ' SetReferences, when given, must hold at least five entries, read in the order
         ' Description, Reference, Family, UserField, Manufacturer; without it, these values are
         ' empty strings. Set_Quantity defaults to 1.
         If Not FilteredNames.ContainsKey("Set_Description") Then FilteredNames.Add("Set_Description", If(SetReferences IsNot Nothing, SetReferences(0), ""))
         If Not FilteredNames.ContainsKey("Set_Reference") Then FilteredNames.Add("Set_Reference", If(SetReferences IsNot Nothing, SetReferences(1), ""))
         If Not FilteredNames.ContainsKey("Set_Family") Then FilteredNames.Add("Set_Family", If(SetReferences IsNot Nothing, SetReferences(2), ""))
         If Not FilteredNames.ContainsKey("Set_UserField") Then FilteredNames.Add("Set_UserField", If(SetReferences IsNot Nothing, SetReferences(3), ""))
         If Not FilteredNames.ContainsKey("Set_Manufacturer") Then FilteredNames.Add("Set_Manufacturer", If(SetReferences IsNot Nothing, SetReferences(4), ""))
         If Not FilteredNames.ContainsKey("Set_Quantity") Then FilteredNames.Add("Set_Quantity", 1)
      End If

      ' The dialog gets the active cell as its target and the launcher to write through; the
      ' filtered table is its list of names.
      Dim pasteNameForm = New frmPasteName(wbview.ActiveCell, FilteredNames, commandLauncher, AllowProgressStatement)
      pasteNameForm.ShowDialog()
      pasteNameForm.Dispose()
      ChangesDone = True
   End Sub

   Public Overridable Sub SetPrintArea()
      wbview.ActiveWorksheet.PageSetup.PrintArea = wbview.ActiveWorksheet.WindowInfo.RangeSelection.Address
   End Sub

   Public Overridable Sub ClearPrintArea()
      wbview.ActiveWorksheet.PageSetup.PrintArea() = ""
   End Sub


   ''' <summary>
   ''' Writes a copy of the workbook to a temporary name built with the xls extension, through
   ''' Utility.StoreWorkbookWithoutLocalFormulas with the multi-language flag. Process.Start then
   ''' opens that file with the application associated with its type.
   ''' </summary>
   Protected Overridable Sub ExportToExcel_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

      Dim TemporaryFileName As String = CommonUtility.GetQdvTempFileName("xls", "QDVTempFilesMain", "QDVtemp_", False)
      'Change ActiveCell to otherwise change tracking is off, probably due to some bug in SplashtopOnline (remote desktop on Android)
      wbview.EndEdit()
      ' The view's pending edit is committed on the line above, so the copy includes it.
      Utility.StoreWorkbookWithoutLocalFormulas(TemporaryFileName, wbview.ActiveWorkbook, CheckForMultiLanguageOnExport)
      System.Diagnostics.Process.Start(TemporaryFileName)
   End Sub

   Protected Overridable Sub EditUnderExcel_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      EditUnderExcel()
   End Sub

   ''' <summary>
   ''' Writes the workbook to a fixed temporary file and has the main form open it in Excel. The
   ''' subdirectory depends on the current module, and stays empty for a module not listed. Because
   ''' the name is fixed, a copy still open from an earlier edit blocks the next one, which the
   ''' delete step detects.
   ''' </summary>
   Public Overridable Sub EditUnderExcel()
      Dim CurrentSubDir As String = ""
      Dim EnvironmentVars = Environment.GetEnvironmentVariables(EnvironmentVariableTarget.User)
      Dim TemporaryFileFullName As String

      Select Case Mainform.CurrentQDVModule
         Case QDAPI.CommonFunctions.EQDVModule.InfraStructConverter
            CurrentSubDir = "QDVTempFilesConverter"
         Case QDAPI.CommonFunctions.EQDVModule.ManagementDB
            CurrentSubDir = "QDVTempFilesManagement"
         Case QDAPI.CommonFunctions.EQDVModule.Main
            CurrentSubDir = "QDVTempFilesMain"
      End Select
      TemporaryFileFullName = CommonUtility.AlternateTempPathWithSubDir(CurrentSubDir) & "\" & TemporaryFileNameForExport

      Try
         ' File.Delete does not throw for a missing file, so an exception here means an existing
         ' copy cannot be removed; the edit is abandoned with a message naming the file.
         File.Delete(TemporaryFileFullName)
      Catch
         MsgBox(String.Format(My.Resources.General_Msg_FileInUse, TemporaryFileFullName), MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
         Exit Sub
      End Try
      'Change ActiveCell to otherwise change tracking is off, probably due to some bug in SplashtopOnline (remote desktop on Android)
      wbview.EndEdit()
      Try
         ' Any failure to open the file in Excel becomes a message, and the report-header file
         ' gets its own explanation.
         Mainform.EditFileInExcel(TemporaryFileFullName, wbview.ActiveWorkbook, True)
      Catch ex As Exception
         If TemporaryFileFullName.EndsWith("XLReportHeaders.xlsx") Then
            MsgBox(String.Format(My.Resources.BadReportProfile, vbCrLf), MsgBoxStyle.Critical, My.Resources.General_Error, CType(0, MsgBoxResult))
         Else
            MsgBox("The file cannot be properly opened under Excel!", MsgBoxStyle.Critical, My.Resources.General_Error, CType(0, MsgBoxResult))
         End If
      End Try
   End Sub


   ''' <summary>
   ''' Lets the user pick a workbook and imports it without a confirmation prompt.
   ''' </summary>
   Protected Overridable Sub ImportFromExcel_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      With OpenFileDialog1
         .AddExtension = True
         .RestoreDirectory = True
         .Title = My.Resources.EmbeddedWorkbook_ImportExcel
         ' The default extension follows TemporaryFileNameForExport, so it is xls when the
         ' constructor shortened that name.
         .DefaultExt = If(TemporaryFileNameForExport.ToLower.EndsWith("xlsx"), "xlsx", "xls")
         .Filter = My.Resources.XLS_XLSX_Filter
      End With
      If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
         ImportFromExcel(OpenFileDialog1.FileName, False)
      End If
   End Sub

   ''' <summary>
   ''' The command's argument is taken as the file to re-import, and the user is asked to confirm
   ''' first.
   ''' </summary>
   Protected Overridable Sub ReImportFromExcel_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      ImportFromExcel(e.Argument, True)
   End Sub

   Protected Overridable Sub ImportFromExcel(ByVal Filename As String, ByVal MessageBeforeImport As Boolean)
      ImportFromExcel2(Filename, MessageBeforeImport, False)
   End Sub

   ''' <summary>
   ''' Replaces the view's workbook with the one read from Filename. It returns False without a
   ''' message when the file does not exist or cannot be opened, and also when the user declines the
   ''' prompt. On success, the previous workbook is closed, the undo stack is reinitialized and
   ''' ChangesDone is set.
   ''' </summary>
   Protected Function ImportFromExcel2(ByVal Filename As String, ByVal MessageBeforeImport As Boolean, ByVal UnprotectSheets As Boolean) As Boolean
      Dim curWorkbook As SpreadsheetGear.IWorkbook
      Dim curExcelWorkbook As SpreadsheetGear.IWorkbook
      'Verifiy if the file exists because it was deleted some file (converter sheet) didn't exist any longer, as it was deleted after a first import as it mustn't converted again
      If IO.File.Exists(Filename) Then
         ' Inform the user that the spreadsheet will be re-imported
         If MessageBeforeImport Then
            If MsgBox(String.Format(My.Resources.DoYouWantToImportExcelFile, vbCrLf, Filename), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Warning, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then Return False
         End If
         curWorkbook = wbview.ActiveWorkbook()
         curExcelWorkbook = Utility.OpenWbookFromFile(wbview, Filename)
         If curExcelWorkbook IsNot Nothing Then
            ' With UnprotectSheets, each sheet of the opened workbook is unprotected. The first
            ' sheet that refuses stops the import: the opened workbook is closed and the previous
            ' one is put back into the view.
            If UnprotectSheets Then ' unprotecting the active workbook is not applicable as it contains several sheets, so we need to begin by unprotecting the sheets from the temporary QDVS.xlsx file
               For Each workSheet As SpreadsheetGear.IWorksheet In curExcelWorkbook.Worksheets
                  Try
                     workSheet.Unprotect("<SHEET_PROTECTION_PASSWORD>")
                  Catch ex As Exception
                     MsgBox(My.Resources.ImportedWbookContainsPasswordProtectedSheets, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                     curExcelWorkbook.Close()
                     wbview.ActiveWorkbook = curWorkbook
                     Return (False)
                  End Try
               Next
            End If
            ' The old workbook is closed only after the new one has opened and, if asked, been
            ' unprotected, so every failure path above leaves it intact.
            curWorkbook.Close()
            ' Reinitialized after the swap, when an undo object exists, so undo starts from the
            ' imported state.
            If Not (clUndo Is Nothing) Then clUndo.InitUndoStack()
            ChangesDone = True
            Return (True)
         End If
      End If
      Return (False)
   End Function

   Public Overridable Sub EditMode_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
   End Sub

   ''' <summary>
   ''' Does nothing without a view or an active cell. Otherwise the hyperlink form works on the
   ''' active cell directly, and ChangesDone is not set here.
   ''' </summary>
   Protected Overridable Sub InsertHyperlink_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
      Dim mycell As SpreadsheetGear.IRange = Nothing
      If IsNothing(wbview) Then Exit Sub
      mycell = wbview.ActiveCell()
      If IsNothing(mycell) Then Exit Sub

      Dim myHyperlinkform As FrmHyperlink = New FrmHyperlink(mycell)
      myHyperlinkform.ShowDialog()
      myHyperlinkform.Dispose()
   End Sub
   Protected Overridable Sub DeleteHyperlink_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

   End Sub


End Class
