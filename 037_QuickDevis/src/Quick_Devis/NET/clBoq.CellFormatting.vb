' Runs the formatting commands of the bill-of-quantities sheet: unhiding rows, locking cells, the
' Format Cells dialog, borders, font name, font size and font colour. Each edit is wrapped in an
' undo transaction. The transaction is committed when the command launcher reports success and
' rolled back when it reports failure or throws. Most commands unprotect the sheet first and
' re-protect it in a Finally block, so protection is restored even after an error. FormatCells
' picks which dialog categories to offer from the selection context and the user's column or
' free-area profile. FormatCellsSpecial writes the memo data of each task block found in the
' selected rows back through the undo layer.
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.Common.Common
Imports LorsaTro.Common.Estimate
Imports LorsaTro.DataAccess.QueryInstances
Imports LorsaTro.Common.SGProgressBar
Imports LorsaTro.Common.Articles
Imports LorsaTro.WorkbookView
Imports MelneRia.FormatCells
Imports LorsaTro.Common.ServiceTaskAssignment

Imports ArticleDataEx = LorsaTro.Common.Articles.ArticleDataEx
Imports ColumnType = LorsaTro.Common.FieldMapping.ColumnType
Imports QDVArticleData = LorsaTro.Common.Articles.QDVArticleData
Imports LorsaTro.SheetServer
Imports MelneRia
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports Ixdaza.CommonApi
Imports qvc = Ixdaza.CommonApi.Constants
Imports LorsaTro.Common.General


Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands










    ''' <summary>
    ''' Shows the entire rows of the current selection inside one undo transaction; unlike the other
    ''' commands here it does not unprotect or re-protect the sheet.
    ''' </summary>
    Friend Sub UnHideRows()
        Try
            clUndo.BeginTransaction(My.Resources.Resources.Formatting_UnhideRows, GetPositionInfo(), False)
            Me.commandLauncher.ExcelHideRows(wbView.RangeSelection.EntireRow, False)
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets or clears the Locked flag on the selection; the ribbon is refreshed afterwards so its
    ''' state matches the new lock state.
    ''' </summary>
    Friend Sub LockCells(ByVal Locked As Boolean)
        Try
            'trick since ribbon clicked does not protect automatically
            frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(My.Resources.Resources.Formatting_LockCells, GetPositionInfo(), False)
            ' A False result from the launcher rolls the transaction back, so no empty undo step
            ' is recorded.
            If Me.commandLauncher.ExcelLockCells(wbView.RangeSelection, Locked) Then
                clUndo.CommitTransaction(Nothing)
            Else
                clUndo.RollBackTransaction()
            End If
            Me.AdaptRibbon()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Classifies the selected columns for the Format Cells dialog. A column counts as a date
    ''' column only when its row 8 header text contains "C" and its row 7 text is a MinutesFields
    ''' key whose format is FieldDate. Example: two selected date columns give "DateAllowed", a date
    ''' column plus any other gives "NotAllowed", and no date columns gives "Allowed". Users whose
    ''' profile is not Model always get "NotAllowed".
    ''' </summary>
    Private Function CheckIfDateColumns(Optional ByVal Range As IRange = Nothing) As String
        Dim datesFound As Boolean = False
        Dim NonDatesFound As Boolean = False
        If Not frmEstimate.clUserProfile.Model Then
            Return "NotAllowed"
        End If
        If Range Is Nothing Then
            Range = Me.wbView.RangeSelection
        End If
        ' Every area of a multi-area selection is checked, so a single non-date column anywhere
        ' marks NonDatesFound.
        For Each sRange As IRange In Range.Areas
            For col As Integer = sRange.Column To sRange.Column + sRange.ColumnCount - 1
                If ExpandedWorksheet.Cells(8, col).Text.Contains("C") Then
                    If MinutesFields.ContainsKey(ExpandedWorksheet.Cells(7, col).Text) Then
                        If MinutesFields(ExpandedWorksheet.Cells(7, col).Text).FieldFormat = FieldFormat.FieldDate Then
                            datesFound = True
                        Else
                            NonDatesFound = True
                        End If
                    Else
                        NonDatesFound = True
                    End If
                Else
                    NonDatesFound = True
                End If
            Next
        Next
        If datesFound And Not NonDatesFound Then
            Return "DateAllowed"
        ElseIf datesFound And NonDatesFound Then
            Return "NotAllowed"
        Else
            Return "Allowed"
        End If
    End Function

    ''' <summary>
    ''' Opens the Format Cells dialog for the selection, restricted to categories that suit its
    ''' context, and applies the result as one undo step.
    ''' </summary>
    Friend Sub FormatCells(category As MelneRia.FormatCells.CategoryFlags)
        ' Static, so the tab the user last chose is reopened on the next call; passing category 0
        ' keeps that remembered tab.
        Static CurrentCategory As MelneRia.FormatCells.CategoryFlags = CategoryFlags.CatValues
        Dim Range As SpreadsheetGear.IRange
        Dim Cont As QDAPI.Common.Context
        Dim Category2Apply As MelneRia.FormatCells.CategoryFlags
        Dim ContainsValues As Boolean
        Dim Alignments As MelneRia.ucFormatCellsAlignment.FormatDefinedFlags
        If category <> 0 Then CurrentCategory = category
        ' The range is narrowed to normal rows and subtotals before any context branch may replace
        ' it.
        Range = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, Nothing)
        Cont = GetContext(False, 0, True, True, Nothing)
        ContainsValues = False
        Alignments = ucFormatCellsAlignment.FormatDefinedFlags.All
        Select Case Cont
            Case QDAPI.Common.Context.FreeAreaRow, QDAPI.Common.Context.TotalRow
                ' Free-area and total rows get every category, but only when the free-area profile
                ' allows formatting; otherwise nothing opens.
                If GetFreeAreaProfile().Formatting Then
                    Category2Apply = MelneRia.FormatCells.CategoryFlags.Everything
                Else
                    Exit Sub
                End If
            Case QDAPI.Common.Context.Columns, QDAPI.Common.Context.MainColumnDesc, QDAPI.Common.Context.HourColumn, QDAPI.Common.Context.ConsumedHourColumn, QDAPI.Common.Context.quantityColumn
                If GetColumnProfile(Nothing).Formatting Then
                    ' Only the "Allowed" result offers date/time; both "DateAllowed" and
                    ' "NotAllowed" fall to the number branch.
                    Dim ColType As String = CheckIfDateColumns(Nothing)
                    If ColType = "Allowed" Then
                        Category2Apply = MelneRia.FormatCells.CategoryFlags.Values Or MelneRia.FormatCells.CategoryFlags.Date_time
                    Else
                        Category2Apply = MelneRia.FormatCells.CategoryFlags.Values Or MelneRia.FormatCells.CategoryFlags.Number
                        ' The opening tab is forced to Number unless it is already Alignment,
                        ' Borders or Number, because other tabs are not offered for these columns.
                        If Not CurrentCategory = CategoryFlags.Alignment And Not CurrentCategory = CategoryFlags.Borders And Not CurrentCategory = CategoryFlags.Number Then
                            CurrentCategory = CategoryFlags.Number
                        End If
                    End If
                Else
                    Exit Sub
                End If
            Case QDAPI.Common.Context.DescSub, QDAPI.Common.Context.DescSubM
                If GetColumnProfile(Nothing).Formatting Then
                    Category2Apply = CategoryFlags.numberQ
                    If CurrentCategory <> CategoryFlags.Alignment Then
                        CurrentCategory = CategoryFlags.Number
                    End If
                    ' Builds the union of the main description column and every language
                    ' description column, then keeps only the selected rows. Example: with
                    ' language columns at keys 5 and 6, the range becomes those columns plus
                    ' ColumnDesc across the selected rows.
                    Dim rng As IRange = Me.ExpandedWorksheet.Cells(0, ColumnDesc).EntireColumn
                    For Each key As Integer In ColumnDescLanguages.Keys
                        rng = rng.Union(Me.ExpandedWorksheet.Cells(0, key).EntireColumn)
                    Next
                    Range = rng.Intersect(Range.EntireRow)
                Else
                    Exit Sub
                End If
            ' Price columns get number formatting when the selection includes selling-price
            ' columns, and date/time formatting otherwise.
            Case QDAPI.Common.Context.PriceColumns, QDAPI.Common.Context.PriceCondensed
                If GetColumnProfile(Nothing).Formatting Then
                    If SelectionContainsColumns(TypeOfCols.SellingPriceColumns, Nothing) Then
                        Category2Apply = MelneRia.FormatCells.CategoryFlags.Values Or MelneRia.FormatCells.CategoryFlags.Number
                        If Not CurrentCategory = CategoryFlags.Alignment And Not CurrentCategory = CategoryFlags.Borders And Not CurrentCategory = CategoryFlags.Number Then
                            CurrentCategory = CategoryFlags.Number
                        End If
                    Else
                        Category2Apply = MelneRia.FormatCells.CategoryFlags.Values Or MelneRia.FormatCells.CategoryFlags.Date_time
                    End If
                Else
                    Exit Sub
                End If
            Case Else
                ' Contexts not matched above are classified a second time; comments get no
                ' alignment tab, and description cells open the dialog only when the active cell
                ' is in ColumnDesc itself.
                Select Case GetContext2(Nothing, False, False)
                    Case QDAPI.Common.Context.Comments
                        Category2Apply = CategoryFlags.numberQ
                        Alignments = ucFormatCellsAlignment.FormatDefinedFlags.None
                    Case QDAPI.Common.Context.DescColumn
                        If Not (wbView.ActiveCell.Column = ColumnDesc) Then
                            Exit Sub
                        Else
                            Category2Apply = CategoryFlags.numberQ
                            ' ContainsValues marks the description-column case, which uses the
                            ' plain format call and triggers the font reapplication after the
                            ' dialog closes.
                            ContainsValues = True
                        End If
                    Case Else
                        Exit Sub
                End Select
        End Select
        ' DisabledAlignmentCategory carries the Alignments flags, None only for comments.
        Dim sFormat As New FormatCellsDialog(Range, Category2Apply, CurrentCategory) With {.DisabledAlignmentCategory = Alignments}
        If sFormat.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Only a confirmed dialog updates the remembered tab and touches the sheet.
            CurrentCategory = sFormat.SelectedCategory
            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Resources.FormatCells, GetPositionInfo(), False)
                Dim Result As Boolean
                If ContainsValues Then
                    Result = Me.commandLauncher.ExcelFormatCells(Range, sFormat.OutputFields)
                Else
                    ' The special variant is used for every context except the description column.
                    ' A non-empty number format is then copied onto the matching condensed-sheet
                    ' column of each expanded column found in CondensedRefs.
                    Result = Me.commandLauncher.ExcelFormatCellsSpecial(Range, sFormat.OutputFields)
                    If sFormat.OutputFields.Numberformat <> "" Then
                        Dim Fields As New FormatCellsData
                        Fields.Numberformat = sFormat.OutputFields.Numberformat
                        For col As Integer = Range.Column To Range.Column + Range.ColumnCount - 1
                            If Me.CondensedRefs.ContainsKey(col) Then
                                Dim CondensedCol As Integer = Me.CondensedRefs(col)
                                Me.commandLauncher.ExcelFormatCells(CondensedWorksheet.Cells(0, CondensedCol).EntireColumn, Fields)
                            End If
                        Next
                    End If
                End If
                ' Result comes only from the main format call; the condensed-column calls do not
                ' affect commit or rollback.
                If Result Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If
                ' Formatting price columns can overwrite their system background colour, so it is
                ' restored when the selection contains such columns.
                If Cont = QDAPI.Common.Context.PriceColumns Or Cont = QDAPI.Common.Context.PriceCondensed Then
                    If SelectionContainsColumns(TypeOfCols.SystemColoredBackground, Nothing) Then
                        SetPriceBackgroundColor()
                    End If
                End If
                AdaptRibbon()   'checking the right of border again!
                ' Column formatting is saved per column only when the range lies on the worksheet
                ' at index 1.
                If Range.Worksheet.Index = 1 Then
                    For col As Integer = Range.Column To Range.Column + Range.ColumnCount - 1
                        SaveColumnFormatting(col)
                    Next
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End If
        ' The dialog is disposed whether it was confirmed or cancelled.
        sFormat.Dispose()
        sFormat = Nothing
        If ContainsValues Then
            ' Font size 14 is chosen when the active row equals CondensedValues(2, 228).Number
            ' minus one, and 12 otherwise. Total-row fonts are then reapplied to all rows.
            ApplyPoliceByLevel(If(wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1, 14, 12), False)
            'reapply to prevent some bug with 10p line height insided
            ApplyFonts(FontTypes.Totals, FontSelections.All, False, Nothing, ApplyTo.AllRows)
        End If
    End Sub


    ''' <summary>
    ''' For DescSub it formats all total rows and then continues into the task-memo pass below. For
    ''' contexts from PriceColumns to HourColumn it only formats the total rows. Any other context
    ''' does nothing.
    ''' </summary>
    Friend Sub FormatCellsSpecial() Implements ISpecialCommands.FormatCellsSpecial
        Dim TotalRowAndLevel = GetContext(False, 0, True, False, Nothing)
        Dim StartTotalRow As Integer, CurrentTotalRow As Integer
        Dim TaskMask As TaskInfo
        Dim TaskType As String
        Select Case TotalRowAndLevel
            Case QDAPI.Common.Context.DescSub
                FormatAllTotalRows()
            Case QDAPI.Common.Context.PriceColumns To QDAPI.Common.Context.HourColumn
                FormatAllTotalRows()
                Exit Sub
            Case Else
                Return
        End Select

        Dim CurrentRange As IRange
        CurrentRange = wbView.RangeSelection
        TaskType = ""
        ' The memo pass runs only when WhereAmI returns "B".
        If Me.frmEstimate.WhereAmI(False, False) = "B" Then   ' rows are hidden --> cliking left arrow is not possible
            If CurrentRange.Row > 0 Then
                ' The first call supplies StartTotalRow for the top selected row and the second
                ' supplies CurrentTotalRow for the bottom one. Together they bound the rows
                ' scanned below.
                GetInfoOfDetailedRow(CurrentRange.Row, "", StartTotalRow, 0)
                GetInfoOfDetailedRow(CurrentRange.Row + CurrentRange.RowCount - 1, "", 0, CurrentTotalRow)
            Else
                'when selecting whole worksheet to clear contents (ctrl A + Retour)
                Dim RowInfo As RowInfo = GetRowsInfo()
                ' Row 0 means the whole sheet is selected, so the scan covers every row of the
                ' expanded sheet.
                StartTotalRow = RowInfo.FirstRowInExpanded
                CurrentTotalRow = RowInfo.LastRowInExpanded
            End If
            ' Walks the rows, opening a task block at an unlocked description row and closing it
            ' at the next locked description row. TaskType stays empty until a block is open.
            For CurrentRow As Integer = StartTotalRow To CurrentTotalRow
                If TaskType = "" Then
                    If Not DetailedValues(CurrentRow, 0) Is Nothing AndAlso ExpandedWorksheet.Cells(CurrentRow, ColumnDesc).Locked = False Then
                        Select Case GetContext2(ExpandedWorksheet.Cells(CurrentRow, ColumnDesc), False, False)
                            Case QDAPI.Common.Context.NextSubDesc, QDAPI.Common.Context.NextGrandSubDesc
                                TaskType = DetailedValues(CurrentRow, 0).Text
                                StartTotalRow = CurrentRow
                            ' Total and sub-sub description rows open a block only when
                            ' AllInParentEnabled; sub and grand-sub rows always do.
                            Case QDAPI.Common.Context.TotDesc, QDAPI.Common.Context.DescSubsub To QDAPI.Common.Context.DescSubsubM
                                If frmEstimate.AllInParentEnabled Then
                                    TaskType = DetailedValues(CurrentRow, 0).Text
                                    StartTotalRow = CurrentRow
                                End If
                        End Select
                    End If
                End If
                If ExpandedWorksheet.Cells(CurrentRow, ColumnDesc).Locked Then
                    ' Task info is written only when the recorded task text is exactly 24
                    ' characters long; otherwise the block is discarded.
                    If Len(TaskType) = 24 Then
                        TaskMask = New TaskInfo
                        Dim Mask As New QDAPI.Estimate.TaskMask
                        ' The mask is cleared and only DataMemo is set, so the write replaces just
                        ' the memo. The memo bytes are built from the block's start row and the
                        ' active column.
                        Mask.ReturnNone()
                        Mask.DataMemo = True
                        TaskMask.TaskMaskObject = Mask
                        TaskMask.UseTaskMask = True
                        TaskMask.DataMemo = Me.GetBytes2Write2BoqMemo(StartTotalRow, 0, Me.wbView.ActiveCell.Column, "", "", "")
                        Me.clUndo.WriteTaskInfo(TaskMask, TaskType, False, False, True)
                    End If
                    ' Reset on every locked row, so each block is written at most once and the
                    ' next unlocked description row can open a new one.
                    TaskType = ""
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Applies the named border to each area of the selection after narrowing the area with
    ''' GetValidRange(All).
    ''' </summary>
    Friend Sub FormatBorder(ByVal Border As String)
        Try
            frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(My.Resources.Resources.FormatBorder, GetPositionInfo(), False)
            For Each SelRange As IRange In wbView.RangeSelection.Areas
                SelRange = GetValidRange(ValidRangeType.All, SelRange)
                ' The first area that fails rolls back the whole transaction, including areas
                ' already bordered; Finally still re-protects the sheet.
                If Me.commandLauncher.ExcelBorders(SelRange, Border) = False Then
                    clUndo.RollBackTransaction()
                    Exit Sub
                End If
            Next
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    Private Sub FormatAdjacentBorders(ByVal rng As IRange, ByVal Border As String, ByVal Weight As BorderWeight, ByVal Linestyle As LineStyle)

    End Sub


    ''' <summary>
    ''' Sets the font name on the given range, or on the selection when no range is given, after
    ''' narrowing it to normal and total rows. TotalOrHeader selects the plain launcher call;
    ''' otherwise the special variant is used.
    ''' </summary>
    Private Sub FontNameChangedUser(ByVal Fontname As String, Optional ByVal TotalOrHeader As Boolean = False, Optional ByVal range As IRange = Nothing)
        Try
            frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Font, Fontname), GetPositionInfo(), False)
            If range Is Nothing Then range = wbView.RangeSelection
            Dim Validrange As IRange = GetValidRange(ValidRangeType.NormalRowsAndTotals, range)
            Dim Result As Boolean
            If TotalOrHeader Then
                Result = commandLauncher.ExcelFontName(Validrange, Fontname)
            Else
                Result = commandLauncher.ExcelFontNameSpecial(Validrange, Fontname)
            End If
            If Result Then
                clUndo.CommitTransaction(Nothing)
            Else
                clUndo.RollBackTransaction()
            End If
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as FontNameChangedUser for font size; the size also appears in the undo caption.
    ''' </summary>
    Private Sub FontSizeChangedUser(ByVal Fontsize As Integer, Optional ByVal TotalOrHeader As Boolean = False, Optional ByVal range As IRange = Nothing)
        Try
            frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Fontsize, Fontsize), GetPositionInfo(), False)
            If range Is Nothing Then range = wbView.RangeSelection
            Dim Validrange As IRange = GetValidRange(ValidRangeType.NormalRowsAndTotals, range)
            Dim Result As Boolean
            If TotalOrHeader Then
                Result = commandLauncher.ExcelFontSize(Validrange, Fontsize)
            Else
                Result = commandLauncher.ExcelFontSizeSpecial(Validrange, Fontsize)
            End If
            If Result Then
                clUndo.CommitTransaction(Nothing)
            Else
                clUndo.RollBackTransaction()
            End If
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as FontNameChangedUser for the font foreground colour, with a fixed undo caption.
    ''' </summary>
    Private Sub ColorChangedUser(ByVal color As System.Drawing.Color, Optional ByVal TotalOrHeader As Boolean = False, Optional ByVal range As IRange = Nothing)
        Try
            frmEstimate.UnprotectBOQ()
            clUndo.BeginTransaction(My.Resources.Resources.Undo_Color, GetPositionInfo(), False)
            If range Is Nothing Then range = wbView.RangeSelection
            Dim Validrange As IRange = GetValidRange(ValidRangeType.NormalRowsAndTotals, range)
            Dim Result As Boolean
            If TotalOrHeader Then
                Result = commandLauncher.ExcelForecolor(Validrange, color)
            Else
                Result = commandLauncher.ExcelForecolorSpecial(Validrange, color)
            End If
            If Result Then
                clUndo.CommitTransaction(Nothing)
            Else
                clUndo.RollBackTransaction()
            End If
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub

End Class
End Namespace
