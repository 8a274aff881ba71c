' Builds the time-frame worksheets and the header and total rows of the summary workbook.
' CreateOrGetTimeFrameSheet returns the sheet already tagged for a set of field and sheet kind.
' Otherwise it clones the TF_Template sheet, lays out one column per period (grouped with
' subtotals when subperiods exist) and stores the header-index-to-column map in PositionToCols for
' later filling. InsertHeader copies named two-row blocks into SumWorksheet at RowInGrid and
' advances it by two. Its state, kept between calls, expects a header, then content rows, then
' "Total". A "GrandTotal" sums the totals recorded since the last "MainHeader".
Imports LorsaTro.Common
Imports Microsoft.Office.Interop
Imports ProcessFunctions.PathsAndFiles
Imports SpreadsheetGear
Imports SpreadsheetGear.Charts
Imports LorsaTro.BridgeVecteur
Imports SystemFunctions.StringExt
Imports LorsaTro.My.Resources

Namespace Quick_Devis.NET
Partial Public Class frmSummary
    Inherits System.Windows.Forms.Form

    Private Sub SetNumberInSheet(row As Integer, column As Integer, value As Double)
        ' Magnitudes beyond 1e40 are written as #N/A instead of a number. For example, 1e41
        ' becomes =NA(), while 1e39 is stored as is.
        If value > 1.0E+40 OrElse value < -1.0E+40 Then
            SumValues.SetFormula(row, column, "=NA()")
            Return
        End If
        SumValues.SetNumber(row, column, value)
    End Sub

    Private Function CreateOrGetTimeFrameSheet(TimeFrameSetOfField As String, SheetId As TimeFrameSheet) As IWorksheet
        Dim TimeFrameSheet As IWorksheet = Nothing

        Try
            For Each Sheet As IWorksheet In SumWbook.Worksheets
                ' Sheets are found by the tags written into column 255, rows 0 and 1, further
                ' down. So a set of field gets one sheet per sheet kind, whatever the sheet's
                ' display name.
                If Sheet.Cells(0, 255).Text = TimeFrameSetOfField AndAlso Sheet.Cells(1, 255).Value = SheetId Then
                    Return Sheet
                End If
            Next

            ' The new sheet is always appended after the current last sheet.
            TimeFrameSheet = CType(SumWbook.Worksheets("TF_Template").CopyAfter(SumWbook.Worksheets(SumWbook.Worksheets.Count - 1)), IWorksheet)
            TimeFrameSheet.Visible = SpreadsheetGear.SheetVisibility.Visible

            Dim ColsByPeriod As New Dictionary(Of Integer, Integer)
            Dim SetOfFieldInfo As QDAPI.Estimate.SetOfFieldInfo = estimate.GetSetOfFieldInfo(TimeFrameSetOfField)
            Dim HeaderArray(,) As String = QDAPI.SetPlannerCols.GetTextValuesForRow(SetOfFieldInfo, QDAPI.Common.EShowInHeader.Period)

            ' One column per header row, plus one subtotal column per period when subperiods
            ' exist.
            Dim NumCol As Integer = HeaderArray.GetUpperBound(0) + 1
            If SetOfFieldInfo.SubPeriod <> QDAPI.EPeriod.None Then
                NumCol += SetOfFieldInfo.Periods
            End If

            If NumCol > 2 Then
                ' The template already has two data columns, B and C. Inserting NumCol-2 columns
                ' at C makes room for the rest, and the row 6 format of column B is copied across
                ' them. When NumCol is 2 or less, nothing is inserted.
                TimeFrameSheet.Cells(0, 2, 0, 2 + NumCol - 3).EntireColumn.Insert()
                TimeFrameSheet.Cells(6, 1).Copy(TimeFrameSheet.Cells(6, 2, 6, 2 + NumCol - 3))
            Else
                NumCol = 3
            End If

            Dim col As Integer = 1
            If SetOfFieldInfo.SubPeriod = QDAPI.EPeriod.None Then

                For i As Integer = 0 To HeaderArray.GetUpperBound(0)
                    TimeFrameSheet.Cells(2, col).Value = HeaderArray(i, 1)
                    TimeFrameSheet.Cells(2, col, 3, col).Merge()
                    ColsByPeriod.Add(i, col)
                    col += 1
                Next
                ' Row index 4 is spreadsheet row 5, so the total column sums B5 through the last
                ' period column.
                TimeFrameSheet.Cells(4, col).Formula = "=SUM(B5:" & QDAPI.Common.GetColumnAsLetters(col - 1) & "5)"
                TimeFrameSheet.Cells(0, col).EntireColumn.Font.Bold = True

            Else
                Dim LastPeriodId As String = ""
                Dim StartSumColNo As Integer = 1
                Dim ListColForFormula As String = ""
                For i As Integer = 0 To HeaderArray.GetUpperBound(0)
                    ' Header rows hold the period id in column 0 and the subperiod label in column
                    ' 1. A change of id closes the previous group before the new one starts.
                    If HeaderArray(i, 0) <> LastPeriodId Then
                        If (i > 0) Then
                            ' Example: with headers (P1,a), (P1,b) and (P2,a), columns B and C
                            ' hold P1. D holds =SUM(B5:C5), and the period columns get outline
                            ' level 2 so they can collapse under their subtotal.
                            TimeFrameSheet.Cells(4, col).Formula = "=SUM(" & QDAPI.Common.GetColumnAsLetters(StartSumColNo) & "5:" & QDAPI.Common.GetColumnAsLetters(col - 1) & "5)"
                            TimeFrameSheet.Cells(0, col).EntireColumn.Font.Bold = True
                            TimeFrameSheet.Cells(0, StartSumColNo, 0, col - 1).EntireColumn.OutlineLevel = 2
                            TimeFrameSheet.Cells(2, StartSumColNo, 2, col - 1).Merge()
                            ' ListColForFormula collects the subtotal cells, such as "=D5", for
                            ' the final grand-total column.
                            If ListColForFormula = "" Then
                                ListColForFormula = "=" & QDAPI.Common.GetColumnAsLetters(col) & "5"
                            Else
                                ListColForFormula &= "+" & QDAPI.Common.GetColumnAsLetters(col) & "5"
                            End If
                            TimeFrameSheet.Cells(2, col).Value = LastPeriodId
                            TimeFrameSheet.Cells(2, col, 3, col).Merge()
                            col += 1
                        End If
                        LastPeriodId = HeaderArray(i, 0)
                        StartSumColNo = col
                    End If

                    TimeFrameSheet.Cells(2, col).Value = HeaderArray(i, 0)
                    TimeFrameSheet.Cells(3, col).Value = HeaderArray(i, 1)
                    ColsByPeriod.Add(i, col)

                    col += 1
                Next
                ' The last group is closed after the loop in the same way. In the example, E holds
                ' P2 and F holds =SUM(E5:E5).
                TimeFrameSheet.Cells(4, col).Formula = "=SUM(" & QDAPI.Common.GetColumnAsLetters(StartSumColNo) & "5:" & QDAPI.Common.GetColumnAsLetters(col - 1) & "5)"
                TimeFrameSheet.Cells(0, col).EntireColumn.Font.Bold = True

                TimeFrameSheet.Cells(0, StartSumColNo, 0, col - 1).EntireColumn.OutlineLevel = 2
                TimeFrameSheet.Cells(2, StartSumColNo, 2, col - 1).Merge()
                If ListColForFormula = "" Then
                    ListColForFormula = "=" & QDAPI.Common.GetColumnAsLetters(col) & "5"
                Else
                    ListColForFormula &= "+" & QDAPI.Common.GetColumnAsLetters(col) & "5"
                End If
                TimeFrameSheet.Cells(2, col).Value = LastPeriodId
                TimeFrameSheet.Cells(2, col, 3, col).Merge()
                col += 1

                ' The column after the last subtotal adds up the subtotals. In the example, G gets
                ' =D5+F5.
                TimeFrameSheet.Cells(4, col).Formula = ListColForFormula
                TimeFrameSheet.Cells(0, col).EntireColumn.Font.Bold = True
            End If

            ' The finished total row, with its formulas and formatting, is copied onto the row
            ' below.
            TimeFrameSheet.Cells(4, 0).EntireRow.Copy(TimeFrameSheet.Cells(5, 0).EntireRow)

            TimeFrameSheet.Cells(0, 255).Value = TimeFrameSetOfField
            TimeFrameSheet.Cells(1, 255).Value = SheetId

            Dim varColName As String = VarColsMinutes(TimeFrameSetOfField & "_KindID").SetOfFieldNameL

            ' The sheet name joins the set of field with a localized suffix for the sheet kind.
            ' The title cell is formatted with the set-of-field label.
            Select Case SheetId
                Case frmSummary.TimeFrameSheet.TotalCost
                    TimeFrameSheet.Name = TimeFrameSetOfField & "_" & My.Resources.Resources.SummaryTotalCost
                    TimeFrameSheet.Cells(2, 0).Value = String.Format(My.Resources.Resources.SummaryTotalCost1, varColName)
                Case frmSummary.TimeFrameSheet.TotalCostForMaterial
                    TimeFrameSheet.Name = TimeFrameSetOfField & "_" & My.Resources.Resources.SummaryTotalMaterialCost
                    TimeFrameSheet.Cells(2, 0).Value = String.Format(My.Resources.Resources.SummaryTotalMaterialCost1, varColName)
                Case frmSummary.TimeFrameSheet.TotalCostForWorkForce
                    TimeFrameSheet.Name = TimeFrameSetOfField & "_" & My.Resources.Resources.SummaryTotalWorkforceCost
                    TimeFrameSheet.Cells(2, 0).Value = String.Format(My.Resources.Resources.SummaryTotalWorkforceCost1, varColName)
                Case frmSummary.TimeFrameSheet.TotalTime
                    TimeFrameSheet.Name = TimeFrameSetOfField & "_" & My.Resources.Resources.SummaryTotalTime
                    TimeFrameSheet.Cells(2, 0).Value = String.Format(My.Resources.Resources.SummaryTotalTime1, varColName)
                Case frmSummary.TimeFrameSheet.TotalQuantity
                    TimeFrameSheet.Name = TimeFrameSetOfField & "_" & My.Resources.Resources.SummaryTotalQuantity
                    TimeFrameSheet.Cells(2, 0).Value = String.Format(My.Resources.Resources.SummaryTotalQuantity1, varColName)
            End Select

            ' The column layout depends only on the set of field, so one map serves every sheet
            ' kind of that set. It is replaced when a sheet is rebuilt, but not updated when an
            ' existing sheet is returned.
            If PositionToCols.ContainsKey(TimeFrameSetOfField) Then
                PositionToCols.Item(TimeFrameSetOfField) = ColsByPeriod
            Else
                PositionToCols.Add(TimeFrameSetOfField, ColsByPeriod)
            End If

            Return TimeFrameSheet
        Catch ex As Exception
            ' On failure, the half-built sheet is removed, the error is reported and Nothing is
            ' returned, so callers must check for Nothing.
            If TimeFrameSheet IsNot Nothing Then TimeFrameSheet.Delete()
            MyError(ex, True)
            Return Nothing
        End Try

    End Function

    Private Sub InsertHeader(HeaderName As String, Optional SetOfField As String = "")
        ' These Static locals keep their values between calls. They tie each "Total" to the header
        ' that came before it.
        Static LastHeader As String = ""
        Static LastRow As Integer = 0
        Static LastContentHeaderList As New List(Of Integer)

        ' The named range is copied as a two-row, five-column block starting at column 0 of
        ' RowInGrid.
        SumWbook.Names(HeaderName).RefersToRange.Copy(SumWorksheet.Cells(CInt(RowInGrid), 0, CInt(RowInGrid + 1), 4))
        If HeaderName = "Total" Then
            If SetOfField <> "" Then
                Dim varColName As String = VarColsMinutes(SetOfField & "_KindID").SetOfFieldNameL()
                SumValues.SetText(CInt(RowInGrid), 0, String.Format(My.Resources.Resources.Summary_TotalSetOfField, SetOfField))
            Else
                SumValues.SetFormula(CInt(RowInGrid), 0, "=Totals_custom_columns")
            End If

            ' LastRow is the first row after the last header. If no content rows followed it, the
            ' range would run backwards. Stepping back one row sums the header's own second row
            ' instead, so the range stays valid.
            If LastRow = RowInGrid Then LastRow = LastRow - 1

            ' Spreadsheet rows are one-based. Example: header rows 10–11, content rows 12–14 and a
            ' total at row 15 give =SUM(B13:B15).
            SumValues.SetFormula(CInt(RowInGrid), 1, "=SUM(B" & (LastRow + 1).ToString() & ":B" & RowInGrid.ToString() & ")")
            ' Column C is summed only under a material header, and column E only under a workforce
            ' header.
            Select Case LastHeader
                Case "MaterialHeader"
                    SumValues.SetFormula(CInt(RowInGrid), 2, "=SUM(C" & (LastRow + 1).ToString() & ":C" & RowInGrid.ToString() & ")")
                Case "WorkforceHeader"
                    SumValues.SetFormula(CInt(RowInGrid), 4, "=SUM(E" & (LastRow + 1).ToString() & ":E" & RowInGrid.ToString() & ")")
            End Select
            LastContentHeaderList.Add(CInt(RowInGrid))

        ElseIf HeaderName = "GrandTotal" Then
            Dim Formula As String = ""
            For Each totalRow As Integer In LastContentHeaderList
                If (Formula <> "") Then
                    Formula = Formula & "+"
                End If
                ' Each recorded total row, being zero-based, becomes a reference one row lower in
                ' A1 style, e.g. row 15 becomes B16.
                Formula = Formula & "B" & (totalRow + 1).ToString()
            Next

            ' With no totals since the last "MainHeader", the grand total is the constant 0.
            If Formula = "" Then Formula = "=0" Else Formula = "=" & Formula
            SumValues.SetFormula(CInt(RowInGrid), 1, Formula)
        ElseIf HeaderName = "MainHeader" Then
            LastContentHeaderList.Clear()
        End If
        ' Every header block takes two rows, whatever its kind.
        RowInGrid += 2

        ' A "Total" leaves LastHeader and LastRow alone. A later "Total" without a new header in
        ' between therefore sums from the same start row.
        If HeaderName <> "Total" Then
            LastHeader = HeaderName
            LastRow = RowInGrid
        End If
    End Sub

End Class
End Namespace
