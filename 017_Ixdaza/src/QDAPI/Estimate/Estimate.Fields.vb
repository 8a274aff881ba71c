Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace QDAPI

    Partial Public Class Estimate

#Region "Sets of fields (table SetOfFieldInfo)"

        ''' <summary>The definition of a set of fields (a new default one when the set has none).</summary>
        Public Function GetSetOfFieldInfo(SetOfFields As String) As SetOfFieldInfo
            Dim info As New SetOfFieldInfo With {.IsPartOfCost = True, .StartDate = Date.Today}
            Using dt = GetDataTable("SELECT * FROM SetOfFieldInfo WHERE UPPER(SetOfFieldsID) = UPPER(@ID)", P("@ID", If(SetOfFields, "")))
                If dt.Rows.Count = 0 Then Return info
                Dim row = dt.Rows(0)
                info.DataType = CType(CInt(row("DataType")), Common.EDataType)
                info.UseWhat = CInt(row("SetUseWhat"))
                info.IsPartOfCost = CLng(row("IsPartOfCost")) <> 0
                info.Periods = CDec(row("Periods"))
                info.MainPeriod = CType(CInt(row("MainPeriod")), EPeriod)
                info.SubPeriod = CType(CInt(row("SubPeriod")), EPeriod)
                info.StartDate = Common.DateTimeFromJulianDay(CDbl(row("StartDate")))
                info.StartDateFollowsPlanner = CLng(row("StartDateFollowsPlanner")) <> 0
                info.TimeFrameFollowsPlanner = CLng(row("TimeFrameFollowsPlanner")) <> 0
                info.DefaultCurve = CStr(row("DefaultCurve"))
                info.Curves = CLng(row("Curves")) <> 0
                info.NameOfTimeFrameFields = CStr(row("NameOfTimeFrameFields"))
            End Using
            Return info
        End Function

        ''' <summary>Writes the definition of a set of fields.</summary>
        Public Sub SetSetOfFieldInfo(SetOfFields As String, Info As SetOfFieldInfo, Optional MarkAsChanged As Boolean = True)
            ExecSql("INSERT OR REPLACE INTO SetOfFieldInfo (SetOfFieldsID, DataType, SetUseWhat, IsPartOfCost, Periods, MainPeriod, SubPeriod, StartDate, StartDateFollowsPlanner, TimeFrameFollowsPlanner, DefaultCurve, Curves, NameOfTimeFrameFields) " &
                    "VALUES (@ID, @DataType, @UseWhat, @Cost, @Periods, @Main, @Sub, @Start, @StartFollows, @FrameFollows, @Curve, @Curves, @Names)",
                    P("@ID", SetOfFields.ToUpperInvariant()), P("@DataType", CInt(Info.DataType)), P("@UseWhat", Info.UseWhat), P("@Cost", If(Info.IsPartOfCost, 1, 0)),
                    P("@Periods", CDbl(Info.Periods)), P("@Main", CInt(Info.MainPeriod)), P("@Sub", CInt(Info.SubPeriod)), P("@Start", Common.JulianDayFromDateTime(Info.StartDate)),
                    P("@StartFollows", If(Info.StartDateFollowsPlanner, 1, 0)), P("@FrameFollows", If(Info.TimeFrameFollowsPlanner, 1, 0)), P("@Curve", If(Info.DefaultCurve, "")),
                    P("@Curves", If(Info.Curves, 1, 0)), P("@Names", If(Info.NameOfTimeFrameFields, "")))
            If MarkAsChanged Then mustrecord = True
        End Sub

        Private Shared ReadOnly MaterialColumns As String() = {"MaterialKindID", "CurrencyMT", "CostPerUnitMT", "CoefficientMT", "TotalMaterial", "RealCostPerUnitMT", "RealSellingPricePerUnitMT", "ForcedSellingPricePerUnitMT", "CurrencyOfForcedPriceMT"}
        Private Shared ReadOnly WorkforceColumns As String() = {"TimeKindID", "TimePerUnit", "CoefficientWF", "TotalTime", "TotalCostForTime", "CostForTimePerUnit", "RealSellingPricePerUnitWF", "ForcedSellingPricePerUnitWF", "CurrencyOfForcedPriceWF"}
        Private Shared ReadOnly PlannerColumns As String() = {"PlannerKindID", "CurrencyPL", "Curve", "CostPerUnitPL", "Instruction", "StartPeriod", "Duration", "NoEscalation", "TotalCostPL", "TotalTimePL", "TotalTimePerUnit"}

        ''' <summary>
        ''' Adds a set of fields (MATERIAL, WORKFORCE or PLANNER): its fields are those of an existing
        ''' set of the same kind, under the new mnemonic. Returns False when the set exists already.
        ''' </summary>
        Public Function SetOfFieldAdd(Mnemonic As String, Name As String, ShortName As String, Kind As String, Optional Info As SetOfFieldInfo = Nothing) As Boolean
            Dim mnemonicUpper = Mnemonic.ToUpperInvariant()
            Dim map = GetColumnDefinitionMap(View.AllColumns, False, "")
            If map.Values.Any(Function(d) String.Equals(d.SetOfFields, mnemonicUpper, StringComparison.OrdinalIgnoreCase)) Then Return False
            Dim columns = If(Kind.ToUpperInvariant().StartsWith("MAT"), MaterialColumns, If(Kind.ToUpperInvariant().StartsWith("WORK"), WorkforceColumns, PlannerColumns))
            ' The model: the first set whose fields are of this kind.
            Dim model = map.Values.FirstOrDefault(Function(d) d.SetOfFields <> "" AndAlso columns.Contains(d.HardColumnName))
            Dim owned = BeginOwnTransaction()
            Try
                If model IsNot Nothing Then
                    For Each definition In map.Values.Where(Function(d) d.SetOfFields = model.SetOfFields).ToList()
                        Dim copy = definition.Clone()
                        Dim suffix = If(definition.ColumnId.StartsWith(definition.SetOfFields & "_", StringComparison.OrdinalIgnoreCase), definition.ColumnId.Substring(definition.SetOfFields.Length + 1), definition.HardColumnName)
                        copy.ColumnId = mnemonicUpper & "_" & suffix
                        copy.SetOfFields = mnemonicUpper
                        copy.SetOfFieldName = Name
                        copy.PositionOfField = 0
                        WriteColumnDefinitions({copy})
                    Next
                Else
                    For Each hard In columns
                        Dim definition As New ColumnDefiner With {.ColumnId = mnemonicUpper & "_" & hard, .HardColumnName = hard, .SetOfFields = mnemonicUpper, .SetOfFieldName = Name,
                                                                  .ShownFieldName = hard, .PositionOfField = 0, .MyAPI = MyAPI}
                        WriteColumnDefinitions({definition})
                    Next
                End If
                Dim setInfo = If(Info, New SetOfFieldInfo With {.IsPartOfCost = True, .StartDate = Date.Today})
                If Info Is Nothing Then setInfo.NameOfTimeFrameFields = If(ShortName, "")
                SetSetOfFieldInfo(mnemonicUpper, setInfo, False)
                AddOverheadSheetForSetOfFields(mnemonicUpper, Name, Kind)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            Return True
        End Function

        ''' <summary>Adds fields (definitions) to the estimate.</summary>
        Public Sub FieldsAdd(Fields As Dictionary(Of String, ColumnDefiner))
            Dim owned = BeginOwnTransaction()
            Try
                WriteColumnDefinitions(Fields.Values)
                ' a list field (its own list, kinds 2 to 5) gets its LIST BOX sheet in the overhead, under its shown name
                For Each definition In Fields.Values.Where(Function(d) d.ListBox >= 2 AndAlso d.SharedField = 0)
                    AddSheetForSet(GetOverheadWorkbook(), definition.ColumnId, definition.ShownFieldName, "LIST BOX")
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            LoadFieldFlags()
            mustrecord = True
        End Sub

#End Region

#Region "What the fields are"

        ''' <summary>True for a forced selling price field (of the row or of a set).</summary>
        Public Function IsForcedSellingField(Definition As ColumnDefiner) As Boolean
            Return Definition IsNot Nothing AndAlso Definition.HardColumnName.StartsWith("ForcedSellingPricePerUnit", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>True for the flag telling that the forced selling price is taken.</summary>
        Public Function IsTakeForcedField(Definition As ColumnDefiner) As Boolean
            Return Definition IsNot Nothing AndAlso String.Equals(Definition.HardColumnName, "TakeForcedSellingPrice", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>True for every field of the forced prices (forced values, their flag, currency and sum).</summary>
        Public Function IsForcedFieldAll(Definition As ColumnDefiner, Optional AlsoTakeFlag As Boolean = True) As Boolean
            If Definition Is Nothing Then Return False
            Return IsForcedSellingField(Definition) OrElse (AlsoTakeFlag AndAlso IsTakeForcedField(Definition)) OrElse
                   Definition.HardColumnName.StartsWith("CurrencyOfForcedPrice", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(Definition.HardColumnName, "SumForced", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function ColumnIdOfHardColumn(hardColumnName As String) As String
            Dim found = Scalar("SELECT ColumnID FROM MinColsDefinition WHERE UPPER(HardColumnName) = UPPER(@Hard) ORDER BY RowID", P("@Hard", hardColumnName))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>The field holding the flag "forced price taken" of the row's forced price field ("" for any other field, or when the estimate has none).</summary>
        Public Function GetTakeForcedField(Definition As ColumnDefiner) As String
            If Definition Is Nothing OrElse Not String.Equals(Definition.HardColumnName, "ForcedSellingPricePerUnit", StringComparison.OrdinalIgnoreCase) Then Return ""
            Return ColumnIdOfHardColumn("TakeForcedSellingPrice")
        End Function

        ''' <summary>The forced price field a "forced price taken" flag belongs to.</summary>
        Public Function GetForcedField(Definition As ColumnDefiner) As String
            Return ColumnIdOfHardColumn("ForcedSellingPricePerUnit")
        End Function

        ''' <summary>The fields a formula refers to ([ColumnID] in the formula). With OnlyExisting, only fields of the estimate.</summary>
        Public Function GetReferencedFields(Definition As ColumnDefiner, Formula As String, Optional OnlyExisting As Boolean = False) As List(Of String)
            Dim result As New List(Of String)
            If String.IsNullOrEmpty(Formula) Then Return result
            Dim existing = If(OnlyExisting, GetColumnDefinitionMap(View.AllColumns, False, ""), Nothing)
            For Each m As Match In Regex.Matches(Formula, "\[([^\[\]]+)\]")
                Dim id = m.Groups(1).Value
                If existing IsNot Nothing AndAlso Not existing.ContainsKey(id) Then Continue For
                If Not result.Contains(id) Then result.Add(id)
            Next
            Return result
        End Function

        ''' <summary>The fields whose value is a cost computed by the calculation (fields of the sets counting in the cost, and the costs of the row).</summary>
        Public ReadOnly Property CostFields As List(Of String)
            Get
                Dim hardCosts = {"CostPerUnit", "TotalCost", "CostPerUnitMT", "TotalMaterial", "RealCostPerUnitMT", "TotalCostForTime", "CostForTimePerUnit", "CostPerUnitPL", "TotalCostPL"}
                Return GetColumnDefinitionMap(View.AllColumns, False, "").Values.
                    Where(Function(d) d.IsPartOfCostPerUnit <> 0 OrElse hardCosts.Contains(d.HardColumnName, StringComparer.OrdinalIgnoreCase)).Select(Function(d) d.ColumnId).ToList()
            End Get
        End Property

        ''' <summary>The fields whose formula uses (directly or through other fields) one of the given fields.</summary>
        Private Function FieldsDependingOn(sources As IEnumerable(Of String)) As SortedList
            Dim map = GetColumnDefinitionMap(View.AllColumns, False, "")
            Dim found As New HashSet(Of String)(sources, StringComparer.OrdinalIgnoreCase)
            Dim result As New SortedList(StringComparer.OrdinalIgnoreCase)
            Dim changed = True
            While changed
                changed = False
                For Each d In map.Values
                    If result.ContainsKey(d.ColumnId) Then Continue For
                    Dim references = GetReferencedFields(d, d.Formula).Concat(GetReferencedFields(d, d.FormulaOnGroups))
                    If references.Any(Function(r) found.Contains(r)) Then
                        result.Add(d.ColumnId, d.ColumnId)
                        found.Add(d.ColumnId)
                        changed = True
                    End If
                Next
            End While
            Return result
        End Function

        ''' <summary>The fields that must be computed again when the costs change (ColumnID -> ColumnID).</summary>
        Public Function GetFieldsDependingOnCalcCosts() As SortedList
            Return FieldsDependingOn(CostFields)
        End Function

        ''' <summary>The fields that must be computed again when the selling prices change.</summary>
        Public Function GetFieldsDependingOnCalcSellingPrices() As SortedList
            Dim map = GetColumnDefinitionMap(View.AllColumns, False, "")
            Return FieldsDependingOn(map.Values.Where(Function(d) d.IsPartOfSellingPricePerUnit <> 0 OrElse d.HardColumnName.IndexOf("SellingPrice", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                                                                  d.HardColumnName.IndexOf("SellingTotalPrice", StringComparison.OrdinalIgnoreCase) >= 0).Select(Function(d) d.ColumnId))
        End Function

        ''' <summary>The fields whose formula needs the data of the reports (functions on the WBS).</summary>
        Public Function GetFieldsDependingOnCalcReports() As SortedList
            Dim result As New SortedList(StringComparer.OrdinalIgnoreCase)
            For Each d In GetColumnDefinitionMap(View.AllColumns, False, "").Values
                If d.Formula IsNot Nothing AndAlso Regex.IsMatch(d.Formula, "\bWBS[A-Za-z_]*\(", RegexOptions.IgnoreCase) Then result.Add(d.ColumnId, d.ColumnId)
            Next
            Return result
        End Function

        ''' <summary>The unit field matching a total field of a set or of the row ("" when there is none).</summary>
        Public Function GetUnitFieldFromTotalField(TotalField As String) As String
            Dim map = GetColumnDefinitionMap(View.AllColumns, False, "")
            Dim total As ColumnDefiner = Nothing
            If Not map.TryGetValue(If(TotalField, ""), total) Then Return ""
            Dim pairs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {"TotalMaterial", "CostPerUnitMT"}, {"TotalTime", "TimePerUnit"}, {"TotalCostForTime", "CostForTimePerUnit"}, {"TotalCostPL", "CostPerUnitPL"},
                {"TotalTimePL", "TotalTimePerUnit"}, {"TotalCost", "CostPerUnit"}, {"LineSellingTotalPrice", "LineSellingPricePerUnit"}}
            Dim unitHard As String = Nothing
            If Not pairs.TryGetValue(total.HardColumnName, unitHard) Then Return ""
            Dim unit = map.Values.FirstOrDefault(Function(d) String.Equals(d.HardColumnName, unitHard, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(d.SetOfFields, total.SetOfFields, StringComparison.OrdinalIgnoreCase))
            Return If(unit Is Nothing, "", unit.ColumnId)
        End Function

        ''' <summary>
        ''' The fields of the minutes the user APIs do not show (keys and bookkeeping of the rows).
        ''' LineNumber is not among them: the user API (014) finds the rows of a minute by it.
        ''' </summary>
        Public ReadOnly Property MinutesFieldsNotToExposeToAPIs As New List(Of String) From {
            "RowID", "TaskIndex", "ProgressStatementItBelongs", "Guid", "FreeField", "DataIsWrong", "SellingDataIsWrong", "EmbeddedExcelNeedsCalc",
            "WorkbookID", "SetImage", "EmbeddedExcel", "EmbeddedWord", "InternalArticleName", "QuantityInBase", "QuantityInBaseFromHat", "SumForced"}

        ''' <summary>True when the field can be an input of a workbook embedded in a row (a value the user types, not a computed or binary one).</summary>
        Public Function FieldAllowedAsInputForEmbedded(Definition As ColumnDefiner, Optional Level As Integer = 0) As Boolean
            If Definition Is Nothing Then Return False
            If Definition.ReservedForSystem OrElse MinutesFieldsNotToExposeToAPIs.Contains(Definition.HardColumnName) Then Return False
            Return String.IsNullOrEmpty(Definition.Formula)
        End Function

        ''' <summary>The mnemonic of a value of a list field (the code before " - " in "code - text"; the value itself when it has none).</summary>
        Public Function GetMnemonic(Value As String, ColumnID As String) As String
            If Value Is Nothing Then Return ""
            Dim definition = GetColumnDefinition(ColumnID)
            If definition IsNot Nothing AndAlso definition.Series IsNot Nothing Then
                For Each pair In definition.Series
                    If String.Equals(pair.Value, Value, StringComparison.OrdinalIgnoreCase) Then Return pair.Key
                Next
            End If
            Dim i = Value.IndexOf(" - ", StringComparison.Ordinal)
            Return If(i > 0, Value.Substring(0, i), Value)
        End Function

        ''' <summary>The ColumnID in row 7 of the given columns of a WBS sheet, joined by ";".</summary>
        Public Function GetColumndefiner(Worksheet As SpreadsheetGear.IWorksheet, Columns As IEnumerable(Of Integer)) As String
            Return String.Join(";", Columns.Select(Function(c) Worksheet.Cells(7, c).Text))
        End Function

#End Region

#Region "Dependent lists (a list field whose values depend on another field)"

        Private _SlaveLists As Dictionary(Of String, ParentListInfo)

        ''' <summary>The list fields that depend on another field: child ColumnID -> parent field and allowed values.</summary>
        Public ReadOnly Property SlaveLists As Dictionary(Of String, ParentListInfo)
            Get
                If _SlaveLists Is Nothing Then LoadSlaveLists()
                Return _SlaveLists
            End Get
        End Property

        Private Sub LoadSlaveLists()
            _SlaveLists = New Dictionary(Of String, ParentListInfo)(StringComparer.OrdinalIgnoreCase)
            For Each line In GetInformationText("#SLAVELISTS#").Split({ChrW(1)}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts = line.Split(ChrW(2))
                If parts.Length < 2 Then Continue For
                Dim info As New ParentListInfo With {.ParentColumnID = parts(1), .AllowedChildValues = New Dictionary(Of String, String)}
                For i As Integer = 2 To parts.Length - 2 Step 2
                    info.AllowedChildValues(parts(i)) = parts(i + 1)
                Next
                _SlaveLists(parts(0)) = info
            Next
        End Sub

        ''' <summary>Writes the dependent lists into the estimate.</summary>
        Public Sub StoreSlaveLists()
            If _SlaveLists Is Nothing Then Return
            Dim lines = _SlaveLists.Select(Function(kv) String.Join(ChrW(2), {kv.Key, If(kv.Value.ParentColumnID, "")}.Concat(
                If(kv.Value.AllowedChildValues Is Nothing, Enumerable.Empty(Of String)(), kv.Value.AllowedChildValues.SelectMany(Function(a) {a.Key, a.Value})))))
            SetInformation("#SLAVELISTS#", 0, String.Join(ChrW(1), lines))
        End Sub

        ''' <summary>The parent of a dependent list field (an empty info when the field depends on none).</summary>
        Public Function GetParentListInfo(ColumnID As String) As ParentListInfo
            Dim info As ParentListInfo
            If SlaveLists.TryGetValue(If(ColumnID, ""), info) Then Return info
            Return New ParentListInfo With {.ParentColumnID = "", .AllowedChildValues = New Dictionary(Of String, String)}
        End Function

#End Region

#Region "Layout of the fields"

        ''' <summary>Shows fields in a view (placed at the end, or before/after a reference field), for everyone or for the current profile.</summary>
        Public Sub MakeFieldsVisible(Fields As IEnumerable(Of String), View As View, ForUsers As Integer, Placement As Ixdaza.CommonApi.FieldPlacementPosition, ReferenceField As String)
            Dim map = GetColumnDefinitionMap(View, False, "")
            Dim positions = map.Values.Where(Function(d) d.PositionOfField > 0).OrderBy(Function(d) d.PositionOfField).Select(Function(d) d.ColumnId).ToList()
            Dim insertAt = positions.Count
            If Not String.IsNullOrEmpty(ReferenceField) AndAlso positions.Contains(ReferenceField) Then
                insertAt = positions.IndexOf(ReferenceField) + If(Placement.ToString().IndexOf("Before", StringComparison.OrdinalIgnoreCase) >= 0, 0, 1)
            End If
            For Each field In Fields
                If Not map.ContainsKey(field) OrElse positions.Contains(field) Then Continue For
                positions.Insert(Math.Min(insertAt, positions.Count), field)
                insertAt += 1
            Next
            SetColumnPositions(View, positions.Select(Function(id, i) New KeyValuePair(Of String, Integer)(id, i + 1)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value))
        End Sub

        ''' <summary>Hides fields in a view (position 0).</summary>
        Public Sub MakeFieldsInvisible(Fields As IEnumerable(Of String), View As View, ForUsers As Integer)
            SetColumnPositions(View, Fields.Distinct().ToDictionary(Function(f) f, Function(f) 0))
            AdaptPositionOfFields()
        End Sub

        ''' <summary>Numbers again the positions of the shown fields of every view (1, 2, 3... without gaps).</summary>
        Public Sub AdaptPositionOfFields()
            Using dt = GetDataTable("SELECT RowID, User, ViewedWhere FROM MinColsFormatting WHERE PositionOfField > 0 ORDER BY User, ViewedWhere, PositionOfField")
                Dim lastKey As String = Nothing
                Dim position As Integer = 0
                For Each row As DataRow In dt.Rows
                    Dim key = CStr(row(1)) & "|" & CStr(row(2))
                    If key <> lastKey Then
                        position = 0
                        lastKey = key
                    End If
                    position += 1
                    ExecSql("UPDATE MinColsFormatting SET PositionOfField = @Position WHERE RowID = @RowID", P("@Position", position), P("@RowID", row(0)))
                Next
            End Using
            mustrecord = True
        End Sub

        ''' <summary>The shown names of the fields go back to their default names (Overwrite: also the names the user changed).</summary>
        Public Sub UpdateShownNames(Languages As List(Of String), Overwrite As Boolean)
            Dim defaults = Common.DefaultColumnDefinitions()
            If defaults Is Nothing Then Return
            For Each d In defaults
                If Overwrite Then
                    ExecSql("UPDATE MinColsDefinition SET ShownFieldName = @Name WHERE ColumnID = @ID", P("@Name", d.ShownFieldName), P("@ID", d.ColumnId))
                Else
                    ExecSql("UPDATE MinColsDefinition SET ShownFieldName = @Name WHERE ColumnID = @ID AND ShownFieldName = ''", P("@Name", d.ShownFieldName), P("@ID", d.ColumnId))
                End If
            Next
            mustrecord = True
        End Sub

        ''' <summary>Removes the looks of fields that no longer exist.</summary>
        Public Sub FieldCleanRow0()
            ExecSql("DELETE FROM MinColsFormatting WHERE ColumnID NOT IN (SELECT ColumnID FROM MinColsDefinition)")
        End Sub

        ''' <summary>Called after the field definitions were changed by SQL: the flags of the fields are read again.</summary>
        Public Sub ColumnDefinitionAdapted()
            FieldCleanRow0()
            LoadFieldFlags()
            _SlaveLists = Nothing
        End Sub

#End Region

    End Class

End Namespace
