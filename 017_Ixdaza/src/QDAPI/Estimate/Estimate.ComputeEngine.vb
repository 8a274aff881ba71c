Imports System.Data
Imports System.Data.SQLite

Namespace QDAPI

    Partial Public Class Estimate

#Region "Kinds (from the overhead sheets) used by the calculation"

        ' For each set of fields and kind: Material (CostFactorMT = net cost / public cost,
        ' SellingFactorMT = selling price / net cost) and Workforce (RateWF = cost of one hour in the
        ' currency of the estimate, TimePerBasicUnit = hours per unit of the kind, EfficiencyWF,
        ' SellingFactorWF), the overhead of the summary charged onto the costs and selling prices. They
        ' are read from the overhead sheets by OverheadVerifyAndStore.

        Friend Class KindValues
            Public CostFactor As Double = 1
            Public SellingFactor As Double = 1
            Public Rate As Double
            Public HoursPerUnit As Double = 1
            Public Efficiency As Double = 1
            Public CostOnly As Boolean
        End Class

        Private Shared ReadOnly KindColumns As String(,) = {
            {"Material", "CostFactorMT", "REAL NOT NULL DEFAULT 1"}, {"Material", "SellingFactorMT", "REAL NOT NULL DEFAULT 1"},
            {"Workforce", "RateWF", "REAL NOT NULL DEFAULT 0"}, {"Workforce", "EfficiencyWF", "REAL NOT NULL DEFAULT 1"}, {"Workforce", "SellingFactorWF", "REAL NOT NULL DEFAULT 1"}}

        ''' <summary>Adds to the kinds tables the columns of the calculation an older file lacks.</summary>
        Friend Sub EnsureKindColumns()
            For i As Integer = 0 To KindColumns.GetLength(0) - 1
                If Not TableColumnTypes(KindColumns(i, 0)).ContainsKey(KindColumns(i, 1)) Then
                    ExecSql("ALTER TABLE " & KindColumns(i, 0) & " ADD COLUMN " & KindColumns(i, 1) & " " & KindColumns(i, 2))
                    _TableColumns.Remove(KindColumns(i, 0))
                End If
            Next
        End Sub

        ''' <summary>The kinds of the material sets (key set & "|" & kind, upper case).</summary>
        Friend Function LoadMaterialKinds() As Dictionary(Of String, KindValues)
            EnsureKindColumns()
            Dim result As New Dictionary(Of String, KindValues)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT SetOfFields, MaterialKindID, CostFactorMT, SellingFactorMT FROM Material").Rows
                result(CStr(row("SetOfFields")) & "|" & CStr(row("MaterialKindID"))) = New KindValues With {.CostFactor = CDbl(row("CostFactorMT")), .SellingFactor = CDbl(row("SellingFactorMT"))}
            Next
            Return result
        End Function

        ''' <summary>The kinds of the workforce sets (key set & "|" & kind).</summary>
        Friend Function LoadWorkforceKinds() As Dictionary(Of String, KindValues)
            EnsureKindColumns()
            Dim result As New Dictionary(Of String, KindValues)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT SetOfFields, TimeKindID, RateWF, TimePerBasicUnit, EfficiencyWF, SellingFactorWF, CostOnly FROM Workforce").Rows
                result(CStr(row("SetOfFields")) & "|" & CStr(row("TimeKindID"))) = New KindValues With {
                    .Rate = CDbl(row("RateWF")), .HoursPerUnit = CDbl(row("TimePerBasicUnit")), .Efficiency = CDbl(row("EfficiencyWF")),
                    .SellingFactor = CDbl(row("SellingFactorWF")), .CostOnly = CLng(row("CostOnly")) <> 0}
            Next
            Return result
        End Function

        ''' <summary>The rates of the currencies into the currency of the estimate (upper case keys).</summary>
        Private Function LoadCurrencyRates() As Dictionary(Of String, Double)
            Dim result As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT CurrencyID, CurrencyRate FROM Currency").Rows
                result(CStr(row("CurrencyID"))) = CDbl(row("CurrencyRate"))
            Next
            result(GetMasterCurrency()) = 1
            result("") = 1
            Return result
        End Function

#End Region

#Region "Calculation of the rows of the minutes"

        ''' <summary>What one calculation reads once.</summary>
        Private Class CalculationContext
            Public Materials As Dictionary(Of String, KindValues)
            Public Workforces As Dictionary(Of String, KindValues)
            Public Rates As Dictionary(Of String, Double)
            Public Definitions As Dictionary(Of String, DataRow)
            ''' <summary>Sets of fields that are not part of the cost.</summary>
            Public SetsOutOfCost As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ''' <summary>Fields of DataMinutesExtended added to the cost / selling price per unit.</summary>
            Public ExtraCostFields As New List(Of String)
            Public ExtraSellingFields As New List(Of String)
            Public Missing As New Dictionary(Of String, List(Of String))
            ''' <summary>Cost and selling price per unit of each internal article (database of the estimate).</summary>
            Public InternalArticles As New Dictionary(Of String, KeyValuePair(Of Double, Double))(StringComparer.OrdinalIgnoreCase)

            Public Sub AddMissing(key As String, value As String)
                If value = "" Then Return
                If Not Missing.ContainsKey(key) Then Missing.Add(key, New List(Of String))
                If Not Missing(key).Contains(value) Then Missing(key).Add(value)
            End Sub

            Public Function Rate(currency As String) As Double
                Dim value As Double
                If Rates.TryGetValue(If(currency, ""), value) Then Return value
                AddMissing("#Currencies#", currency)
                Return 1
            End Function
        End Class

        Private Function NewCalculationContext() As CalculationContext
            ' The kinds are read from the overhead before the rows take their factors (a new estimate has none yet).
            CalcInit()
            Dim context As New CalculationContext With {.Materials = LoadMaterialKinds(), .Workforces = LoadWorkforceKinds(), .Rates = LoadCurrencyRates(),
                                                        .Definitions = LoadMinuteFieldDefinitions()}
            For Each row As DataRow In GetDataTable("SELECT SetOfFieldsID FROM SetOfFieldInfo WHERE IsPartOfCost = 0").Rows
                context.SetsOutOfCost.Add(CStr(row("SetOfFieldsID")))
            Next
            For Each kvp In context.Definitions
                Dim place = ResolveMinuteField(kvp.Key, context.Definitions)
                If place Is Nothing OrElse place.Table <> "DataMinutesExtended" OrElse place.IsText Then Continue For
                If CInt(kvp.Value("IsPartOfCostPerUnit")) <> 0 Then context.ExtraCostFields.Add(kvp.Key)
                If CInt(kvp.Value("IsPartOfSellingPricePerUnit")) <> 0 Then context.ExtraSellingFields.Add(kvp.Key)
            Next
            Return context
        End Function

        ''' <summary>The cost and selling price per unit of one row (its sets written back), without the sets it heads.</summary>
        Private Sub ComputeMinuteRow(image As MinuteRowImage, context As CalculationContext, ByRef costPerUnit As Double, ByRef sellingPerUnit As Double)
            Dim quantity As Double = CDbl(image.Row("Quantity"))
            costPerUnit = 0
            sellingPerUnit = 0
            For Each kvp In image.SetRows
                Dim table = kvp.Key.Split("|"c)(0)
                Dim setOfFields = CStr(kvp.Value("SetOfFields"))
                Dim row = kvp.Value
                Dim inCost As Boolean = Not context.SetsOutOfCost.Contains(setOfFields)
                Select Case table
                    Case "DataMinutesMT"
                        Dim kind As String = CStr(row("MaterialKindID"))
                        Dim values As KindValues = Nothing
                        If Not context.Materials.TryGetValue(setOfFields & "|" & kind, values) Then
                            If kind <> "" Then context.AddMissing(setOfFields & "_MaterialKindID", kind)
                            values = New KindValues
                        End If
                        Dim realCost As Double = CDbl(row("CostPerUnitMT")) * CDbl(row("CoefficientMT")) * context.Rate(CStr(row("CurrencyMT"))) * values.CostFactor
                        Dim forced As Double = CDbl(row("ForcedSellingPricePerUnitMT"))
                        Dim selling As Double = If(forced <> 0, forced * context.Rate(CStr(row("CurrencyOfForcedPriceMT"))), realCost * values.SellingFactor)
                        ExecSql("UPDATE DataMinutesMT SET RealCostPerUnitMT = @Cost, TotalMaterial = @Total, RealSellingPricePerUnitMT = @Selling WHERE RowID = @ID",
                                P("@Cost", realCost), P("@Total", realCost * quantity), P("@Selling", selling), P("@ID", row("RowID")))
                        If inCost Then
                            costPerUnit += realCost
                            sellingPerUnit += selling
                        End If
                    Case "DataMinutesWF"
                        Dim kind As String = CStr(row("TimeKindID"))
                        Dim values As KindValues = Nothing
                        If Not context.Workforces.TryGetValue(setOfFields & "|" & kind, values) Then
                            If kind <> "" Then context.AddMissing(setOfFields & "_TimeKindID", kind)
                            values = New KindValues
                        End If
                        Dim timePerUnit As Double = CDbl(row("TimePerUnit")) * CDbl(row("CoefficientWF"))
                        Dim cost As Double = timePerUnit * values.Efficiency * values.HoursPerUnit * values.Rate
                        Dim forced As Double = CDbl(row("ForcedSellingPricePerUnitWF"))
                        Dim selling As Double = If(forced <> 0, forced * context.Rate(CStr(row("CurrencyOfForcedPriceWF"))), cost * values.SellingFactor)
                        ExecSql("UPDATE DataMinutesWF SET TotalTime = @Time, CostForTimePerUnit = @Cost, TotalCostForTime = @Total, RealSellingPricePerUnitWF = @Selling WHERE RowID = @ID",
                                P("@Time", timePerUnit * quantity), P("@Cost", cost), P("@Total", cost * quantity), P("@Selling", selling), P("@ID", row("RowID")))
                        If inCost Then
                            costPerUnit += cost
                            sellingPerUnit += selling
                        End If
                    Case "DataMinutesPL"
                        Dim cost As Double = CDbl(row("CostPerUnitPL")) * context.Rate(CStr(row("CurrencyPL")))
                        ExecSql("UPDATE DataMinutesPL SET TotalCostPL = @Total, PlannerDataIsWrong = 0 WHERE RowID = @ID", P("@Total", cost * quantity), P("@ID", row("RowID")))
                        If inCost Then
                            costPerUnit += cost
                            sellingPerUnit += cost
                        End If
                End Select
            Next
            For Each field In context.ExtraCostFields
                Dim extended As DataRow = Nothing
                If image.ExtendedRows.TryGetValue(field, extended) Then costPerUnit += CDbl(extended("NumericValues"))
            Next
            For Each field In context.ExtraSellingFields
                Dim extended As DataRow = Nothing
                If image.ExtendedRows.TryGetValue(field, extended) Then sellingPerUnit += CDbl(extended("NumericValues"))
            Next
        End Sub

        ''' <summary>
        ''' Calculates the rows of the minute of a task and its header row (line 0): the cost and the
        ''' selling price of each row (sets of fields, kinds and currencies), of the sets (from their
        ''' rows) and of the task (for one unit of it). Rows referring to an internal article take its
        ''' prices. Returns the cost and selling price of the task.
        ''' </summary>
        Private Function ComputeMinute(taskIndex As String, context As CalculationContext) As KeyValuePair(Of Double, Double)
            Dim rows = LoadMinuteRows(taskIndex, 0, -1)
            Dim header As MinuteRowImage = rows.FirstOrDefault(Function(r) r.LineNumber = 0)
            Dim details = rows.Where(Function(r) r.LineNumber > 0).ToList()
            Dim costs(details.Count - 1) As Double
            Dim sellings(details.Count - 1) As Double
            For i As Integer = 0 To details.Count - 1
                Dim image = details(i)
                Dim reference As String = CStr(image.Row("ReferenceToInternalArticle"))
                If reference <> "" AndAlso taskIndex <> DatabaseOfEstimateIndex Then
                    Dim prices As KeyValuePair(Of Double, Double)
                    If context.InternalArticles.TryGetValue(reference, prices) Then
                        costs(i) = prices.Key
                        sellings(i) = prices.Value
                    Else
                        context.AddMissing("#References#", reference)
                    End If
                Else
                    ComputeMinuteRow(image, context, costs(i), sellings(i))
                End If
            Next
            ' The header of a set costs what its rows cost (per unit of the header).
            Dim isSetHeader(details.Count - 1) As Boolean
            For i As Integer = details.Count - 1 To 0 Step -1
                Dim depth As Integer = CInt(details(i).Row("SetDepth"))
                Dim j As Integer = i + 1
                Dim sumCost As Double = 0
                Dim sumSelling As Double = 0
                While j < details.Count AndAlso CInt(details(j).Row("SetDepth")) > depth
                    If CInt(details(j).Row("SetDepth")) = depth + 1 Then
                        sumCost += costs(j) * CDbl(details(j).Row("QuantityPerUnit"))
                        sumSelling += sellings(j) * CDbl(details(j).Row("QuantityPerUnit"))
                    End If
                    j += 1
                End While
                If j > i + 1 AndAlso depth > 0 Then
                    isSetHeader(i) = True
                    costs(i) += sumCost
                    sellings(i) += sumSelling
                End If
            Next
            Dim totalCost As Double = 0
            Dim totalSelling As Double = 0
            For i As Integer = 0 To details.Count - 1
                Dim image = details(i)
                Dim quantity As Double = CDbl(image.Row("Quantity"))
                Dim selling As Double = sellings(i)
                If CLng(image.Row("TakeForcedSellingPrice")) <> 0 Then selling = CDbl(image.Row("ForcedSellingPricePerUnit")) * context.Rate(CStr(image.Row("CurrencyOfForcedPrice")))
                ExecSql("UPDATE Minutes SET CostPerUnit = @Cost, TotalCost = @TotalCost, CalculatedSellingPricePerUnit = @Calculated, LineSellingPricePerUnit = @Selling, " &
                        "LineSellingTotalPrice = @TotalSelling, DataIsWrong = 0, SellingDataIsWrong = 0 WHERE RowID = @ID",
                        P("@Cost", costs(i)), P("@TotalCost", costs(i) * quantity), P("@Calculated", sellings(i)), P("@Selling", selling),
                        P("@TotalSelling", selling * quantity), P("@ID", image.RowID))
                ' A row inside a set counts through its header only.
                If CInt(image.Row("SetDepth")) <= 1 OrElse Not IsInsideSet(details, i) Then
                    totalCost += costs(i) * quantity
                    totalSelling += selling * quantity
                End If
                If taskIndex = DatabaseOfEstimateIndex AndAlso CStr(image.Row("InternalArticleName")) <> "" Then
                    context.InternalArticles(CStr(image.Row("InternalArticleName"))) = New KeyValuePair(Of Double, Double)(costs(i), selling)
                End If
            Next
            If header IsNot Nothing Then
                ExecSql("UPDATE Minutes SET CostPerUnit = @Cost, TotalCost = @Cost, CalculatedSellingPricePerUnit = @Selling, LineSellingPricePerUnit = @Selling, " &
                        "LineSellingTotalPrice = @Selling, DataIsWrong = 0, SellingDataIsWrong = 0 WHERE RowID = @ID",
                        P("@Cost", totalCost), P("@Selling", totalSelling), P("@ID", header.RowID))
            End If
            Return New KeyValuePair(Of Double, Double)(totalCost, totalSelling)
        End Function

        ''' <summary>True when a row is below the header of a set (a row of smaller depth above it, before any row of depth 0).</summary>
        Private Shared Function IsInsideSet(details As List(Of MinuteRowImage), index As Integer) As Boolean
            Dim depth As Integer = CInt(details(index).Row("SetDepth"))
            If depth <= 0 Then Return False
            For i As Integer = index - 1 To 0 Step -1
                Dim d As Integer = CInt(details(i).Row("SetDepth"))
                If d < depth Then Return d > 0
                If d = 0 Then Return False
            Next
            Return False
        End Function

        ''' <summary>Calculates the minute of a task (its rows and header) and the items of the BoQ using it.</summary>
        Public Sub ComputeTask(TaskIndex As String, Optional AlsoBoQ As Boolean = True, Optional AlsoParents As Boolean = True)
            Dim context = NewCalculationContext()
            Dim owned = BeginOwnTransaction()
            Try
                If TaskIndex <> DatabaseOfEstimateIndex AndAlso DatabaseOfEstimate Then ComputeMinute(DatabaseOfEstimateIndex, context)
                ComputeMinute(TaskIndex, context)
                If AlsoBoQ Then ComputeBoQItems(True, "")
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Calculates the estimate: the rows of the minutes that need it (every row when Forced or
        ''' AlsoMinutes asks for all), then the items of the BoQ (costs; with Selling, the selling
        ''' prices too). Returns the kinds, currencies and internal articles the rows name and the
        ''' estimate lacks (by field); MissingPrices takes the rows naming them.
        ''' </summary>
        Public Function ComputeBoQ(Selling As Boolean, Forced As Boolean, AlsoMinutes As Boolean, Optional AlsoOverhead As Boolean = False,
                                   Optional ByRef ErrorData As OverheadErrorData = Nothing, Optional MissingPrices As DataTable = Nothing) As Dictionary(Of String, List(Of String))
            Dim context = NewCalculationContext()
            Dim owned = BeginOwnTransaction()
            Try
                If AlsoMinutes Then
                    ' The database of the estimate first: the other rows take the prices of its articles.
                    If DatabaseOfEstimate Then ComputeMinute(DatabaseOfEstimateIndex, context)
                    Dim condition As String = If(Forced OrElse _MightNeedRecalc OrElse context.InternalArticles.Count > 0, "", " AND TaskIndex IN (SELECT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND (DataIsWrong <> 0 OR SellingDataIsWrong <> 0))")
                    For Each row As DataRow In GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex <> @Base" & condition,
                                                            P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex)).Rows
                        ComputeMinute(CStr(row("TaskIndex")), context)
                    Next
                End If
                RecalcInternalQuantities(False, "", True)
                ComputeBoQItems(Selling, "")
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            _MightNeedRecalc = False
            ' The rows are calculated now: the windows read them again (MustRecalcReport...).
            MustRecalcDetailRows = False
            If Selling Then MustRecalcDetailRowsSelling = False
            MustRecalcBoQRows = False
            MustRecalcReport = True
            MustRepaintReport = True
            MustReloadOverheadCosts = True
            MustReloadOverheadSelling = True
            mustrecord = True
            If MissingPrices IsNot Nothing AndAlso context.Missing.Count > 0 Then FillMissingPrices(MissingPrices, context.Definitions)
            If ErrorData IsNot Nothing AndAlso CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0", P("@Version", ProgressStatement))) = 0 Then
                ErrorData.ErrNumber = OverheadErrorNumber.WBSIsEmpty
            End If
            Return context.Missing
        End Function

        ''' <summary>Calculates the items of the BoQ only (from the minutes already calculated): all of them, or one task and its parents.</summary>
        Public Sub ComputeBoQOnly(Selling As Boolean, Forced As Boolean, TaskIndex As String, Optional AdaptParentProgress As Boolean = False)
            Dim owned = BeginOwnTransaction()
            Try
                RecalcInternalQuantities(False, "", True)
                ComputeBoQItems(Selling, TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            MustRecalcBoQRows = False
            MustRecalcReport = True
        End Sub

#End Region

#Region "Calculation of the items of the BoQ"

        ''' <summary>
        ''' The prices of the items of the BoQ: a task from its minute (per unit; by total when
        ''' BoQByTotal), a branch from its items (options left out), each with the forced price or
        ''' coefficient it may have. Only the items of the branch of TaskIndex and their parents when
        ''' it is given.
        ''' </summary>
        Private Sub ComputeBoQItems(selling As Boolean, taskIndex As String)
            Dim items = GetDataTable("SELECT RowID, BoQHexIndex, BoQLinkedToParent, BoQIsAMinute, BoQIsAnOption, BoQQuantity, BoQByTotal, BOQForcedMode, BOQForcedCoeff, BOQForcedPrice " &
                                     "FROM BoQ WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
            Dim minutes As New Dictionary(Of String, KeyValuePair(Of Double, Double))
            For Each row As DataRow In GetDataTable("SELECT TaskIndex, TotalCost, LineSellingTotalPrice FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0",
                                                    P("@Version", ProgressStatement)).Rows
                minutes(CStr(row("TaskIndex"))) = New KeyValuePair(Of Double, Double)(CDbl(row("TotalCost")), CDbl(row("LineSellingTotalPrice")))
            Next
            ' Deepest items first, so a branch finds the totals of its items.
            Dim ordered = items.Rows.Cast(Of DataRow)().OrderByDescending(Function(r) If(IsWbsHexIndex(CStr(r("BoQHexIndex"))), SignificantLevelOf(CStr(r("BoQHexIndex"))), 0)).ToList()
            Dim totals As New Dictionary(Of String, Double())
            Dim restrictTo As String = If(String.IsNullOrEmpty(taskIndex), "", SignificantPartOf(ResolveTaskKey(taskIndex)))
            For Each row In ordered
                Dim hex As String = CStr(row("BoQHexIndex"))
                Dim quantity As Double = CDbl(row("BoQQuantity"))
                Dim costPerUnit As Double
                Dim sellingPerUnit As Double
                Dim byTotal As Boolean = CLng(row("BoQByTotal")) <> 0
                If CLng(row("BoQIsAMinute")) <> 0 OrElse Not IsWbsHexIndex(hex) Then
                    Dim minute As KeyValuePair(Of Double, Double)
                    Dim owner As String = CStr(row("BoQLinkedToParent"))
                    minutes.TryGetValue(If(owner = "", hex, owner), minute)
                    Dim divisor As Double = If(CLng(row("BoQByTotal")) <> 0 AndAlso quantity <> 0, quantity, 1)
                    costPerUnit = minute.Key / divisor
                    sellingPerUnit = minute.Value / divisor
                Else
                    ' Totals of the items below (cost, selling, selling after the forced values).
                    Dim sums = If(totals.ContainsKey(hex), totals(hex), New Double() {0, 0, 0})
                    costPerUnit = sums(0)
                    sellingPerUnit = sums(2)
                End If
                Dim afterCoeffs As Double = sellingPerUnit
                Select Case CInt(row("BOQForcedMode"))
                    Case CInt(ForcedMode.ForcedPrice)
                        afterCoeffs = CDbl(row("BOQForcedPrice"))
                    Case CInt(ForcedMode.ForcedCoefficient)
                        afterCoeffs = costPerUnit * CDbl(row("BOQForcedCoeff"))
                End Select
                Dim coeff As Double = If(costPerUnit = 0, 1, afterCoeffs / costPerUnit)
                Dim inScope As Boolean = restrictTo = "" OrElse hex.StartsWith(restrictTo) OrElse restrictTo.StartsWith(SignificantPartOf(hex))
                If inScope Then
                    If selling Then
                        ExecSql("UPDATE BoQ SET BOQPricePerUnit = @Cost, BOQTotalPrice = @TotalCost, BOQSellingPricePerUnit = @Selling, BOQSellingTotalPrice = @TotalSelling, " &
                                "BOQSPPerUnitAfterCoeffs = @After, BOQSPTotalAfterCoeffs = @TotalAfter, BOQCoeff = @Coeff, BOQForcedSellingPricePerUnit = @Forced, " &
                                "BOQForcedSellingTotalPrice = @TotalForced, BOQSellingDataFromMinute = @SellingFromMinute, BOQCostDataFromMinute = @CostFromMinute, " &
                                "BOQDataIsWrong = 0, BOQSellingDataIsWrong = 0 WHERE RowID = @ID",
                                P("@Cost", costPerUnit), P("@TotalCost", costPerUnit * quantity), P("@Selling", sellingPerUnit), P("@TotalSelling", sellingPerUnit * quantity),
                                P("@After", afterCoeffs), P("@TotalAfter", afterCoeffs * quantity), P("@Coeff", coeff),
                                P("@Forced", afterCoeffs), P("@TotalForced", afterCoeffs * quantity),
                                P("@SellingFromMinute", If(byTotal, sellingPerUnit * quantity, sellingPerUnit)), P("@CostFromMinute", If(byTotal, costPerUnit * quantity, costPerUnit)),
                                P("@ID", row("RowID")))
                    Else
                        ExecSql("UPDATE BoQ SET BOQPricePerUnit = @Cost, BOQTotalPrice = @TotalCost, BOQDataIsWrong = 0 WHERE RowID = @ID",
                                P("@Cost", costPerUnit), P("@TotalCost", costPerUnit * quantity), P("@ID", row("RowID")))
                    End If
                End If
                ' Into the totals of the parent (an option does not count).
                If IsWbsHexIndex(hex) AndAlso CLng(row("BoQIsAnOption")) = 0 Then
                    Dim parent As String = ParentIndexOf(hex)
                    If parent <> "" Then
                        If Not totals.ContainsKey(parent) Then totals.Add(parent, New Double() {0, 0, 0})
                        totals(parent)(0) += costPerUnit * quantity
                        totals(parent)(1) += sellingPerUnit * quantity
                        totals(parent)(2) += afterCoeffs * quantity
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Computes the internal quantities of the items of the BoQ: the product of the quantities
        ''' from the root down to the item (BoQInternalQuantity, options left at their own branch) and
        ''' the same counting options (BoQInternalQuantityWithOptions).
        ''' </summary>
        Public Sub RecalcInternalQuantities(Optional MarkAsChanged As Boolean = False, Optional HexID As String = "", Optional SilentMode As Boolean = False)
            Dim items = GetDataTable("SELECT RowID, BoQHexIndex, BoQQuantity, BoQIsAnOption, BoQInternalQuantity, BoQInternalQuantityWithOptions FROM BoQ WHERE ProgressStatementItBelongs = @Version",
                                     P("@Version", ProgressStatement))
            Dim byIndex As New Dictionary(Of String, DataRow)
            For Each row As DataRow In items.Rows
                byIndex(CStr(row("BoQHexIndex"))) = row
            Next
            Dim changed As Boolean = False
            For Each row As DataRow In items.Rows
                Dim hex As String = CStr(row("BoQHexIndex"))
                Dim internal As Double = CDbl(row("BoQQuantity"))
                Dim withOptions As Double = internal
                Dim inOption As Boolean = CLng(row("BoQIsAnOption")) <> 0
                If IsWbsHexIndex(hex) Then
                    Dim parent As String = ParentIndexOf(hex)
                    While parent <> ""
                        Dim parentRow As DataRow = Nothing
                        If byIndex.TryGetValue(parent, parentRow) Then
                            internal *= CDbl(parentRow("BoQQuantity"))
                            withOptions *= CDbl(parentRow("BoQQuantity"))
                            If CLng(parentRow("BoQIsAnOption")) <> 0 Then inOption = True
                        End If
                        parent = ParentIndexOf(parent)
                    End While
                End If
                If inOption Then internal = 0
                If Math.Abs(internal - CDbl(row("BoQInternalQuantity"))) > 0.0000000001 OrElse Math.Abs(withOptions - CDbl(row("BoQInternalQuantityWithOptions"))) > 0.0000000001 Then
                    ExecSql("UPDATE BoQ SET BoQInternalQuantity = @Internal, BoQInternalQuantityWithOptions = @WithOptions WHERE RowID = @ID",
                            P("@Internal", internal), P("@WithOptions", withOptions), P("@ID", row("RowID")))
                    changed = True
                End If
            Next
            If changed AndAlso MarkAsChanged Then mustrecord = True
        End Sub

        ''' <summary>Set by OverheadLoad when the selling factors of the overhead changed: the BoQ must be calculated again.</summary>
        Public Property CalculateBoQ As Boolean

        ''' <summary>Calculates what the reports read: the minutes that need it and the items of the BoQ with their selling prices.</summary>
        Public Sub ComputeTasksForReports(Optional Forced As Boolean = False)
            ComputeBoQ(True, Forced, True)
        End Sub

        ''' <summary>Prepares a calculation: the kinds of the overhead are read when the estimate has none, the currencies are completed.</summary>
        Public Sub CalcInit(Optional Forced As Boolean = False, Optional AlsoOverhead As Boolean = False)
            EnsureKindColumns()
            EnsureBaseCurrencies()
            If Forced OrElse AlsoOverhead OrElse CLng(Scalar("SELECT COUNT(*) FROM Material")) + CLng(Scalar("SELECT COUNT(*) FROM Workforce")) = 0 Then
                LoadKindsFromOverhead(GetOverheadWorkbook())
            End If
        End Sub

        ''' <summary>The mode of calculation of the overhead (SUMMARY!O3: 1 overhead only, 2 overhead factors, 3 fixed factors, 4 calculated factors).</summary>
        Public ReadOnly Property CalculationMode As Integer
            Get
                Dim summary = NativeSheetsOf(GetOverheadWorkbook(), "SUMMARY").FirstOrDefault()
                If summary Is Nothing Then Return 3
                Return CInt(CellNumber(summary, 2, 14))
            End Get
        End Property

        ''' <summary>True when the costs of the kinds depend on factors of the overhead (rebates, negotiations, an overhead charged, efficiencies differ from 1).</summary>
        Public ReadOnly Property HasCostFactors As Boolean
            Get
                EnsureKindColumns()
                Return CLng(Scalar("SELECT COUNT(*) FROM Material WHERE CostFactorMT <> 1")) + CLng(Scalar("SELECT COUNT(*) FROM Workforce WHERE EfficiencyWF <> 1")) > 0
            End Get
        End Property

        ''' <summary>Fills the values per period of the planner sets (DataMinutesPLDetail) from their cost, start and duration.</summary>
        Public Sub CalculatePlDetailFields()
            For Each row As DataRow In GetDataTable("SELECT d.IDInMinutes, d.SetOfFields, d.TotalCostPL, d.StartPeriod, d.Duration FROM DataMinutesPL d INNER JOIN Minutes m ON m.RowID = d.IDInMinutes " &
                                                    "WHERE m.ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement)).Rows
                Dim duration As Integer = Math.Max(1, CInt(Math.Ceiling(CDbl(row("Duration")))))
                Dim start As Integer = Math.Max(0, CInt(Math.Floor(CDbl(row("StartPeriod")))))
                Dim columnID As String = CStr(row("SetOfFields")) & "_Value"
                ExecSql("DELETE FROM DataMinutesPLDetail WHERE IDInMinutes = @ID AND SetOfFields = @Set AND ColumnID = @Column",
                        P("@ID", row("IDInMinutes")), P("@Set", row("SetOfFields")), P("@Column", columnID))
                For position As Integer = start To start + duration - 1
                    ExecSql("INSERT INTO DataMinutesPLDetail (IDInMinutes, SetOfFields, ColumnID, Position, Value) VALUES (@ID, @Set, @Column, @Position, @Value)",
                            P("@ID", row("IDInMinutes")), P("@Set", row("SetOfFields")), P("@Column", columnID), P("@Position", position), P("@Value", CDbl(row("TotalCostPL")) / duration))
                Next
            Next
            MustRefreshTimeFrameDetails = True
        End Sub

        ''' <summary>True when a set of fields of kind time frame (planner) is used by a row.</summary>
        Public ReadOnly Property TimeFrameUsed As Boolean
            Get
                Return CLng(Scalar("SELECT COUNT(*) FROM DataMinutesPL d INNER JOIN Minutes m ON m.RowID = d.IDInMinutes WHERE m.ProgressStatementItBelongs = @Version",
                                   P("@Version", ProgressStatement))) > 0
            End Get
        End Property

        ''' <summary>Counts the rows referring to each internal article into the rows of the database of the estimate (QuantityInBase).</summary>
        Public Sub CalculateSumOfReferences(Optional MarkAsChanged As Boolean = False)
            If Not DatabaseOfEstimate Then Return
            ExecSql("UPDATE Minutes SET QuantityInBase = 0, QuantityInBaseFromHat = 0 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base",
                    P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex))
            For Each row As DataRow In GetDataTable("SELECT m.ReferenceToInternalArticle AS Name, SUM(m.Quantity * b.BoQInternalQuantity) AS Total, MAX(CASE WHEN m.TaskIndex = @Hat THEN 1 ELSE 0 END) AS FromHat " &
                                                    "FROM Minutes m INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                    "WHERE m.ProgressStatementItBelongs = @Version AND m.ReferenceToInternalArticle <> '' GROUP BY m.ReferenceToInternalArticle",
                                                    P("@Version", ProgressStatement), P("@Hat", HatIndex)).Rows
                ExecSql("UPDATE Minutes SET " & If(CInt(row("FromHat")) <> 0, "QuantityInBaseFromHat", "QuantityInBase") & " = @Total WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base AND InternalArticleName = @Name",
                        P("@Total", row("Total")), P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex), P("@Name", row("Name")))
            Next
            If MarkAsChanged Then mustrecord = True
        End Sub

        ''' <summary>Checks the database of the estimate before a calculation: the base table of the views is built again.</summary>
        Public Sub CheckBaseAndFormulas()
            If DatabaseOfEstimate Then CreateBaseTable()
        End Sub

        ''' <summary>Options of the WBS whose branch is gone (an option item without a parent) are made normal items.</summary>
        Public Sub CleanUpOptionalTasks()
            For Each row As DataRow In GetDataTable("SELECT RowID, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQIsAnOption <> 0", P("@Version", ProgressStatement)).Rows
                Dim parent = ParentIndexOf(CStr(row("BoQHexIndex")))
                If parent <> "" AndAlso GetRowIDOfTask(parent) < 0 Then ExecSql("UPDATE BoQ SET BoQIsAnOption = 0 WHERE RowID = @ID", P("@ID", row("RowID")))
            Next
        End Sub

        ''' <summary>
        ''' Items of the BoQ whose quantity the editing options fix at 1 get it: the tasks when their
        ''' quantities are edited as percents, the branches when the quantities are edited as internal
        ''' quantities. True when a quantity was changed.
        ''' </summary>
        Public Function ForceQuantitiesTo1IfNeeded() As Boolean
            Dim kinds As New List(Of String)
            If EditingOptions.GetFlag(clEditingOptions.FL.EditedByPercent) Then kinds.Add("1")
            If EditingOptions.GetFlag(clEditingOptions.FL.EditedQtyAsInternal) Then kinds.Add("0")
            If kinds.Count = 0 Then Return False
            Dim changed = ExecSql("UPDATE BoQ SET BoQQuantity = 1, BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND BoQQuantity <> 1 AND BoQPosOnScreen >= 0 " &
                                  "AND BoQIsAMinute IN (" & String.Join(",", kinds) & ")", P("@Version", ProgressStatement))
            If changed = 0 Then Return False
            RecalcInternalQuantities(True)
            Return True
        End Function

#End Region

#Region "Kinds and currencies the minutes name"

        ''' <summary>
        ''' The kinds (of material, workforce, planner) and the currencies the rows of the minutes name
        ''' (of one task, or all) and the overhead does not define; by field (ColumnID), the values
        ''' missing. With ShowWarning nothing is shown here (the windows show the list).
        ''' </summary>
        Public Function CheckKindIDsAndCurrencies(Optional ShowWarning As Boolean = False, Optional TaskIndex As String = "", Optional Kinds As CheckKinds = CheckKinds.All,
                                                  Optional Sheet As SpreadsheetGear.IWorksheet = Nothing, Optional Extra As Object = Nothing) As Dictionary(Of String, List(Of String))
            Dim result As New Dictionary(Of String, List(Of String))
            For Each row In MinuteRowsNamingMissing(TaskIndex)
                Dim key As String = row.SetOfFields & "_" & row.Column
                If Not result.ContainsKey(key) Then result.Add(key, New List(Of String))
                If Not result(key).Contains(row.Value) Then result(key).Add(row.Value)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The rows of the minutes (of one task, or all) naming a kind or a currency the estimate lacks, by set of fields
        ''' and value: the set of fields, the column naming it, the value, and the row (RowID, line number, task).
        ''' </summary>
        Private Function MinuteRowsNamingMissing(TaskIndex As String) As List(Of (SetOfFields As String, Column As String, Value As String, RowID As Object, LineNumber As Object, TaskIndex As Object))
            Dim result As New List(Of (SetOfFields As String, Column As String, Value As String, RowID As Object, LineNumber As Object, TaskIndex As Object))
            Dim condition As String = "m.ProgressStatementItBelongs = @Version" & If(String.IsNullOrEmpty(TaskIndex), "", " AND m.TaskIndex = @Task")
            Dim currencies = LoadCurrencyRates()
            ' table, column; for a kind, the table of the kinds (a currency is looked for in the rates)
            Dim checks As String(,) = {{"DataMinutesMT", "MaterialKindID", "Material"}, {"DataMinutesWF", "TimeKindID", "Workforce"}, {"DataMinutesMT", "CurrencyMT", ""}, {"DataMinutesPL", "CurrencyPL", ""}}
            For i As Integer = 0 To checks.GetLength(0) - 1
                Dim column = checks(i, 1)
                Dim unknownKind = If(checks(i, 2) = "", "", " AND NOT EXISTS (SELECT 1 FROM " & checks(i, 2) & " k WHERE k.SetOfFields = d.SetOfFields AND k." & column & " = d." & column & ")")
                For Each row As DataRow In GetDataTable("SELECT d.SetOfFields, d." & column & " AS Value, m.RowID, m.LineNumber, m.TaskIndex FROM " & checks(i, 0) & " d INNER JOIN Minutes m ON m.RowID = d.IDInMinutes " &
                                                        "WHERE " & condition & " AND d." & column & " <> ''" & unknownKind & " ORDER BY d.SetOfFields, Value, m.TaskIndex, m.LineNumber",
                                                        P("@Version", ProgressStatement), P("@Task", TaskIndex)).Rows
                    If unknownKind = "" AndAlso currencies.ContainsKey(CStr(row("Value"))) Then Continue For
                    result.Add((CStr(row("SetOfFields")), column, CStr(row("Value")), row("RowID"), row("LineNumber"), row("TaskIndex")))
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' The rows of the minutes naming a kind or a currency the estimate lacks (the checks of
        ''' CheckKindIDsAndCurrencies), one row each, grouped by field and value: field (ColumnID),
        ''' value, RowID, line number, task. The missing-list window lists them.
        ''' </summary>
        Private Sub FillMissingPrices(table As DataTable, definitions As Dictionary(Of String, DataRow))
            If table.Columns.Count = 0 Then
                table.Columns.Add("FieldID") : table.Columns.Add("Value") : table.Columns.Add("RowID", GetType(Long))
                table.Columns.Add("LineNumber", GetType(Integer)) : table.Columns.Add("TaskIndex")
            End If
            For Each row In MinuteRowsNamingMissing("")
                Dim field = definitions.Values.FirstOrDefault(Function(d) CStr(d("SetOfFields")).Equals(row.SetOfFields, StringComparison.OrdinalIgnoreCase) AndAlso CStr(d("HardColumnName")) = row.Column)
                table.Rows.Add(If(field Is Nothing, row.SetOfFields & "_" & row.Column, CStr(field("ColumnID"))), row.Value, row.RowID, row.LineNumber, row.TaskIndex)
            Next
        End Sub

#End Region

    End Class

End Namespace
