' Manages outline grouping, per-level font styling and ribbon enablement on an estimate's overhead
' worksheets shown in a SpreadsheetGear workbook view. Sheets are recognised by the text in cell
' IV2. The editable area starts at row 12 and ends two rows above the row whose column 255 reads
' "TOTAL CORE ESTIMATE". Level font templates sit in row 0 at column 244 + level and are marked
' "Active": ApplyPoliceByLevel writes them and ApplyFonts copies them onto rows. Structural edits
' unprotect the sheet, change it and protect it again, then set MustCheckOutlineAndFormulas, reset
' the undo stack and refresh the ribbon.
Imports System.Math
Imports System.Windows.Forms
Imports SG = SpreadsheetGear
Imports SGWF = SpreadsheetGear.Windows.Forms
Imports LorsaTroAPI
Imports System.Collections.Generic

Namespace Quick_Devis.NET
Partial Public Class clOverhead



    ''' <summary>
    ''' Moves every selected row one outline level up, out of its enclosing group. It acts only
    ''' while editing, on a list that is not shared, and when the selection starts inside the
    ''' working area.
    ''' </summary>
    Friend Sub RemoveFromGroup()

    If CurrentlyEditing = True OrElse CurrentlyEditingNonEdit = True Then

      Dim RangeSelection As SG.IRange = wbView.RangeSelection
      Dim SelectedBegRow As Integer = RangeSelection.Row
      Dim SelectedEndRow As Integer = SelectedBegRow + RangeSelection.RowCount - 1
      ' Checked before any sheet access or change, so a shared list is left untouched.
      If CheckIfSharedList() = True Then Exit Sub

      'Make approximative checks.
      Dim FirstRow As Integer = 12
      Dim EndWorkingRow As Integer = 12
      Dim row As Integer

      ' Finds the end of the working area. For example, a marker at row 40 gives EndWorkingRow 38.
      For row = FirstRow To wbView.ActiveWorksheet.UsedRange.RowCount - 1
        If wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL CORE ESTIMATE" Then
          EndWorkingRow = row - 2
          Exit For
        End If
      Next

      ' The value stays 12 when no marker is found, and also when the marker sits at row 14. Both
      ' cases are reported as a damaged sheet.
      If EndWorkingRow = 12 Then
        MsgBox(My.Resources.Resources.SheetAppearsDamaged, MsgBoxStyle.Critical, "", 0)
        Exit Sub
      End If

      ' Only the first selected row is checked against the bounds here.
      If SelectedBegRow < 12 Or SelectedBegRow > EndWorkingRow Then
        MsgBox(My.Resources.Resources.MustSelectValidArea, MsgBoxStyle.Exclamation, "", 0)
        Exit Sub
      End If

      Dim OutlineLevel As Integer = wbView.ActiveWorksheet.Cells(SelectedBegRow, 0).EntireRow.OutlineLevel
      ' Level 0 is clamped to 1. With a first row at level 0, any later selected row at level 0
      ' then blocks the operation.
      If OutlineLevel < 1 Then OutlineLevel = 1
      ' Each later selected row must be at least as deep as the first, so the block moves up as a
      ' unit.
      For row = SelectedBegRow + 1 To SelectedEndRow
        If wbView.ActiveWorksheet.Cells(row, 0).EntireRow.OutlineLevel < OutlineLevel Then
          MsgBox(My.Resources.Resources.LowerIndentLevel, MsgBoxStyle.Exclamation, "", 0)
          Exit Sub
        End If
      Next
      ' The sheet stays unprotected only for the outline change. The Finally block protects it
      ' again even if a step throws.
      wbView.ActiveWorksheet.Unprotect("")
      Try
        For row = SelectedBegRow To SelectedEndRow
          With wbView.ActiveWorksheet.Cells(row, 0).EntireRow
            .OutlineLevel -= 1
          End With
        Next
        ' Restyles only the changed rows. SkipLowestLevel leaves non-header rows with their
        ' current format.
        ApplyFonts(Nothing, SelectedBegRow, SelectedEndRow, True)
        estimate.AlignOutlinesInOptionsAnOverhead(wbView.ActiveWorksheet)
        MustCheckOutlineAndFormulas = True
        ' The outline structure changed, so earlier undo steps are discarded.
        clUndo.InitUndoStack()
        AdaptRibbon()
      Finally

        wbView.ActiveWorksheet.Protect("")
      End Try
    End If
  End Sub

 
  ''' <summary>
  ''' Runs the arrange dialog on the active sheet and marks the sheet edited only when the user
  ''' confirms with OK. The dialog is disposed either way.
  ''' </summary>
  Friend Sub ArrangeItems()

    If CheckIfSharedList() = True Then Exit Sub

    Dim _frmArrangeItems As New frmArrangeItems(Me.frmEstimate, wbView.ActiveWorksheet)


    Dim dr As DialogResult = _frmArrangeItems.ShowDialog()
    If dr = DialogResult.OK Then
      MustCheckOutlineAndFormulas = True
      clUndo.InitUndoStack()
      AdaptRibbon()
      SheetEdited = True
    End If

    _frmArrangeItems.Dispose()

  End Sub

  ''' <summary>
  ''' Creates the show/hide helper on first use, wired to this class's busy flag and to the
  ''' user-column refresh, then hands it the mouse event.
  ''' </summary>
  Friend Sub HandleMouseDownForOutlines(ByVal sender As Object, ByVal e As MouseEventArgs)
    If clShowHide Is Nothing Then
            clShowHide = New MelneRia.clShowHide(MelneRia.clShowHide.EWhichSheet.Overhead, wbView, estimate, AddressOf SetActionBusy, AddressOf IsActionBusy, Sub() ShowHideInUserColumns(False, False), Nothing)
    End If
        clShowHide.HandleMouseDownForOutlines(sender, e)

    End Sub


    ''' <summary>
    ''' Fills five ribbon flags. All are cleared first, so every early exit leaves the actions
    ''' disabled, except CanDisplay once the sheet type and edit rights pass.
    ''' </summary>
    Friend Sub CanBranch(ByRef CanDisplay As Boolean, ByRef CanCreate As Boolean, ByRef CanRemove As Boolean, ByRef CanAppendToGroup As Boolean, ByRef CanRemoveFromGroup As Boolean)
        CanDisplay = False
        CanCreate = False
        CanRemove = False
        CanAppendToGroup = False
        CanRemoveFromGroup = False
        If CurrentlyEditing = True OrElse CurrentlyEditingNonEdit = True Then
            Dim SheetType As String = wbView.ActiveWorksheet.Cells("IV2").Text
            If SheetType = "MATERIAL" OrElse SheetType = "WORKFORCE" OrElse SheetType = "TIMEFRAMEM" OrElse SheetType = "TIMEFRAMEW" OrElse SheetType = "LIST BOX" Then
                ' In non-edit mode the user's profile for this sheet must mark it editable.
                If CurrentlyEditing = True OrElse estimate.UserProfile.GetSheetProfile(wbView.ActiveWorksheet, True).Editable = True Then
                    CanDisplay = True
                    Dim RangeSelection As SG.IRange = Nothing
                    ' Reading the selection can throw. The method then returns with only
                    ' CanDisplay set.
                    Try
                        RangeSelection = wbView.RangeSelection
                    Catch
                        Exit Sub
                    End Try
                    Dim SelectedBegRow As Integer = RangeSelection.Row
                    Dim SelectedEndRow As Integer = SelectedBegRow + RangeSelection.RowCount - 1
                    If SelectedBegRow >= 65535 Then Return
                    'Make approximative checks.
                    Dim FirstRow As Integer = 12
                    Dim EndWorkingRow As Integer = 12
                    Dim row As Integer

                    ' The bounds scan runs only when the first row is below level 8. Otherwise
                    ' EndWorkingRow stays 12, and the group flags further down need SelectedEndRow
                    ' <= 12.
                    If wbView.ActiveWorksheet.Range(SelectedBegRow, 0).EntireRow.OutlineLevel < 8 Then
                        For row = FirstRow To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                            If wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL CORE ESTIMATE" Then
                                EndWorkingRow = row - 2
                                Exit For
                            End If
                        Next

                        If EndWorkingRow = 12 OrElse SelectedBegRow < 12 Or SelectedEndRow > EndWorkingRow Then
                            Return
                        End If

                    End If
                    ' Removing a branch is offered only when the first selected row is a header
                    ' row.
                    If estimate.RowIsAHeaderRow(wbView.ActiveWorksheet, SelectedBegRow) = True Then
                        CanRemove = True
                    End If

                    If SelectedEndRow <= EndWorkingRow Then
                        Dim OutlineLevel As Integer = wbView.ActiveWorksheet.Cells(SelectedBegRow, 0).EntireRow.OutlineLevel
                        Dim OK As Boolean = True
                        For row = SelectedBegRow + 1 To SelectedEndRow
                            If wbView.ActiveWorksheet.Cells(row, 0).EntireRow.OutlineLevel < OutlineLevel Then
                                OK = False : Exit For
                            End If
                        Next
                        ' A group can be created when all selected rows are at least as deep as
                        ' the first and the row after the selection is not deeper. For example,
                        ' levels 2,3,3 followed by 2 enable it.
                        If OK = True AndAlso wbView.ActiveWorksheet.Cells(SelectedEndRow + 1, 0).EntireRow.OutlineLevel <= OutlineLevel Then
                            CanCreate = True
                            ' Appending is offered when the row above is deeper, meaning a group
                            ' ends just above the selection.
                            If wbView.ActiveWorksheet.Cells(SelectedBegRow, 0).EntireRow.OutlineLevel < wbView.ActiveWorksheet.Cells(SelectedBegRow - 1, 0).EntireRow.OutlineLevel Then
                                CanAppendToGroup = True
                            End If
                            ' Removing from a group is offered when the row after the selection is
                            ' shallower than the first selected row.
                            If wbView.ActiveWorksheet.Cells(SelectedBegRow, 0).EntireRow.OutlineLevel > wbView.ActiveWorksheet.Cells(SelectedEndRow + 1, 0).EntireRow.OutlineLevel Then
                                CanRemoveFromGroup = True
                            End If
                        End If
                    End If

                End If

            End If

        End If

        Return

    End Sub

  ''' <summary>
  ''' Inserts a cash data sheet if the sheet limit allows. Only when a sheet comes back is it
  ''' localized, and the calculation boxes, sheet lists and printables refreshed.
  ''' </summary>
  Public Sub InsertCashDataSheet()

    If CanPutMoreSheets() = False Then Exit Sub

    Dim LocalizedSheet As SG.IWorksheet = estimate.InsertCashDataSheet(wbView.ActiveWorksheet)
    If LocalizedSheet IsNot Nothing Then
            MelneRia.OverheadUtilities.LocalizeWorksheet(LocalizedSheet, estimate)
            frmEstimate.EstimateCalc.FillBoxes()
            AfterInsertSheet()
            OverHeadChanged()
            frmEstimate.AdaptPrintables()
        End If
  End Sub

  ''' <summary>
  ''' Must be called in pairs. start True saves the current busy flag and forces busy, and start
  ''' False restores the saved value. A second start before a stop overwrites the saved value with
  ''' True.
  ''' </summary>
  Public Sub RefreshHandling(ByVal start As Boolean)

    If Initialized = False Then Exit Sub

    If start = True Then
      Me.OldActionBusy = Me.ActionBusy
      Me.ActionBusy = True
    Else
      AdaptDisplayReference()
      Me.ActionBusy = Me.OldActionBusy
    End If
  End Sub


  ''' <summary>
  ''' A cell in Text format would keep the formula as plain text, so it is switched to General
  ''' first. General alignment is set to Left so the cell keeps its text-like look.
  ''' </summary>
  Public Sub WriteGetDataFormula(ByVal cell As SG.IRange, ByVal formula As String)
    'Used to write in the cash sheet.
    If cell.NumberFormatType = SG.NumberFormatType.Text Then
      cell.NumberFormat = "General"
      If cell.HorizontalAlignment = SG.HAlign.General Then
        cell.HorizontalAlignment = SG.HAlign.Left
      End If
    End If
    ' The edit goes through the command launcher rather than being set on the cell directly.
    clGuiConnector.commandLauncher.ExcelEditCell(cell, formula, False)
    OverHeadChanged()
    AdaptRibbon()
    ' The explanatory message appears once per instance of this class.
    If Me.FormulaMessageAlreadyGiven = False Then
      FormulaMessageAlreadyGiven = True
      MsgBox(My.Resources.Resources.OverheadFormulaMessage, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
    End If

  End Sub

  Friend Sub SetPrintArea()
    clGuiConnector.SetPrintArea()
  End Sub

  Friend Sub ClearPrintArea()
    clGuiConnector.ClearPrintArea()
  End Sub

  Friend Sub ShowLevelChangedForRow(ByVal level As Integer)
    If clShowHide Is Nothing Then
            clShowHide = New MelneRia.clShowHide(MelneRia.clShowHide.EWhichSheet.Overhead, wbView, estimate, AddressOf SetActionBusy, AddressOf IsActionBusy, Sub() ShowHideInUserColumns(False, False), Nothing)
    End If
        clShowHide.ShowLevelChangedForRow(wbView.ActiveWorksheet, level)
    End Sub

  ''' <summary>
  ''' Passed to the show/hide helper so it can set and read this class's busy state.
  ''' </summary>
  Private Sub SetActionBusy(ByVal SetBusy As Boolean)
    ActionBusy = SetBusy
  End Sub
  Private Function IsActionBusy() As Boolean
    Return ActionBusy
  End Function

  ''' <summary>
  ''' Makes the single active cell in column 0 or 1 the font template for its row's level, then
  ''' restyles all rows of that level. Non-header rows always use the level-8 template. For example,
  ''' a level-3 header row stores its format in column 247.
  ''' </summary>
  Friend Sub PoliceRows()

    Dim SheetType As String = wbView.ActiveWorksheet.Cells("IV2").Text
    If SheetType = "MATERIAL" OrElse SheetType = "WORKFORCE" OrElse SheetType = "TIMEFRAMEM" OrElse SheetType = "TIMEFRAMEW" OrElse SheetType = "LIST BOX" Then
      If wbView.RangeSelection.CellCount <> 1 OrElse wbView.RangeSelection.Column >= 2 Then Exit Sub
      Dim outlinelevel As Integer = wbView.RangeSelection.EntireRow.OutlineLevel
      Dim Minute As Boolean = Not estimate.RowIsAHeaderRow(wbView.ActiveWorksheet, wbView.RangeSelection.Row)
      If Minute = True Then outlinelevel = 8
      ApplyPoliceByLevel(outlinelevel)
      Dim Levels As New List(Of Integer)
      ' A level-0 header row gives an empty list, so ApplyFonts changes no rows.
      If outlinelevel >= 1 And outlinelevel <= 8 Then Levels.Add(outlinelevel)
      ApplyFonts(Levels)
      estimate.AlignOutlinesInOptionsAnOverhead(wbView.ActiveWorksheet)
      If Minute = True Then
        MsgBox(My.Resources.Resources.ApplyFontMinutes, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
      Else
        MsgBox(My.Resources.Resources.ApplyFont, MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
      End If
    End If
    Return
  End Sub

  ''' <summary>
  ''' Opens the font dialog only for a single-column selection in column 0 or 1 of a recognised
  ''' sheet type.
  ''' </summary>
  Friend Sub ApplyFontsDialog()

    Dim SheetType As String = wbView.ActiveWorksheet.Cells("IV2").Text
    If SheetType = "MATERIAL" OrElse SheetType = "WORKFORCE" OrElse SheetType = "TIMEFRAMEM" OrElse SheetType = "TIMEFRAMEW" OrElse SheetType = "LIST BOX" Then
      If wbView.RangeSelection.ColumnCount = 1 AndAlso wbView.RangeSelection.Column < 2 Then
        Dim _frmFonts As New frmFonts(Me.frmEstimate, wbView.ActiveWorksheet)
        _frmFonts.ShowDialog()
        _frmFonts.Dispose()
      End If

    End If

  End Sub

  ''' <summary>
  ''' Copies only font and horizontal alignment settings, not fill or borders. DstCell may span
  ''' several cells.
  ''' </summary>
  Private Sub CopyFormat(ByVal SrcCell As SG.IRange, ByVal DstCell As SG.IRange)

    DstCell.Font.Bold = SrcCell.Font.Bold
    DstCell.Font.Italic = SrcCell.Font.Italic
    DstCell.Font.Strikethrough = SrcCell.Font.Strikethrough
    DstCell.Font.Underline = SrcCell.Font.Underline
    DstCell.Font.Name = SrcCell.Font.Name
    DstCell.Font.Size = SrcCell.Font.Size
    DstCell.HorizontalAlignment = SrcCell.HorizontalAlignment
    DstCell.Font.Color = SrcCell.Font.Color

  End Sub

  ''' <summary>
  ''' Stores the active cell's format in the template cell at row 0, column 244 + level. The
  ''' "Active" value is the mark that ApplyFonts checks before using a template. The sheet is
  ''' protected afterwards whatever its previous state.
  ''' </summary>
  Friend Sub ApplyPoliceByLevel(ByVal ActiveLevel As Integer)

    wbView.ActiveWorksheet.Unprotect("")

    '######################################################
    Dim SrcCell As SG.IRange = wbView.ActiveCell
    Dim DstCell As SG.IRange = wbView.ActiveWorksheet.Cells(0, 244 + ActiveLevel)
    CopyFormat(SrcCell, DstCell)
    DstCell.Value = "Active"
    '######################################################

    wbView.ActiveWorksheet.Protect("")

  End Sub

  ''' <summary>
  ''' With startrow left at -1, it styles rows 12 to 12 + GetNbOfRows - 1; for example, 30 rows
  ''' gives rows 12 to 41. If a startrow is given but endrow is left at -1, the loop does not run.
  ''' </summary>
  Friend Sub ApplyFonts(Optional ByVal levels As List(Of Integer) = Nothing, Optional ByVal startrow As Integer = -1, Optional ByVal endrow As Integer = -1, Optional ByVal SkipLowestLevel As Boolean = False)

    ' Protection is restored only when it was on at entry.
    Dim wasProtected As Boolean = wbView.ActiveWorksheet.ProtectContents

    wbView.ActiveWorksheet.Unprotect("")
    Try
      Dim lastRow As Integer
      If startrow = -1 Then
        lastRow = estimate.GetNbOfRows(wbView.ActiveWorksheet)
        startrow = 12
        endrow = 12 + lastRow - 1
      End If

      For row As Integer = startrow To endrow
        Dim OutlineLevel As Integer = wbView.ActiveWorksheet.Cells(row, 0).EntireRow.OutlineLevel
        ' Non-header rows take the level-8 template whatever their outline level.
        If estimate.RowIsAHeaderRow(wbView.ActiveWorksheet, row) = False Then
          OutlineLevel = 8
          If SkipLowestLevel = True Then Continue For
        End If

        If levels Is Nothing OrElse levels.Contains(OutlineLevel) Then
          ' Levels without an "Active" template keep their current format, and columns 0 and 1 of
          ' the row are restyled together.
          If wbView.ActiveWorksheet.Cells(0, 244 + OutlineLevel).Text = "Active" Then
            CopyFormat(wbView.ActiveWorksheet.Cells(0, 244 + OutlineLevel), wbView.ActiveWorksheet.Cells(row, 0, row, 1))
          End If
        End If

      Next

    Catch ex As Exception
      ' Errors are reported rather than rethrown, and the Finally block still restores protection.
      MyError(ex, True)
    Finally
      If wasProtected Then wbView.ActiveWorksheet.Protect("")
    End Try

  End Sub
 

  ''' <summary>
  ''' Runs the user-column show/hide refresh only when a change has flagged it as needed.
  ''' </summary>
  Friend Sub CheckIfHideShowMustBeDone()
    If MustCheckHidingShowing = True Then ShowHideInUserColumns(False, False)

  End Sub

  ''' <summary>
  ''' Returns the predefined column number from row 1, column 8, or from column 0 when that is 0.
  ''' Empty cells convert to 0, so with both empty the floor of 19 is returned.
  ''' </summary>
  Private Function GetLastColumnInCash() As Integer
    Dim PredefinedColumnNumber As Integer = CInt(wbView.ActiveWorksheet.Cells(1, 8).Value)
    If PredefinedColumnNumber = 0 Then
      PredefinedColumnNumber = CInt(wbView.ActiveWorksheet.Cells(1, 0).Value)
    End If

    If PredefinedColumnNumber < 19 Then PredefinedColumnNumber = 19

    Return PredefinedColumnNumber

  End Function

  ''' <summary>
  ''' Decides which cash-sheet row actions apply to the selection, and only when the row mnemonics
  ''' report level 19. Each of four sections lies between a header row and a total row. The Outcome
  ''' and Income sections also skip the row right after the header.
  ''' </summary>
  Private Sub CanInsertDeleteOrToggleRow(ByVal TheRangeSelection As SG.IRange, ByRef CanInsert As Boolean, ByRef CanDelete As Boolean, ByRef CanToggle As Boolean, ByRef CanCurve As Boolean, ByRef CanDeleteCurve As Boolean, Optional ByRef Spreading As String = "")
    'For the ribbon see IsAddActionsEnabled
    CanInsert = False
    CanDelete = False
    CanToggle = False
    CanCurve = False
    CanDeleteCurve = False
    If IsNothing(TheRangeSelection) Then
      Exit Sub
    End If
    Dim SelectedBegRow As Integer = TheRangeSelection.Row
    Dim SelectedEndRow As Integer = SelectedBegRow + TheRangeSelection.RowCount - 1
    Dim SelectedBegCol As Integer = TheRangeSelection.Column
    Dim SelectedEndCol As Integer = SelectedBegCol + TheRangeSelection.ColumnCount - 1
    Dim LastUsedColumn As Integer = GetLastColumnInCash()
    Dim ActiveLevel As Integer = 0

    Dim CashMNemonics As AlroNia.EstimateCalculation.CashMnemonics = AlroNia.EstimateCalculation.GetRowMnemonics(wbView.ActiveWorksheet, ActiveLevel)
    If ActiveLevel <> 19 Then Exit Sub
    'Section checking
    If SelectedBegRow > CashMNemonics.Header_AdditionalLiability And SelectedBegRow < CashMNemonics.Total_AdditionalLiability Then
      CanInsert = True
    End If
    ' Inserting needs only the first selected row to be inside a section body.
    If SelectedBegRow > CashMNemonics.Header_AdditionalOutcome + 1 And SelectedBegRow < CashMNemonics.Total_AdditionalOutcome Then
      CanInsert = True
    End If
    If SelectedBegRow > CashMNemonics.Header_Income + 1 And SelectedBegRow < CashMNemonics.Total_Income Then
      CanInsert = True
    End If
    If SelectedBegRow > CashMNemonics.Header_Invoicing And SelectedBegRow < CashMNemonics.Total_Invoicing Then
      CanInsert = True
    End If
    ' Deleting needs the whole selection inside one body and must leave at least one row. For
    ' example, header 20 and total 26 give body rows 21 to 25, and the limit of 26 - 20 - 1 = 5
    ' allows deleting up to 4 rows.
    If SelectedBegRow > CashMNemonics.Header_AdditionalLiability And SelectedEndRow < CashMNemonics.Total_AdditionalLiability Then
      If SelectedEndRow - SelectedBegRow + 1 < CashMNemonics.Total_AdditionalLiability - CashMNemonics.Header_AdditionalLiability - 1 Then
        CanDelete = True
      End If
    End If
    ' The limit subtracts 2 here to match the skipped row, so a header at 30 and a total at 37
    ' also allow up to 4 of 5 rows.
    If SelectedBegRow > CashMNemonics.Header_AdditionalOutcome + 1 And SelectedEndRow < CashMNemonics.Total_AdditionalOutcome Then
      If SelectedEndRow - SelectedBegRow + 1 < CashMNemonics.Total_AdditionalOutcome - CashMNemonics.Header_AdditionalOutcome - 2 Then
        CanDelete = True
      End If
    End If
    If SelectedBegRow > CashMNemonics.Header_Income + 1 And SelectedEndRow < CashMNemonics.Total_Income Then
      If SelectedEndRow - SelectedBegRow + 1 < CashMNemonics.Total_Income - CashMNemonics.Header_Income - 2 Then
        CanDelete = True
      End If
    End If
    If SelectedBegRow > CashMNemonics.Header_Invoicing And SelectedEndRow < CashMNemonics.Total_Invoicing Then
      If SelectedEndRow - SelectedBegRow + 1 < CashMNemonics.Total_Invoicing - CashMNemonics.Header_Invoicing - 1 Then
        CanDelete = True
      End If
    End If
    If SelectedBegRow > CashMNemonics.Header_AdditionalLiability And SelectedEndRow < CashMNemonics.Total_AdditionalLiability Then
      CanToggle = True
      CanCurve = True
    End If
    If SelectedBegRow > CashMNemonics.Header_AdditionalOutcome + 1 And SelectedEndRow < CashMNemonics.Total_AdditionalOutcome Then
      CanToggle = True
      CanCurve = True
    End If
    If SelectedBegRow > CashMNemonics.Header_Income + 1 And SelectedEndRow < CashMNemonics.Total_Income Then
      CanToggle = True
      CanCurve = True
    End If
    If SelectedBegRow > CashMNemonics.Header_Invoicing And SelectedEndRow < CashMNemonics.Total_Invoicing Then
      CanToggle = True
      CanCurve = True
    End If


    ' A curve needs every selected row to read "AUTOMATIC" in column 8 with column 9 unlocked.
    If CanCurve = True Then 'curve handling on large ranges not yet handled
      For Row As Integer = SelectedBegRow To SelectedEndRow
        If wbView.ActiveWorksheet.Range(Row, 8).Text <> "AUTOMATIC" Then
          CanCurve = False
          Exit For
        ElseIf wbView.ActiveWorksheet.Range(Row, 9).Locked = True Then
          CanCurve = False
          Exit For
        End If
      Next
      ' This scan runs even when the previous loop cleared CanCurve. It stops at the first
      ' "AUTOMATIC" row whose column 9 is either locked (no delete) or non-empty (delete allowed).
      For row As Integer = SelectedBegRow To SelectedEndRow
        If wbView.ActiveWorksheet.Range(row, 8).Text = "AUTOMATIC" Then
          If wbView.ActiveWorksheet.Range(row, 9).Locked = True Then
            CanDeleteCurve = False
            Exit For
          End If
          If wbView.ActiveWorksheet.Range(row, 9).Text <> "" Then
            CanDeleteCurve = True
            Exit For
          End If
        End If
      Next
    End If

    ' Returned for the first selected row whatever the flags are, including when the method ends
    ' before this line with the default empty value.
    Spreading = wbView.ActiveWorksheet.Range(SelectedBegRow, 8).Text


  End Sub


  ''' <summary>
  ''' True when any shape on the sheet has a name starting with "CashCurve".
  ''' </summary>
  Private Function IsSheetWitCashCurve(ByVal Sheet As SG.IWorksheet) As Boolean
    For Each sh As SG.Shapes.IShape In Sheet.Shapes
      If Left(sh.Name, 9) = "CashCurve" Then Return True
    Next

    Return False
  End Function


  End Class
  

End Namespace
