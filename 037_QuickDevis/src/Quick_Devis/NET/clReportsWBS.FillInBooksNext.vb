' Fills the expanded report worksheet in batches and decides which rows stay visible.
' FillInBooksNext resumes from the cursors kept in FillVars, writes about 200 expanded rows per
' call through HandleNewRow, and paginates what was added. It then re-estimates the final size for
' the scrollbar and pager, and returns -1 until the source runs out. On the last call it sorts
' call-off rows, writes the total row and hides empty call-off rows and groups through
' HideRowsForCallOffContractReports. It then trims the spare rows that InsertMoreRowsInExpanded
' had opened. HandleHiddenTotals hides a total row and carries its sums up to the group header.
Option Strict Off
Option Explicit On
Imports System.Math
Imports MelneRia
Imports My.Resources
Imports SpreadsheetGear.Drawing
Imports mdlCode = Quick_Devis.NET.MdlCommonQDV

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns


    ''' <summary>
    ''' Writes one batch and returns -1 while source rows remain; on the final batch it returns the
    ''' next free expanded row. The RowInTbl or RowInPosOnScreenRefs cursor lives in FillVars, so
    ''' the next call resumes exactly where this one stopped.
    ''' </summary>
    Protected Overrides Function FillInBooksNext() As Integer

        ' Minutes reports without detailed rows add nothing here; the current row is returned,
        ' which the caller reads as "finished".
        If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes AndAlso Me.ReportSettings.MustReportDetailedrows = False Then Return Me.FillVarsBase.CurrentRowInexpanded

        With Me.FillVars
            ' Saved so the Finally block can restore the user's selection after rows have been
            ' inserted, hidden and deleted.
            Dim CurrentSelection As SpreadsheetGear.IRange = Me.wbView.RangeSelection

            Try
                Me.State = ClassState.Busy
                Me.wbView.BeginUpdate()
                ' Calculation stays manual for the batch; the code calls Calculate explicitly only
                ' where displayed values are needed.
                Me.wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                Unprotect()

                Dim FillError As Boolean = False
                Dim TheEx As String = ""

                Try
                    Dim Row As DataRow
                    Dim StartRowInExpanded As Integer = FillVarsBase.CurrentRowInexpanded

                    If .PosOnScreenRefs Is Nothing Then

                        For .RowInTbl = .RowInTbl To .tbl.Rows.Count - 1

                            ' The test runs before the row is handled, so the row at the cursor
                            ' when the loop exits is handled first on the next call. A single
                            ' source row can add many expanded rows, so a batch may go somewhat
                            ' past 200.
                            If FillVarsBase.CurrentRowInexpanded > StartRowInExpanded + 200 Then Exit For

                            Row = .tbl.Rows(.RowInTbl)
                            HandleNewRow(Row, FillError, TheEx)
                        Next

                    Else

                        For .RowInPosOnScreenRefs = .RowInPosOnScreenRefs To .PosOnScreenRefs.Count - 1

                            If FillVarsBase.CurrentRowInexpanded > StartRowInExpanded + 200 Then Exit For

                            ' Rows are visited in the order of the PosOnScreenRefs keys. An entry
                            ' without key 0 has no table row, and Nothing is passed to
                            ' HandleNewRow.
                            Dim PosOnScreenRef As Double = .PosOnScreenRefs.Keys(.RowInPosOnScreenRefs)

                            If .PosOnScreenRefs(PosOnScreenRef).ContainsKey(0) Then
                                ' The table index is the stored value at key 0, offset by the
                                ' current RowInTbl.
                                Row = .tbl.Rows(.PosOnScreenRefs(PosOnScreenRef).Item(0) - .RowInTbl)
                            Else
                                Row = Nothing
                            End If
                            HandleNewRow(Row, FillError, TheEx)

                        Next

                    End If

                    ' A For loop that runs to its end leaves its counter one past the last index.
                    ' This condition therefore means "every source row has been handled", as
                    ' opposed to leaving through Exit For.
                    If (.PosOnScreenRefs Is Nothing AndAlso .RowInTbl = .tbl.Rows.Count) OrElse
                       (Not .PosOnScreenRefs Is Nothing AndAlso .RowInPosOnScreenRefs = .PosOnScreenRefs.Count) Then

                        If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                            If Me.ReportSettings.ReportIgnoreBOQStructure Then
                                ' The last written row is one above CurrentRowInexpanded, which
                                ' always points at the next free row.
                                Dim CurrentMinuteRow As Integer = FillVarsBase.CurrentRowInexpanded - 1
                                If Me.ReportSettings.ReportSortAndGroupRows OrElse Me.estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.FlatList Then
                                    If Me.FirstMinuteRow > 0 Then
                                        SortRows(Me.FirstMinuteRow, CurrentMinuteRow, FillVarsBase.CurrentRowInexpanded,
                                                 FillVarsBase.InsertionPoint, 0)
                                    End If
                                End If
                                If Me.estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.FolderTemplate Then
                                    mdlCode.MsgBox(Resources.IgnoreWBSStructureNotAllowed,
                                        MsgBoxStyle.Exclamation, Resources.General_Warning)
                                End If
                            End If
                        End If

                        ' The total row is written only once, after the last batch.
                        Me.FillTotalRow(0)
                    End If

                Catch ex As Exception
                    ' The error is only recorded here so that Protect in Finally runs first; the
                    ' message is shown after the sheet is protected again.
                    FillError = True
                    TheEx = ex.Message & ControlChars.NewLine & ex.StackTrace
                Finally
                    Me.Protect()
                End Try

                If FillError Then
                    mdlCode.MsgBox(
                        String.Format(Resources.BoQ_Msg_Anomaly, vbNewLine & vbNewLine, vbNewLine & vbNewLine & TheEx),
                        MsgBoxStyle.Critical, Resources.General_Error)
                End If

                Dim AddedRows As Integer = 0
                If (.PosOnScreenRefs Is Nothing AndAlso .RowInTbl = .tbl.Rows.Count) OrElse
                   (Not .PosOnScreenRefs Is Nothing AndAlso .RowInPosOnScreenRefs = .PosOnScreenRefs.Count) Then
                    Me.HideRowsForCallOffContractReports()
                    ' PagerNext returns a row past the one it was given, so AddedRows counts the
                    ' rows it inserted. Example: CurrentRowInexpanded 500 and a return of 520 give
                    ' 520 - 1 - 499 = 20.
                    AddedRows = Me.clPageBreak.PagerNext(FillVarsBase.CurrentRowInexpanded - 1,
                                                         If(.ForOptions, clPageBreak.ETypeOfRows.OptionBottom,
                                                            clPageBreak.ETypeOfRows.WbsBottom), Me.ReportSettings) - 1 -
                                (FillVarsBase.CurrentRowInexpanded - 1)
                ElseIf Not Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                    ' While more batches are due, pagination stops three rows above the next free
                    ' row, not one.
                    AddedRows = Me.clPageBreak.PagerNext(FillVarsBase.CurrentRowInexpanded - 3,
                                                         If(.ForOptions, clPageBreak.ETypeOfRows.OptionBottom,
                                                            clPageBreak.ETypeOfRows.WbsBottom), Me.ReportSettings) - 1 -
                                (FillVarsBase.CurrentRowInexpanded - 3)
                End If

                ' Both the write position and the end of the spare block move down by the rows the
                ' pager inserted.
                FillVarsBase.CurrentRowInexpanded += AddedRows
                FillVarsBase.InsertionPoint += AddedRows

                Dim DisplayReference As String = ""
                ' The visible range starts at column AA and runs to the last report column letter
                ' down to the next free row.
                DisplayReference &= Me.wbView.ActiveWorkbookSet.Workbooks(1).Worksheets(0).Name & "!AA1:" & QDAPI.Common.GetColumnAsLetters(Me.MaxCol) & FillVarsBase.CurrentRowInexpanded
                Dim iPane As Integer = Me.wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                Dim ScrollRow As Integer = Me.wbView.ActiveWorksheetWindowInfo.Panes(iPane).ScrollRow

                ' The display is redrawn only for small reports, the first batch, or when the user
                ' has scrolled within 200 rows of the bottom of the current display range. This
                ' keeps later batches from redrawing the whole view each time.
                If FillVarsBase.CurrentRowInexpanded < 300 OrElse .FirstBlock OrElse
                    ScrollRow > Me.ExpandedWorksheet.Cells(Me.wbView.DisplayReference.Replace("Report!", "")).RowCount - 200 Then

                    Me.wbView.DisplayReference = DisplayReference
                    Me.wbView.ActiveWorkbookSet.Calculate()

                    ' After the first batch is shown, any existing pager control is disposed, and
                    ' FirstBlock is cleared so this runs once.
                    If .FirstBlock Then
                        If Not Me.uCPager Is Nothing Then
                            Me.uCPager.Dispose()
                            Me.uCPager = Nothing
                        End If
                        .FirstBlock = False
                    End If

                End If

                Dim HeaderRowsNb As Integer = Me.clPageBreak.HeaderSheet.UsedRange.RowCount
                Dim FooterRowsNb As Integer = Me.clPageBreak.BottomSheet.UsedRange.RowCount
                If .PosOnScreenRefs Is Nothing Then
                    ' Projects the final size from the average expanded rows per source row so
                    ' far. Example: header 10, footer 5, CurrentRowInexpanded 410 and RowInTbl 100
                    ' give 4 rows each; 1000 table rows give 10 + 5 + 4000 = 4015. Before any row
                    ' is handled the ratio is 0.
                    Dim AddingMoreRows As Double = If(.RowInTbl > 0, (FillVarsBase.CurrentRowInexpanded - HeaderRowsNb) / .RowInTbl, 0)
                    FillVarsBase.ExpectedRows = CInt(HeaderRowsNb + FooterRowsNb + .tbl.Rows.Count * AddingMoreRows)
                Else
                    Dim AddingMoreRows As Double = If(.RowInPosOnScreenRefs > 0, (FillVarsBase.CurrentRowInexpanded - HeaderRowsNb) _
                                                / .RowInPosOnScreenRefs, 0)
                    FillVarsBase.ExpectedRows = CInt(HeaderRowsNb + FooterRowsNb + .PosOnScreenRefs.Count * AddingMoreRows)
                End If

                ' The form scrollbar is updated only when this report object is the one the form
                ' is showing.
                If Not Me.frmEstimate Is Nothing AndAlso Me.frmEstimate.clReports Is Me Then
                    Me.frmEstimate.VScrollInit(FillVarsBase.ExpectedRows, HeaderRow1, 20, 1, ScrollRow)
                End If

                If Not Me.uCPager Is Nothing AndAlso Not Me.uCPager.IsDisposed Then
                    ' The page total is extrapolated in the same way. For example, 8 pages at row
                    ' 410 with 4015 expected rows give about 78 pages.
                    Me.uCPager.Adapt(Me.clPageBreak.NewPageIndex, CInt((Me.clPageBreak.NewPageIndex * FillVarsBase.ExpectedRows) / FillVarsBase.CurrentRowInexpanded))
                End If

                ' The total page count is not known until filling ends, hence the "?".
                AdaptPagingLabelText("Paging " & Me.MultiReport.GetCurrentPageIndex & " / ?")

                If .PosOnScreenRefs Is Nothing AndAlso .RowInTbl = .tbl.Rows.Count OrElse
                   Not .PosOnScreenRefs Is Nothing AndAlso .RowInPosOnScreenRefs = .PosOnScreenRefs.Count Then

                    ' Deletes the spare rows from the next free row through InsertionPoint, i.e.
                    ' the unused part of the block that InsertMoreRowsInExpanded had opened.
                    Me.ExpandedWorksheet.Range(
                        Format(FillVarsBase.CurrentRowInexpanded + 1, "0") & ":" & FillVarsBase.InsertionPoint.ToString).EntireRow.Delete()

                    FillInBooksNext = FillVarsBase.CurrentRowInexpanded
                Else
                    FillInBooksNext = -1
                End If

            Finally

                ' Runs on every path, including errors, so the view is always refreshed, EndUpdate
                ' always matches BeginUpdate, and the state returns to Idle.
                Me.wbView.Refresh()
                Me.wbView.RangeSelection = CurrentSelection

                ' Summing user columns need a recalculation before their values show, because
                ' calculation is manual.
                If .UserColsWithSum.Count > 0 Then Me.wbView.ActiveWorkbookSet.Calculate()

                Me.wbView.EndUpdate()
                Me.State = ClassState.Idle
            End Try

        End With

    End Function

    ''' <summary>
    ''' Hides rows with nothing to show in call-off reports that keep the BoQ structure and skip
    ''' zero-quantity rows. It then hides group headers and subtotals left with no visible content.
    ''' It needs a recalculation first, because empty cells are detected by their displayed text.
    ''' </summary>
    Private Sub HideRowsForCallOffContractReports()

        If Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso
           Me.ReportSettings.ReportIgnoreBOQStructure = False AndAlso Me.ReportSettings.TakeAllRowsRegardlessTheirQuantities = False Then

            Me.ExpandedWorksheet.WorkbookSet.Calculate()

            Dim ColsWithRecalcRef As New List(Of Integer)

            ' Builds the list of visible columns whose text decides whether a row has a value:
            ' user and WBS fields, condensed amounts with references 3 to 8, quantities, and item
            ' description or number columns.
            For c As Integer = 0 To Me.MaxCol

                If Me.ExpandedWorksheet.Cells(0, c).EntireColumn.Hidden Then Continue For

                If Me.Userfields.ContainsKey(c) OrElse Me.WBSFields.ContainsKey(c) Then
                    ColsWithRecalcRef.Add(c)
                    Continue For
                End If

                Dim ExpandedContext As QDAPI.Common.Context = Me.GetContextOfCol(Me.ExpandedWorksheet, c, False)
                Select Case ExpandedContext

                    Case QDAPI.Common.Context.CondensedAmount
                        If Me.CondensedRefs.ContainsKey(c) Then
                            Dim CondensedRef As Integer = Me.CondensedRefs.Item(c)
                            Select Case CondensedRef
                                Case 3, 4, 5, 6, 7, 8
                                    ColsWithRecalcRef.Add(c)
                                Case Else
                            End Select
                        End If

                    Case QDAPI.Common.Context.ItemDescription, QDAPI.Common.Context.ItemNumberForModel
                        'Item Desc OK except if both desc and units are empty for all languages 
                        'in BoQ report when project settings option takes item book into account with require readable desc.
                        Dim DescOK As Boolean = False
                        ' Description and unit columns, and columns tracked per language for
                        ' descriptions or units, never count as value columns.
                        If Me.ColumnDescs.ContainsValue(c) OrElse Me.ColumnUnits.ContainsValue(c) Then Continue For

                        For Each l As Integer In Me.ColumnDescLanguagesProgress.Keys
                            If Me.ColumnDescLanguagesProgress.Item(l).ContainsKey(c) Then
                                DescOK = True
                                Exit For
                            End If
                        Next
                        If DescOK Then Continue For

                        For Each l As Integer In Me.ColumnUnitLanguagesProgress.Keys
                            If Me.ColumnUnitLanguagesProgress.Item(l).ContainsKey(c) Then
                                DescOK = True
                                Exit For
                            End If
                        Next
                        If DescOK Then Continue For

                        ColsWithRecalcRef.Add(c)

                    Case QDAPI.Common.Context.Quantity
                        ColsWithRecalcRef.Add(c)

                End Select

            Next

            ' The row type in column 15 that is tested for emptiness: detail rows when details are
            ' reported, otherwise the first row of each minute.
            Dim MainRowLevel As Rowtype
            If Me.ReportSettings.MustReportDetailedrows Then
                MainRowLevel = Rowtype.DetailRow
            Else
                MainRowLevel = Rowtype.MinuteFirstRow
            End If

            For r As Integer = Me.FirstRowInExpanded To Me.FillVarsBase.CurrentRowInexpanded - 1

                If Me.ExpandedWorksheet.Cells(r, 0).EntireRow.Hidden Then Continue For

                ' Column 15 holds the row type; non-numeric text there skips the row.
                If IsNumeric(Me.ExpandedWorksheet.Cells(r, 15).Text) AndAlso Me.ExpandedWorksheet.Cells(r, 15).Text = MainRowLevel Then

                    Dim WithValues As Boolean = False
                    For Each c As Integer In ColsWithRecalcRef
                        If Not Me.ExpandedWorksheet.Cells(r, c).Text = "" Then
                            WithValues = True
                            Exit For
                        End If
                    Next
                    ' A main row with empty text in every value column is hidden. Without detailed
                    ' rows, the type 4 rows that follow it are hidden too, and r is advanced past
                    ' them so they are not tested again.
                    If Not WithValues Then
                        Me.ExpandedWorksheet.Cells(r, 0).EntireRow.Hidden = True
                        If Not Me.ReportSettings.MustReportDetailedrows Then
                            While IsNumeric(Me.ExpandedWorksheet.Cells(r + 1, 15).Text) AndAlso Me.ExpandedWorksheet.Cells(r + 1, 15).Text = 4
                                Me.ExpandedWorksheet.Cells(r + 1, 0).EntireRow.Hidden = True
                                r += 1
                            End While
                        End If
                        ' A type 7 row directly after the hidden block goes with it.
                        If IsNumeric(Me.ExpandedWorksheet.Cells(r + 1, 15).Text) AndAlso Me.ExpandedWorksheet.Cells(r + 1, 15).Text = 7 Then
                            Me.ExpandedWorksheet.Cells(r + 1, 0).EntireRow.Hidden = True
                        End If
                    End If

                End If

            Next

            'hide subtotals and subtotals description rows with no more row with value below
            Dim Again As Boolean = True
            ' Repeats until a full pass hides nothing, because hiding an inner group can leave its
            ' enclosing group empty in turn.
            While Again
                Again = False
                Dim StartGroupSubtotal As Integer = 0
                For r As Integer = Me.FirstRowInExpanded To Me.FillVarsBase.CurrentRowInexpanded - 1
                    If Me.ExpandedWorksheet.Cells(r, 0).EntireRow.Hidden Then Continue For
                    Select Case Me.ExpandedWorksheet.Cells(r, 15).Text
                        Case "1" 'branch row with subtotal
                            StartGroupSubtotal = r
                        Case "2", "7" 'simple row
                            'do nothing
                        Case "5" 'subtotal row
                            ' Reaching a subtotal while a group start is still open means only
                            ' rows of types 2, 4 or 7 are visible inside the group. The block from
                            ' the header through the row after the subtotal is then hidden. Row 0
                            ' can never open a group, because of the > 0 test.
                            If StartGroupSubtotal > 0 Then
                                Me.ExpandedWorksheet.Cells(StartGroupSubtotal, 0, r + 1, 0).EntireRow.Hidden = True
                                Again = True
                                StartGroupSubtotal = 0
                            End If
                        Case "3" 'first row detail
                            If Me.ReportSettings.MustReportDetailedrows Then
                                StartGroupSubtotal = r
                            Else
                                StartGroupSubtotal = 0
                            End If
                        Case "4" 'details row
                        Case Else
                            StartGroupSubtotal = 0
                    End Select
                Next

            End While

        End If

    End Sub

    ''' <summary>
    ''' Decides whether the total row just written at CurrentRowInexpanded is hidden. When that
    ''' happens because of branch totals or a missing condensed position, the header row above it
    ''' receives the total's values or links to them.
    ''' </summary>
    Private Sub HandleHiddenTotals(ByVal CondensedRow As Integer)

        Dim RowExp As Integer = Me.FillVarsBase.CurrentRowInexpanded

        ' If the row two above is a last row or a group last row, the condensed position checked
        ' below is moved back by one.
        If Not Me.DetailedValues.Item(RowExp - 2, 15) Is Nothing Then
            If CInt(Me.DetailedValues.Item(RowExp - 2, 15).Number) = Rowtype.LastRow OrElse
                CInt(Me.DetailedValues.Item(RowExp - 2, 15).Number) = Rowtype.GroupLastRow Then
                CondensedRow -= 1
            End If
        End If

        ' When totals are shown in the branch, except in call-off reports, the separate subtotal
        ' row is hidden and its sums move to the header.
        Dim MustDeleteSubtotal As Boolean = Me.ReportSettings.ReportShowTotalsInBranch AndAlso
                                            Not Me.ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract
        ' Only reports with a list of allowed positions, other than Minutes, can hide a total
        ' whose condensed row is not in that list.
        Dim RowIsNotInCondensedReport As Boolean = Not Me.AllowedPosOnScreens Is Nothing AndAlso
                                                    Not Me.AllowedPosOnScreens.Contains(CondensedRow) AndAlso
                                                  Not Me.ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes
        Dim MustBeHidden As Boolean = False
        ' A negative ReportHideTotals turns this rule off. Otherwise the total is hidden when the
        ' column 2 value exceeds the threshold and the quantity column equals 1.
        If Me.ReportSettings.ReportHideTotals >= 0 AndAlso
            Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, 2).Value > Me.ReportSettings.ReportHideTotals AndAlso
            Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, Me.ColumnQty).Value = 1 Then
            MustBeHidden = True
        End If

        If MustDeleteSubtotal OrElse RowIsNotInCondensedReport OrElse MustBeHidden Then

            ' Hides the total row together with the row below it.
            Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, 0, Me.FillVarsBase.CurrentRowInexpanded + 1, 0).EntireRow.Hidden = True

            If MustDeleteSubtotal OrElse RowIsNotInCondensedReport Then

                Dim HeaderRowInExpanded As Integer = Me.GetHeaderRow(Me.FillVarsBase.CurrentRowInexpanded, False)
                If HeaderRowInExpanded > 0 AndAlso Not Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, 0).EntireRow.Hidden Then
                    ' Column 26 is AA, the first displayed column. Description, item and
                    ' per-language description columns are left as they are on the header.
                    For c As Integer = 26 To Me.MaxCol 'Copy "sum" value from totals' cell to header's one
                        'Excluding desc cells
                        Dim IsDesc As Boolean = False
                        For Each l As Integer In Me.ColumnDescLanguagesProgress.Keys
                            If Me.ColumnDescLanguagesProgress.Item(l).ContainsKey(c) Then IsDesc = True
                        Next
                        'and item cells
                        If Not IsDesc AndAlso Not Me.ColumnDescs.ContainsValue(c) AndAlso Not Me.ColumnItems.ContainsValue(c) Then
                            'Copy total value only if total row not deleted
                            If Not RowIsNotInCondensedReport AndAlso Not Me.FillVars.UserColsWithFormatting.Contains(c) Then
                                ' Values are copied only while the total row still belongs to the
                                ' condensed report, and only for columns without user formatting.
                                Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, c).Copy(Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                            End If
                            'hanbling special case for Manpower Plan Fill in month
                            If Not Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c).HasFormula Then
                                ' A header cell without its own formula gets a formula pointing at
                                ' the total cell. A text-formatted cell ("@") is first set to
                                ' General, so the formula is not stored as literal text. If the
                                ' total cell has no formula, its value is copied instead.
                                If Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, c).HasFormula Then
                                    If Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c).NumberFormat = "@" Then
                                        Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c).NumberFormat = "General"
                                    End If
                                    Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c).Formula = "=" & Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, c).Address
                                Else
                                    Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, c).Value = Me.ExpandedWorksheet.Cells(Me.FillVarsBase.CurrentRowInexpanded, c).Value
                                End If
                            End If
                            ' For an excluded total under a branch first row, the header's row
                            ' type in DetailedValues is set to 16.
                            If RowIsNotInCondensedReport AndAlso Me.ExpandedWorksheet.Cells(HeaderRowInExpanded, 15).Value = Rowtype.BranchFirstRow Then
                                Me.DetailedValues.SetNumber(HeaderRowInExpanded, 15, 16)
                            End If
                        End If
                    Next
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens a block of blank rows just below the insertion point and returns the new end of the
    ''' block. With 500 and the default 100, rows "501:600" are inserted and 600 is returned. Rows
    ''' of the block left unused are deleted at the end of FillInBooksNext.
    ''' </summary>
    Private Function InsertMoreRowsInExpanded(ByVal CurrentInsertionPoint As Integer, Optional ByVal NbRowsToAdd As Integer = 100) As Integer
        Me.ExpandedWorksheet.Range(Format(CurrentInsertionPoint + 1, "0") & ":" & Format(CurrentInsertionPoint + NbRowsToAdd, "0")).EntireRow.Insert
        Return CurrentInsertionPoint + NbRowsToAdd
    End Function

End Class
End Namespace
