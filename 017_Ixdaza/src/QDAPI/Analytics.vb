' Builds the tables the analytic reports read and passes them to Stimulsoft and Excel reports.
' GetAllAvailableFieldsInEstimate gathers the fields an estimate offers under prefixed lower-case
' keys: minute columns, WBS columns, global variables and overhead named ranges. A report's column
' names are matched back to those keys to learn which fields to fill. PopulateWBS lists the WBS
' items of a version on a sheet. CreateDataSource writes a header row, then one row per minute
' line of the tasks taken, reading the WBS values, global variables and range values once and
' reusing them on every row. The resulting files can be merged, spread over planner periods,
' copied into an Excel report's WBSData sheet, or set as the path of a Stimulsoft report's Excel
' database.
Imports System.Data
Imports System.IO
Imports SpreadsheetGear
Imports Stimulsoft.Report

Namespace QDAPI

    ''' <summary>
    ''' Data sources of the analytic reports: a table (sheet "WBSData", first row = the column names)
    ''' with one row per row of the minutes of the tasks taken, and the fields asked for: fields of
    ''' the WBS (column "_key_mnemonic", per level "_key_mnemonic_L1".."_L8" when split), fields of
    ''' the minutes (their mnemonic), global variables (their name) and named ranges of the
    ''' overhead ("sheet.range"). A report (Stimulsoft, or an Excel workbook with a sheet WBSData)
    ''' names the columns it needs; its flags are variables (Stimulsoft) or defined names (Excel):
    ''' QDV_GroupsMustBeCollapsed, QDV_RequiresAccurateSellingPrices, QDV_RequiresOverheadMinute,
    ''' QDV_RequiresDatabaseOfEstimate, QDV_InitialMacro.
    ''' </summary>
    Public Class clQDVAnalytics

        ''' <summary>
        ''' The type a data source column is written as. FormatOf maps the estimate's field formats
        ''' onto it, and CellValue converts each value by it before the value reaches a cell.
        ''' </summary>
        Public Enum FieldFormat
            [None] = -1
            dbString = 0
            dbDouble = 1
            dbDate = 2
            dbBoolean = 3
        End Enum

        ''' <summary>A field the estimate offers (minutes or WBS).</summary>
        Public Class ColumnInfo
            Public ColumnMnemonic As String = ""
            Public ColumnName As String = ""
            Public ParentName As String = ""
            Public FieldFormatMinutes As Ixdaza.CommonApi.FieldFormat = Ixdaza.CommonApi.FieldFormat.FldString
            ''' <summary>For a field of the WBS: what the column is.</summary>
            Public FieldFormatWBS As Common.TypeOfBoQColumn = Common.TypeOfBoQColumn.CoeffsAndValues
            ''' <summary>
            ''' Set for minute fields whose definition has a non-zero tree structure.
            ''' </summary>
            Public HasPotentiallyAStructure As Boolean
            ''' <summary>
            ''' For minute fields, set when the definition needs a sum or its sum type is Sum or
            ''' cumulativeSum. For WBS fields, set when the fifth part of the NativeWbsFields entry
            ''' is "1".
            ''' </summary>
            Public IsASumField As Boolean
            ''' <summary>For a field of the WBS: its key (the number in the column name "_key_mnemonic").</summary>
            Public KeyForWBS As Integer
            ''' <summary>A field computed only for the reports (its value is filled by ComputeTasksForReports).</summary>
            Public ReportOnlyField As Boolean
        End Class

        ''' <summary>A column of a data source.</summary>
        Public Class ReturnedColumnInfo
            Public Mnemonic As String = ""
            Public DisplayedName As String = ""
            Public Format As FieldFormat = FieldFormat.dbString
            Public IsASumField As Boolean
            ''' <summary>
            ''' Set by MatchColumn when the report asks for the column with a "_L" and digit suffix.
            ''' CreateDataSource then writes eight columns (Mnemonic_L1 to Mnemonic_L8) instead of
            ''' one.
            ''' </summary>
            Public MustSplitInto8Levels As Boolean
            ''' <summary>
            ''' Copied by MatchColumn from the matching available field.
            ''' </summary>
            Public IsSellingPriceDependent As Boolean
        End Class

        ''' <summary>A named range of a sheet of the overhead.</summary>
        Public Class OverheadNamedRange
            Public Name As String = ""
            Public SheetName As String = ""
            ''' <summary>
            ''' GetValidNamedRangesInOverhead fills this with the same text as SheetName.
            ''' </summary>
            Public LocalizedSheetName As String = ""
            ''' <summary>The kind of the sheet (its marker in IV2: SUMMARY, MATERIAL, WORKFORCE, ...).</summary>
            Public KindOfSheet As String = ""
            ''' <summary>
            ''' The address of the range on SheetName. CreateDataSource reads the value back with it
            ''' from the overhead workbook of the version.
            ''' </summary>
            Public RefersToRange As String = ""
        End Class

        ''' <summary>The check state of a field in the analytics window (kept as XML).</summary>
        <Serializable>
        Public Class SelectedFieldsStatus
            Public ID As String = ""
            Public UseEightLevels As Boolean
        End Class

        ''' <summary>What the analytics window gives the reports window.</summary>
        Public Class ItemDataSourceInfo
            Public FullFileName As String = ""
            Public Version As Integer
            Public SourceEstimate As String = ""
            Public HeadItem As String = ""
            Public DateOfIssue As Date
        End Class

        ''' <summary>
        ''' The sheet that holds the rows of a data source, both in merged files and in Excel
        ''' reports.
        ''' </summary>
        Public Const DataSheetName As String = "WBSData"
        ''' <summary>
        ''' Written in column 25 of every row PopulateWBS fills.
        ''' </summary>
        Public Const WordTake As String = "Take"
        Public Const WordIgnore As String = "Ignore"

        ''' <summary>
        ''' The estimate that every instance method queries: column definitions, BoQ tables, global
        ''' variables, overhead workbook and row values.
        ''' </summary>
        Private ReadOnly _Estimate As Estimate

        ''' <summary>The WBS sheet PopulateWBS filled.</summary>
        Public Property SelectedWorksheet As IWorksheet

        Public Sub New(ByVal Estimate As Estimate)
            _Estimate = Estimate
        End Sub

#Region "Fields offered"

        ' The native fields of the WBS: mnemonic, key, column of BoQ, number or text, sum.
        Private Shared ReadOnly NativeWbsFields As String() = {
            "WBS_Item|1|BoQLabel|T|0", "WBS_Description|2||T|0", "WBS_Unit|3|BoQUnit|T|0", "WBS_Quantity|4|BoQQuantity|N|0",
            "WBS_InternalQuantity|5|BoQInternalQuantity|N|0", "WBS_CostPerUnit|6|BOQPricePerUnit|N|0", "WBS_CostTotal|7|BOQTotalPrice|N|1",
            "WBS_SellingPriceBeforeCoeffPerUnit|8|BOQSellingPricePerUnit|N|0", "WBS_ResultingFactor|9|BOQCoeff|N|0",
            "WBS_SellingPricePerunit|10|BOQSPPerUnitAfterCoeffs|N|0", "WBS_SellingPriceTotal|11|BOQSPTotalAfterCoeffs|N|1",
            "WBS_CalculatedSellingPricePerUnit|12|BOQForcedSellingPricePerUnit|N|0", "WBS_CalculatedSellingPriceTotal|13|BOQForcedSellingTotalPrice|N|1",
            "WBS_MarketCoeff1|14|BOQCoCValue00|N|0", "WBS_MarketCoeff2|15|BOQCoCValue01|N|0", "WBS_MarketCoeff3|16|BOQCoCValue02|N|0",
            "WBS_MarketCoeff4|17|BOQCoCValue03|N|0", "WBS_MarketCoeff5|18|BOQCoCValue04|N|0", "WBS_Owner|19|BoQTheTaskOwner|T|0", "WBS_Level|20||N|0"}

        ''' <summary>The minute fields that hold selling prices (they need the selling prices computed).</summary>
        Private Shared ReadOnly SellingPriceHardColumns As String() = {"CalculatedSellingPricePerUnit", "LineSellingPricePerUnit", "LineSellingTotalPrice",
                                                                       "RealSellingPricePerUnitMT", "RealSellingPricePerUnitWF", "SellingPriceBeforeCoeffPerUnit"}

        ''' <summary>The minute fields computed only for the reports.</summary>
        Private Shared ReadOnly ReportOnlyColumns As String() = {"QuantityInMinutes", "QuantityInOptions", "EVALUATED_QUANTITY", "DEPTHLEVEL", "HAS_REFERENCE_IN_BOQ"}

        ''' <summary>
        ''' Offers each minute column definition that PivotTemplate accepts, keyed
        ''' case-insensitively by its column id. The names are localised to the current user
        ''' language. A field is flagged report-only when its hard column name is one of
        ''' ReportOnlyColumns.
        ''' </summary>
        Public Function GetAvailableFieldsInMinutes() As Dictionary(Of String, ColumnInfo)
            Dim result As New Dictionary(Of String, ColumnInfo)(StringComparer.OrdinalIgnoreCase)
            For Each cd In _Estimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "").Values
                ' Column definitions that are not pivot fields are left out, so they can never be
                ' matched to a report column.
                If Not PivotTemplate.IsPivotField(cd) Then Continue For
                result(cd.ColumnId) = New ColumnInfo With {.ColumnMnemonic = cd.ColumnId, .ColumnName = cd.ShownFieldNameL(LocaliseUserSettingsAPI.CurrentLanguage),
                    .ParentName = cd.SetOfFieldNameL(LocaliseUserSettingsAPI.CurrentLanguage), .FieldFormatMinutes = cd.FieldFormat,
                    .IsASumField = cd.NeedsSum OrElse cd.SumType = ColumnDefiner.ESumType.cumulativeSum OrElse cd.SumType = ColumnDefiner.ESumType.Sum,
                    .HasPotentiallyAStructure = cd.TreeStructure <> 0, .ReportOnlyField = ReportOnlyColumns.Contains(cd.HardColumnName, StringComparer.OrdinalIgnoreCase)}
            Next
            Return result
        End Function

        ''' <summary>
        ''' Offers the twenty native WBS fields with keys 1 to 20, then the free columns of the BoQ
        ''' with keys from 100 upwards. A free column whose id equals a native mnemonic (compared
        ''' without case) is skipped and does not use up a key. For example, "WBS_CostTotal" is
        ''' shown as "CostTotal" and "WBS_MarketCoeff1" as "MarketCoeff1".
        ''' </summary>
        Public Function GetAvailableFieldsInWBS() As Dictionary(Of String, ColumnInfo)
            Dim result As New Dictionary(Of String, ColumnInfo)(StringComparer.OrdinalIgnoreCase)
            For Each line In NativeWbsFields
                Dim f = line.Split("|"c)
                ' Each entry is split on "|" into mnemonic, key, BoQ column, N/T and sum flag. The
                ' shown name drops the "WBS_" prefix and turns underscores into spaces. "N" makes
                ' the field a double; anything else makes it a string.
                result(f(0)) = New ColumnInfo With {.ColumnMnemonic = f(0), .ColumnName = f(0).Substring(4).Replace("_", " "), .KeyForWBS = CInt(f(1)),
                                                    .FieldFormatWBS = Common.TypeOfBoQColumn.CoeffsAndValues, .IsASumField = f(4) = "1",
                                                    .FieldFormatMinutes = If(f(3) = "N", Ixdaza.CommonApi.FieldFormat.FldDouble, Ixdaza.CommonApi.FieldFormat.FldString)}
            Next
            ' Free columns are numbered in ColumnID order, so their keys depend on which free
            ' columns exist when the list is built.
            Dim key As Integer = 100
            ' The ESCAPE clause makes the underscore literal, so free column ids that begin with
            ' "_" are left out.
            For Each row As DataRow In _Estimate.GetDataTable("SELECT DISTINCT ColumnID FROM DataBoQFreeCols WHERE ColumnID NOT LIKE '\_%' ESCAPE '\' ORDER BY ColumnID").Rows
                Dim id = CStr(row(0))
                If result.ContainsKey(id) Then Continue For
                result(id) = New ColumnInfo With {.ColumnMnemonic = id, .ColumnName = id, .KeyForWBS = key, .FieldFormatWBS = Common.TypeOfBoQColumn.SuppColumn}
                key += 1
            Next
            Return result
        End Function

        ''' <summary>True when a column of the first sheet of a workbook holds numbers (below its 2 header rows).</summary>
        Public Shared Function IsNumericInColumn(ByVal Workbook As IWorkbook, ByVal Column As Integer) As Boolean
            If Workbook Is Nothing Then Return False
            Dim ws = Workbook.Worksheets(0)
            Dim found = False
            ' Rows 0 and 1 are headers, so scanning starts at row 2. Empty cells are ignored. One
            ' non-numeric value makes the result False. A column with only empty cells also gives
            ' False, because found stays False; for example the values 3, empty, 4.5 give True.
            For r = 2 To ws.UsedRange.RowCount - 1
                Dim v = ws.Cells(r, Column).Value
                If v Is Nothing OrElse CStr(v) = "" Then Continue For
                If Not IsNumeric(v) Then Return False
                found = True
            Next
            Return found
        End Function

        Public Function GetGlobalVariables(ByVal Version As Integer) As Dictionary(Of String, Estimate.GlobalVarInfo)
            ' Non-positive versions are passed to the estimate as -1. The other overhead readers
            ' below use the same mapping.
            Return _Estimate.GetGlobalVariables(If(Version <= 0, -1, Version))
        End Function

        ''' <summary>The named ranges of the sheets of the overhead (one cell each, or a range).</summary>
        Public Function GetValidNamedRangesInOverhead(ByVal Version As Integer) As List(Of OverheadNamedRange)
            Dim result As New List(Of OverheadNamedRange)
            Dim wb As IWorkbook = Nothing
            Try
                ' A failure to open the overhead workbook is logged, not raised, so the caller
                ' gets an empty list.
                wb = _Estimate.GetOverheadWorkbook(If(Version <= 0, -1, Version))
            Catch ex As Exception
                Common.WriteToLog("Named ranges of the overhead: " & ex.Message)
            End Try
            If wb Is Nothing Then Return result
            For i = 0 To wb.Names.Count - 1
                Dim n = wb.Names(i)
                Dim target As IRange = Nothing
                ' Names whose RefersToRange throws or yields Nothing (names that are not plain
                ' ranges) are skipped.
                Try
                    target = n.RefersToRange
                Catch
                End Try
                If target Is Nothing Then Continue For
                Dim ws = target.Worksheet
                ' KindOfSheet is the text of cell IV2 on the range's sheet, and LocalizedSheetName
                ' is set to the sheet name as is.
                result.Add(New OverheadNamedRange With {.Name = n.Name, .SheetName = ws.Name, .LocalizedSheetName = ws.Name,
                                                         .KindOfSheet = ws.Cells("IV2").Text, .RefersToRange = target.Address})
            Next
            ' The list is sorted by sheet name, then by range name, so it has a stable order for
            ' the caller.
            Return result.OrderBy(Function(o) o.SheetName).ThenBy(Function(o) o.Name).ToList()
        End Function

        ''' <summary>The column name of a named range of the overhead in a data source.</summary>
        Public Shared Function GetEnglishNativeNames(ByVal Range As OverheadNamedRange) As String
            ' The data source column name of a range, for example a range "Margin" on sheet
            ' "Summary" gives "Summary.Margin". ApiFields relies on the dot to tell these columns
            ' apart from minute fields.
            Return Range.SheetName & "." & Range.Name
        End Function

        ''' <summary>
        ''' The order of the checks matters. Date formats are tested first, then boolean, then text.
        ''' Every other format, numeric ones included, falls through to dbDouble.
        ''' </summary>
        Private Shared Function FormatOf(f As Ixdaza.CommonApi.FieldFormat) As FieldFormat
            If Estimate.IsDateFieldFormat(CInt(f)) Then Return FieldFormat.dbDate
            If f = Ixdaza.CommonApi.FieldFormat.FldBoolean Then Return FieldFormat.dbBoolean
            If Estimate.IsTextFieldFormat(CInt(f)) Then Return FieldFormat.dbString
            Return FieldFormat.dbDouble
        End Function

        ''' <summary>Every field a data source can hold, keyed "{Minutes}mnemonic", "{Wbs}_key_mnemonic", "{GlobalVariables}name", "{RangesFromOverhead}sheet.range" (lower case).</summary>
        Public Function GetAllAvailableFieldsInEstimate(ByVal Workbook As IWorkbook, ByVal Version As Integer) As Dictionary(Of String, ReturnedColumnInfo)
            ' The keys are lower-cased by hand because this dictionary uses the default,
            ' case-sensitive comparer. MatchColumn lower-cases its lookups the same way.
            Dim result As New Dictionary(Of String, ReturnedColumnInfo)
            For Each c In GetAvailableFieldsInMinutes().Values
                result(("{Minutes}" & c.ColumnMnemonic).ToLower()) = New ReturnedColumnInfo With {.Mnemonic = c.ColumnMnemonic, .DisplayedName = c.ColumnName, .Format = FormatOf(c.FieldFormatMinutes), .IsASumField = c.IsASumField}
            Next
            For Each c In GetAvailableFieldsInWBS().Values
                ' A WBS field's mnemonic carries its key, for example key 7 and "WBS_CostTotal"
                ' give "_7_WBS_CostTotal". Its key in the dictionary is "{wbs}_7_wbs_costtotal".
                Dim m = "_" & c.KeyForWBS & "_" & c.ColumnMnemonic
                result(("{Wbs}" & m).ToLower()) = New ReturnedColumnInfo With {.Mnemonic = m, .DisplayedName = c.ColumnName, .Format = FormatOf(c.FieldFormatMinutes), .IsASumField = c.IsASumField}
            Next
            For Each v In GetGlobalVariables(Version).Values
                ' Global variables of type Double become dbDouble and those of type Date become
                ' dbDate. Every other type is written as a string.
                result(("{GlobalVariables}" & v.VarName).ToLower()) = New ReturnedColumnInfo With {.Mnemonic = v.VarName, .DisplayedName = v.VarName,
                    .Format = If(v.VarType = Estimate.EGlobalVarType.Double, FieldFormat.dbDouble, If(v.VarType = Estimate.EGlobalVarType.Date, FieldFormat.dbDate, FieldFormat.dbString))}
            Next
            For Each r In GetValidNamedRangesInOverhead(Version)
                Dim name = GetEnglishNativeNames(r)
                ' Overhead ranges are always offered as doubles, whatever the cells hold.
                result(("{RangesFromOverhead}" & name).ToLower()) = New ReturnedColumnInfo With {.Mnemonic = name, .DisplayedName = name, .Format = FieldFormat.dbDouble}
            Next
            Return result
        End Function

        ''' <summary>The minute fields whose values come from the calculation of the selling prices (and the fields computed from them).</summary>
        Public Function GetMinuteFieldsDependingOnCalcSellingProcess() As List(Of String)
            ' The seed is each column whose hard name is in SellingPriceHardColumns or that is
            ' part of the selling price per unit.
            Dim map = _Estimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "")
            Dim result As New List(Of String)
            For Each cd In map.Values
                If SellingPriceHardColumns.Contains(cd.HardColumnName, StringComparer.OrdinalIgnoreCase) OrElse cd.IsPartOfSellingPricePerUnit <> 0 Then result.Add(cd.ColumnId)
            Next
            ' Fields whose formulas use those fields depend on them too.
            Dim changed = True
            ' A fixed-point pass. A column joins when its formula contains "[id]" of a column
            ' already in the list. Passes repeat until one adds nothing. For example, if A is in
            ' the seed, B = "[A]*2" and C = "[B]+1", then B joins, and C joins in the same pass or
            ' the next one, depending on the enumeration order. The loop ends because each extra
            ' pass must add a new column, and there are finitely many.
            While changed
                changed = False
                For Each cd In map.Values
                    ' Columns already listed and columns without a formula cannot add anything, so
                    ' they are skipped.
                    If result.Contains(cd.ColumnId) OrElse cd.Formula = "" Then Continue For
                    If result.Any(Function(id) cd.Formula.IndexOf("[" & id & "]", StringComparison.OrdinalIgnoreCase) >= 0) Then
                        result.Add(cd.ColumnId)
                        changed = True
                    End If
                Next
            End While
            Return result
        End Function

        ''' <summary>The keys ("{Minutes}x", "{Wbs}x" in lower case) of the fields that depend on the selling prices.</summary>
        Public Shared Function ListToPredictTheUseOfSellingPrices(ByVal Fields As Dictionary(Of String, ReturnedColumnInfo), ByVal MinuteFields As List(Of String)) As List(Of String)
            Dim result As New List(Of String)
            ' A null MinuteFields list is read as empty, and the mnemonics are compared without
            ' case.
            Dim minutes As New HashSet(Of String)(If(MinuteFields, New List(Of String)), StringComparer.OrdinalIgnoreCase)
            For Each kvp In Fields
                Dim key = kvp.Key.ToLower()
                ' Minute keys are taken only when their mnemonic is in the list computed by
                ' GetMinuteFieldsDependingOnCalcSellingProcess.
                If key.StartsWith("{minutes}") AndAlso minutes.Contains(kvp.Value.Mnemonic) Then result.Add(key)
                ' WBS keys are judged by substring. For example, "{wbs}_11_wbs_sellingpricetotal"
                ' and "{wbs}_9_wbs_resultingfactor" are taken, while "{wbs}_7_wbs_costtotal" is
                ' not.
                If key.StartsWith("{wbs}") AndAlso (key.Contains("sellingprice") OrElse key.Contains("marketcoeff") OrElse key.Contains("resultingfactor")) Then result.Add(key)
                ' Global variables are taken when their lower-cased name contains "selling".
                If key.StartsWith("{globalvariables}") AndAlso key.Contains("selling") Then result.Add(key)
            Next
            Return result
        End Function

#End Region

#Region "WBS sheet"

        ''' <summary>
        ''' Fills a sheet with the WBS items of a branch (the whole WBS when RestrictToBranch is "" or
        ''' the root) of a version: from row 2 one row per item: column 0 its index (24 characters),
        ''' 1 = 1 for a task, 2 its level, 3 its quantity, 4 = 1 for an option, 24 its label and
        ''' description, 25 "Take". ItIsASubBranch tells whether a branch below the root was asked;
        ''' InternalQuantityOfTheBranch receives the quantity of the branch, MainBranchIsAnOption
        ''' whether it is an option. LastColumnInExpanded receives the last column written.
        ''' </summary>
        Public Sub PopulateWBS(ByVal RestrictToBranch As String, ByRef Wbs As IWorksheet, ByRef ItIsASubBranch As Boolean, ByRef Workbook As IWorkbook,
                               ByRef LastColumnInExpanded As Integer, ByVal Version As Integer, ByRef InternalQuantityOfTheBranch As Double, ByRef MainBranchIsAnOption As Boolean)
            ' When the caller passes no workbook or sheet, an invariant-culture workbook and its
            ' first sheet are created. Both are handed back through the ByRef parameters.
            If Workbook Is Nothing Then Workbook = Factory.GetWorkbookSet(Globalization.CultureInfo.InvariantCulture).Workbooks.Add()
            If Wbs Is Nothing Then Wbs = Workbook.Worksheets(0)
            Wbs.Cells.ClearContents()
            ' A non-positive Version stands for the estimate's current progress statement.
            Dim ver As Integer = If(Version <= 0, _Estimate.ProgressStatement, Version)
            Dim prefix As String = ""
            Dim branch = If(RestrictToBranch, "")
            ' Only a 24-character index whose significant level is above 1 counts as a sub-branch.
            ' An empty index, a shorter index or a top-level index lists the whole WBS.
            ItIsASubBranch = branch <> "" AndAlso branch.Length = 24 AndAlso Common.SignificantLevel(branch) > 1
            InternalQuantityOfTheBranch = 1
            MainBranchIsAnOption = False
            ' The significant part of the branch index becomes the LIKE prefix, so the query
            ' returns the branch item itself and everything below it.
            If ItIsASubBranch Then prefix = Common.SignificantPart(branch)
            Wbs.Cells(0, 0).Value = "ID"
            Wbs.Cells(0, 1).Value = "Task"
            Wbs.Cells(0, 2).Value = "Level"
            Wbs.Cells(0, 3).Value = "Quantity"
            Wbs.Cells(0, 4).Value = "Option"
            Wbs.Cells(0, 24).Value = "Item"
            Wbs.Cells(0, 25).Value = "Take"
            ' Row 1 is left empty and items start at row 2. This matches IsNumericInColumn, which
            ' skips the first two rows.
            Dim row = 2
            ' Only 24-character indexes with a non-negative screen position are listed, in screen
            ' order with the index as tie-breaker.
            For Each r As DataRow In _Estimate.GetDataTable("SELECT BoQHexIndex, BoQIsAMinute, BoQQuantity, BoQInternalQuantity, BoQIsAnOption, BoQLabel, BoQDataMemo FROM BoQ " &
                                                            "WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND LENGTH(BoQHexIndex) = 24 AND BoQHexIndex LIKE @Prefix ORDER BY BoQPosOnScreen, BoQHexIndex",
                                                            Estimate.P("@Version", ver), Estimate.P("@Prefix", prefix & "%")).Rows
                Dim hex = CStr(r("BoQHexIndex"))
                Dim level = Common.SignificantLevel(hex)
                Dim description As String = ""
                ' The description comes from the first task buffer of the memo blob. A memo that
                ' cannot be read leaves the description empty rather than failing the fill.
                Dim memo = TryCast(r("BoQDataMemo"), Byte())
                If memo IsNot Nothing Then
                    Try
                        Dim img = BlobManager.GetBoqTaskImage(memo)
                        If img IsNot Nothing AndAlso img.BoQTaskBuffer IsNot Nothing AndAlso img.BoQTaskBuffer.Length > 0 Then description = img.BoQTaskBuffer(0).Description
                    Catch
                    End Try
                End If
                ' The quantity and option flag of the branch are taken from its own row. A null
                ' quantity reads as 1, the same default used when no sub-branch was asked.
                If ItIsASubBranch AndAlso hex = branch Then
                    InternalQuantityOfTheBranch = CDbl(If(IsDBNull(r("BoQInternalQuantity")), 1, r("BoQInternalQuantity")))
                    MainBranchIsAnOption = CInt(If(IsDBNull(r("BoQIsAnOption")), 0, r("BoQIsAnOption"))) > 0
                End If
                Wbs.Cells(row, 0).Value = hex
                Wbs.Cells(row, 1).Value = If(CInt(If(IsDBNull(r("BoQIsAMinute")), 0, r("BoQIsAMinute"))) <> 0, 1, 0)
                Wbs.Cells(row, 2).Value = level
                Wbs.Cells(row, 3).Value = CDbl(If(IsDBNull(r("BoQQuantity")), 0, r("BoQQuantity")))
                Wbs.Cells(row, 4).Value = If(CInt(If(IsDBNull(r("BoQIsAnOption")), 0, r("BoQIsAnOption"))) > 0, 1, 0)
                ' The label is indented two spaces per level below the first, so a level-3 item
                ' gets four leading spaces before its label and description.
                Wbs.Cells(row, 24).Value = New String(" "c, Math.Max(0, level - 1) * 2) & CStr(If(IsDBNull(r("BoQLabel")), "", r("BoQLabel"))) & " " & description
                Wbs.Cells(row, 25).Value = WordTake
                row += 1
            Next
            ' Columns 5 to 23 stay empty, and 25 is the last column written.
            LastColumnInExpanded = 25
            SelectedWorksheet = Wbs
        End Sub

#End Region

#Region "Data source"

        ''' <summary>The values of the native WBS fields and free columns of the items of a version, by hex index.</summary>
        Friend Function WbsValues(version As Integer) As Dictionary(Of String, Dictionary(Of String, Object))
            ' Values are keyed by the native mnemonic ("WBS_CostTotal", not "_7_WBS_CostTotal")
            ' and by free column id. MnemonicOfWbsColumn turns data source column names back into
            ' these keys.
            Dim result As New Dictionary(Of String, Dictionary(Of String, Object))
            For Each r As DataRow In _Estimate.GetDataTable("SELECT * FROM BoQ WHERE ProgressStatementItBelongs = @Version AND LENGTH(BoQHexIndex) = 24", Estimate.P("@Version", version)).Rows
                Dim hex = CStr(r("BoQHexIndex"))
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each line In NativeWbsFields
                    Dim f = line.Split("|"c)
                    ' A native field is filled only when it has a BoQ column and the table has
                    ' that column. WBS_Description and WBS_Level, which have none, are set
                    ' separately below. Database nulls become Nothing.
                    If f(2) <> "" AndAlso r.Table.Columns.Contains(f(2)) Then values(f(0)) = If(IsDBNull(r(f(2))), Nothing, r(f(2)))
                Next
                values("WBS_Level") = Common.SignificantLevel(hex)
                Dim memo = TryCast(r("BoQDataMemo"), Byte())
                If memo IsNot Nothing Then
                    Try
                        Dim img = BlobManager.GetBoqTaskImage(memo)
                        If img IsNot Nothing AndAlso img.BoQTaskBuffer IsNot Nothing AndAlso img.BoQTaskBuffer.Length > 0 Then values("WBS_Description") = img.BoQTaskBuffer(0).Description
                    Catch
                    End Try
                End If
                ' RowID is kept under "#RowID" so the free-column rows, which refer to items by
                ' IDInBoQ, can be joined to the right item below.
                values("#RowID") = r("RowID")
                result(hex) = values
            Next
            Dim byRowID = result.ToDictionary(Function(kvp) CLng(kvp.Value("#RowID")), Function(kvp) kvp.Value)
            ' Free-column rows are read for every item and kept only when IDInBoQ is the RowID of
            ' one of the items read above.
            For Each r As DataRow In _Estimate.GetDataTable("SELECT IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat FROM DataBoQFreeCols").Rows
                Dim values As Dictionary(Of String, Object) = Nothing
                If byRowID.TryGetValue(CLng(r("IDInBoQ")), values) Then
                    ' The numeric value is used only when UseWhat is 0 (or null) and the text is
                    ' empty. Otherwise the text is kept. For example, UseWhat 0 with text "" and
                    ' number 12.5 gives 12.5, while UseWhat 1 gives the text even when it is
                    ' empty.
                    values(CStr(r("ColumnID"))) = If(CDbl(If(IsDBNull(r("UseWhat")), 0, r("UseWhat"))) = 0 AndAlso CStr(If(IsDBNull(r("TextValue")), "", r("TextValue"))) = "", r("NumericValues"), r("TextValue"))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Strips the key from a WBS column name. For example, "_7_WBS_CostTotal" has its second
        ''' underscore at position 2 and gives "WBS_CostTotal". A name without a leading underscore,
        ''' or without a second one, is returned unchanged.
        ''' </summary>
        Private Shared Function MnemonicOfWbsColumn(name As String) As String
            ' "_key_mnemonic" -> mnemonic
            If name.StartsWith("_") Then
                Dim second = name.IndexOf("_"c, 1)
                If second > 0 Then Return name.Substring(second + 1)
            End If
            Return name
        End Function

        ''' <summary>
        ''' Nothing and database nulls give Nothing, which leaves the cell empty.
        ''' </summary>
        Private Shared Function CellValue(v As Object, format As FieldFormat) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            Select Case format
                Case FieldFormat.dbDouble
                    ' For double columns, dates become OLE Automation numbers and numeric values
                    ' become Double. Anything else is kept as its string form rather than dropped.
                    If TypeOf v Is Date Then Return CDate(v).ToOADate()
                    Return If(IsNumeric(v), CDbl(v), CObj(CStr(v)))
                Case FieldFormat.dbDate
                    If TypeOf v Is Date Then Return v
                    ' For date columns, numbers above 2000000 are read as Julian day numbers.
                    ' Smaller numbers and other values are passed through unchanged.
                    If IsNumeric(v) AndAlso CDbl(v) > 2000000 Then Return Common.DateTimeFromJulianDay(CDbl(v))
                    Return v
                Case FieldFormat.dbBoolean
                    ' For boolean columns, a numeric value becomes True when it is non-zero, for
                    ' example "0" gives False and 2 gives True. Non-numeric values pass through.
                    If IsNumeric(v) Then Return CDbl(v) <> 0
                    Return v
                Case Else
                    Return CStr(v)
            End Select
        End Function

        ''' <summary>
        ''' Writes the data source into OutputSheet: the header row, then one row per row of the
        ''' minutes of every task of TasksToTake (a branch taken brings the tasks below it),
        ''' LinesToInclude adding rows for WBS items without their minutes. Returns "" when done, the
        ''' error otherwise. HeadItem receives the index of the head item, DateOfIssue the date.
        ''' </summary>
        Public Function CreateDataSource(ByRef HeadItem As String, ByRef DateOfIssue As Date, ByVal Wbs As IWorksheet,
                                         ByVal TasksToTake As List(Of Estimate.WBSInfoForAnalytics), ByVal LinesToInclude As List(Of Estimate.WBSInfoForAnalytics),
                                         ByVal OutputSheet As IWorksheet, ByVal WbsColumns As Dictionary(Of String, ReturnedColumnInfo),
                                         ByVal MinutesColumns As Dictionary(Of String, ReturnedColumnInfo), ByVal GlobalVariablesColumns As Dictionary(Of String, ReturnedColumnInfo),
                                         ByVal GroupsCollapsed As Boolean, ByVal SellingPricesComputed As Boolean, ByVal Ranges As List(Of OverheadNamedRange),
                                         ByVal Version As Integer, ByVal InternalQuantityOfTheBranch As Double, ByVal MainBranchIsAnOption As Boolean,
                                         Optional ByVal Progress As Object = Nothing, Optional ByVal WithEstimateColumns As Boolean = True, Optional ByVal EstimateName As String = "") As String
            Try
                If OutputSheet Is Nothing Then Return "No sheet to write the data source into."
                ' A MinValue date is replaced by the current time. Because the parameter is ByRef,
                ' the caller sees the date actually written.
                If DateOfIssue = Date.MinValue Then DateOfIssue = Date.Now
                Dim issued As Date = DateOfIssue
                ' Non-positive versions mean the current progress statement for the BoQ reads. The
                ' global variables and overhead reads instead map them to -1.
                Dim ver As Integer = If(Version <= 0, _Estimate.ProgressStatement, Version)
                WbsColumns = If(WbsColumns, New Dictionary(Of String, ReturnedColumnInfo))
                MinutesColumns = If(MinutesColumns, New Dictionary(Of String, ReturnedColumnInfo))
                GlobalVariablesColumns = If(GlobalVariablesColumns, New Dictionary(Of String, ReturnedColumnInfo))
                Ranges = If(Ranges, New List(Of OverheadNamedRange))
                ' The columns.
                Dim headers As New List(Of String)
                ' The headers must be written in the same order as writeRow's put calls: the
                ' optional estimate columns, HexID, LineNumber, IsOption, the WBS fields, the
                ' minute fields, the global variables, then the ranges. Any reordering misaligns
                ' every value.
                If WithEstimateColumns Then headers.AddRange({"Estimate", "DateOfIssue", "Version"})
                headers.AddRange({"HexID", "LineNumber", "IsOption"})
                For Each c In WbsColumns.Values
                    If c.MustSplitInto8Levels Then
                        ' A split WBS field takes eight adjacent columns, for example
                        ' "_7_WBS_CostTotal_L1" to "_7_WBS_CostTotal_L8".
                        For l = 1 To 8
                            headers.Add(c.Mnemonic & "_L" & l)
                        Next
                    Else
                        headers.Add(c.Mnemonic)
                    End If
                Next
                headers.AddRange(MinutesColumns.Values.Select(Function(c) c.Mnemonic))
                headers.AddRange(GlobalVariablesColumns.Values.Select(Function(c) c.Mnemonic))
                headers.AddRange(Ranges.Select(Function(r) GetEnglishNativeNames(r)))
                For i = 0 To headers.Count - 1
                    OutputSheet.Cells(0, i).Value = headers(i)
                Next
                ' The values that are the same on every row.
                Dim globals = GetGlobalVariables(Version)
                Dim rangeValues As New List(Of Object)
                ' Range values are read once from the overhead workbook and repeated on every row.
                ' A range that cannot be read gives Nothing, so its column stays empty.
                If Ranges.Count > 0 Then
                    Dim ovh = _Estimate.GetOverheadWorkbook(If(Version <= 0, -1, Version))
                    For Each r In Ranges
                        Dim v As Object = Nothing
                        Try
                            v = ovh.Worksheets(r.SheetName).Range(r.RefersToRange).Value
                        Catch
                        End Try
                        rangeValues.Add(v)
                    Next
                End If
                ' WBS values are keyed by 24-character index for the resolved version. The task
                ' expansion and the split-level lookups both use them.
                Dim wbsData = WbsValues(ver)
                Dim minuteNames = MinutesColumns.Values.Select(Function(c) c.Mnemonic).ToList()
                Dim outRow = 1
                ' Writes one output row at outRow and then moves to the next row. The put helper
                ' advances the column even for Nothing, so an empty value never shifts the columns
                ' that follow.
                Dim writeRow = Sub(hex As String, line As Integer, isOption As Boolean, minuteValues As Dictionary(Of String, Object))
                                   Dim col = 0
                                   Dim put = Sub(v As Object)
                                                 If v IsNot Nothing Then OutputSheet.Cells(outRow, col).Value = v
                                                 col += 1
                                             End Sub
                                   If WithEstimateColumns Then
                                       ' The estimate column holds EstimateName when it is given,
                                       ' otherwise the file name of the estimate without its
                                       ' extension.
                                       put(If(EstimateName <> "", EstimateName, Path.GetFileNameWithoutExtension(_Estimate.FullPathOnDisk)))
                                       put(issued)
                                       put(ver)
                                   End If
                                   put(hex)
                                   put(line)
                                   put(isOption)
                                   For Each c In WbsColumns.Values
                                       Dim mnemonic = MnemonicOfWbsColumn(c.Mnemonic)
                                       If c.MustSplitInto8Levels Then
                                           For l = 1 To 8
                                               Dim v As Object = Nothing
                                               If l <= Common.SignificantLevel(hex) Then
                                                   ' Each level takes three characters of the
                                                   ' significant part of the index. For level l, the
                                                   ' first l*3 characters are padded with "0" to 24 to
                                                   ' give the ancestor's index. For example, a level-3
                                                   ' item at l = 2 looks up the ancestor formed from
                                                   ' its first six characters. Levels beyond the item's
                                                   ' own level stay empty.
                                                   Dim ancestor = Common.SignificantPart(hex).Substring(0, l * 3).PadRight(24, "0"c)
                                                   Dim values As Dictionary(Of String, Object) = Nothing
                                                   If wbsData.TryGetValue(ancestor, values) Then values.TryGetValue(mnemonic, v)
                                               End If
                                               put(CellValue(v, c.Format))
                                           Next
                                       Else
                                           Dim v As Object = Nothing
                                           Dim values As Dictionary(Of String, Object) = Nothing
                                           If wbsData.TryGetValue(hex, values) Then values.TryGetValue(mnemonic, v)
                                           put(CellValue(v, c.Format))
                                       End If
                                   Next
                                   For Each c In MinutesColumns.Values
                                       Dim v As Object = Nothing
                                       ' Minute values are Nothing for WBS-only rows, so those
                                       ' rows carry no minute data.
                                       If minuteValues IsNot Nothing Then minuteValues.TryGetValue(c.Mnemonic, v)
                                       put(CellValue(v, c.Format))
                                   Next
                                   For Each c In GlobalVariablesColumns.Values
                                       Dim info As Estimate.GlobalVarInfo = Nothing
                                       put(If(globals.TryGetValue(c.Mnemonic, info), CellValue(info.Value, c.Format), Nothing))
                                   Next
                                   For Each v In rangeValues
                                       put(v)
                                   Next
                                   outRow += 1
                               End Sub
                ' The tasks taken: a branch brings the tasks below it.
                Dim tasks As New List(Of Estimate.WBSInfoForAnalytics)
                ' A task is kept as is. A branch brings every item whose index starts with its
                ' significant part, except itself, sorted by index and without duplicates. These
                ' items are marked as tasks, so sub-branches below it are queried for rows too,
                ' and they inherit the branch's option flag.
                For Each info In If(TasksToTake, New List(Of Estimate.WBSInfoForAnalytics))
                    If info.IsAMinute Then
                        tasks.Add(info)
                    Else
                        Dim prefix = Common.SignificantPart(info.HexID)
                        For Each below As String In wbsData.Keys.Where(Function(h) h.StartsWith(prefix) AndAlso h <> info.HexID).OrderBy(Function(h) h)
                            If tasks.Any(Function(t) t.HexID = below) Then Continue For
                            tasks.Add(New Estimate.WBSInfoForAnalytics With {.HexID = below, .IsAMinute = True, .IsOption = info.IsOption})
                        Next
                    End If
                Next
                ' The first task in the expanded list becomes the head item. With no tasks,
                ' HeadItem is left as the caller passed it.
                If tasks.Count > 0 Then HeadItem = tasks(0).HexID
                For Each info In tasks
                    ' Tasks whose index is not among the 24-character items of the version are
                    ' skipped and write no row.
                    If Not wbsData.ContainsKey(info.HexID) Then Continue For
                    Dim owner As String = info.HexID
                    Dim linked = _Estimate.Scalar("SELECT BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", Estimate.P("@Version", ver), Estimate.P("@Hex", info.HexID))
                    ' When the item is linked to a parent, the rows are read from the linked item.
                    ' The row still carries the task's own index.
                    If linked IsNot Nothing AndAlso Not IsDBNull(linked) AndAlso CStr(linked) <> "" Then owner = CStr(linked)
                    Dim columnValues As New Dictionary(Of String, Dictionary(Of Integer, Object))
                    For Each name In minuteNames
                        columnValues(name) = New Dictionary(Of Integer, Object)
                    Next
                    ' GetRowInfo fills each named dictionary by row position. The "LineNumber"
                    ' dictionary is added so its keys give the positions of all rows and its
                    ' values give the line numbers.
                    columnValues("LineNumber") = New Dictionary(Of Integer, Object)
                    Dim count = _Estimate.GetRowInfo(owner, -1, -1, columnValues, GroupsCollapsed, False, Not GroupsCollapsed, True, Estimate.KindAndNames.None, False, 0, True)
                    Dim positions = columnValues("LineNumber").Keys.OrderBy(Function(k) k).ToList()
                    ' A task without minute rows still gets one row, with line number 0 and no
                    ' minute values.
                    If positions.Count = 0 Then
                        writeRow(info.HexID, 0, info.IsOption > 0, Nothing)
                        Continue For
                    End If
                    ' Rows are written in ascending position. A minute field with no value at a
                    ' position is left out, so its cell stays empty.
                    For Each position In positions
                        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                        For Each name In minuteNames
                            Dim v As Object = Nothing
                            If columnValues(name).TryGetValue(position, v) Then values(name) = v
                        Next
                        writeRow(info.HexID, CInt(columnValues("LineNumber")(position)), info.IsOption > 0, values)
                    Next
                Next
                For Each info In If(LinesToInclude, New List(Of Estimate.WBSInfoForAnalytics))
                    If tasks.Any(Function(t) t.HexID = info.HexID) Then Continue For
                    writeRow(info.HexID, 0, info.IsOption > 0, Nothing)
                Next
                Return ""
            Catch ex As Exception
                ' Every failure is logged with its full details and returned as its message. An
                ' empty string means the data source was written.
                Common.WriteToLog("CreateDataSource: " & ex.ToString())
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' The same, asked with the parts of the estimate the report needs: the overhead minute, the
        ''' database of the estimate (their rows are added), and whether the option shown is the one
        ''' selected.
        ''' </summary>
        Public Function CreateDataSource(ByRef HeadItem As String, ByRef DateOfIssue As Date, ByVal Wbs As IWorksheet,
                                         ByVal TasksToTake As List(Of Estimate.WBSInfoForAnalytics), ByVal LinesToInclude As List(Of Estimate.WBSInfoForAnalytics),
                                         ByVal OutputSheet As IWorksheet, ByVal WbsColumns As Dictionary(Of String, ReturnedColumnInfo),
                                         ByVal MinutesColumns As Dictionary(Of String, ReturnedColumnInfo), ByVal GlobalVariablesColumns As Dictionary(Of String, ReturnedColumnInfo),
                                         ByVal GroupsCollapsed As Boolean, ByVal RequiresOverheadMinute As Boolean, ByVal RequiresDatabaseOfEstimate As Boolean,
                                         ByVal PresentSelectedOption As Boolean, ByVal Ranges As List(Of OverheadNamedRange),
                                         ByVal Version As Integer, ByVal InternalQuantityOfTheBranch As Double, ByVal MainBranchIsAnOption As Boolean,
                                         ByVal Progress As Object, ByVal EstimateName As String) As String
            ' The task list is copied before the two extra entries are added, so the caller's list
            ' is left unchanged.
            Dim tasks As New List(Of Estimate.WBSInfoForAnalytics)(If(TasksToTake, New List(Of Estimate.WBSInfoForAnalytics)))
            ' The overhead minute and the database of the estimate are added as tasks. They are
            ' written only if their indexes are among the BoQ items of the version.
            If RequiresOverheadMinute Then tasks.Add(New Estimate.WBSInfoForAnalytics With {.HexID = Common.OverheadMinuteIndex, .IsAMinute = True})
            If RequiresDatabaseOfEstimate Then tasks.Add(New Estimate.WBSInfoForAnalytics With {.HexID = Estimate.DatabaseOfEstimateIndex, .IsAMinute = True})
            ' This overload always asks for the estimate columns and passes True for
            ' SellingPricesComputed.
            Return CreateDataSource(HeadItem, DateOfIssue, Wbs, tasks, LinesToInclude, OutputSheet, WbsColumns, MinutesColumns, GlobalVariablesColumns,
                                    GroupsCollapsed, True, Ranges, Version, InternalQuantityOfTheBranch, MainBranchIsAnOption, Progress, True, EstimateName)
        End Function

        ''' <summary>
        ''' Merges data source files (the same columns, or more in later files) into one file: the
        ''' rows of each file one after the other. Returns Nothing when done (MergedFile receives the
        ''' file, added to TempFiles), otherwise the message and its title.
        ''' </summary>
        Public Shared Function MergeAllFiles(ByVal Files As List(Of String), ByRef MergedFile As String, ByVal TempFiles As List(Of String),
                                             ByVal Progress As frmEditableProgressPanel, ByVal ShowProgress As Boolean) As List(Of String)
            Try
                ' A null or empty list gives the message and its title "Merge" instead of a file.
                If Files Is Nothing OrElse Files.Count = 0 Then Return New List(Of String) From {"There is no data source to merge.", "Merge"}
                Dim target = Factory.GetWorkbookSet(Globalization.CultureInfo.InvariantCulture).Workbooks.Add()
                Dim ws = target.Worksheets(0)
                ws.Name = DataSheetName
                ' The merged header is the union of the column names of all files, compared
                ' without case, in the order they are first seen. For example, a file with A,B
                ' followed by one with B,C gives A,B,C. The second file's B lands in column 1 and
                ' its C in column 2.
                Dim columns As New List(Of String)
                Dim outRow = 1
                For Each f In Files
                    Dim source = Factory.GetWorkbookSet(Globalization.CultureInfo.InvariantCulture).Workbooks.Open(f)
                    ' The WBSData sheet is read when present, otherwise the first sheet.
                    Dim src = If(source.Worksheets(DataSheetName), source.Worksheets(0))
                    Dim used = src.UsedRange
                    Dim map As New List(Of Integer)
                    For c = 0 To used.ColumnCount - 1
                        Dim name = src.Cells(0, c).Text
                        Dim index = columns.FindIndex(Function(x) String.Equals(x, name, StringComparison.OrdinalIgnoreCase))
                        If index < 0 Then
                            columns.Add(name)
                            index = columns.Count - 1
                            ws.Cells(0, index).Value = name
                        End If
                        ' Maps each column of this file to its column in the merged sheet, so the
                        ' rows below can be copied across.
                        map.Add(index)
                    Next
                    ' Row 0 of each file is its header, so data rows from 1 on are appended after
                    ' the rows of earlier files. Columns a file lacks stay empty on its rows.
                    For r = 1 To used.RowCount - 1
                        For c = 0 To used.ColumnCount - 1
                            Dim v = src.Cells(r, c).Value
                            If v IsNot Nothing Then ws.Cells(outRow, map(c)).Value = v
                        Next
                        outRow += 1
                    Next
                    source.Close()
                Next
                ' The merged file gets a unique temporary .xlsx name. It is listed in TempFiles
                ' when a list is given.
                MergedFile = Path.Combine(Path.GetTempPath(), "QDVtemp_" & Guid.NewGuid().ToString("N") & ".xlsx")
                target.SaveAs(MergedFile, FileFormat.OpenXMLWorkbook)
                If TempFiles IsNot Nothing Then TempFiles.Add(MergedFile)
                Return Nothing
            Catch ex As Exception
                MergedFile = ""
                Return New List(Of String) From {ex.Message, "Merge"}
            End Try
        End Function

        ''' <summary>
        ''' A sheet of times per period of the planner: one row per row of the data source sheet of
        ''' the workbook, its time spread over the periods of the planner along the curve of the
        ''' field FieldForCurve. Returns "" when done.
        ''' </summary>
        Public Function CreateNewTimeSheetAccordingToPlanner(ByVal Workbook As IWorkbook, ByVal NameOfNewSheet As String, ByVal FilteringFields As List(Of String),
                                                             ByVal FieldToBreakdown As String, ByVal FieldForCurve As String, ByVal OnlyWorkingDays As Boolean,
                                                             ByVal FieldForDuration As String, ByVal Progress As Object, ByVal Granularity As Integer) As String
            Try
                ' Columns are located by their header text in row 0, without case. The breakdown
                ' field is required. A missing curve or duration field gives -1, and missing
                ' filter fields are dropped.
                Dim src = If(Workbook.Worksheets(DataSheetName), Workbook.Worksheets(0))
                Dim used = src.UsedRange
                Dim col = Function(name As String) As Integer
                              For c = 0 To used.ColumnCount - 1
                                  If String.Equals(src.Cells(0, c).Text, name, StringComparison.OrdinalIgnoreCase) Then Return c
                              Next
                              Return -1
                          End Function
                Dim valueCol = col(FieldToBreakdown)
                If valueCol < 0 Then Return "The field " & FieldToBreakdown & " is not in the data source."
                Dim curveCol = col(If(FieldForCurve, ""))
                Dim durationCol = col(If(FieldForDuration, ""))
                Dim filterCols = If(FilteringFields, New List(Of String)).Select(Function(f) col(f)).Where(Function(c) c >= 0).ToList()
                Dim ws = Workbook.Worksheets.Add()
                ws.Name = NameOfNewSheet
                ' The sheet has twelve period columns, "P1" to "P12", to the right of the copied
                ' filter columns.
                Dim periods = 12
                For i = 0 To filterCols.Count - 1
                    ws.Cells(0, i).Value = src.Cells(0, filterCols(i)).Text
                Next
                For p = 1 To periods
                    ws.Cells(0, filterCols.Count + p - 1).Value = "P" & p
                Next
                For r = 1 To used.RowCount - 1
                    For i = 0 To filterCols.Count - 1
                        ws.Cells(r, i).Value = src.Cells(r, filterCols(i)).Value
                    Next
                    ' A non-numeric amount is spread as 0.
                    Dim amount = If(IsNumeric(src.Cells(r, valueCol).Value), CDbl(src.Cells(r, valueCol).Value), 0)
                    Dim n = periods
                    ' The duration sets how many periods the amount is spread over, kept between 1
                    ' and 12. For example, 20 gives 12 and 0 gives 1. Without a numeric duration
                    ' all 12 periods are used.
                    If durationCol >= 0 AndAlso IsNumeric(src.Cells(r, durationCol).Value) Then n = Math.Max(1, Math.Min(periods, CInt(src.Cells(r, durationCol).Value)))
                    Dim dataRead As Boolean
                    ' FillPeriods spreads the amount along the curve named in the row's curve
                    ' cell, or with an empty curve name when there is no curve column. Each value
                    ' it returns goes into the next period column.
                    Dim values = _Estimate.EsClReadCurves.FillPeriods(_Estimate, amount, If(curveCol >= 0, src.Cells(r, curveCol).Text, ""), n, 1, 1, dataRead)
                    For p = 0 To values.Length - 1
                        ws.Cells(r, filterCols.Count + p).Value = values(p)
                    Next
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

#End Region

#Region "Reports"

        ''' <summary>The language the report windows use (two letters).</summary>
        Public Shared Property StimulsoftLanguage As String = "EN"

        Public Shared Sub SetLanguageForStimulsoftUserInterface(ByVal LanguageCode As String)
            ' A null code becomes "EN", and any code is stored upper-case.
            StimulsoftLanguage = If(LanguageCode, "EN").ToUpperInvariant()
        End Sub

        ''' <summary>
        ''' A missing report or variable counts as not set. Otherwise the trimmed, lower-cased value
        ''' must be "1", "true", "yes" or "x".
        ''' </summary>
        Private Shared Function ReportFlag(report As StiReport, name As String) As Boolean
            If report Is Nothing Then Return False
            Dim v = report.Dictionary.Variables(name)
            If v Is Nothing Then Return False
            Dim text = If(v.Value, "").Trim().ToLowerInvariant()
            Return text = "1" OrElse text = "true" OrElse text = "yes" OrElse text = "x"
        End Function

        ''' <summary>The name of the Excel database of the report that receives the data source ("" when it has none).</summary>
        Public Shared Function GetQDVDatabaseNameFromReport(ByVal Report As StiReport) As String
            ' Only Excel databases count. The first one whose name starts with "QDV" (without
            ' case) wins, otherwise the first Excel database, otherwise "".
            If Report Is Nothing Then Return ""
            Dim first As String = ""
            For Each db In Report.Dictionary.Databases
                If TypeOf db Is Stimulsoft.Report.Dictionary.StiExcelDatabase Then
                    If db.Name.StartsWith("QDV", StringComparison.OrdinalIgnoreCase) Then Return db.Name
                    If first = "" Then first = db.Name
                End If
            Next
            Return first
        End Function

        Public Shared Function DoesReportRequiresCollapsedGroups(ByVal Report As StiReport) As Boolean
            Return ReportFlag(Report, "QDV_GroupsMustBeCollapsed")
        End Function

        Public Shared Function DoesReportRequiresAccurateSellingPrices(ByVal Report As StiReport) As Boolean
            Return ReportFlag(Report, "QDV_RequiresAccurateSellingPrices")
        End Function

        Public Shared Function DoesReportRequiresOverheadMinute(ByVal Report As StiReport) As Boolean
            Return ReportFlag(Report, "QDV_RequiresOverheadMinute")
        End Function

        Public Shared Function DoesReportRequiresDatabaseOfEstimate(ByVal Report As StiReport) As Boolean
            Return ReportFlag(Report, "QDV_RequiresDatabaseOfEstimate")
        End Function

        ''' <summary>The columns the data sources of the report read.</summary>
        Private Shared Function ReportColumns(report As StiReport) As List(Of String)
            ' Column names are gathered from every data source of the report, without duplicates
            ' when compared without case, in the order first seen.
            Dim result As New List(Of String)
            For Each ds In report.Dictionary.DataSources
                For Each c In ds.Columns
                    If Not result.Contains(c.Name, StringComparer.OrdinalIgnoreCase) Then result.Add(c.Name)
                Next
            Next
            Return result
        End Function

        ''' <summary>The field of the estimate a column of a data source stands for (Nothing when none).</summary>
        Private Shared Function MatchColumn(column As String, available As Dictionary(Of String, ReturnedColumnInfo), ByRef key As String) As ReturnedColumnInfo
            ' A trailing "_L" and a digit mark one of the eight level columns. For example,
            ' "_7_WBS_CostTotal_L3" is looked up as "_7_WBS_CostTotal" and flagged to split.
            Dim name = column
            Dim split8 = False
            If name.Length > 3 AndAlso name.Substring(name.Length - 3, 2).Equals("_L", StringComparison.OrdinalIgnoreCase) AndAlso Char.IsDigit(name(name.Length - 1)) Then
                name = name.Substring(0, name.Length - 3)
                split8 = True
            End If
            ' The prefixes are tried in order: minutes, WBS, global variables, then overhead
            ' ranges. The first match wins and its lower-cased key is returned through key.
            For Each prefix In {"{minutes}", "{wbs}", "{globalvariables}", "{rangesfromoverhead}"}
                Dim info As ReturnedColumnInfo = Nothing
                If available.TryGetValue((prefix & name).ToLower(), info) Then
                    key = (prefix & name).ToLower()
                    ' A new object is returned so the split flag can be set without changing the
                    ' shared available field.
                    Return New ReturnedColumnInfo With {.Mnemonic = info.Mnemonic, .DisplayedName = info.DisplayedName, .Format = info.Format, .IsASumField = info.IsASumField,
                                                        .MustSplitInto8Levels = split8, .IsSellingPriceDependent = info.IsSellingPriceDependent}
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Columns that CreateDataSource writes on its own. They are never matched to an estimate
        ''' field.
        ''' </summary>
        Private Shared ReadOnly TechnicalColumns As String() = {"Estimate", "DateOfIssue", "Version", "HexID", "LineNumber", "IsOption"}

        ''' <summary>
        ''' Each non-technical column must match a field. The first one that does not is named in
        ''' Refusing and the whole result is Nothing. Several columns of one split field (_L1 to
        ''' _L8) share a key and give one entry.
        ''' </summary>
        Private Shared Function FieldsOfColumns(columns As List(Of String), ByRef Refusing As String, available As Dictionary(Of String, ReturnedColumnInfo)) As Dictionary(Of String, ReturnedColumnInfo)
            Dim result As New Dictionary(Of String, ReturnedColumnInfo)
            If available Is Nothing Then Return result
            For Each c In columns
                If TechnicalColumns.Contains(c, StringComparer.OrdinalIgnoreCase) Then Continue For
                Dim key As String = ""
                Dim info = MatchColumn(c, available, key)
                If info Is Nothing Then
                    Refusing = c
                    Return Nothing
                End If
                result(key) = info
            Next
            Return result
        End Function

        ''' <summary>The fields the report needs, keyed as in GetAllAvailableFieldsInEstimate; Nothing when one is missing (RefusingColumn names it).</summary>
        Public Shared Function GetFieldsRequestedByReport(ByVal Report As StiReport, ByRef RefusingColumn As String, ByVal Available As Dictionary(Of String, ReturnedColumnInfo),
                                                          ByVal Ranges As List(Of OverheadNamedRange)) As Dictionary(Of String, ReturnedColumnInfo)
            ' A missing report asks for no fields and gets an empty dictionary, not Nothing.
            If Report Is Nothing Then Return New Dictionary(Of String, ReturnedColumnInfo)
            Return FieldsOfColumns(ReportColumns(Report), RefusingColumn, Available)
        End Function

        ''' <summary>True (and the list filled) when the report reads fields computed only for the reports.</summary>
        Public Function DoesReportContainReportOnlyColumns(ByVal Report As StiReport, ByRef Fields As List(Of String)) As Boolean
            ' Fields is created when null and added to, not cleared, so names already in it stay.
            ' The result is True whenever the list is non-empty.
            If Fields Is Nothing Then Fields = New List(Of String)
            If Report Is Nothing Then Return False
            Dim reportOnly = GetAvailableFieldsInMinutes().Values.Where(Function(c) c.ReportOnlyField).Select(Function(c) c.ColumnMnemonic).ToList()
            For Each c In ReportColumns(Report)
                If reportOnly.Contains(c, StringComparer.OrdinalIgnoreCase) AndAlso Not Fields.Contains(c) Then Fields.Add(c)
            Next
            Return Fields.Count > 0
        End Function

        ''' <summary>The columns of the data sheet (WBSData) of an Excel report.</summary>
        Private Shared Function ExcelReportColumns(fileName As String) As List(Of String)
            ' The workbook is always closed in the Finally. A report without a WBSData sheet gives
            ' an empty list, and blank header cells are skipped.
            Dim wb = Factory.GetWorkbook(fileName)
            Try
                Dim ws = wb.Worksheets(DataSheetName)
                Dim result As New List(Of String)
                If ws Is Nothing Then Return result
                For c = 0 To ws.UsedRange.ColumnCount - 1
                    Dim name = ws.Cells(0, c).Text.Trim()
                    If name <> "" Then result.Add(name)
                Next
                Return result
            Finally
                wb.Close()
            End Try
        End Function

        ''' <summary>
        ''' A name that refers to a range gives the text of that range. Otherwise its formula is
        ''' used without the leading "=" and the surrounding quotes, so a formula ="TRUE" gives
        ''' TRUE. A missing name gives "".
        ''' </summary>
        Private Shared Function ExcelName(wb As IWorkbook, name As String) As String
            Dim n = wb.Names(name)
            If n Is Nothing Then Return ""
            Try
                If n.RefersToRange IsNot Nothing Then Return n.RefersToRange.Text
            Catch
            End Try
            Return If(n.RefersTo, "").TrimStart("="c).Trim(""""c)
        End Function

        ''' <summary>
        ''' Reads the settings an Excel report keeps in defined names (QDV_GroupsMustBeCollapsed,
        ''' QDV_RequiresAccurateSellingPrices, QDV_InitialMacro, QDV_Name, QDV_VstoServerFolder).
        ''' Returns "" when the report can be read, the error otherwise.
        ''' </summary>
        Public Shared Function GetFieldsReservedNamesInExcelReport(ByVal FileName As String, ByRef GroupsMustBeCollapsed As Boolean, ByRef RequiresSellingPrices As Boolean,
                                                                   ByRef InitialMacro As String, Optional ByRef HasNameProperty As Boolean = False,
                                                                   Optional ByRef HasVstoServerFolderDefinition As Boolean = False) As String
            Try
                If Not File.Exists(FileName) Then Return "The report " & FileName & " does not exist."
                Dim wb = Factory.GetWorkbook(FileName)
                Try
                    ' Here only "1", "true" and "x" count as set. The Stimulsoft flags also accept
                    ' "yes".
                    Dim yes = Function(t As String) t.Trim().ToLowerInvariant() = "1" OrElse t.Trim().ToLowerInvariant() = "true" OrElse t.Trim().ToLowerInvariant() = "x"
                    GroupsMustBeCollapsed = yes(ExcelName(wb, "QDV_GroupsMustBeCollapsed"))
                    RequiresSellingPrices = yes(ExcelName(wb, "QDV_RequiresAccurateSellingPrices"))
                    InitialMacro = ExcelName(wb, "QDV_InitialMacro")
                    HasNameProperty = ExcelName(wb, "QDV_Name") <> ""
                    HasVstoServerFolderDefinition = ExcelName(wb, "QDV_VstoServerFolder") <> ""
                    ' The flags are read before the sheet is checked, so they are filled even when
                    ' the missing WBSData sheet turns the result into an error.
                    If wb.Worksheets(DataSheetName) Is Nothing Then Return "The report has no sheet " & DataSheetName & "."
                Finally
                    wb.Close()
                End Try
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>The flags of a report (Excel or Stimulsoft): GroupsMustBeCollapsed, RequiresAccurateSellingPrices.</summary>
        Public Shared Function GetFlagsFromReport(ByVal ReportPath As String) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            ' Any extension starting with ".xl" is treated as an Excel report. When such a report
            ' cannot be read, the dictionary comes back empty.
            If Path.GetExtension(ReportPath).StartsWith(".xl", StringComparison.OrdinalIgnoreCase) Then
                Dim collapsed, selling As Boolean
                Dim macro As String = ""
                If GetFieldsReservedNamesInExcelReport(ReportPath, collapsed, selling, macro) = "" Then
                    result("GroupsMustBeCollapsed") = collapsed
                    result("RequiresAccurateSellingPrices") = selling
                End If
            Else
                Dim report As New StiReport
                report.Load(ReportPath)
                result("GroupsMustBeCollapsed") = DoesReportRequiresCollapsedGroups(report)
                result("RequiresAccurateSellingPrices") = DoesReportRequiresAccurateSellingPrices(report)
            End If
            Return result
        End Function

        ''' <summary>The fields an Excel report needs (the columns of its sheet WBSData); Nothing when one is missing (RefusingColumn names it).</summary>
        Public Shared Function GetFieldsRequestedByExcelReport(ByVal FileName As String, ByRef GroupsMustBeCollapsed As Boolean, ByRef RequiresSellingPrices As Boolean,
                                                               ByRef InitialMacro As String, ByVal Available As Dictionary(Of String, ReturnedColumnInfo),
                                                               ByRef RefusingColumn As String, ByVal Ranges As List(Of OverheadNamedRange)) As Dictionary(Of String, ReturnedColumnInfo)
            ' The result of reading the defined names is not checked. A report that cannot be
            ' opened fails again in ExcelReportColumns.
            GetFieldsReservedNamesInExcelReport(FileName, GroupsMustBeCollapsed, RequiresSellingPrices, InitialMacro)
            Return FieldsOfColumns(ExcelReportColumns(FileName), RefusingColumn, Available)
        End Function

        Public Function DoesExcelReportContainReportOnlyColumns(ByVal FileName As String, ByRef Fields As List(Of String), ByRef ErrorMessage As String) As Boolean
            If Fields Is Nothing Then Fields = New List(Of String)
            Try
                ' A failure is reported through ErrorMessage, and the result then reflects only
                ' the fields already in the list.
                Dim reportOnly = GetAvailableFieldsInMinutes().Values.Where(Function(c) c.ReportOnlyField).Select(Function(c) c.ColumnMnemonic).ToList()
                For Each c In ExcelReportColumns(FileName)
                    If reportOnly.Contains(c, StringComparer.OrdinalIgnoreCase) AndAlso Not Fields.Contains(c) Then Fields.Add(c)
                Next
            Catch ex As Exception
                ErrorMessage = ex.Message
            End Try
            Return Fields.Count > 0
        End Function

        ''' <summary>
        ''' Technical columns are skipped. A leading "_" marks a WBS field, whose key is stripped. A
        ''' dot marks an overhead named range. Every other name is treated as a minute field. Level
        ''' suffixes set the eight-level flag, and a field already listed for the same source and
        ''' name is not added again, so X_L1 to X_L8 give one entry.
        ''' </summary>
        Private Shared Function ApiFields(columns As List(Of String)) As List(Of Ixdaza.CommonApi.FieldForQdvFldConfigFile)
            Dim result As New List(Of Ixdaza.CommonApi.FieldForQdvFldConfigFile)
            For Each c In columns
                If TechnicalColumns.Contains(c, StringComparer.OrdinalIgnoreCase) Then Continue For
                Dim name = c
                Dim eight = False
                If name.Length > 3 AndAlso name.Substring(name.Length - 3, 2).Equals("_L", StringComparison.OrdinalIgnoreCase) AndAlso Char.IsDigit(name(name.Length - 1)) Then
                    name = name.Substring(0, name.Length - 3)
                    eight = True
                End If
                Dim source = Ixdaza.CommonApi.TypeOfFldConfig.Minutes
                If name.StartsWith("_") Then
                    source = Ixdaza.CommonApi.TypeOfFldConfig.WBS
                    name = MnemonicOfWbsColumn(name)
                ElseIf name.Contains(".") Then
                    source = Ixdaza.CommonApi.TypeOfFldConfig.NamedRangesOverhead
                End If
                If result.Any(Function(f) f.SourceOfField = source AndAlso f.FieldMnemonicOrSheetName = name) Then Continue For
                result.Add(New Ixdaza.CommonApi.FieldForQdvFldConfigFile(source, name, eight))
            Next
            Return result
        End Function

        Public Shared Function GetFieldsRequestedByStimulsoftReportForAPI(ByVal ReportPath As String) As List(Of Ixdaza.CommonApi.FieldForQdvFldConfigFile)
            Dim report As New StiReport
            report.Load(ReportPath)
            Return ApiFields(ReportColumns(report))
        End Function

        Public Shared Function GetFieldsRequestedByExcelReportForAPI(ByVal ReportPath As String, Optional ByRef GroupsCollapsed As Boolean = False, Optional ByRef OverheadPerHour As Boolean = False,
                                                                     Optional ByRef OnlyCurrentEstimate As Boolean = False, Optional ByRef UseMultipleLinesTable As Boolean = False,
                                                                     Optional ByRef MultipleLinesTableSheet As String = "") As List(Of Ixdaza.CommonApi.FieldForQdvFldConfigFile)
            Dim selling As Boolean
            Dim macro As String = ""
            ' Only the GroupsCollapsed flag is read from the report. The selling-price flag and
            ' the macro are read and not returned.
            GetFieldsReservedNamesInExcelReport(ReportPath, GroupsCollapsed, selling, macro)
            Return ApiFields(ExcelReportColumns(ReportPath))
        End Function

        ''' <summary>
        ''' Puts a data source into an Excel report: its sheet WBSData is replaced by the data. With
        ''' MakeACopy the report is written to a new temporary file (added to TempFiles), whose
        ''' name is returned; otherwise the report itself is written and its name returned.
        ''' </summary>
        Public Shared Function AppendDataSourceToExcelReport(ByVal DataSource As String, ByVal Report As String, ByVal Recalculate As Boolean, ByVal KeepOpen As Boolean,
                                                             ByVal MakeACopy As Boolean, ByVal TempFiles As List(Of String), Optional ByVal Silent As Boolean = False) As String
            ' The data source is opened with the invariant culture. The report workbook is opened
            ' separately, and both are closed in the Finally whatever happens.
            Dim source = Factory.GetWorkbookSet(Globalization.CultureInfo.InvariantCulture).Workbooks.Open(DataSource)
            Dim wb = Factory.GetWorkbook(Report)
            Try
                Dim src = If(source.Worksheets(DataSheetName), source.Worksheets(0))
                Dim ws = wb.Worksheets(DataSheetName)
                If ws Is Nothing Then
                    ws = wb.Worksheets.Add()
                    ws.Name = DataSheetName
                End If
                ' The WBSData sheet is emptied first, so no rows of an earlier, longer data source
                ' remain. A report without that sheet gets one.
                ws.Cells.ClearContents()
                Dim used = src.UsedRange
                ' The whole used range is copied cell for cell from row 0, the header included.
                ' Empty cells are not written.
                For r = 0 To used.RowCount - 1
                    For c = 0 To used.ColumnCount - 1
                        Dim v = src.Cells(r, c).Value
                        If v IsNot Nothing Then ws.Cells(r, c).Value = v
                    Next
                Next
                If Recalculate Then wb.WorkbookSet.Calculate()
                Dim target = Report
                ' With a copy, the report is saved under a unique temporary name that keeps its
                ' extension. Without one, the report file itself is overwritten.
                If MakeACopy Then
                    target = Path.Combine(Path.GetTempPath(), "QDVtemp_" & Guid.NewGuid().ToString("N") & Path.GetExtension(Report))
                    If TempFiles IsNot Nothing Then TempFiles.Add(target)
                End If
                wb.SaveAs(target, FileFormat.OpenXMLWorkbook)
                Return target
            Finally
                wb.Close()
                source.Close()
            End Try
        End Function

        ''' <summary>Shows a Stimulsoft report on a data source file. Returns "" when done, the error otherwise.</summary>
        Public Function DiplayStimulsoftReportFromDataSource(ByVal ReportPath As String, ByVal DataSourcePath As String) As String
            Try
                Dim report As New StiReport
                report.Load(ReportPath)
                Dim name = GetQDVDatabaseNameFromReport(report)
                If name = "" Then Return "The report has no QDV database."
                ' The data source file is attached by setting the path of the report's QDV Excel
                ' database before the report is shown.
                CType(report.Dictionary.Databases(name), Stimulsoft.Report.Dictionary.StiExcelDatabase).PathData = DataSourcePath
                report.Show()
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Opens an Excel report filled with a data source in the spreadsheet program. Returns "" when done.</summary>
        Public Function DiplayExcelReportFromDataSource(ByVal ReportPath As String, ByVal DataSourcePath As String) As String
            Try
                ' The report is filled into a recalculated temporary copy, so the report file
                ' itself is not changed. The copy is then opened through the shell.
                Dim file = AppendDataSourceToExcelReport(DataSourcePath, ReportPath, True, False, True, Nothing)
                Process.Start(New ProcessStartInfo(file) With {.UseShellExecute = True})
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Opens the report designer on a new, blank report. When a data source file is given, the report
    ''' gets it as its QDV database (an Excel database "QDV" whose sheet WBSData holds the data).
    ''' </summary>
    Public Class StimulsoftReportDesigner

        Public Sub LaunchBlankReportDesigner(ByVal MyAPI As Common, ByVal DataSourcePath As String)
            Dim report As New StiReport
            If Not String.IsNullOrEmpty(DataSourcePath) Then
                ' The database is named "QDV", so GetQDVDatabaseNameFromReport finds it in reports
                ' saved from this designer.
                report.Dictionary.Databases.Add(New Stimulsoft.Report.Dictionary.StiExcelDatabase("QDV", DataSourcePath))
            End If
            report.Design()
        End Sub

    End Class

End Namespace
