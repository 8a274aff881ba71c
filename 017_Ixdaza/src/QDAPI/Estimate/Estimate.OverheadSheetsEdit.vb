Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Sheets of the overhead: kinds of sheets and of columns"

        ''' <summary>The workbooks the user API may lock (declared here, beside the members using it).</summary>
        Public Enum SelectWorkbook
            e_OverheadWB
            e_WBSWB
        End Enum

        ''' <summary>
        ''' What the check and the loading of the overhead found (declared here, beside the members
        ''' using it, as no other file declares it). 0 = no error.
        ''' </summary>
        Public Enum OverheadErrorNumber
            NoError = 0
            Error_Loading_Calculated_Quantity = 1
            Error_Loading_Calculated_CumulatedQuantity = 2
            Error_Loading_Fixed_Price_ProTransaction = 3
            Price_Per_Unit_Differs_From_Calculated_Price_Per_Unit = 4
            ErrorNonNumeric = 5
            WBSIsEmpty = 6
            SpecificationFieldContainsInvalidCharacters = 7
            InvalidNumberFormat = 8
            DuplicateItem = 12
        End Enum

        ''' <summary>Where the kind of a column added to a native sheet is written (row 8, zero-based).</summary>
        Friend Const ColumnKindRow As Integer = 8

        ''' <summary>True for a sheet made by the user (no kind in IV2, or not native; the hidden sheet of the labels, NAMES, is the program's).</summary>
        Public Shared Function IsUserSheet(Sheet As IWorksheet) As Boolean
            If Sheet Is Nothing Then Return False
            Return SheetKindOf(Sheet) = "" OrElse (SheetKindOf(Sheet) <> "NAMES" AndAlso Sheet.Cells(2, MarkerColumn).Text.Trim().ToUpperInvariant() <> "NATIVE")
        End Function

        ''' <summary>True for a native sheet the user may hide (every native sheet except the summary and the currencies).</summary>
        Public Shared Function IsHideableSheet(Sheet As IWorksheet) As Boolean
            If Sheet Is Nothing OrElse IsUserSheet(Sheet) Then Return False
            Dim kind = SheetKindOf(Sheet)
            Return kind <> "SUMMARY" AndAlso kind <> "CURRENCIES"
        End Function

        ''' <summary>True when columns may be added to a sheet (the native lists: kinds, lists, families...).</summary>
        Public Shared Function CanAddColumns(Sheet As IWorksheet) As Boolean
            Select Case SheetKindOf(Sheet)
                Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX", "FAMILIES", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>The last column of a native sheet that belongs to its layout (the columns after it were added).</summary>
        Public Shared Function GetLastNonRemovableColumn(Sheet As IWorksheet) As Integer
            Select Case SheetKindOf(Sheet)
                Case "MATERIAL" : Return 11
                Case "WORKFORCE" : Return 19
                Case "CURRENCIES" : Return 6
                Case "TIMEFRAMEM" : Return 5
                Case "TIMEFRAMEW" : Return 11
                Case Else : Return 1
            End Select
        End Function

        ''' <summary>The kind of a column of a native sheet (of its layout, or the one written for an added column).</summary>
        Public Function GetColumnKind(Sheet As IWorksheet, Column As Integer) As SortOfColumn
            If Sheet Is Nothing Then Return SortOfColumn.UnknownColumn
            Dim written As String = Sheet.Cells(ColumnKindRow, Column).Text.Trim()
            Dim parsed As SortOfColumn
            If written <> "" AndAlso [Enum].TryParse(written, True, parsed) Then Return parsed
            Select Case SheetKindOf(Sheet)
                Case "MATERIAL"
                    Select Case Column
                        Case 2, 4, 6 : Return SortOfColumn.COST
                        Case 3, 5 : Return SortOfColumn.FormulaDiscount
                        Case 8, 9 : Return SortOfColumn.Factor
                        Case 10 : Return SortOfColumn.price
                        Case 7, 11 : Return SortOfColumn.result
                    End Select
                Case "WORKFORCE"
                    Select Case Column
                        Case 4, 6, 17 : Return SortOfColumn.price
                        Case 13 : Return SortOfColumn.COST
                        Case 9, 15, 16 : Return SortOfColumn.Factor
                        Case 18 : Return SortOfColumn.price
                        Case 7, 8, 10, 11, 12, 14, 19 : Return SortOfColumn.result
                        Case 2, 3, 5 : Return SortOfColumn.OTHER
                    End Select
                Case "CURRENCIES"
                    If Column = 2 OrElse Column = 3 Then Return SortOfColumn.Factor
                    If Column >= 4 AndAlso Column <= 6 Then Return SortOfColumn.result
            End Select
            If Column <= 1 Then Return SortOfColumn.OTHER
            If Sheet.Cells(7, Column).Text <> "" Then Return SortOfColumn.UserDefined
            Return SortOfColumn.UnknownColumn
        End Function

        ''' <summary>Writes the kind of a column of a native sheet.</summary>
        Public Sub SetColumnKind(Sheet As IWorksheet, Column As Integer, Kind As SortOfColumn)
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            Sheet.Cells(ColumnKindRow, Column).Value = Kind.ToString()
            Sheet.Cells(ColumnKindRow, Column).Font.Color = Drawing.Color.White
            If wasProtected Then Sheet.Protect("")
        End Sub

        ''' <summary>True for a row of a native sheet that is not an item (a title: above the items, or an item row with a name and no code).</summary>
        Public Function RowIsAHeaderRow(Sheet As IWorksheet, Row As Integer) As Boolean
            If Sheet Is Nothing Then Return True
            If Row < FirstItemRow Then Return True
            If Row >= FirstItemRow + ItemRowCount(Sheet) Then Return True
            Return Sheet.Cells(Row, 0).Text.Trim() = "" AndAlso Sheet.Cells(Row, 1).Text.Trim() <> ""
        End Function

        ''' <summary>
        ''' Checks the added columns of a native sheet (every sheet when Nothing): a column naming a
        ''' field (row 7) the estimate no longer has loses its field.
        ''' </summary>
        Public Sub CheckReturnColumns(Sheet As IWorksheet)
            Dim sheets As IEnumerable(Of IWorksheet) = If(Sheet Is Nothing, GetOverheadWorkbook().Worksheets.Cast(Of IWorksheet)(), New IWorksheet() {Sheet})
            Dim definitions = LoadMinuteFieldDefinitions()
            For Each ws In sheets.ToList()
                If IsUserSheet(ws) OrElse Not CanAddColumns(ws) Then Continue For
                For c As Integer = GetLastNonRemovableColumn(ws) + 1 To GetLastColumn(ws)
                    Dim id As String = ws.Cells(7, c).Text.Trim()
                    If id = "" OrElse definitions.ContainsKey(id) Then Continue For
                    Dim wasProtected As Boolean = ws.ProtectContents
                    If wasProtected Then ws.Unprotect("")
                    ws.Cells(7, c).Value = Nothing
                    ws.Cells(ColumnKindRow, c).Value = SortOfColumn.INVALID_COLUMN.ToString()
                    If wasProtected Then ws.Protect("")
                Next
            Next
        End Sub

        ''' <summary>Inserts columns into a native sheet at InsertAt (after its layout) of a kind; returns the first inserted column.</summary>
        Public Function OvHInsertColumnsAndSets(Name As String, KindOfColumn As SortOfColumn, InsertAt As Integer, NrCols As Integer, Sheet As IWorksheet) As Integer
            If NrCols < 1 Then Return -1
            InsertAt = Math.Max(InsertAt, GetLastNonRemovableColumn(Sheet) + 1)
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            Sheet.Cells(0, InsertAt, 0, InsertAt + NrCols - 1).EntireColumn.Insert()
            For c As Integer = InsertAt To InsertAt + NrCols - 1
                Sheet.Cells(ColumnKindRow, c).Value = KindOfColumn.ToString()
                If Name <> "" Then Sheet.Cells(5, c).Value = Name
            Next
            If wasProtected Then Sheet.Protect("")
            Return InsertAt
        End Function

        ''' <summary>Shows the added columns of the native sheets, hides those of a hidden kind.</summary>
        Public Sub ShowHideInUserColumns(Workbook As IWorkbook, Optional Password As String = "", Optional ShowAll As Boolean = False)
            If Workbook Is Nothing Then Return
            For Each sheet As IWorksheet In Workbook.Worksheets
                If IsUserSheet(sheet) OrElse Not CanAddColumns(sheet) Then Continue For
                For c As Integer = GetLastNonRemovableColumn(sheet) + 1 To GetLastColumn(sheet)
                    Dim kind = GetColumnKind(sheet, c)
                    Dim hide As Boolean = Not ShowAll AndAlso (kind = SortOfColumn.ReturnfieldsHidden OrElse kind = SortOfColumn.UserDefinedHidden)
                    If sheet.Cells(0, c).EntireColumn.Hidden <> hide Then sheet.Cells(0, c).EntireColumn.Hidden = hide
                Next
            Next
        End Sub

        ''' <summary>Hides the rows of the total of the overhead minute in the native sheets when the estimate has no overhead minute.</summary>
        Public Sub ShowHideOverheadTaskRows(Optional Sheet As IWorksheet = Nothing)
            Dim sheets As IEnumerable(Of IWorksheet) = If(Sheet Is Nothing, GetOverheadWorkbook().Worksheets.Cast(Of IWorksheet)(), New IWorksheet() {Sheet})
            Dim hat As Boolean = Me.Hat
            For Each ws In sheets
                If IsUserSheet(ws) Then Continue For
                Dim last As Integer = GetLastRow(ws) + 6
                For r As Integer = FirstItemRow To last
                    If ws.Cells(r, MarkerColumn).Text = "TOTAL OVERHEAD TASK" Then ws.Cells(r, 0).EntireRow.Hidden = Not hat
                Next
            Next
        End Sub

        ''' <summary>Gives the rows of the items of a native sheet the outline level of their item (titles one level above).</summary>
        Public Sub AlignOutlinesInOptionsAnOverhead(Sheet As IWorksheet)
            If Sheet Is Nothing OrElse IsUserSheet(Sheet) Then Return
            For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(Sheet) - 1
                Dim level As Integer = If(RowIsAHeaderRow(Sheet, r), 1, 2)
                If Sheet.Cells(r, 0).EntireRow.OutlineLevel <> level Then Sheet.Cells(r, 0).EntireRow.OutlineLevel = level
            Next
        End Sub

        ''' <summary>Writes again the formulas of every native sheet of the overhead (items and totals).</summary>
        Public Sub BuildFormulasAcrossSheets()
            For Each sheet As IWorksheet In GetOverheadWorkbook().Worksheets
                If Not IsUserSheet(sheet) Then ApplyNativeSheetFormulas(sheet)
            Next
        End Sub

        ''' <summary>Makes the overhead follow the estimate: a sheet for each set of material or workforce, the currency of the estimate in CURRENCIES.</summary>
        Public Sub ConformOverheadSheetsToEstimate()
            Dim workbook = GetOverheadWorkbook()
            AddMissingSetSheets(workbook)
            For Each row As DataRow In GetDataTable("SELECT DISTINCT SetOfFields, 'MATERIAL' AS Kind FROM DataMinutesMT UNION SELECT DISTINCT SetOfFields, 'WORKFORCE' FROM DataMinutesWF").Rows
                Dim setOfFields As String = CStr(row("SetOfFields"))
                If setOfFields <> "" AndAlso SheetOfSetOfFields(workbook, setOfFields) Is Nothing Then AddOverheadSheetForSetOfFields(setOfFields, setOfFields, CStr(row("Kind")))
            Next
            For Each sheet In NativeSheetsOf(workbook, "CURRENCIES")
                If sheet.Cells(2, 5).Text.Trim() = "" Then sheet.Cells(2, 5).Value = GetMasterCurrency()
            Next
            BuildFormulasAcrossSheets()
        End Sub

        ''' <summary>
        ''' Gives every set of material or workforce defined in the estimate (its kind field in
        ''' MinColsDefinition) a sheet in the overhead workbook when it has none.
        ''' </summary>
        Friend Sub AddMissingSetSheets(workbook As IWorkbook)
            If workbook Is Nothing OrElse EstimateConnection Is Nothing Then Return
            For Each row As DataRow In GetDataTable("SELECT SetOfFields, MAX(SetOfFieldName) AS Name, MAX(HardColumnName) AS Hard FROM MinColsDefinition " &
                                                    "WHERE SetOfFields <> '' AND HardColumnName IN ('MaterialKindID', 'TimeKindID') GROUP BY SetOfFields").Rows
                Dim setOfFields As String = CStr(row("SetOfFields"))
                If SheetOfSetOfFields(workbook, setOfFields) IsNot Nothing Then Continue For
                Dim name As String = If(row("Name") Is DBNull.Value, "", CStr(row("Name")))
                AddSheetForSet(workbook, setOfFields, If(name = "", setOfFields, name), If(CStr(row("Hard")) = "MaterialKindID", "MATERIAL", "WORKFORCE"))
            Next
        End Sub

        ''' <summary>Adds to the overhead the sheet of a new set of material or workforce (other kinds of sets have no sheet).</summary>
        Friend Sub AddOverheadSheetForSetOfFields(setOfFields As String, name As String, kind As String)
            Dim upperKind As String = If(kind, "").ToUpperInvariant()
            If Not (upperKind.StartsWith("MAT") OrElse upperKind.StartsWith("WORK")) Then Return
            AddSheetForSet(GetOverheadWorkbook(), setOfFields, name, If(upperKind.StartsWith("MAT"), "MATERIAL", "WORKFORCE"))
        End Sub

        Private Sub AddSheetForSet(workbook As IWorkbook, setOfFields As String, name As String, kind As String)
            If SheetOfSetOfFields(workbook, setOfFields) IsNot Nothing Then Return
            Dim sheet = workbook.Worksheets.Add()
            BuildKindSheet(sheet, kind, setOfFields, UniqueSheetName(workbook, If(String.IsNullOrEmpty(name), setOfFields, name)))
            SetMightNeedRecalc()
        End Sub

        Private Shared Function UniqueSheetName(workbook As IWorkbook, wanted As String) As String
            Dim name As String = If(wanted.Length > 31, wanted.Substring(0, 31), wanted)
            Dim n As Integer = 2
            While workbook.Worksheets(name) IsNot Nothing
                Dim suffix As String = " (" & n & ")"
                name = If(wanted.Length + suffix.Length > 31, wanted.Substring(0, 31 - suffix.Length), wanted) & suffix
                n += 1
            End While
            Return name
        End Function

        ''' <summary>Renames a sheet of the overhead (a name already used gets a number); Key tells which sheet it stands for (kept in IV5).</summary>
        Public Sub ChangeOverheadSheetName(Sheet As IWorksheet, NewName As String, Optional Localized As Boolean = False, Optional Key As String = "", Optional AlsoTitle As Boolean = False)
            If Sheet Is Nothing OrElse String.IsNullOrEmpty(NewName) Then Return
            Dim invalid = {":"c, "\"c, "/"c, "?"c, "*"c, "["c, "]"c}
            Dim clean As String = New String(NewName.Select(Function(c) If(invalid.Contains(c), "_"c, c)).ToArray())
            If Not String.Equals(Sheet.Name, clean, StringComparison.OrdinalIgnoreCase) Then Sheet.Name = UniqueSheetName(Sheet.Workbook, clean)
            If Key <> "" Then Sheet.Cells(4, MarkerColumn).Value = Key
            If AlsoTitle Then Sheet.Cells(0, 0).Value = clean.ToUpper(CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>Merges the titles of the added columns (row 4) that have the same name.</summary>
        Public Shared Sub MergeTitles(Sheet As IWorksheet)
            If Sheet Is Nothing Then Return
            Dim last As Integer = GetLastColumn(Sheet)
            Dim start As Integer = -1
            For c As Integer = 0 To last + 1
                Dim text As String = If(c <= last, Sheet.Cells(4, c).Text, "")
                If start >= 0 AndAlso (c > last OrElse text <> Sheet.Cells(4, start).Text OrElse text = "") Then
                    If c - 1 > start Then Sheet.Range(4, start, 4, c - 1).Merge()
                    start = -1
                End If
                If start < 0 AndAlso text <> "" Then start = c
            Next
        End Sub

        ''' <summary>Unmerges the titles of the columns (rows 0 to 10).</summary>
        Public Shared Sub UnmergeTitles(Sheet As IWorksheet)
            If Sheet Is Nothing Then Return
            Sheet.Range(0, 0, FirstItemRow - 1, Math.Max(GetLastColumn(Sheet), 1)).UnMerge()
        End Sub

        ''' <summary>Inserts a sheet of cash data (CASHDATA) after a sheet; returns it.</summary>
        Public Function InsertCashDataSheet(AfterSheet As IWorksheet) As IWorksheet
            BusyInsertingSheetInOverhead = True
            Try
                Dim workbook = If(AfterSheet Is Nothing, GetOverheadWorkbook(), AfterSheet.Workbook)
                Dim sheet = workbook.Worksheets.Add()
                sheet.Name = UniqueSheetName(workbook, "Cash data")
                MarkNativeSheet(sheet, "CASHDATA", "")
                sheet.Cells("A1").Value = "CASH DATA"
                ' the second month column (J, T once the engine puts its columns before it, copied to the later ones) holds the month after the one to its left
                sheet.Cells("J5").Formula = "=YEAR(I8+1)"
                sheet.Cells("J6").Formula = "=MONTH(I8+1)"
                If AfterSheet IsNot Nothing Then sheet.MoveAfter(AfterSheet)
                MustReFreshCashDataSheets = True
                Return sheet
            Finally
                BusyInsertingSheetInOverhead = False
            End Try
        End Function

        ''' <summary>True while a sheet is being inserted into the overhead (its events are not handled).</summary>
        Public Property BusyInsertingSheetInOverhead As Boolean

        ''' <summary>Removes the sheets of cash data from the overhead.</summary>
        Public Sub RemoveOverheadDatasheet()
            Dim workbook = GetOverheadWorkbook()
            For Each sheet In NativeSheetsOf(workbook, "CASHDATA")
                If workbook.Worksheets.Count > 1 Then sheet.Delete()
            Next
            SaveOverheadWorkbook()
        End Sub

        ''' <summary>Removes the names of the overhead that refer to items of the WBS (WBS_...).</summary>
        Public Sub RemoveAllOverheadToBoQRefs()
            Dim workbook = GetOverheadWorkbook()
            For i As Integer = workbook.Names.Count - 1 To 0 Step -1
                If workbook.Names(i).Name.StartsWith("WBS_", StringComparison.OrdinalIgnoreCase) Then workbook.Names(i).Delete()
            Next
        End Sub

        ''' <summary>Removes the names defined twice in the overhead (the first one is kept).</summary>
        Public Sub RemoveDoubleNamesInOverhead()
            Dim workbook = GetOverheadWorkbook()
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim doubles As New List(Of IName)
            For i As Integer = 0 To workbook.Names.Count - 1
                If Not seen.Add(workbook.Names(i).Name) Then doubles.Add(workbook.Names(i))
            Next
            For Each name In doubles
                name.Delete()
            Next
        End Sub

        ''' <summary>The address of a cell with its sheet ('Sheet'!$A$1), for a name referring to it.</summary>
        Public Function GetAddress(Cell As IRange) As String
            Return "'" & Cell.Worksheet.Name.Replace("'", "''") & "'!" & Cell.GetAddress(True, True, ReferenceStyle.A1, False, Nothing)
        End Function

        ''' <summary>Shows the zeros of the native sheets.</summary>
        Public Sub ensureNotZeroValuesDisplayedInNative(Workbook As IWorkbook)
            If Workbook Is Nothing Then Return
            For Each sheet As IWorksheet In Workbook.Worksheets
                If Not IsUserSheet(sheet) Then sheet.WindowInfo.DisplayZeros = True
            Next
        End Sub

        ''' <summary>Adds to the sheet CURRENCIES the currencies the workforce kinds and the rows of the minutes use (rate 1 until given).</summary>
        Public Sub AdaptCurrenciesInOverhead()
            Dim workbook = GetOverheadWorkbook()
            Dim used As New List(Of String)
            For Each sheet In NativeSheetsOf(workbook, "WORKFORCE")
                For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                    used.Add(sheet.Cells(r, 5).Text.Trim())
                Next
            Next
            For Each row As DataRow In GetDataTable("SELECT DISTINCT CurrencyMT AS C FROM DataMinutesMT UNION SELECT DISTINCT CurrencyPL FROM DataMinutesPL").Rows
                used.Add(CStr(row("C")))
            Next
            Dim rates = GetCurrencyRates()
            Dim missing As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For Each currency In used.Distinct(StringComparer.OrdinalIgnoreCase)
                If currency = "" OrElse String.Equals(currency, GetMasterCurrency(), StringComparison.OrdinalIgnoreCase) Then Continue For
                If CLng(Scalar("SELECT COUNT(*) FROM Currency WHERE UPPER(CurrencyID) = UPPER(@ID)", P("@ID", currency))) = 0 Then missing(currency) = 1
            Next
            If missing.Count > 0 Then WriteCurrencyRates(missing)
        End Sub

        ''' <summary>Makes sure the table SharingList exists (the kinds shared with child estimates).</summary>
        Public Sub CheckAndCreateSharingList()
            ExecSql("CREATE TABLE IF NOT EXISTS SharingList (ColumnID Nchar(80) NOT NULL DEFAULT '', KindID Nchar(15) NOT NULL DEFAULT '', Description Nvarchar(100) NOT NULL DEFAULT '', " &
                    "OutlineLevel Integer NOT NULL DEFAULT 1, OvhRow Integer NOT NULL DEFAULT 0)")
        End Sub

        ''' <summary>Tells whether the materials of a set are part of the prices (the sheet funds the prices: IK1 = 2).</summary>
        Public Sub SetMaterialIsPartOfPrices(SetOfFields As String, IsPartOfPrices As Boolean)
            SetSetOfFieldPartOfCost(SetOfFields, IsPartOfPrices)
        End Sub

        ''' <summary>Tells whether the workforce of a set is part of the prices.</summary>
        Public Sub SetWorkforceIsPartOfPrices(SetOfFields As String, IsPartOfPrices As Boolean)
            SetSetOfFieldPartOfCost(SetOfFields, IsPartOfPrices)
        End Sub

        Private Sub SetSetOfFieldPartOfCost(setOfFields As String, value As Boolean)
            Dim info = GetSetOfFieldInfo(setOfFields)
            If info.IsPartOfCost = value Then Return
            info.IsPartOfCost = value
            SetSetOfFieldInfo(setOfFields, info, True)
            SetMightNeedRecalc()
        End Sub

#End Region

#Region "Locks of the user API on workbooks"

        Private ReadOnly _UserAPILocks As New HashSet(Of SelectWorkbook)

        ''' <summary>True while the user API holds the overhead workbook (its protection is lifted).</summary>
        Public ReadOnly Property IsOverheadWorkbookProtectedThruUserAPI As Boolean
            Get
                Return _UserAPILocks.Contains(SelectWorkbook.e_OverheadWB)
            End Get
        End Property

        ''' <summary>Gives the user API a workbook to change: its sheets are unprotected. False when it is held already.</summary>
        Public Function GetUserAPILockOnWorkbook(Which As SelectWorkbook) As Boolean
            If Not _UserAPILocks.Add(Which) Then Return False
            If Which = SelectWorkbook.e_OverheadWB Then
                For Each sheet As IWorksheet In GetOverheadWorkbook().Worksheets
                    If sheet.ProtectContents Then sheet.Unprotect("")
                Next
            End If
            Return True
        End Function

        ''' <summary>Takes a workbook back from the user API: the native sheets are protected again and the overhead stored. False when it was not held.</summary>
        Public Function ReleaseUserAPILockOnWorkbook(Which As SelectWorkbook) As Boolean
            If Not _UserAPILocks.Remove(Which) Then Return False
            If Which = SelectWorkbook.e_OverheadWB Then
                Dim workbook = GetOverheadWorkbook()
                For Each sheet As IWorksheet In workbook.Worksheets
                    If Not IsUserSheet(sheet) Then sheet.Protect("")
                Next
                OverheadVerifyAndStore(workbook, Nothing, True, False)
            End If
            Return True
        End Function

#End Region

    End Class

End Namespace
