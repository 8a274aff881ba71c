' Drives the ribbon and context behaviour of the WBS report sheet. It sorts the workbook view's
' current selection into a ribbon context, blacklists ribbon controls based on the report
' settings, and answers questions about total rows. Row kinds are read from column 15 of the
' active worksheet, and column types from the text tag in row 0 of the expanded worksheet, so both
' lookups depend on those cells being filled. AdaptRibbonMain calls GetContext, which relies on
' RangeType and RangeIsDescription. getLastRows and AdaptSpacing scan the detailed values from
' HeaderRow1 to the last filled row.
Imports QDAPI
Imports SpreadsheetGear
Imports System.Drawing
Imports Dispatcher
Imports SpreadsheetGear.Drawing.Color
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns

#Region "Declarations"


#End Region

    ''' <summary>
    ''' Restores the tab, selection and active cell saved with an undo or redo entry, so the edit
    ''' reappears where it was made. When the entry also carries an action, its text is sent back
    ''' through EndEditBOQ for the active cell. If Accept comes back False, the text is written
    ''' straight into the cell's formula instead.
    ''' </summary>
    Private Sub UndoRedoEdit(ByVal posinfo As MelneRia.clUndoBase2.PositionInfo, ByVal entry As String)
        If frmEstimate IsNot Nothing Then
            frmEstimate.TabControl1.SelectedIndex = posinfo.SelectedTab
            wbView.SelectAndBringToFront()
            wbView.RangeSelection = posinfo.SelectedRange
            posinfo.SelectedCell.Activate()
            If posinfo.AlsoAction Then
                Dim Row As Integer = wbView.ActiveCell.Row
                Dim Column As Integer = wbView.ActiveCell.Column
                Dim oldFormula As String = wbView.ActiveCell.Formula
                Dim Accept As Boolean = False
                EndEditBOQ(Row, Column, entry, Accept, True, "")
                If Not Accept Then
                    wbView.ActiveCell.Formula = entry
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selection's font, colours and context into the ribbon settings and then calls
    ''' AdaptRibbon. Nothing happens without a form or a selection.
    ''' </summary>
    Protected Overrides Sub AdaptRibbonMain(ProfileInfo As List(Of String))
        If frmEstimate IsNot Nothing Then

            ' Sharing is shown only when an owner column exists (ColumnOwner is not -1) and that
            ' column is not hidden.
            frmEstimate.CurrentSettings.ShowSharing = If(ColumnOwner <> -1 AndAlso Not ExpandedWorksheet.Range(0, ColumnOwner).EntireColumn.Hidden, True, False)
            frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled

            Dim RibbonContext As Common.Context = GetContext(False)

            If wbView.RangeSelection IsNot Nothing Then
                Dim rng As IRange = wbView.RangeSelection

                ' Whole-column selections are cut down to the single row at FirstRowInExpanded, so
                ' font and colours come from one data row rather than the full columns. If the
                ' intersection is empty, rng becomes Nothing and the ribbon is left untouched.
                If FirstRowInExpanded > 0 AndAlso rng.IsEntireColumns Then
                    rng = rng.Intersect(ExpandedWorksheet.Cells(FirstRowInExpanded, 0).EntireRow)
                End If
                If rng IsNot Nothing Then
                    frmEstimate.CurrentSettings.FontName = rng.Font.Name
                    frmEstimate.CurrentSettings.FontSize = CInt(rng.Font.Size)
                    frmEstimate.CurrentSettings.BackColor = GetDrawingColor(rng.Interior.Color)
                    frmEstimate.CurrentSettings.ForeColor = GetDrawingColor(rng.Font.Color)

                    ' Expanded field columns get the same ribbon context as expanded columns.
                    If RibbonContext = Common.Context.ColumnsExpandedField Then
                        RibbonContext = Common.Context.ColumnsExpanded
                    End If

                    ' Names of ribbon controls handed to AdaptRibbon as a blacklist. Each rule
                    ' below adds controls depending on the report type and settings.
                    Dim BlackList = New List(Of String)
                    If Not ReportSettings.ReportGroupsContents Then
                        BlackList.Add("ToggleButtonHideGroupDetailPrices")
                    End If
                    ' Or, unlike OrElse, evaluates both sides. The sort and WBS toggles are
                    ' blacklisted for a call-off contract report with ReportCoCWithDatabase, or
                    ' for any report with ReportCoCWithTable set.
                    If (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportCoCWithDatabase) Or ReportSettings.ReportCoCWithTable Then
                        BlackList.Add("ToggleButtonSortAndGroupRows")
                        BlackList.Add("ToggleButtonIgnoreWBSStructure")
                    End If
                    If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportSortAndGroupRows Then
                        BlackList.Add("ToggleButtonColorGroups")
                        BlackList.Add("ToggleButtonColorBase")
                    End If
                    If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure Then
                        BlackList.Add("ToggleButtonPricesPerUnit")
                    End If
                    If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.CallOffContract Then
                        BlackList.Add("ButtonReportStructure")
                    End If

                    ' Exclude non-formattable rows
                    If (RibbonContext = Common.Context.RowsExpanded) Then

                        ' A single selected row whose kind in column 15 is one of the four total
                        ' kinds switches to the background context instead of the row context.
                        ' This test uses the view's own selection, not the cut-down rng.
                        If wbView.RangeSelection.RowCount = 1 Then
                            Dim RowKind As Object = wbView.ActiveWorksheet.Cells(wbView.RangeSelection.Row, 15).Value
                            If RowKind = Rowtype.TotalRow OrElse RowKind = Rowtype.GrandTotalRow OrElse RowKind = Rowtype.DetailTotalRow OrElse RowKind = Rowtype.CoCTotalRow Then
                                RibbonContext = Common.Context.BackgroundExpanded
                            End If
                        End If
                    End If

                    frmEstimate.AdaptRibbon(rng, rng, RibbonContext, BlackList, Common.Context.ReportsGeneral, ProfileInfo, "") 'no help topics yet
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves a single total row's formatting through AdaptFontImage: slot 12 for total and detail
    ''' total rows, 13 for CoC totals and 14 for the grand total. Other rows and multi-row ranges
    ''' are ignored.
    ''' </summary>
    Friend Overrides Sub StoreTotalFormattingInProfile(rng As IRange)
        If rng.RowCount = 1 Then
            Dim RowKind As Object = wbView.ActiveWorksheet.Cells(rng.Row, 15).Value
            If RowKind = Rowtype.TotalRow OrElse RowKind = Rowtype.DetailTotalRow Then
                AdaptFontImage(12, rng)
            ElseIf RowKind = Rowtype.CoCTotalRow Then
                AdaptFontImage(13, rng)
            ElseIf RowKind = Rowtype.GrandTotalRow Then
                AdaptFontImage(14, rng)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only for a one-row range whose kind is total, grand total, detail total or CoC total. A
    ''' taller range gives False even if it contains total rows.
    ''' </summary>
    Friend Overrides Function IsTotalRow(rng As IRange) As Boolean
        If rng.RowCount = 1 Then
            Dim RowKind As Object = wbView.ActiveWorksheet.Cells(rng.Row, 15).Value
            If RowKind = Rowtype.TotalRow OrElse RowKind = Rowtype.GrandTotalRow OrElse RowKind = Rowtype.DetailTotalRow OrElse RowKind = Rowtype.CoCTotalRow Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' When ReportSubTotalsTitleColor is on, colour edits are refused on a single total or detail
    ''' total row. Grand totals, CoC totals and every multi-row range stay editable.
    ''' </summary>
    Friend Overrides Function IsColorChangingAllowed(rng As IRange) As Boolean
        If ReportSettings.ReportSubTotalsTitleColor AndAlso rng.RowCount = 1 Then
            Dim RowKind As Object = wbView.ActiveWorksheet.Cells(rng.Row, 15).Value
            If RowKind = Rowtype.TotalRow OrElse RowKind = Rowtype.DetailTotalRow Then
                Return False
            End If
        End If
        Return True
    End Function

    Friend Overrides Function IsGrandTotalRow(rng As IRange) As Boolean
        If rng.RowCount = 1 AndAlso wbView.ActiveWorksheet.Cells(rng.Row, 15).Value = Rowtype.GrandTotalRow Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Starts from RowsExpanded, which is also the result for a non-main header, a missing
    ''' page-break helper or an empty selection.
    ''' </summary>
    Private Function GetContext(Optional ByVal CellBased As Boolean = False) As Common.Context
        GetContext = Common.Context.RowsExpanded
        If Header <> EHeader.MainReport OrElse clPageBreak Is Nothing OrElse wbView.RangeSelection Is Nothing Then Exit Function

        Dim FreeArea = clPageBreak.GetFreeArea
        ' Subtract returning Nothing means every selected cell lies inside the free area.
        If FreeArea IsNot Nothing AndAlso wbView.RangeSelection.Subtract(FreeArea) Is Nothing Then
            GetContext = Common.Context.FreeAreaExpanded
            Exit Function
        End If

        If wbView.RangeSelection Is Nothing Then    'fix for bug where non data rows are selected
            GetContext = Common.Context.Undefined
            Exit Function
        End If

        ' A selection that overlaps the free area without being a column-header selection keeps
        ' the row context.
        If RangeType() <> clReports.TypeOfRange.Columns AndAlso FreeArea IsNot Nothing AndAlso wbView.RangeSelection.Intersect(FreeArea) IsNot Nothing Then
            'Header
            GetContext = Common.Context.RowsExpanded
            Exit Function
        End If

        ' Column contexts are considered only on the first tab, for a one-area selection in row 0
        ' (or in any row when CellBased), outside the description columns.
        If RangeIsDescription() Then
            GetContext = Common.Context.RangeDescription
        ElseIf wbView.ActiveTabIndex = 0 _
            And wbView.RangeSelection.AreaCount = 1 _
            And (CellBased Or wbView.RangeSelection.Row = 0) _
            AndAlso Not ColumnDescs.ContainsValue(wbView.RangeSelection.Column) Then

            Dim ColumnInLanguage = False
            ' A column that appears in any language's description map is treated as rows, not as a
            ' column.
            For Each langlcid As Integer In ColumnDescLanguagesProgress.Keys
                If ColumnDescLanguagesProgress(langlcid).ContainsKey(wbView.RangeSelection.Column) Then
                    ColumnInLanguage = True
                    Exit For
                End If
            Next
            If ColumnInLanguage Then
                GetContext = Common.Context.RowsExpanded
                Exit Function
            End If

            ' The first column whose row-0 tag is known sets the context, and later columns must
            ' carry the same tag. Field and User columns may mix when CellBased is False. Any
            ' other mismatch resets to RowsExpanded and stops the loop, while unknown tags are
            ' skipped. Example: tags Field, User, Field give ColumnsField when CellBased is False,
            ' but RowsExpanded when it is True.
            For Col = wbView.RangeSelection.Column To wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
                If GetContext = Common.Context.RowsExpanded Then
                    Dim Text As String
                    Text = ExpandedWorksheet.Cells(0, Col).Text
                    If Text = "Expanded" Then
                        GetContext = Common.Context.ColumnsExpanded
                    ElseIf Text = "ExpandedField" Then
                        GetContext = Common.Context.ColumnsExpandedField
                    ElseIf Text = "Condensed" Then
                        GetContext = Common.Context.ColumnsCondensed
                    ElseIf Text = "Field" OrElse Text = "Minutes" Then
                        GetContext = Common.Context.ColumnsField
                    ElseIf Text = "User" Then
                        GetContext = Common.Context.ColumnsUser
                    End If
                Else
                    Dim Text As String
                    Text = ExpandedWorksheet.Cells(0, Col).Text
                    If Text = "Expanded" Then
                        If GetContext = Common.Context.ColumnsExpanded Then
                            Continue For
                        End If
                        GetContext = Common.Context.RowsExpanded
                        Exit For
                    ElseIf Text = "ExpandedField" Then
                        If GetContext = Common.Context.ColumnsExpandedField Then
                            Continue For
                        End If
                        GetContext = Common.Context.RowsExpanded
                        Exit For
                    ElseIf Text = "Condensed" Then
                        If GetContext = Common.Context.ColumnsCondensed Then
                            Continue For
                        End If
                        GetContext = Common.Context.RowsExpanded
                        Exit For
                    ElseIf Text = "Field" OrElse Text = "Minutes" Then
                        If GetContext = Common.Context.ColumnsField OrElse (GetContext = Common.Context.ColumnsUser AndAlso Not CellBased) Then
                            Continue For
                        End If
                        GetContext = Common.Context.RowsExpanded
                        Exit For
                    ElseIf Text = "User" Then
                        If GetContext = Common.Context.ColumnsUser OrElse (GetContext = Common.Context.ColumnsField AndAlso Not CellBased) Then
                            Continue For
                        End If
                        GetContext = Common.Context.RowsExpanded
                        Exit For
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Maps one column's row-0 tag to a context, defaulting to RowsExpanded for unknown tags. With
    ''' ReduceForMinutes, an Expanded column whose row-8 text contains "C" becomes ExpandedField. A
    ''' User column with "C" in row 8 whose row-7 text is a key of VarColsMinutes becomes Field. The
    ''' worksheet parameter hides the field of the same name.
    ''' </summary>
    Private Function GetContextOfCol(ByVal ExpandedWorksheet As IWorksheet, ByVal column As Integer, Optional ReduceForMinutes As Boolean = False) As Common.Context
        GetContextOfCol = Common.Context.RowsExpanded
        Select Case ExpandedWorksheet.Cells(0, column).Text
            Case "Expanded"
                If ReduceForMinutes AndAlso ExpandedWorksheet.Cells(8, column).Text.Contains("C") Then
                    Return Common.Context.ColumnsExpandedField
                End If
                Return Common.Context.ColumnsExpanded
            Case "ExpandedField"
                Return Common.Context.ColumnsExpandedField
            Case "Condensed"
                Return Common.Context.ColumnsCondensed
            Case "Field", "Minutes"
                Return Common.Context.ColumnsField
            Case "User"
                If ReduceForMinutes AndAlso ExpandedWorksheet.Cells(8, column).Text.Contains("C") AndAlso VarColsMinutes.ContainsKey(ExpandedWorksheet.Cells(7, column).Text) Then
                    Return Common.Context.ColumnsField
                End If
                Return Common.Context.ColumnsUser
        End Select
    End Function

    ''' <summary>
    ''' Any sheet other than the main report gives HeaderSheet. For the main report, each area must
    ''' start no lower than FirstRowInExpanded + 2 and reach the end of the used range. When every
    ''' area passes, the loop ends with iArea equal to AreaCount, which marks full-height
    ''' selections. Example: with FirstRowInExpanded 5 and a used range of rows 0 to 99, an area of
    ''' 97 rows from row 3 passes, since 3 ≤ 7 and 3 + 97 = 100.
    ''' </summary>
    Private Function RangeType() As TypeOfRange
        Dim rng As IRange = wbView.RangeSelection

        If Header = EHeader.MainReport Then

            Dim iArea As Integer
            For iArea = 0 To rng.AreaCount - 1
                Dim area As IRange = rng.Areas(iArea)
                If area.Row > FirstRowInExpanded + 2 OrElse area.Row + area.RowCount < rng.Worksheet.UsedRange.Row + rng.Worksheet.UsedRange.RowCount Then Exit For
            Next

            ' Full-height areas right of column 0 that are not whole rows count as column headers.
            ' A selection anchored at the top-left cell counts as the description header.
            If iArea >= rng.AreaCount And rng.Column > 0 AndAlso Not rng.IsEntireRows Then
                'headers are selected
                Return TypeOfRange.Columns
            ElseIf rng.Column = 0 And rng.Row = 0 Then
                'description header is selected
                Return TypeOfRange.Columns
            ElseIf rng.CellCount = 1 Then
                'cell in wb is selected
                Return TypeOfRange.CellInBoQ
            Else
                'multiple cells
                Return TypeOfRange.MultipleCells
                ' is tested in adapt menu
            End If
        Else
            Return TypeOfRange.HeaderSheet
        End If
    End Function

    ''' <summary>
    ''' True for a one-area, one-column selection in row 0 whose column appears among the values of
    ''' ColumnDescs or the keys of any language in ColumnDescLanguagesProgress.
    ''' </summary>
    Private Function RangeIsDescription() As Boolean
        Dim rng As IRange = wbView.RangeSelection
        If rng Is Nothing OrElse rng.AreaCount > 1 OrElse rng.ColumnCount > 1 OrElse rng.Row > 0 Then Return False

        If ColumnDescs.ContainsValue(rng.Column) Then Return True

        For Each langlcid As Integer In ColumnDescLanguagesProgress.Keys
            If ColumnDescLanguagesProgress(langlcid).ContainsKey(rng.Column) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Locates the summed table rows and the free area below them. Any exception during the scan
    ''' returns Nothing.
    ''' </summary>
    Private Function getLastRows() As RowInfo
        ' FreeAreaSize stays 1 when reading the estimate value or converting it to an integer
        ' throws.
        Dim FreeAreaSize As Integer = 1
        Try
            FreeAreaSize = CInt(estimate.GetInformationValue(UCase("FreeAreaSize"), False))
        Catch ex As Exception
        End Try

        'the last rows of the table are not summed up
        Try
            ' There is no Exit For, so the last row with code 2 in column 16 wins and
            ' FirstRowInExpanded becomes the row just above it. With no such row, the field keeps
            ' its default.
            For i As Integer = HeaderRow1 To ExpandedWorksheet.UsedRange.RowCount - 1
                If DetailedValues(i, 16) IsNot Nothing AndAlso CInt(DetailedValues(i, 16).Number) = 2 Then
                    getLastRows.FirstRowInExpanded = i - 1
                End If
            Next

            ' A CurrentRowInexpanded of -1 means no fill position is set, so the last used row
            ' index is taken instead.
            getLastRows.LastRowInExpanded = If(FillVarsBase.CurrentRowInexpanded <> -1, FillVarsBase.CurrentRowInexpanded - 1, ExpandedWorksheet.UsedRange.RowCount - 1)


            ' FreeArea is set only when cell (2,228) of the condensed sheet holds a number. For
            ' example, a value of 40 gives 39 and then FreeArea 42. A FreeAreaSize of zero or less
            ' sets FreeArea to 0.
            If CondensedWorksheet.Cells(2, 228).ValueType = SpreadsheetGear.ValueType.Number Then
                Dim dblTempRowInExpanded As Integer = CondensedWorksheet.Cells(2, 228).Value - 1
                If FreeAreaSize > 0 Then

                    getLastRows.FreeArea = dblTempRowInExpanded + 3
                Else
                    getLastRows.FreeArea = 0
                End If
                getLastRows.FreeAreaSize = FreeAreaSize
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'also set vertical align top
    Friend Overrides Sub AdaptSpacing()
        Dim Spacing As Integer = ReportSettings.Spacing

        ' The sheet is unprotected for the height changes, protected again afterwards, and only
        ' then repaginated, after the new heights are in place.
        Unprotect()

        Dim LastRowInExpanded As Integer = If(FillVarsBase.CurrentRowInexpanded <> -1, FillVarsBase.CurrentRowInexpanded - 1, ExpandedWorksheet.UsedRange.RowCount - 1)

        ' Only rows whose column-15 code is 7 get a height of Spacing × 13 / 8, for example 13 for
        ' a Spacing of 8. Every other row keeps its height.
        For i As Integer = HeaderRow1 To LastRowInExpanded
            If DetailedValues(i, 15) IsNot Nothing AndAlso CInt(DetailedValues(i, 15).Number) = 7 Then
                ExpandedWorksheet.Cells(i, 0).EntireRow.RowHeight = Spacing * 13 / 8
            End If
        Next

        Protect()
        Repaginate(False, 0)


    End Sub


End Class
End Namespace
