' Adapts the shared spreadsheet command connector to the overhead workbook by overriding its
' ribbon and menu commands. Most structural commands run the base action only while
' clOverhead.IsNotProtectedUserSheet is true, and then call
' clOverhead.SetCurrentlyEditingIfUserSheet(Nothing). Formatting commands on native sheets go
' through clOverhead.UnprotectedIfNativeSheet instead: they run the base action and then call
' clOverhead.ProtectSheet to restore protection. Sheet-level commands are limited to user sheets
' or to sheets tagged by text in cell IV2, and after a change they refresh the estimate's
' printables and the overhead state. Clipboard, undo/redo, import/export and several other
' commands are overridden with empty bodies, so they do nothing here.
Namespace Quick_Devis.NET
Public Class clGuiConnectorOvh
    Inherits MelneRia.clGuiConnector


    ''' <summary>
    ''' Overhead controller that every override consults for its permission checks and notifies
    ''' after a change. It is assigned once, in the constructor.
    ''' </summary>
    Private clOverhead As clOverhead



    ''' <summary>
    ''' Forwards the view, the undo handler and a template workbook name to the base connector. It
    ''' also passes a callback bound to the frmEstimate instance that clOverhead holds at
    ''' construction time.
    ''' </summary>
    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal mainform As Elegant.Ui.MainForm, clOverhead As clOverhead, _
                    ByVal wbview As MelneRia.MyWorkbookView, ByVal clUndo As MelneRia.clUndoBase2)

        ' VB requires the base constructor to run first, so the Me.clOverhead field is still
        ' Nothing while MyBase.New executes. Here the name refers to the parameter, not the field.
        MyBase.New(MyAPI, mainform, wbview, clUndo, "XLTempEmbedded.xls", True, AddressOf clOverhead.frmEstimate.SetCurrentConnector)

        Me.clOverhead = clOverhead

    End Sub
    ''' <summary>
    ''' Runs the base insert only on a user sheet that is not protected. Otherwise the command is
    ''' ignored silently, with no message.
    ''' </summary>
    Public Overrides Sub InsertGeneral_executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' This gate, followed by the base call and then SetCurrentlyEditingIfUserSheet(Nothing),
        ' is repeated in most structural overrides below. A new command override should keep the
        ' same order.
        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.InsertGeneral_executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If


    End Sub
    Public Overrides Sub DeleteGeneral_executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.DeleteGeneral_executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Same gate as the ribbon insert command, applied to whole-row insertion.
    ''' </summary>
    Public Overrides Sub InsertRows()


        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.InsertRows()
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If


    End Sub
    Public Overrides Sub DeleteRows()

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.DeleteRows()
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Protected counterpart of the cell insert command. It uses the same user-sheet gate and the
    ''' same notification afterwards.
    ''' </summary>
    Protected Overrides Sub InsertCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.InsertCells_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If


    End Sub
    Protected Overrides Sub DeleteCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.DeleteCells_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If


    End Sub
    Public Overrides Sub InsertColumns()

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.InsertColumns()
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub DeleteColumns()

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.DeleteColumns()
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Adds a sheet only while clOverhead.CanPutMoreSheets allows it. The new sheet is then given
    ''' protection and standard page headers and footers.
    ''' </summary>
    Public Overrides Sub InsertSheet()


        If clOverhead.CanPutMoreSheets Then
            MyBase.InsertSheet()

            ' After MyBase.InsertSheet the new sheet is expected to be the active one, so every
            ' setting in this block applies to it.
            With wbview.ActiveWorksheet

                .Protect("") ' otherwise pagesetup is changed

                With .PageSetup

                    .LeftHeader = ""
                    .CenterHeader = My.Resources.Resources.QDVVersion7
                    ' Standard header codes for the current date and time. The centre footer uses
                    ' the page number and page count codes inside a localized format string.
                    .RightHeader = "&D &T"
                    .LeftFooter = ""
                    .CenterFooter = String.Format(My.Resources.Resources.PageXOfN, "&P", "&N")
                    .RightFooter = ""

                    .FitToPages = True
                    ' A height of 0 with a width of 1 scales the printout to one page wide, with
                    ' any number of pages tall.
                    .FitToPagesTall = 0
                    .FitToPagesWide = 1

                End With

                ' Runs while the new sheet is still active, before the overhead is flagged as
                ' changed and the printables are rebuilt.
                clOverhead.AfterInsertSheet()

            End With

            clOverhead.OverHeadChanged()

            clOverhead.frmEstimate.AdaptPrintables()

        End If

    End Sub
    ''' <summary>
    ''' Returns True only when the sheet is a user sheet or is tagged CASHDATA in IV2 and the base
    ''' deletion succeeds. Every other case returns False and leaves the overhead untouched.
    ''' </summary>
    Public Overrides Function DeleteSheet() As Boolean


        If clOverhead.IsUserSheet(wbview.ActiveWorksheet) OrElse wbview.ActiveWorksheet.Cells("IV2").Text = "CASHDATA" Then


            If MyBase.DeleteSheet() Then


                clOverhead.OverHeadChanged()

                clOverhead.frmEstimate.AdaptPrintables()

                Return True

            End If

        End If

        Return False

    End Function
    ''' <summary>
    ''' Empty override, so Clear All does nothing in this connector. The same holds for Clear
    ''' Contents below.
    ''' </summary>
    Public Overrides Sub ClearAll_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

    End Sub
    Public Overrides Sub ClearCellsContent_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

    End Sub
    ''' <summary>
    ''' Background colour is allowed whenever the overhead is not locked, on native and user sheets
    ''' alike. Unlike the other formatting commands, it does not re-protect the sheet afterwards.
    ''' </summary>
    Public Overrides Sub SetBackgroundColor(ByVal color As Color)

        If Not clOverhead.IsLocked Then

            MyBase.SetBackgroundColor(color)

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)


        End If

    End Sub
    ''' <summary>
    ''' UnprotectedIfNativeSheet must return True before formatting proceeds. The sheet is then
    ''' re-protected with ProtectSheet, so a native sheet ends up protected again after the change.
    ''' </summary>
    Public Overrides Sub SetForegroundColor(ByVal color As Color)

        If clOverhead.UnprotectedIfNativeSheet Then

            MyBase.SetForegroundColor(color)

            clOverhead.ProtectSheet()

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub SetHorizontalAlignment(ByVal HorAlign As SpreadsheetGear.HAlign)


        If clOverhead.UnprotectedIfNativeSheet Then

            MyBase.SetHorizontalAlignment(HorAlign)

            clOverhead.ProtectSheet()

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub SetFont(ByVal ButtonID As String, ByVal Checked As Boolean)


        If clOverhead.UnprotectedIfNativeSheet Then

            MyBase.SetFont(ButtonID, Checked)

            clOverhead.ProtectSheet()

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub SetFontSize(ByVal FontSize As Double)

        ' Skipped while the ribbon adaptation flag is set, so a font size change raised during
        ' that step does not touch the sheet.
        If Not MelneRia.MDIChildHandler.AdaptRibbonBusy Then

            If clOverhead.UnprotectedIfNativeSheet Then

                MyBase.SetFontSize(FontSize)

                clOverhead.ProtectSheet()

                clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

            End If

        End If

    End Sub
    Public Overrides Sub SetFontName(ByVal FontName As String)

        ' Guarded by the same flag as the font size override, for the same reason.
        If Not MelneRia.MDIChildHandler.AdaptRibbonBusy Then

            If clOverhead.UnprotectedIfNativeSheet Then

                MyBase.SetFontName(FontName)

                clOverhead.ProtectSheet()

                clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Row height changes follow the user-sheet gate, as the structural commands do.
    ''' </summary>
    Protected Overrides Sub RowHeight_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.RowHeight_Executed(sender, e)

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub AutofitRowHeight_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.AutofitRowHeight_Executed(sender, e)

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Unprotects the active sheet temporarily so the base dialog can change widths. The sheet's
    ''' earlier ProtectContents state is restored in Finally, even if the dialog throws.
    ''' </summary>
    Public Overrides Function ColumnWidth() As DialogResult

        Dim dr As DialogResult

        ' Captured before unprotecting. For example, if the sheet was protected, it is
        ' re-protected. If it was not, it stays unprotected after the width change.
        Dim savedshtprotect As Boolean = wbview.ActiveWorksheet.ProtectContents

        Try
            wbview.ActiveWorksheet.Unprotect("")

            dr = MyBase.ColumnWidth

        Finally
            ' protect after WorkSheet changed , because ActiveWorksheet could have changed

            If savedshtprotect Then
                wbview.ActiveWorksheet.Protect("")
            End If

        End Try

        ' These calls run only when no exception escapes the Try block. HandleDuplicateSheets
        ' receives whichever sheet is active after the change.
        clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)
        clOverhead.HandleDuplicateSheets(wbview.ActiveWorksheet)

        Return dr

    End Function
    ''' <summary>
    ''' Uses the same save, unprotect and restore sequence as ColumnWidth, wrapped around the
    ''' autofit command.
    ''' </summary>
    Public Overrides Sub AutofitColumnWidth_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        Dim savedshtprotect As Boolean = wbview.ActiveWorksheet.ProtectContents

        Try
            wbview.ActiveWorksheet.Unprotect("")
            MyBase.AutofitColumnWidth_Executed(sender, e)
        Finally
            ' protect after WorkSheet changed , because ActiveWorksheet could have changed

            If savedshtprotect Then
                wbview.ActiveWorksheet.Protect("")
            End If

        End Try

        clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)
        clOverhead.HandleDuplicateSheets(wbview.ActiveWorksheet)

    End Sub
    ''' <summary>
    ''' Hiding is refused with a warning when the selected entire rows fall outside the overhead's
    ''' visible area. In that case the base command never runs.
    ''' </summary>
    Public Overrides Sub HideRows_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            If clOverhead.IsOutSideVisibleArea(wbview.RangeSelection.EntireRow) Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotHideOutsideVisibleArea, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Return
            End If

            MyBase.HideRows_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Uses the column version of the visible-area check from HideRows_Executed.
    ''' </summary>
    Public Overrides Sub HideColumns_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        If clOverhead.IsNotProtectedUserSheet Then

            If clOverhead.IsOutSideVisibleArea(wbview.RangeSelection.EntireColumn) Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotHideOutsideVisibleArea, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Return
            End If

            MyBase.HideColumns_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If


    End Sub
    ''' <summary>
    ''' A LIST BOX sheet whose IV5 cell is not empty cannot be hidden. This matches GetHiddenSheets,
    ''' which never offers such a sheet for unhiding.
    ''' </summary>
    Public Overrides Sub HideSheet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        If wbview.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" AndAlso Not wbview.ActiveWorksheet.Cells("IV5").Text = "" Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.BreakdownSheetsCannotBeHidden, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Return
        End If


        MyBase.HideSheet_Executed(sender, e)


        ' Checked on the active sheet after the base hide. If that sheet is a LIST BOX with A10
        ' set to True, the estimate is told to reload its overhead costs.
        If wbview.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" Then
            If wbview.ActiveWorksheet.Cells("A10").Value = True Then
                clOverhead.estimate.MustReloadOverheadCosts = True
            End If
        End If

        clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        clOverhead.frmEstimate.AdaptPrintables()
        ' Printables and the ribbon are refreshed even when the base hide changed nothing.
        clOverhead.AdaptRibbon()


    End Sub
    Public Overrides Sub UnhideRows_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.UnhideRows_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub UnhideColumns_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.UnhideColumns_Executed(sender, e)

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If
    End Sub
    ''' <summary>
    ''' Shows a dialog listing the names returned by GetHiddenSheets and unhides the chosen sheet
    ''' through the command launcher. ChangesDone is set only when that call reports success.
    ''' </summary>
    Protected Overrides Sub UnhideSheet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        Dim frmUnhideSheet As New MelneRia.frmUnhideSheet(GetHiddenSheets)

        If frmUnhideSheet.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The sheet is addressed by the name the dialog returns, and its first cell (0, 0) is
            ' passed with False to the launcher's hide method.
            If Me.commandLauncher.ExcelHideSheet(wbview.ActiveWorkbook.Worksheets(frmUnhideSheet.SelectedSheet).Cells(0, 0), False) Then
                Me.ChangesDone = True
            End If

        End If

        ' Disposed whether the dialog returned OK or was cancelled. The reload check, notification
        ' and refresh that follow run in both cases.
        frmUnhideSheet.Dispose()

        If wbview.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" Then
            If wbview.ActiveWorksheet.Cells("A10").Value = True Then
                clOverhead.estimate.MustReloadOverheadCosts = True
            End If
        End If

        clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        clOverhead.frmEstimate.AdaptPrintables()
        clOverhead.AdaptRibbon()


    End Sub
    ''' <summary>
    ''' Builds the list offered by the unhide dialog. It includes only sheets whose visibility is
    ''' exactly Hidden, leaving out other visibility states, and skips sheets marked by IV3 or by
    ''' particular A1 text.
    ''' </summary>
    Public Overrides Function GetHiddenSheets() As List(Of String)


        Dim ConcList As New List(Of String)

        For Each ws As SpreadsheetGear.IWorksheet In wbview.ActiveWorkbook.Worksheets

            If ws.Visible = SpreadsheetGear.SheetVisibility.Hidden AndAlso _
                    ws.Cells("IV3").Text <> "TEMPLATE" AndAlso ws.Cells("A1").Text <> "{HIDESHEET}" AndAlso ws.Cells("A1").Text <> "{SHOWSHEET}" AndAlso ws.Cells("A1").Text <> " " Then

                Select Case ws.Cells("IV2").Text

                    Case "NAMES"

                        ' ne font rien

                    Case "PLANNER"

                        ' Planner sheets are listed only when the estimate has a Gantt feature.
                        ' Otherwise the loop moves straight to the next sheet.
                        If clOverhead.estimate.GanttFeature = QDAPI.Estimate.EGantt.None Then

                            Continue For

                        Else

                            ConcList.Add(ws.Name)

                        End If

                    Case "LIST BOX"

                        ' For example, a hidden LIST BOX sheet with empty IV5 is listed, while one
                        ' with any text in IV5 is left out.
                        If ws.Cells("IV5").Text = "" Then

                            ConcList.Add(ws.Name)

                        End If


                    ' Any other hidden sheet, including one with an empty IV2, is listed by name.
                    Case Else

                        ConcList.Add(ws.Name)

                End Select

            End If

        Next

        Return ConcList

    End Function
    ''' <summary>
    ''' Renaming follows the same eligibility rule as DeleteSheet. For any other sheet a warning is
    ''' shown and nothing changes.
    ''' </summary>
    Public Overrides Sub RenameSheet()

        If clOverhead.IsUserSheet(wbview.ActiveWorksheet) OrElse wbview.ActiveWorksheet.Cells("IV2").Text = "CASHDATA" Then


            Dim oldname As String = wbview.ActiveWorksheet.Name

            MyBase.RenameSheet()    ' rename from app

            Dim newname As String = wbview.ActiveWorksheet.Name


            ' Comparing the names before and after the base rename means a cancelled or unchanged
            ' rename skips all notifications. For example, if "Sheet3" is renamed to "Costs",
            ' clOverhead.SheetNameChanged receives both names.
            If oldname <> newname Then
                clOverhead.SheetNameChanged(oldname, newname)

                clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

                clOverhead.frmEstimate.AdaptPrintables()
            End If

        Else
            MdlCommonQDV.MsgBox(My.Resources.Resources.RenameSheetNotAllowedForNativeSheets, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)

        End If

    End Sub
    ''' <summary>
    ''' Ignored while the ribbon adaptation flag is set. Locking cells needs only a user sheet,
    ''' while unlocking also needs that user sheet to be unprotected.
    ''' </summary>
    Public Overrides Sub LockUnlockCells_DataChanged(ByVal Locked As Boolean)


        If Not MelneRia.MDIChildHandler.AdaptRibbonBusy Then

            If Locked Then

                If clOverhead.IsUserSheet(wbview.ActiveWorksheet) Then

                    MyBase.LockUnlockCells_DataChanged(Locked)

                    clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

                End If

            Else
                If clOverhead.IsNotProtectedUserSheet Then

                    MyBase.LockUnlockCells_DataChanged(Locked)

                    clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' The caller's enabled and disabled category flags are ignored and replaced here. Unprotected
    ''' user sheets get every category with nothing disabled.
    ''' </summary>
    Protected Overrides Sub Format_Cells(ByVal category As MelneRia.FormatCells.CategoryFlags, ByVal enabledCategories As MelneRia.FormatCells.CategoryFlags, DisabledAlignmentCategory As MelneRia.ucFormatCellsAlignment.FormatDefinedFlags, DisabledFontCategory As MelneRia.ucFormatCellsFont.FormatDefinedFlags)


        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.Format_Cells(category, MelneRia.FormatCells.CategoryFlags.all, MelneRia.ucFormatCellsAlignment.FormatDefinedFlags.none, MelneRia.ucFormatCellsFont.FormatDefinedFlags.none)

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)


        ElseIf Not clOverhead.IsUserSheet(wbview.ActiveWorksheet) AndAlso clOverhead.UnprotectedIfNativeSheet Then

            MyBase.Format_Cells(category, MelneRia.FormatCells.CategoryFlags.cor, MelneRia.ucFormatCellsAlignment.FormatDefinedFlags.NotAllowed, MelneRia.ucFormatCellsFont.FormatDefinedFlags.none)

            clOverhead.ProtectSheet()

            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' Merge, centre-across, unmerge and border commands all use the user-sheet gate and notify
    ''' afterwards.
    ''' </summary>
    Public Overrides Sub MergeAndCenter_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.MergeAndCenter_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub CenterAcross_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.CenterAcross_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub MergeCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.MergeCells_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub UnmergeCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.UnmergeCells_Executed(sender, e)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    Public Overrides Sub SetBorder(ByVal Border As String)

        If clOverhead.IsNotProtectedUserSheet Then

            MyBase.SetBorder(Border)
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)

        End If

    End Sub
    ''' <summary>
    ''' All filter, variable and reference arguments are ignored. Pasting names is handed entirely
    ''' to clOverhead.PasteName.
    ''' </summary>
    Public Overrides Sub PasteNames(Optional ByVal Filters() As MelneRia.frmNameManager.namefilters = Nothing, Optional ByVal globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing, Optional ByVal ExcludeReportNames As Boolean = False, Optional ByVal SetReferences() As String = Nothing, Optional ByVal AllowProgressStatement As Boolean = False)

        clOverhead.PasteName()

    End Sub
    ''' <summary>
    ''' The overhead is flagged as changed only when the base move reports success. The return value
    ''' passes that result on.
    ''' </summary>
    Public Overrides Function MoveSheet_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs) As Boolean

        If MyBase.MoveSheet_Executed(sender, e) Then

            clOverhead.OverHeadChanged()

            Return True

        End If

        Return False

    End Function
    ''' <summary>
    ''' Empty body, so the cut, copy and paste commands do nothing in this connector.
    ''' </summary>
    Protected Overrides Sub CutCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        ' no way to know when copy selection has left the visible area

    End Sub
    Protected Overrides Sub CopyCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        ' no way to know when copy selection has left the visible area

    End Sub
    Public Overrides Sub PasteCells_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


        ' no way to know when copy selection has left the visible area

    End Sub
    ''' <summary>
    ''' Paste special, the Excel export and import commands, freeze panes and gridlines are empty
    ''' overrides, so they have no effect here.
    ''' </summary>
    Protected Overrides Sub PasteSpecial_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub ExportToExcel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub EditUnderExcel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub ReImportFromExcel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub ImportFromExcel_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub FreezePanes_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub
    Protected Overrides Sub Gridlines_DataChanged(sender As Object, e As Elegant.Ui.CommandDataEventArgs)

    End Sub
    ''' <summary>
    ''' Both end-of-edit handlers are empty, so finishing a cell edit triggers no base processing in
    ''' this connector.
    ''' </summary>
    Protected Overrides Sub CellEndEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)

    End Sub
    Protected Overrides Sub MyEndEdit(ByVal sender As MelneRia.MyWorkbookView, ByVal e As MelneRia.MyWorkbookView.myEventParams)
    End Sub
    ''' <summary>
    ''' Undo and redo commands, and their menus, are empty overrides and never reach the undo
    ''' handler given to the constructor.
    ''' </summary>
    Protected Overrides Sub Undo_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Protected Overrides Sub UndoMenu_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Protected Overrides Sub Redo_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Protected Overrides Sub RedoMenu_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
End Class
End Namespace
