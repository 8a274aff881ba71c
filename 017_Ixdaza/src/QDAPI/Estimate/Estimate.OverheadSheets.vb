Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "The native sheets of the overhead: layout and formulas"

        ' Columns of a MATERIAL sheet (items from row 11):
        ' A kind, B name, C public cost (from the minutes), D average rebate, E cost after rebate,
        ' F negotiation, G net cost, H repartition, I relative margin, J absolute margin,
        ' K selling price, L repartition.
        ' Columns of a WORKFORCE sheet:
        ' A kind, B name, C unit, D hours per unit, E rate, F currency, G rate in the currency of the
        ' estimate, H gross time (unit, from the minutes), I gross time (hours), J efficiency,
        ' K net time (unit), L net time (hours), M repartition of times, N net cost,
        ' O repartition of costs, P relative margin, Q absolute margin, R selling rate,
        ' S selling price, T repartition.
        ' Columns of the sheet CURRENCIES (items from row 11): A currency, B name, C rate into the
        ' currency of the estimate, D inverse rate, E total in that currency (from the minutes),
        ' F total in the currency of the estimate, G repartition. F3 = the currency of the estimate.
        ' The column IQ of an item row keeps, for the formulas, the rate of its currency.

        Friend Const CurrencyRateHelperColumn As Integer = 250

        ''' <summary>A new overhead workbook with the native sheets of an estimate.</summary>
        Friend Function CreateDefaultOverheadWorkbook() As IWorkbook
            Dim workbook = Factory.GetWorkbookSet(CultureInfo.CurrentCulture).Workbooks.Add()
            Dim summary As IWorksheet = workbook.Worksheets(0)
            summary.Name = "Summary"
            BuildSummarySheet(summary)
            BuildCurrenciesSheet(workbook.Worksheets.Add())
            BuildKindSheet(workbook.Worksheets.Add(), "MATERIAL", "MATERIAL", "Material")
            BuildKindSheet(workbook.Worksheets.Add(), "WORKFORCE", "WORKFORCE", "Workforce")
            ' the other native sheets (their items are the user's) and the hidden templates of the sheets the program adds
            For Each name In {"Families", "Planner", "Manufacturers", "Suppliers", "User defined fields", "Custom columns"}
                Dim sheet As IWorksheet = workbook.Worksheets.Add()
                sheet.Name = name
                MarkNativeSheet(sheet, name.ToUpperInvariant(), "")
                sheet.Cells("A1").Value = name.ToUpperInvariant()
            Next
            For Each kind In {"MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"}
                Dim sheet As IWorksheet = workbook.Worksheets.Add()
                sheet.Name = kind.Replace(" ", "") & "_Template"
                sheet.Cells(1, MarkerColumn).Value = kind
                sheet.Cells(2, MarkerColumn).Value = "TEMPLATE"
                sheet.Visible = SheetVisibility.Hidden
            Next
            ' the hidden sheet of the labels the overhead's formulas show (NAMES), filled when the overhead is localized
            Dim names As IWorksheet = workbook.Worksheets.Add()
            names.Name = "QDV_Names"
            names.Cells(1, MarkerColumn).Value = "NAMES"
            names.Visible = SheetVisibility.Hidden
            workbook.Worksheets(0).Select()
            Return workbook
        End Function

        Private Shared Sub MarkNativeSheet(sheet As IWorksheet, kind As String, setOfFields As String)
            sheet.Cells(1, MarkerColumn).Value = kind
            sheet.Cells(2, MarkerColumn).Value = "NATIVE"
            sheet.Cells(3, MarkerColumn).Value = setOfFields
        End Sub

        Private Shared Sub SetTexts(sheet As IWorksheet, row As Integer, firstColumn As Integer, ParamArray texts As String())
            For i As Integer = 0 To texts.Length - 1
                sheet.Cells(row, firstColumn + i).Value = texts(i)
            Next
        End Sub

        Private Sub BuildSummarySheet(sheet As IWorksheet)
            MarkNativeSheet(sheet, "SUMMARY", "")
            sheet.Cells("B2").Value = "GLOBAL SETTINGS"
            sheet.Cells("B9").Value = "GENERAL BREAKDOWN"
            SetTexts(sheet, 10, 1, "ITEM", "COSTS", "FACTOR", "% OF SELLING PRICE", "SELLING PRICE")
            sheet.Cells("B12").Value = "Materials"
            sheet.Cells("B13").Value = "Workforce"
            sheet.Cells("B15").Value = "Total of the estimate"
            sheet.Cells("B17").Value = "Overhead"
            sheet.Cells("C17").Value = 0
            sheet.Cells("F17").Value = 0
            ' the overhead is typed by the user
            sheet.Cells("C17").Locked = False
            sheet.Cells("F17").Locked = False
            sheet.Cells("B19").Value = "Total"
            SetSummaryTotalFormulas(sheet)
            ' O3 the mode of calculation (1 overhead only, 2 overhead factors, 3 fixed factors,
            ' 4 calculated factors), O8 the mode last applied; Q3 = 1: no target price (its rows
            ' 20 to 22 hidden), 2: target price handled.
            sheet.Cells("O3").Value = 3
            sheet.Cells("O8").Value = 3
            sheet.Cells("Q3").Value = 1
            sheet.Range(19, 1, 21, 1).Rows.EntireRow.Hidden = True
        End Sub

        ''' <summary>The totals of the sheet SUMMARY: row 15 the estimate (rows 12 and 13), row 19 the total with the overhead of row 17 (cells the user set are kept).</summary>
        Private Shared Sub SetSummaryTotalFormulas(sheet As IWorksheet)
            sheet.Cells("C15").Formula = "=C12+C13"
            sheet.Cells("F15").Formula = "=F12+F13"
            If sheet.Cells("C19").Formula = "" Then sheet.Cells("C19").Formula = "=C15+C17"
            If sheet.Cells("F19").Formula = "" Then sheet.Cells("F19").Formula = "=F15+F17"
            If sheet.Cells("D19").Formula = "" Then sheet.Cells("D19").Formula = "=IFERROR(IF(C19<>0,F19/C19,0),0)"
            For Each r In {12, 13, 15, 17}
                sheet.Cells("D" & r).Formula = "=IF(C" & r & "=0,0,F" & r & "/C" & r & ")"
                sheet.Cells("E" & r).Formula = "=IF(F$19=0,0,F" & r & "/F$19)"
            Next
            sheet.Cells("E19").Formula = "=IF(F$19=0,0,F19/F$19)"
        End Sub

        Private Sub BuildCurrenciesSheet(sheet As IWorksheet)
            sheet.Name = "Currencies"
            MarkNativeSheet(sheet, "CURRENCIES", "")
            sheet.Cells("A1").Value = "CURRENCIES"
            sheet.Cells("E3").Value = "Currency of the estimate"
            sheet.Cells("F3").Value = GetMasterCurrency()
            MarkListCell(sheet.Cells("F3"))
            sheet.Cells("A5").Value = "CURRENCY"
            SetTexts(sheet, 5, 2, "Rate", "Inverse rate", "Total amount in currency", "Total amount", "Repartition")
            sheet.Cells(FirstItemRow + 2, MarkerColumn).Value = TotalCoreEstimateMarker
            ApplyNativeSheetFormulas(sheet)
        End Sub

        ''' <summary>Builds an empty MATERIAL or WORKFORCE sheet for a set of fields.</summary>
        Friend Sub BuildKindSheet(sheet As IWorksheet, kind As String, setOfFields As String, sheetName As String)
            Try
                sheet.Name = sheetName
            Catch ex As Exception
                ' A name already used: the workbook keeps its own name for the sheet.
            End Try
            MarkNativeSheet(sheet, kind, setOfFields)
            sheet.Cells("A1").Value = sheetName.ToUpperInvariant()
            ' E3 the kind by default; I3 of a WORKFORCE sheet the unit of the list (the hours per unit are in it)
            MarkListCell(sheet.Cells("E3"))
            Select Case kind
                Case "MATERIAL"
                    sheet.Cells("A5").Value = "MATERIAL ITEM"
                    SetTexts(sheet, 5, 2, "Public cost", "Average rebate", "Cost after rebate", "Negotiation", "Net cost", "Repartition", "Relative", "Absolute", "Selling price", "Repartition")
                Case "WORKFORCE"
                    sheet.Cells("A5").Value = "WORKFORCE ITEM"
                    sheet.Cells("I3").Value = "Hour"
                    MarkListCell(sheet.Cells("I3"))
                    SetTexts(sheet, 5, 2, "Unit", "Number of hours per unit", "Rate", "Currency", "Rate", "Gross time (unit)", "Gross time (hour)", "Efficiency",
                             "Net time (unit)", "Net time (hour)", "Repartition of times", "Net cost", "Repartition of costs", "Relative", "Absolute", "Rate", "Selling price", "Repartition")
            End Select
            ' One (empty) item row, then the total.
            sheet.Cells(FirstItemRow + 2, MarkerColumn).Value = TotalCoreEstimateMarker
            ApplyNativeSheetFormulas(sheet)
        End Sub

        ''' <summary>A cell the user fills from a list that a double click opens: a fill, a frame and a double bottom border.</summary>
        Private Shared Sub MarkListCell(cell As IRange)
            cell.Interior.ColorIndex = 19
            cell.Borders.LineStyle = LineStyle.Continuous
            cell.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
        End Sub

        ''' <summary>
        ''' Writes the defaults and formulas of the items and of the total of a native sheet (after
        ''' its items changed in number). Cells the user fills are given a value only when empty.
        ''' </summary>
        Friend Sub ApplyNativeSheetFormulas(sheet As IWorksheet)
            Dim kind = SheetKindOf(sheet)
            Dim count As Integer = ItemRowCount(sheet)
            If count = 0 Then Return
            Dim first As Integer = FirstItemRow + 1          ' Excel row of the first item
            Dim last As Integer = FirstItemRow + count       ' Excel row of the last item
            Dim total As Integer = last + 2                  ' Excel row of the total
            Dim totalRow As Integer = total - 1              ' zero-based
            Dim wasProtected As Boolean = sheet.ProtectContents
            If wasProtected Then sheet.Unprotect("")
            Select Case kind
                Case "MATERIAL"
                    For row As Integer = FirstItemRow To FirstItemRow + count - 1
                        Dim r As String = (row + 1).ToString(CultureInfo.InvariantCulture)
                        DefaultNumber(sheet, row, 2, 0)
                        DefaultNumber(sheet, row, 3, 0)
                        sheet.Cells(row, 4).Formula = "=C" & r & "*(1-D" & r & ")"
                        DefaultNumber(sheet, row, 5, 0)
                        sheet.Cells(row, 6).Formula = "=E" & r & "*(1-F" & r & ")"
                        sheet.Cells(row, 7).Formula = "=IF(G" & total & "=0,0,G" & r & "/G" & total & ")"
                        DefaultNumber(sheet, row, 8, 0)
                        DefaultNumber(sheet, row, 9, 0)
                        sheet.Cells(row, 10).Formula = "=G" & r & "*(1+I" & r & ")+J" & r
                        sheet.Cells(row, 11).Formula = "=IF(K" & total & "=0,0,K" & r & "/K" & total & ")"
                    Next
                    UnlockInputColumns(sheet, count, 0, 1, 3, 5, 8, 9)
                    sheet.Cells(totalRow, 1).Value = "Total"
                    For Each column In New String() {"C", "E", "G", "K"}
                        sheet.Range(column & total).Formula = "=SUM(" & column & first & ":" & column & last & ")"
                    Next
                Case "WORKFORCE"
                    For row As Integer = FirstItemRow To FirstItemRow + count - 1
                        Dim r As String = (row + 1).ToString(CultureInfo.InvariantCulture)
                        DefaultNumber(sheet, row, 3, 1)
                        DefaultNumber(sheet, row, 4, 0)
                        DefaultNumber(sheet, row, CurrencyRateHelperColumn, 1)
                        sheet.Cells(row, 6).Formula = "=E" & r & "*IQ" & r
                        DefaultNumber(sheet, row, 7, 0)
                        sheet.Cells(row, 8).Formula = "=H" & r & "*D" & r
                        DefaultNumber(sheet, row, 9, 1)
                        sheet.Cells(row, 10).Formula = "=H" & r & "*J" & r
                        sheet.Cells(row, 11).Formula = "=K" & r & "*D" & r
                        sheet.Cells(row, 12).Formula = "=IF(L" & total & "=0,0,L" & r & "/L" & total & ")"
                        sheet.Cells(row, 13).Formula = "=L" & r & "*G" & r
                        sheet.Cells(row, 14).Formula = "=IF(N" & total & "=0,0,N" & r & "/N" & total & ")"
                        DefaultNumber(sheet, row, 15, 0)
                        DefaultNumber(sheet, row, 16, 0)
                        sheet.Cells(row, 17).Formula = "=IF(L" & r & "=0,G" & r & "*(1+P" & r & "),S" & r & "/L" & r & ")"
                        sheet.Cells(row, 18).Formula = "=N" & r & "*(1+P" & r & ")+Q" & r
                        sheet.Cells(row, 19).Formula = "=IF(S" & total & "=0,0,S" & r & "/S" & total & ")"
                    Next
                    UnlockInputColumns(sheet, count, 0, 1, 2, 3, 4, 5, 9, 15, 16)
                    sheet.Cells(totalRow, 1).Value = "Total"
                    For Each column In New String() {"H", "I", "K", "L", "N", "S"}
                        sheet.Range(column & total).Formula = "=SUM(" & column & first & ":" & column & last & ")"
                    Next
                Case "CURRENCIES"
                    For row As Integer = FirstItemRow To FirstItemRow + count - 1
                        Dim r As String = (row + 1).ToString(CultureInfo.InvariantCulture)
                        DefaultNumber(sheet, row, 2, 1)
                        sheet.Cells(row, 3).Formula = "=IF(C" & r & "=0,0,1/C" & r & ")"
                        DefaultNumber(sheet, row, 4, 0)
                        sheet.Cells(row, 5).Formula = "=E" & r & "*C" & r
                        sheet.Cells(row, 6).Formula = "=IF(F" & total & "=0,0,F" & r & "/F" & total & ")"
                    Next
                    UnlockInputColumns(sheet, count, 0, 1, 2)
                    sheet.Cells(totalRow, 1).Value = "Total"
                    sheet.Range("F" & total).Formula = "=SUM(F" & first & ":F" & last & ")"
                    ' A rate typed in C is into the currency of the estimate (F3). When F3 changes, the
                    ' typed rates are kept in IN as rates into a fixed currency (times IN3, the rate of F3
                    ' there, 1 until it is known), and C takes the formula of the row under the items:
                    ' IN / IN3, written behind the VLOOKUP test by which 037 tells it from a typed rate.
                    Dim lookup As String = "VLOOKUP($F$3,$A$" & first & ":$IN$" & total & ",248,FALSE)"
                    sheet.Range("IN3").Formula = "=IF(ISNA(" & lookup & "),1,IF(" & lookup & "=0,1," & lookup & "))"
                    Dim below As IRange = sheet.Cells(totalRow - 1, 2)
                    below.Formula = "=IF(ISNA(" & lookup & "),IN" & total - 1 & ",IN" & total - 1 & "/$IN$3)"
                    below.NumberFormat = ";;;"
            End Select
            ImplementFormulasForNestedOutlines(sheet)
            If wasProtected Then sheet.Protect("")
        End Sub

        ''' <summary>Opens to the user the cells of the given columns in the item rows of a native sheet (the rows the program inserts take their format).</summary>
        Private Shared Sub UnlockInputColumns(sheet As IWorksheet, count As Integer, ParamArray columns As Integer())
            For Each column In columns
                sheet.Range(FirstItemRow, column, FirstItemRow + count - 1, column).Locked = False
            Next
        End Sub

        Private Shared Sub DefaultNumber(sheet As IWorksheet, row As Integer, column As Integer, value As Double)
            If sheet.Cells(row, column).Formula = "" Then sheet.Cells(row, column).Value = value
        End Sub

        ''' <summary>A number of a cell (0 when empty or not a number).</summary>
        Friend Shared Function CellNumber(sheet As IWorksheet, row As Integer, column As Integer) As Double
            Dim value = sheet.Cells(row, column).Value
            If value Is Nothing Then Return 0
            If TypeOf value Is Double Then Return CDbl(value)
            Dim number As Double
            If Double.TryParse(CStr(value), NumberStyles.Any, CultureInfo.CurrentCulture, number) Then Return number
            If Double.TryParse(CStr(value), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
            Return 0
        End Function

#End Region

    End Class

End Namespace
