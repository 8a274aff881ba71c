Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "The overhead workbook (kept in Environ as #OVERHEAD#, one per version)"

        ' The overhead workbook holds the native sheets of the estimate: SUMMARY, CURRENCIES, one
        ' MATERIAL or WORKFORCE sheet per set of fields, LIST BOX sheets... A native sheet tells its
        ' kind in IV2, "NATIVE" in IV3 and its set of fields (or list) in IV4. Its items (kinds,
        ' currencies, list entries) start at row 11 (zero-based); the row after them (col IV) says
        ' "TOTAL CORE ESTIMATE". Users may add sheets of their own (no kind in IV2).

        Friend Const OverheadBlobID As String = "#OVERHEAD#"
        ''' <summary>The first row of the items of a native sheet (zero-based).</summary>
        Friend Const FirstItemRow As Integer = 11
        ''' <summary>The column of the markers (IV).</summary>
        Friend Const MarkerColumn As Integer = 255
        Friend Const TotalCoreEstimateMarker As String = "TOTAL CORE ESTIMATE"

        Private ReadOnly _OverheadWorkbooks As New Dictionary(Of Integer, IWorkbook)

        ''' <summary>Raised when the overhead workbook was written into the estimate.</summary>
        Public Event OverheadSaved()

        ''' <summary>
        ''' The overhead workbook of a version (-1 = the current one). It is read from the estimate
        ''' the first time; an estimate without one gets the default workbook.
        ''' </summary>
        Public Function GetOverheadWorkbook(Optional Version As Integer = -1) As IWorkbook
            Dim versionNumber As Integer = If(Version < 0, ProgressStatement, Version)
            Dim workbook As IWorkbook = Nothing
            If _OverheadWorkbooks.TryGetValue(versionNumber, workbook) Then Return workbook
            Dim data = GetBlobFromEnviron(OverheadBlobID, versionNumber, False)
            If data IsNot Nothing AndAlso data.Length > 0 Then
                workbook = Factory.GetWorkbookSet(CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(data)
            Else
                workbook = CreateDefaultOverheadWorkbook()
            End If
            workbook.FullName = "Overhead"
            _OverheadWorkbooks(versionNumber) = workbook
            ' Sets of material or workforce added since (SetOfFieldAdd) get their sheet.
            If versionNumber = ProgressStatement Then AddMissingSetSheets(workbook)
            Return workbook
        End Function

        ''' <summary>Replaces the overhead workbook of the current version (in memory; SaveOverheadWorkbook writes it).</summary>
        Public Sub SetOverheadWorkbook(Workbook As IWorkbook)
            _OverheadWorkbooks(ProgressStatement) = Workbook
            SetMightNeedRecalc()
        End Sub

        ''' <summary>Writes the overhead workbook of the current version into the estimate.</summary>
        Public Sub SaveOverheadWorkbook()
            Dim workbook = GetOverheadWorkbook()
            SaveBlobToEnviron(OverheadBlobID, workbook.SaveToMemory(FileFormat.OpenXMLWorkbook), ProgressStatement, False)
            mustrecord = True
            RaiseEvent OverheadSaved()
        End Sub

        ''' <summary>Writes the overhead workbook of the current version into the estimate without telling the windows (after a calculation).</summary>
        Friend Sub StoreOverheadWorkbookSilently()
            Dim workbook As IWorkbook = Nothing
            If Not _OverheadWorkbooks.TryGetValue(ProgressStatement, workbook) Then Return
            SaveBlobToEnviron(OverheadBlobID, workbook.SaveToMemory(FileFormat.OpenXMLWorkbook), ProgressStatement, False)
        End Sub

        ''' <summary>Forgets the overhead workbooks kept in memory (they are read again from the estimate).</summary>
        Friend Sub ForgetOverheadWorkbooks()
            _OverheadWorkbooks.Clear()
        End Sub

        ''' <summary>The native sheets of a kind (IV2) in a workbook.</summary>
        Friend Shared Function NativeSheetsOf(workbook As IWorkbook, kind As String) As List(Of IWorksheet)
            Dim result As New List(Of IWorksheet)
            If workbook Is Nothing Then Return result
            For Each sheet As IWorksheet In workbook.Worksheets
                If String.Equals(SheetKindOf(sheet), kind, StringComparison.OrdinalIgnoreCase) Then result.Add(sheet)
            Next
            Return result
        End Function

        ''' <summary>The kind of a sheet (IV2: MATERIAL, WORKFORCE, CURRENCIES...; "" for a sheet of the user).</summary>
        Friend Shared Function SheetKindOf(sheet As IWorksheet) As String
            If sheet Is Nothing Then Return ""
            Return sheet.Cells(1, MarkerColumn).Text.Trim().ToUpperInvariant()
        End Function

        ''' <summary>The set of fields (or list) of a native sheet (IV4).</summary>
        Friend Shared Function SheetSetOfFieldsOf(sheet As IWorksheet) As String
            Return sheet.Cells(3, MarkerColumn).Text.Trim()
        End Function

        ''' <summary>The native sheet of a set of fields (IV4), or Nothing.</summary>
        Friend Shared Function SheetOfSetOfFields(workbook As IWorkbook, setOfFields As String) As IWorksheet
            If workbook Is Nothing Then Return Nothing
            For Each sheet As IWorksheet In workbook.Worksheets
                If SheetKindOf(sheet) <> "" AndAlso sheet.Cells(2, MarkerColumn).Text <> "TEMPLATE" AndAlso
                   String.Equals(SheetSetOfFieldsOf(sheet), setOfFields, StringComparison.OrdinalIgnoreCase) Then Return sheet
            Next
            Return Nothing
        End Function

        ''' <summary>The rows of items of a native sheet (from row 11 to the row before the total).</summary>
        Public Function GetNbOfRows(Sheet As IWorksheet) As Integer
            Return ItemRowCount(Sheet)
        End Function

        Friend Shared Function ItemRowCount(sheet As IWorksheet) As Integer
            If sheet Is Nothing Then Return 0
            Dim last As Integer = Math.Max(sheet.UsedRange.Row + sheet.UsedRange.RowCount, FirstItemRow)
            For r As Integer = FirstItemRow To last
                If sheet.Cells(r, MarkerColumn).Text = TotalCoreEstimateMarker Then Return Math.Max(r - FirstItemRow - 1, 0)
            Next
            ' A sheet without a total: its items are the filled rows of column A.
            Dim count As Integer = 0
            While sheet.Cells(FirstItemRow + count, 0).Text <> ""
                count += 1
            End While
            Return count
        End Function

        ''' <summary>
        ''' Gives a native sheet NbOfRows rows of items: rows are inserted (with the formulas of the
        ''' first item) or removed before the total.
        ''' </summary>
        Public Sub SetNbOfRows(Sheet As IWorksheet, NbOfRows As Integer)
            If Sheet Is Nothing OrElse NbOfRows < 1 Then Return
            Dim current As Integer = ItemRowCount(Sheet)
            If current = NbOfRows Then Return
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            If NbOfRows > current Then
                Dim insertAt As Integer = FirstItemRow + current
                Sheet.Cells(insertAt, 0, insertAt + NbOfRows - current - 1, 0).EntireRow.Insert()
                If current > 0 Then
                    Dim template = Sheet.Cells(FirstItemRow, 0, FirstItemRow, MarkerColumn - 1)
                    For r As Integer = insertAt To insertAt + NbOfRows - current - 1
                        template.Copy(Sheet.Cells(r, 0, r, MarkerColumn - 1))
                        Sheet.Cells(r, 0).Value = Nothing
                        Sheet.Cells(r, 1).Value = Nothing
                    Next
                End If
            Else
                Sheet.Cells(FirstItemRow + NbOfRows, 0, FirstItemRow + current - 1, 0).EntireRow.Delete()
            End If
            If wasProtected Then Sheet.Protect("")
            SetMightNeedRecalc()
        End Sub

        ''' <summary>The last row used in a sheet (zero-based).</summary>
        Public Shared Function GetLastRow(Sheet As IWorksheet) As Integer
            If Sheet Is Nothing Then Return 0
            Dim used = Sheet.UsedRange
            Dim lastRow As Integer = used.Row + used.RowCount - 1
            ' The marker column does not count.
            For r As Integer = lastRow To 0 Step -1
                For c As Integer = 0 To Math.Min(used.Column + used.ColumnCount - 1, MarkerColumn - 1)
                    If Sheet.Cells(r, c).Formula <> "" Then Return r
                Next
            Next
            Return 0
        End Function

        ''' <summary>The last column used in a sheet (zero-based), the marker columns excepted.</summary>
        Public Shared Function GetLastColumn(Sheet As IWorksheet) As Integer
            If Sheet Is Nothing Then Return 0
            Dim used = Sheet.UsedRange
            Dim lastColumn As Integer = Math.Min(used.Column + used.ColumnCount - 1, MarkerColumn - 11)
            Dim lastRow As Integer = used.Row + used.RowCount - 1
            For c As Integer = lastColumn To 0 Step -1
                For r As Integer = 0 To lastRow
                    If Sheet.Cells(r, c).Formula <> "" Then Return c
                Next
            Next
            Return 0
        End Function

#End Region

#Region "The sheet CURRENCIES"

        ''' <summary>Writes rates of currencies into the sheet CURRENCIES (column C from row 11; new currencies get a row).</summary>
        Private Sub WriteCurrencyRatesIntoOverhead(rates As Dictionary(Of String, Double))
            For Each sheet In NativeSheetsOf(GetOverheadWorkbook(), "CURRENCIES")
                Dim wasProtected As Boolean = sheet.ProtectContents
                If wasProtected Then sheet.Unprotect("")
                For Each kvp In rates
                    If String.Equals(kvp.Key, GetMasterCurrency(), StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim count = ItemRowCount(sheet)
                    Dim row As Integer = -1
                    For r As Integer = FirstItemRow To FirstItemRow + count - 1
                        If String.Equals(sheet.Cells(r, 0).Text.Trim(), kvp.Key, StringComparison.OrdinalIgnoreCase) Then row = r
                    Next
                    If row < 0 Then
                        ' The first empty item row, or a new one.
                        For r As Integer = FirstItemRow To FirstItemRow + count - 1
                            If sheet.Cells(r, 0).Text.Trim() = "" Then
                                row = r
                                Exit For
                            End If
                        Next
                        If row < 0 Then
                            SetNbOfRows(sheet, count + 1)
                            row = FirstItemRow + count
                        End If
                        sheet.Cells(row, 0).Value = kvp.Key
                    End If
                    sheet.Cells(row, 2).Value = kvp.Value
                Next
                If wasProtected Then sheet.Protect("")
            Next
        End Sub

#End Region

    End Class

End Namespace
