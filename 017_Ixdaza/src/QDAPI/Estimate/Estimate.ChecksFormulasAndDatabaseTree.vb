Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' A branch of the tree of the database of the estimate: the internal articles whose field the
    ''' tree is bound to starts with its key (the top branch holds the others).
    ''' </summary>
    Public Class DbaseNode
        ''' <summary>The code of the branch (for the top branch, its name).</summary>
        Public Key As String = ""
        ''' <summary>The text of the branch in the language of the user ("" for the top branch).</summary>
        Public Description As String = ""
        ''' <summary>The branch above (Nothing for the top branch).</summary>
        Public ParentNode As DbaseNode
        ''' <summary>The node the window shows the branch with (set by the window).</summary>
        Public TreeNode As System.Windows.Forms.TreeNode
        ''' <summary>The internal articles of one row of the branch.</summary>
        Public Articles As New List(Of String)
        ''' <summary>The internal articles of the branch that are sets.</summary>
        Public Sets As New List(Of String)
    End Class

    Partial Public Class Estimate

#Region "Checks and repairs of the file"

        ''' <summary>True when SQLite finds the file sound (PRAGMA integrity_check).</summary>
        Public Function CheckDatabaseIntegrity() As Boolean
            Using dt = GetDataTable("PRAGMA integrity_check")
                Return dt.Rows.Count = 1 AndAlso String.Equals(CStr(dt.Rows(0)(0)), "ok", StringComparison.OrdinalIgnoreCase)
            End Using
        End Function

        ''' <summary>Builds every index of the file again.</summary>
        Public Sub RepairDatabaseIndices()
            ExecSql("REINDEX")
        End Sub

        ''' <summary>
        ''' A file saved by a later version and then into an older format may miss tables or columns
        ''' of the present format: they are added again.
        ''' </summary>
        Public Sub FixDowngradeBugFor719to718()
            If UpgradeTables() Then mustrecord = True
        End Sub

        ''' <summary>
        ''' Removes the rows that belong to nothing: minutes of items that no longer exist (in their
        ''' version) and the rows of the tables below Minutes and BoQ whose parent row is gone.
        ''' </summary>
        Public Sub CleanUpOrphanedSubtableEntries()
            Dim orphans As String = "SELECT m.RowID FROM Minutes m WHERE NOT EXISTS (SELECT 1 FROM BoQ b WHERE b.ProgressStatementItBelongs = m.ProgressStatementItBelongs AND b.BoQHexIndex = m.TaskIndex)"
            For Each child In MinuteChildTables
                ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (" & orphans & ")")
            Next
            ExecSql("DELETE FROM Minutes WHERE RowID IN (" & orphans & ")")
            CleanUp(False)
        End Sub

        ''' <summary>
        ''' Removes the WBS variables QEval (the evaluated quantity of an item) that hold 1, the value
        ''' an item has without one, or all of them when the estimate has no field EVALUATED_QUANTITY.
        ''' Values written by a workbook stay.
        ''' </summary>
        Public Sub CleanupQEvalWBS()
            Dim removed = ExecSql("DELETE FROM LocalVars WHERE UPPER(VarName) = 'QEVAL' AND WorkbookWrittingIt = '' AND (VarNumber = 1 OR @All = 1)",
                                  P("@All", If(mustHandleEvaluatedQuantity, 0, 1)))
            If removed > 0 Then
                resetBufferForWBSVariables()
                mustrecord = True
            End If
        End Sub

        ''' <summary>Numbers the rows of each minute of the current version 1, 2, 3... in their order (the header keeps 0).</summary>
        Public Sub MakeLineNumbersConsistent()
            Dim changes As New List(Of KeyValuePair(Of Long, Integer))
            Dim task As String = Nothing
            Dim expected As Integer = 0
            For Each row As DataRow In GetDataTable("SELECT RowID, TaskIndex, LineNumber FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0 ORDER BY TaskIndex, LineNumber, RowID",
                                                    P("@Version", ProgressStatement)).Rows
                If CStr(row("TaskIndex")) <> task Then
                    task = CStr(row("TaskIndex"))
                    expected = 0
                End If
                expected += 1
                If CInt(row("LineNumber")) <> expected Then changes.Add(New KeyValuePair(Of Long, Integer)(CLng(row("RowID")), expected))
            Next
            If changes.Count = 0 Then Return
            ' Negative first, so that no two rows of a task ever share a number.
            For Each change In changes
                ExecSql("UPDATE Minutes SET LineNumber = @Line WHERE RowID = @ID", P("@Line", -change.Value), P("@ID", change.Key))
            Next
            ExecSql("UPDATE Minutes SET LineNumber = -LineNumber WHERE ProgressStatementItBelongs = @Version AND LineNumber < 0", P("@Version", ProgressStatement))
            MustAdaptDbaseTree = True
            mustrecord = True
        End Sub

        ''' <summary>Set when the variables workbooks of the WBS items must all be calculated again (ComputeAllWBSVarsWorkbooksFromTopToBottom).</summary>
        Public Property MustComputeAllWBSVariablesWorkbooks As Boolean

        ''' <summary>The details of the planner sets (the values per period) must be calculated again: the details of the time frames.</summary>
        Public Property MustRecalcPLDetails As Boolean
            Get
                Return MustRefreshTimeFrameDetails
            End Get
            Set(value As Boolean)
                MustRefreshTimeFrameDetails = value
            End Set
        End Property

        ''' <summary>Set when the estimate must be saved when its window closes.</summary>
        Public Property SaveAndClose As Boolean

        ''' <summary>
        ''' Compacts the file (what deleted rows left is given back) and saves the estimate. Returns
        ''' by how many percent the working copy got smaller.
        ''' </summary>
        Public Function CompactEstimate() As Double
            Dim before As Long = If(File.Exists(FullPathInCache), New FileInfo(FullPathInCache).Length, 0)
            CleanUp(True)
            Dim after As Long = If(File.Exists(FullPathInCache), New FileInfo(FullPathInCache).Length, 0)
            SaveEstimate()
            If before <= 0 Then Return 0
            Return Math.Max(0, (before - after) * 100.0 / before)
        End Function

        ''' <summary>
        ''' Removes every item of the WBS of the current version: the root is left alone, as a task
        ''' with an empty minute. The database of the estimate stays unless AlsoDatabaseOfEstimate.
        ''' </summary>
        Public Sub ClearEstimate(MarkAsChanged As Boolean, AlsoDatabaseOfEstimate As Boolean)
            Dim owned = BeginOwnTransaction()
            Try
                Dim children = GetDataTable("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND LENGTH(BoQHexIndex) = 24 ORDER BY BoQHexIndex DESC",
                                            P("@Version", ProgressStatement)).Rows.Cast(Of DataRow)().
                               Select(Function(r) CStr(r(0))).Where(Function(h) SignificantLevelOf(h) = 2).ToList()
                For Each child In children
                    DeleteTask(child, False, False, False)
                Next
                DeleteAllRowsFromDetail(RootTaskIndex, True)
                If AlsoDatabaseOfEstimate AndAlso DatabaseOfEstimate Then RemoveDataBaseOfEstimate()
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            SetMightNeedRecalc()
            If MarkAsChanged Then RaiseEstimateChanged(WhatIsChanged.TaskDeleted) Else mustrecord = True
        End Sub

        ''' <summary>
        ''' Keeps only the version now loaded: it becomes the estimate itself (version 0) and every
        ''' other version is removed (a copy saved from a progress statement).
        ''' </summary>
        Public Sub RemoveAllOtherProgressStatements()
            Dim current = ProgressStatement
            If current > 0 Then CopyProgressStatement(current, 0)
            RemoveAllProgressStatements()
            ProgressStatement = 0
            InvalidateGlobalVariables()
            resetBufferForWBSVariables()
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Tells the windows showing the estimate that a part of it changed (EstimateChanged), without
        ''' marking the estimate as changed (a change of what is shown). Detail tells more (a line, a
        ''' count; 0 when none) and is not passed on.
        ''' </summary>
        Public Sub RaiseDbaseChangedEvent(Kind As WhatIsChanged, TaskHexID As String, Detail As Integer)
            RaiseEvent EstimateChanged(Me, New EstimateChangedEventArgs(Kind, TaskHexID))
        End Sub

#End Region

#Region "Lists of the nomenclatures (shown name -> value)"

        ''' <summary>The colour marks the nomenclatures may be restricted to (no mark: all rows).</summary>
        Public ReadOnly Property ColorSortedList As SortedList(Of String, Integer)
            Get
                Dim result As New SortedList(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)
                For Each mark In {ColorIdx.None, ColorIdx.Yellow, ColorIdx.Green, ColorIdx.Orange, ColorIdx.Blue, ColorIdx.Purple, ColorIdx.Black, ColorIdx.Red}
                    result([Enum].GetName(GetType(ColorIdx), mark)) = CInt(mark)
                Next
                Return result
            End Get
        End Property

        ''' <summary>The filters of the rows of the nomenclatures.</summary>
        Public ReadOnly Property Filter1SortedList As SortedList(Of String, Integer)
            Get
                Return New SortedList(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase) From {
                    {"None", CInt(clNomenAPI.Filter1IDs.None)}, {"Department", CInt(clNomenAPI.Filter1IDs.Departement)},
                    {"Materials", CInt(clNomenAPI.Filter1IDs.Materials)}, {"Workforce", CInt(clNomenAPI.Filter1IDs.Workforce)}}
            End Get
        End Property

        ''' <summary>What the nomenclatures list: the rows, the rows and their tasks, or the tasks.</summary>
        Public ReadOnly Property ModeList As SortedList(Of String, Integer)
            Get
                Return New SortedList(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase) From {
                    {"Rows only", CInt(clNomenAPI.ModeIds.OnlyRows)}, {"Rows and tasks", CInt(clNomenAPI.ModeIds.RowsAndTasks)},
                    {"Tasks", CInt(clNomenAPI.ModeIds.Tasks)}}
            End Get
        End Property

        ''' <summary>The fields the nomenclatures of a report may be sorted by (those of the nomenclatures).</summary>
        Public ReadOnly Property SortBySortedListReport As SortedList(Of String, String)
            Get
                Return SortBySortedList
            End Get
        End Property

#End Region

#Region "Forced prices, options, call-off contracts"

        ''' <summary>The items of the WBS lose their forced price or coefficient.</summary>
        Public Sub RemoveForcedInBoq()
            If ExecSql("UPDATE BoQ SET BOQForcedMode = 0, BOQForcedPrice = 0, BOQForcedCoeff = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND BOQForcedMode <> 0",
                       P("@Version", ProgressStatement)) > 0 Then
                SetMightNeedRecalc()
                mustrecord = True
            End If
        End Sub

        ''' <summary>
        ''' The rows of the minutes (and their sets of fields) lose their forced selling prices.
        ''' False when selling prices stay forced on items of the WBS.
        ''' </summary>
        Public Function RemoveForcedInDetails() As Boolean
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("UPDATE Minutes SET TakeForcedSellingPrice = 0, ForcedSellingPricePerUnit = 0, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND (TakeForcedSellingPrice <> 0 OR ForcedSellingPricePerUnit <> 0)",
                        P("@Version", ProgressStatement))
                ExecSql("UPDATE DataMinutesMT SET ForcedSellingPricePerUnitMT = 0 WHERE ForcedSellingPricePerUnitMT <> 0 AND IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)",
                        P("@Version", ProgressStatement))
                ExecSql("UPDATE DataMinutesWF SET ForcedSellingPricePerUnitWF = 0 WHERE ForcedSellingPricePerUnitWF <> 0 AND IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)",
                        P("@Version", ProgressStatement))
                ExecSql("UPDATE Minutes SET SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            SetMightNeedRecalc()
            mustrecord = True
            Return CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BOQForcedMode <> 0", P("@Version", ProgressStatement))) = 0
        End Function

        ''' <summary>
        ''' Fixes the selling prices last calculated: in the minutes (every row, or the rows at the top
        ''' of their sets with GroupFashion) as forced selling prices, or on the items of the WBS as
        ''' forced prices (by coefficient with toincidence; the branches only with FORCE_TOTALS_ONLY).
        ''' </summary>
        Public Sub ForceAllSellingPrices(What As ForceWhat)
            Dim owned = BeginOwnTransaction()
            Try
                Select Case What
                    Case ForceWhat.tominutes, ForceWhat.toallrows, ForceWhat.GroupFashion
                        ExecSql("UPDATE Minutes SET TakeForcedSellingPrice = 1, ForcedSellingPricePerUnit = LineSellingPricePerUnit, CurrencyOfForcedPrice = @Currency " &
                                "WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0" & If(What = ForceWhat.GroupFashion, " AND SetDepth <= 1", ""),
                                P("@Currency", GetDefaultCurrency()), P("@Version", ProgressStatement))
                    Case ForceWhat.toincidence
                        ExecSql("UPDATE BoQ SET BOQForcedMode = @Mode, BOQForcedCoeff = BOQCoeff WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND BoQIsAMinute <> 0",
                                P("@Mode", CInt(ForcedMode.ForcedCoefficient)), P("@Version", ProgressStatement))
                    Case Else
                        Dim items As String = If(What = ForceWhat.FORCE_TOTALS_ONLY, "BoQIsAMinute = 0", "BoQIsAMinute <> 0")
                        ExecSql("UPDATE BoQ SET BOQForcedMode = @Mode, BOQForcedPrice = BOQSPPerUnitAfterCoeffs WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND " & items,
                                P("@Mode", CInt(ForcedMode.ForcedPrice)), P("@Version", ProgressStatement))
                End Select
                ExecSql("UPDATE Minutes SET SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement))
                ExecSql("UPDATE BoQ SET BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

        ''' <summary>Every optional item of the WBS becomes a normal item. True when there was one.</summary>
        Public Function RemoveAllOptions() As Boolean
            If ExecSql("UPDATE BoQ SET BoQIsAnOption = 0, BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND BoQIsAnOption <> 0",
                       P("@Version", ProgressStatement)) = 0 Then Return False
            RecalcInternalQuantities(True)
            SetMightNeedRecalc()
            mustrecord = True
            Return True
        End Function

        ''' <summary>Puts the estimate into a mode of call-off contracts (its values are calculated again).</summary>
        Public Sub CreateCallOffContract(Mode As IdiqModeKind)
            IdiqMode = Mode
            ExecSql("UPDATE BoQ SET BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

        ''' <summary>Ends the call-off contracts: the mode goes back to none and the values of the contracts on the items are cleared.</summary>
        Public Sub RemoveCallOffContract()
            IdiqMode = IdiqModeKind.None
            ExecSql("UPDATE BoQ SET BOQCoCValue00 = 0, BOQCoCValue01 = 0, BOQCoCValue02 = 0, BOQCoCValue03 = 0, BOQCoCValue04 = 0, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version",
                    P("@Version", ProgressStatement))
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

#End Region

#Region "Features and settings"

        ''' <summary>Gives the estimate the WBS feature (a customer BoQ beside the WBS).</summary>
        Public Sub CreateWBSFeature()
            WBSFeature = True
            mustrecord = True
        End Sub

        ''' <summary>Gives the current version another WBS workbook (SaveEstimate writes it).</summary>
        Public Sub SetWBSWorkbook(Workbook As IWorkbook)
            _WbsWorkbooks(ProgressStatement) = Workbook
            mustrecord = True
        End Sub

        ''' <summary>The titles of the sets inserted into the minutes are not written in bold.</summary>
        Public Property DoNotBoldFaceTitlesOfSets As Boolean
            Get
                Return InformationFlag("DoNotBoldFaceTitlesOfSets")
            End Get
            Set(value As Boolean)
                SetInformationFlag("DoNotBoldFaceTitlesOfSets", value)
            End Set
        End Property

        ''' <summary>Rows whose article is missing from its database get 999999999 as their price.</summary>
        Public Property Insert999999999WhenMissing As Boolean
            Get
                Return InformationFlag("Insert999999999WhenMissing")
            End Get
            Set(value As Boolean)
                SetInformationFlag("Insert999999999WhenMissing", value)
            End Set
        End Property

        ''' <summary>Articles missing from the database of a set get 999 as their price.</summary>
        Public Property Set999InMissingArticles As Boolean
            Get
                Return InformationFlag("Set999InMissingArticles")
            End Get
            Set(value As Boolean)
                SetInformationFlag("Set999InMissingArticles", value)
            End Set
        End Property

        ''' <summary>The numbering rule of a level (0 to 6) as kept in the estimate: start^variable^end^level^type^ucase^step.</summary>
        Public Property NumberingNewRule(Level As Integer) As String
            Get
                Return GetInformationText("NumberingNewRule" & Level.ToString(CultureInfo.InvariantCulture))
            End Get
            Set(value As String)
                SetInformation("NumberingNewRule" & Level.ToString(CultureInfo.InvariantCulture), 0, If(value, ""))
            End Set
        End Property

        ''' <summary>True when the minutes have the field UNITSOFTHROUGHPUT (the units of the throughput).</summary>
        Public ReadOnly Property mustHandleUnitsOfThroughPut As Boolean
            Get
                Return mustHandleLocalThroughput
            End Get
        End Property

        ''' <summary>Removes the map file of the partner planning tool kept in the estimate.</summary>
        Public Sub RemoveTPMapFileImage()
            SaveBlobToEnviron("#TOPDOWNTPMAPFILE#", Nothing, -1, False)
            mustrecord = True
        End Sub

#End Region

#Region "Formulas of the WBS feature and the WBS items"

        ''' <summary>The item (column A) and the field (row 7) a cell of the expanded WBS sheet stands for.</summary>
        Private Shared Function WbsEntryOf(Cell As IRange, ByRef hex As String, ByRef columnID As String) As Boolean
            If Cell Is Nothing Then Return False
            hex = Cell.Worksheet.Cells(Cell.Row, 0).Text
            columnID = Cell.Worksheet.Cells(7, Cell.Column).Text
            Return hex <> "" AndAlso columnID <> ""
        End Function

        ''' <summary>True when the formula of the cell is kept in the estimate (written with WriteFormulaInBoQ / WriteWBSEntry).</summary>
        Public Function HasWBSEntry(Cell As IRange) As Boolean
            Dim hex As String = "", columnID As String = ""
            If Not WbsEntryOf(Cell, hex, columnID) Then Return False
            Dim id = GetRowIDOfTask(hex)
            If id < 0 Then Return False
            Return CLng(Scalar("SELECT COUNT(*) FROM DataBoQFreeCols WHERE IDInBoQ = @ID AND ColumnID = @Column AND UseWhat = 2", P("@ID", id), P("@Column", columnID))) > 0
        End Function

        ''' <summary>
        ''' What the formula of a cell sums: each call of GetDataFromMinute (rows of the minutes) or
        ''' GetDataFromWBSExtended (items of the WBS) with its reference field, the value of the
        ''' reference and the field summed.
        ''' </summary>
        Public Function ParseFormulaFromBoQ(Cell As IRange) As List(Of FormulaInfo)
            Dim result As New List(Of FormulaInfo)
            If Cell Is Nothing OrElse Not Cell.HasFormula Then Return result
            Dim formula As String = Cell.Formula
            For Each found As Match In Regex.Matches(formula, "(GetDataFromMinute|GetDataFromWBSExtended)\s*\(", RegexOptions.IgnoreCase)
                Dim arguments = SplitArguments(formula, found.Index + found.Length)
                If arguments.Count < 3 Then Continue For
                result.Add(New FormulaInfo With {
                    .FromWhere = If(found.Groups(1).Value.Equals("GetDataFromMinute", StringComparison.OrdinalIgnoreCase), FormulaFrom.MINUTES, FormulaFrom.BoQ),
                    .Reference = arguments(0), .RefValue = arguments(1), .FieldToSum = arguments(2)})
            Next
            Return result
        End Function

        ''' <summary>The arguments of a call starting at a position of a formula (quotes taken off), up to its closing parenthesis.</summary>
        Private Shared Function SplitArguments(formula As String, start As Integer) As List(Of String)
            Dim result As New List(Of String)
            Dim current As New Text.StringBuilder
            Dim depth As Integer = 0
            Dim inQuotes As Boolean = False
            Dim separators As String = Common.ListSeparator & ",;"
            For i As Integer = start To formula.Length - 1
                Dim c = formula(i)
                If inQuotes Then
                    If c = """"c Then
                        If i + 1 < formula.Length AndAlso formula(i + 1) = """"c Then
                            current.Append(c)
                            i += 1
                        Else
                            inQuotes = False
                        End If
                    Else
                        current.Append(c)
                    End If
                ElseIf c = """"c Then
                    inQuotes = True
                ElseIf c = "("c Then
                    depth += 1
                    current.Append(c)
                ElseIf c = ")"c Then
                    If depth = 0 Then
                        result.Add(current.ToString().Trim())
                        Return result
                    End If
                    depth -= 1
                    current.Append(c)
                ElseIf depth = 0 AndAlso separators.IndexOf(c) >= 0 Then
                    result.Add(current.ToString().Trim())
                    current.Clear()
                Else
                    current.Append(c)
                End If
            Next
            Return result
        End Function

        ''' <summary>The unit and the description of an item of the WBS (the description cut to MaxLength characters).</summary>
        Public Function GetUnitAndDescriptonForWBSTask(HexID As String, MaxLength As Integer) As unitAndDescriptionFromWBS
            Dim result As New unitAndDescriptionFromWBS
            Using dt = GetDataTable("SELECT BoQUnit, BoQDescription FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                                    P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(HexID)))
                If dt.Rows.Count = 0 Then Return result
                result.Unit = CStr(dt.Rows(0)("BoQUnit"))
                Dim description As String = CStr(dt.Rows(0)("BoQDescription"))
                result.Description = If(MaxLength > 0 AndAlso description.Length > MaxLength, description.Substring(0, MaxLength), description)
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The WBS variables a task sees (its own and those of its branches) for the formulas of its
        ''' minutes, with the evaluated quantity QEval (1 when the task has none).
        ''' </summary>
        Public Function GetWBSVariablesForFormulasCalculation(HexID As String) As fastComputationVariablesBuffer
            Dim result As New fastComputationVariablesBuffer With {.valueForQEval = 1}
            For Each pair In GetWBSVariablesForBranchOrTask(ResolveTaskKey(HexID), False)
                result.Variables(pair.Key) = pair.Value.Value
                If pair.Key.Equals("QEval", StringComparison.OrdinalIgnoreCase) Then
                    Dim number As Double
                    If pair.Value.Value IsNot Nothing AndAlso Double.TryParse(Convert.ToString(pair.Value.Value, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then result.valueForQEval = number
                End If
            Next
            Return result
        End Function

        ''' <summary>True when rows of the minutes of an item or of the items of its branch are named by formulas of the WBS.</summary>
        Public Function UsedInBoQReferences(TaskIndex As String) As Boolean
            For Each row As DataRow In GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex LIKE @Prefix",
                                                    P("@Version", ProgressStatement), P("@Prefix", SignificantPartOf(ResolveTaskKey(TaskIndex)) & "%")).Rows
                Dim task = CStr(row(0))
                If UsedInBoQReferences(task, 0, GetTaskMaxLineNumber(task) + 1) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Gives every native sheet of the overhead nested with outlines the sums of its children, and keeps the overhead.</summary>
        Public Sub ImplementFormulasForNestedOutlines()
            Dim workbook = GetOverheadWorkbook()
            For Each sheet As IWorksheet In workbook.Worksheets
                If KindTotalColumns(SheetKindOf(sheet)).Length > 0 Then ImplementFormulasForNestedOutlines(sheet)
            Next
            StoreOverheadWorkbookSilently()
        End Sub

        ''' <summary>Writes back the owners items had, as the undo of a change kept them (rows RowID, BOQTheTaskOwner of the table BoQ).</summary>
        Public Sub RestoreOldOwners(OldOwners As DataTable)
            If OldOwners Is Nothing Then Return
            For Each row As DataRow In OldOwners.Rows
                ExecSql("UPDATE BoQ SET BoQTheTaskOwner = @Owner WHERE RowID = @ID", P("@Owner", If(row("BOQTheTaskOwner") Is DBNull.Value, "", CStr(row("BOQTheTaskOwner")))), P("@ID", row("RowID")))
            Next
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Writes back the values a column of the items had, as the undo of a change kept them: for
        ''' KeyInGantt the rows RowID, BoQKeyInGantt, BoQGanttMode of BoQ, for a free column the rows
        ''' RowID, NumericValues, TextValue (no value: the item had none).
        ''' </summary>
        Public Sub RestoreOldFreeFields(OldValues As DataTable, ColumnID As String)
            If OldValues Is Nothing Then Return
            For Each row As DataRow In OldValues.Rows
                If ColumnID = "KeyInGantt" Then
                    ExecSql("UPDATE BoQ SET BoQKeyInGantt = @Key, BoQGanttMode = @Mode WHERE RowID = @ID",
                            P("@Key", If(row("BoQKeyInGantt") Is DBNull.Value, "", CStr(row("BoQKeyInGantt")))), P("@Mode", If(row("BoQGanttMode") Is DBNull.Value, 0, CInt(row("BoQGanttMode")))), P("@ID", row("RowID")))
                ElseIf row("NumericValues") Is DBNull.Value AndAlso row("TextValue") Is DBNull.Value Then
                    ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ = @ID AND ColumnID = @Column", P("@ID", row("RowID")), P("@Column", ColumnID))
                Else
                    Dim text As String = If(row("TextValue") Is DBNull.Value, "", CStr(row("TextValue")))
                    Dim number As Double = If(row("NumericValues") Is DBNull.Value, 0, CDbl(row("NumericValues")))
                    If ExecSql("UPDATE DataBoQFreeCols SET TextValue = @Text, NumericValues = @Number WHERE IDInBoQ = @ID AND ColumnID = @Column",
                               P("@Text", text), P("@Number", number), P("@ID", row("RowID")), P("@Column", ColumnID)) = 0 Then
                        ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat) VALUES (@ID, @Column, @Text, @Number, @UseWhat)",
                                P("@ID", row("RowID")), P("@Column", ColumnID), P("@Text", text), P("@Number", number), P("@UseWhat", If(text = "", 0, 1)))
                    End If
                End If
            Next
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Writes back labels, as the undo of a numbering kept them from the BoQ sheet: one label per
        ''' item in the order of the screen, for the branch of StartingTaskIndex (all items when "").
        ''' </summary>
        Public Sub RenumberBoqWithData(Labels As String(), StartingTaskIndex As String)
            If Labels Is Nothing Then Return
            Dim condition As String = "ProgressStatementItBelongs = @Version AND BoQPosOnScreen > 0" & If(String.IsNullOrEmpty(StartingTaskIndex), "", " AND BoQHexIndex LIKE @Prefix")
            Dim items = GetDataTable("SELECT RowID FROM BoQ WHERE " & condition & " ORDER BY BoQPosOnScreen, BoQHexIndex",
                                     P("@Version", ProgressStatement), P("@Prefix", SignificantPartOf(ResolveTaskKey(StartingTaskIndex)) & "%")).Rows
            For i As Integer = 0 To Math.Min(Labels.Length, items.Count) - 1
                ExecSql("UPDATE BoQ SET BoQLabel = @Label WHERE RowID = @ID", P("@Label", If(Labels(i), "")), P("@ID", items(i)(0)))
            Next
            mustrecord = True
        End Sub

#End Region

#Region "Minutes, the overhead and the planner"

        ''' <summary>The number of rows of the minute of a task (the header not counted).</summary>
        Public Function GetNumberOfRowsForTask(TaskIndex As String) As Integer
            Return CInt(CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0",
                                    P("@Version", ProgressStatement), P("@Task", TaskIndex))))
        End Function

        ''' <summary>
        ''' Makes sure rows of a task can go into the database of the estimate (which is made when
        ''' missing) and gives the line of the database they go after: its first free line. 0 when the
        ''' task has no row to move.
        ''' </summary>
        Public Function ensureCanMoveToDbOfEstimate(TaskIndex As String) As Integer
            If GetNumberOfRowsForTask(TaskIndex) = 0 Then Return 0
            If Not DatabaseOfEstimate Then CreateDataBaseOfEstimate()
            Return GetTaskMaxLineNumber(DatabaseOfEstimateIndex) + 1
        End Function

        ''' <summary>
        ''' Inserts the rows FirstRow to LastRow into a sheet of the overhead (whole rows) and makes the
        ''' sums of the sheet whose range ended just above them take them in. LastCoreRow is the last
        ''' row of the part of the estimate itself (at the top of the sheet) after the insertion: the
        ''' formulas of that part are left alone when the rows go into a part below it.
        ''' </summary>
        Public Sub InsertRowsAndAdaptFormulas(Sheet As IWorksheet, FirstRow As Integer, LastRow As Integer, LastCoreRow As Integer)
            If Sheet Is Nothing OrElse LastRow < FirstRow Then Return
            Sheet.Cells(FirstRow, 0, LastRow, 0).EntireRow.Insert()
            ' In A1 notation the row above the new rows is FirstRow, the last new row LastRow + 1.
            Dim rangePattern As New Regex("(\$?[A-Z]{1,3}\$?)(\d+):(\$?[A-Z]{1,3}\$?)" & FirstRow.ToString(CultureInfo.InvariantCulture) & "(?!\d)")
            Dim used = Sheet.UsedRange
            For r As Integer = used.Row To used.Row + used.RowCount - 1
                If r >= FirstRow AndAlso r <= LastRow Then Continue For
                If FirstRow > LastCoreRow AndAlso r <= LastCoreRow Then Continue For
                For c As Integer = used.Column To used.Column + used.ColumnCount - 1
                    Dim cell = Sheet.Cells(r, c)
                    If Not cell.HasFormula Then Continue For
                    Dim formula As String = cell.Formula
                    ' A range holding the cell of the formula itself is left alone.
                    Dim adapted = rangePattern.Replace(formula, Function(m) If(CInt(m.Groups(2).Value) <= FirstRow AndAlso Not (r >= CInt(m.Groups(2).Value) - 1 AndAlso r <= FirstRow - 1),
                                                                               m.Groups(1).Value & m.Groups(2).Value & ":" & m.Groups(3).Value & (LastRow + 1).ToString(CultureInfo.InvariantCulture),
                                                                               m.Value))
                    If adapted <> formula Then cell.Formula = adapted
                Next
            Next
        End Sub

        ''' <summary>
        ''' Fills the estimate with the content of another one (its WBS and its minutes with their
        ''' data, from the estimate itself, version 0), in place of the items and minutes of the
        ''' current version. The fields both files know are taken.
        ''' </summary>
        Public Sub ImportContentFromEstimate(SourceEstimateFile As String)
            If Not File.Exists(SourceEstimateFile) Then Return
            AttachEstimate(SourceEstimateFile, "SourceEstimate", True)
            Try
                Dim owned = BeginOwnTransaction()
                Try
                    For Each child In MinuteChildTables
                        ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)", P("@Version", ProgressStatement))
                    Next
                    ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version)", P("@Version", ProgressStatement))
                    ExecSql("DELETE FROM LocalVars WHERE IDInWBS IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version)", P("@Version", ProgressStatement))
                    For Each table In {"Minutes", "BoQ", "WBS"}
                        ExecSql("DELETE FROM " & table & " WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                        Dim columns = CommonColumns(table)
                        If columns.Count = 0 Then Continue For
                        ExecSql("INSERT INTO " & table & " (" & String.Join(", ", columns) & ") SELECT " &
                                String.Join(", ", columns.Select(Function(c) If(c.Equals("ProgressStatementItBelongs", StringComparison.OrdinalIgnoreCase), "@Version", c))) &
                                " FROM SourceEstimate." & table & " WHERE ProgressStatementItBelongs = 0", P("@Version", ProgressStatement))
                    Next
                    For Each child In MinuteChildTables
                        CopyChildRowsFromSource(child, "IDInMinutes", "Minutes", "np.TaskIndex = op.TaskIndex AND np.LineNumber = op.LineNumber")
                    Next
                    CopyChildRowsFromSource("DataBoQFreeCols", "IDInBoQ", "BoQ", "np.BoQHexIndex = op.BoQHexIndex")
                    CopyChildRowsFromSource("LocalVars", "IDInWBS", "BoQ", "np.BoQHexIndex = op.BoQHexIndex")
                    ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement))
                    ExecSql("UPDATE BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                    EndOwnTransaction(owned, True)
                Catch
                    EndOwnTransaction(owned, False)
                    Throw
                End Try
            Finally
                AttachEstimate(SourceEstimateFile, "SourceEstimate", False)
            End Try
            _DbaseTree = Nothing
            MustAdaptDbaseTree = True
            MustReFreshGantt = True
            resetBufferForWBSVariables()
            SetMightNeedRecalc()
            RaiseEstimateChanged(WhatIsChanged.EstimateStructure)
        End Sub

        ''' <summary>The columns (RowID left out) a table has both in the estimate and in the attached source estimate.</summary>
        Private Function CommonColumns(table As String) As List(Of String)
            Dim source As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("PRAGMA SourceEstimate.table_info(" & table & ")").Rows
                source.Add(CStr(row("name")))
            Next
            Return GetColumnNames(table).Where(Function(c) source.Contains(c) AndAlso Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>Copies the rows of a child table of the source estimate to the parent rows made from theirs (matched by their key columns).</summary>
        Private Sub CopyChildRowsFromSource(child As String, parentKeyColumn As String, parent As String, parentMatch As String)
            Dim columns = CommonColumns(child)
            If columns.Count = 0 Then Return
            Dim selectList = String.Join(", ", columns.Select(Function(c) If(c.Equals(parentKeyColumn, StringComparison.OrdinalIgnoreCase), "np.RowID", "d." & c)))
            ExecSql("INSERT INTO " & child & " (" & String.Join(", ", columns) & ") SELECT " & selectList & " FROM SourceEstimate." & child & " d " &
                    "INNER JOIN SourceEstimate." & parent & " op ON op.RowID = d." & parentKeyColumn & " AND op.ProgressStatementItBelongs = 0 " &
                    "INNER JOIN main." & parent & " np ON np.ProgressStatementItBelongs = @Version AND " & parentMatch,
                    P("@Version", ProgressStatement))
        End Sub

        ''' <summary>
        ''' Gives the tasks of the planner the work of the rows of the minutes assigned to them (the
        ''' times of the workforce of the rows, by the share of each row given to the task, for the
        ''' quantities of the items). With OnlyWhenRequired nothing is done unless the planner must be
        ''' refreshed.
        ''' </summary>
        Public Sub SetGanttFromMinutes(OnlyWhenRequired As Boolean)
            If OnlyWhenRequired AndAlso Not MustReFreshGantt Then Return
            Dim gantt = Gantt1
            If gantt Is Nothing Then Return
            Using dt = GetDataTable("SELECT g.KeyInGantt, SUM(w.TotalTime * g.Percent / 100.0 * b.BoQInternalQuantity) AS Hours FROM DataMinutesGantt g " &
                                    "INNER JOIN Minutes m ON m.RowID = g.IDInMinutes INNER JOIN DataMinutesWF w ON w.IDInMinutes = m.RowID " &
                                    "INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                    "WHERE m.ProgressStatementItBelongs = @Version AND b.BoQPosOnScreen >= 0 AND b.BoQIsAnOption = 0 GROUP BY g.KeyInGantt",
                                    P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    Dim task = gantt.Tasks.FindItemByKey(CStr(row("KeyInGantt")))
                    If task Is Nothing OrElse row("Hours") Is DBNull.Value Then Continue For
                    task.Work = TimeSpan.FromHours(CDbl(row("Hours")))
                Next
            End Using
            SaveGantt(True)
            MustReFreshGantt = False
        End Sub

#End Region

#Region "The tree of the database of the estimate"

        ''' <summary>The field of the internal articles the tree of the database is bound to ("" when none).</summary>
        Private Shared Function BoundColumnOf(BoundField As QDVDatabase.IndexFields) As String
            Select Case BoundField
                Case QDVDatabase.IndexFields.Reference : Return "Reference"
                Case QDVDatabase.IndexFields.Description : Return "Description"
                Case QDVDatabase.IndexFields.Family : Return "Family"
                Case QDVDatabase.IndexFields.Manufacturer : Return "Manufacturer"
                Case QDVDatabase.IndexFields.UserDefinedField : Return "UserDefinedField"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' The branches of the tree of the database of the estimate (code, text), as the editor of
        ''' the tree keeps them in the estimate: a workbook whose first sheet has the codes in column A
        ''' and the texts in every language in column E (or the text in column B).
        ''' </summary>
        Private Function ReadDatabaseOfEstimateBranches() As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            Dim data = GetBlobFromEnviron("#DatabaseOfEstimateTree#", 0, False)
            If data Is Nothing OrElse data.Length = 0 Then Return result
            Dim workbook As IWorkbook
            Try
                workbook = Factory.GetWorkbookSet(CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(data)
            Catch ex As Exception
                Return result
            End Try
            Dim sheet = workbook.ActiveWorksheet
            Dim language As String = If(MyAPI IsNot Nothing AndAlso MyAPI.CommonSettings IsNot Nothing, MyAPI.CommonSettings.UserInterfaceLanguageCode, "")
            For r As Integer = 1 To sheet.UsedRange.Row + sheet.UsedRange.RowCount - 1
                Dim code As String = sheet.Cells(r, 0).Text.Trim()
                If code = "" Then Continue For
                Dim text As String = sheet.Cells(r, 4).Text
                If text = "" Then text = sheet.Cells(r, 1).Text
                result.Add(New KeyValuePair(Of String, String)(code, LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(text, language, False)))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Builds the tree of the database of the estimate (DbaseTree) with its branches when it is
        ''' bound to a field of the articles. The rows of the database are then put in the order of
        ''' the tree (each branch after its parent: its articles, then its sets; the rows of no named
        ''' article first); Changed tells whether lines of the database got another number.
        ''' </summary>
        Public Sub GetDatabaseofEstimateTree(BoundField As QDVDatabase.IndexFields, ByRef Changed As Boolean)
            Changed = False
            If Not DatabaseOfEstimate Then
                _DbaseTree = Nothing
                MustAdaptDbaseTree = False
                Return
            End If
            Dim column = BoundColumnOf(BoundField)
            Dim branches = If(column = "", New List(Of KeyValuePair(Of String, String)), ReadDatabaseOfEstimateBranches())
            Dim valueOfArticle As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If column <> "" Then
                For Each row As DataRow In GetDataTable("SELECT InternalArticleName, " & column & " FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base AND InternalArticleName <> ''",
                                                        P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex)).Rows
                    valueOfArticle(CStr(row(0))) = If(row(1) Is DBNull.Value, "", CStr(row(1)))
                Next
            End If
            Dim tree As New DatabaseOfEstimateTree(Me)
            tree.BuildNodes(branches, valueOfArticle)
            If branches.Count > 0 AndAlso OrderDatabaseOfEstimateAsTree(tree) Then
                Changed = True
                tree = New DatabaseOfEstimateTree(Me)
                tree.BuildNodes(branches, valueOfArticle)
            End If
            _DbaseTree = tree
            MustAdaptDbaseTree = False
        End Sub

        ''' <summary>Numbers the rows of the database of the estimate in the order of its tree; True when a line got another number.</summary>
        Private Function OrderDatabaseOfEstimateAsTree(tree As DatabaseOfEstimateTree) As Boolean
            Dim rows = GetDataTable("SELECT RowID, LineNumber FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base AND LineNumber > 0 ORDER BY LineNumber",
                                    P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex)).Rows.Cast(Of DataRow)().
                       Select(Function(r) New KeyValuePair(Of Long, Integer)(CLng(r(0)), CInt(r(1)))).ToList()
            Dim order As New List(Of Long)
            Dim placed As New HashSet(Of Long)
            Dim place = Sub(name As String)
                            Dim first As Integer = 0, last As Integer = 0
                            tree.GetLineNrsFromArticleName(name, first, last)
                            For Each row In rows
                                If row.Value >= first AndAlso row.Value <= last AndAlso placed.Add(row.Key) Then order.Add(row.Key)
                            Next
                        End Sub
            ' The rows of no named article keep their place at the top.
            Dim named As New HashSet(Of Long)
            For Each name In tree.ArticleNames
                Dim first As Integer = 0, last As Integer = 0
                tree.GetLineNrsFromArticleName(name, first, last)
                For Each row In rows
                    If row.Value >= first AndAlso row.Value <= last Then named.Add(row.Key)
                Next
            Next
            For Each row In rows
                If Not named.Contains(row.Key) AndAlso placed.Add(row.Key) Then order.Add(row.Key)
            Next
            For Each node In tree
                For Each name In node.Articles.Concat(node.Sets)
                    place(name)
                Next
            Next
            Dim changed As Boolean = False
            For i As Integer = 0 To order.Count - 1
                If rows.First(Function(r) r.Key = order(i)).Value <> i + 1 Then changed = True
            Next
            If Not changed Then Return False
            Dim owned = BeginOwnTransaction()
            Try
                For i As Integer = 0 To order.Count - 1
                    ExecSql("UPDATE Minutes SET LineNumber = @Line WHERE RowID = @ID", P("@Line", -(i + 1)), P("@ID", order(i)))
                Next
                ExecSql("UPDATE Minutes SET LineNumber = -LineNumber WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base AND LineNumber < 0",
                        P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            Return True
        End Function

        Partial Public Class DatabaseOfEstimateTree
            Implements IEnumerable(Of DbaseNode)

            ''' <summary>The key of the top branch of the tree (the main branch, as the windows name it).</summary>
            Public Shared Property MainBranchName As String = "Dbase main"

            Private _Nodes As List(Of DbaseNode)
            Private ReadOnly _NodeOfArticle As New Dictionary(Of String, DbaseNode)(StringComparer.OrdinalIgnoreCase)

            ''' <summary>
            ''' Makes the branches (code, text; the parent of a branch is the longest other code
            ''' beginning it) and puts each internal article into the deepest branch whose code begins
            ''' its value of the bound field (the top branch when none does).
            ''' </summary>
            Friend Sub BuildNodes(branches As List(Of KeyValuePair(Of String, String)), valueOfArticle As Dictionary(Of String, String))
                _Nodes = New List(Of DbaseNode)
                _NodeOfArticle.Clear()
                Dim root As New DbaseNode With {.Key = MainBranchName}
                _Nodes.Add(root)
                Dim byCode As New Dictionary(Of String, DbaseNode)(StringComparer.Ordinal)
                ' Sorted by code, a branch comes after the branch whose code begins it.
                For Each branch In branches.OrderBy(Function(b) b.Key, StringComparer.Ordinal)
                    If byCode.ContainsKey(branch.Key) Then Continue For
                    Dim parentCode = byCode.Keys.Where(Function(c) branch.Key.StartsWith(c, StringComparison.Ordinal)).OrderByDescending(Function(c) c.Length).FirstOrDefault()
                    Dim node As New DbaseNode With {.Key = branch.Key, .Description = branch.Value, .ParentNode = If(parentCode Is Nothing, root, byCode(parentCode))}
                    byCode.Add(branch.Key, node)
                    _Nodes.Add(node)
                Next
                For Each name In _Lines.Keys.OrderBy(Function(n) _Lines(n).Key)
                    Dim value As String = Nothing
                    Dim node As DbaseNode = root
                    If valueOfArticle IsNot Nothing AndAlso valueOfArticle.TryGetValue(name, value) AndAlso value <> "" Then
                        Dim code = byCode.Keys.Where(Function(c) value.StartsWith(c, StringComparison.Ordinal)).OrderByDescending(Function(c) c.Length).FirstOrDefault()
                        If code IsNot Nothing Then node = byCode(code)
                    End If
                    If IsSet(name) Then node.Sets.Add(name) Else node.Articles.Add(name)
                    _NodeOfArticle(name) = node
                Next
            End Sub

            Private Sub EnsureNodes()
                If _Nodes Is Nothing Then BuildNodes(New List(Of KeyValuePair(Of String, String)), Nothing)
            End Sub

            ''' <summary>The branches, each after its parent (the top branch first).</summary>
            Public Function GetEnumerator() As IEnumerator(Of DbaseNode) Implements IEnumerable(Of DbaseNode).GetEnumerator
                EnsureNodes()
                Return _Nodes.GetEnumerator()
            End Function

            Private Function GetEnumeratorOfObjects() As IEnumerator Implements IEnumerable.GetEnumerator
                Return GetEnumerator()
            End Function

            ''' <summary>
            ''' The lines of a node of the tree: "#Branch#key" (the articles of the branch and of the
            ''' branches below it; the top branch: every line), "#Articles#key" (the articles of one row
            ''' of the branch), "#NotNamed#" (the rows before the first named article). An unknown
            ''' branch gives the top branch, and its name.
            ''' </summary>
            Private Sub GetLineNrsOfNode(ByRef NodeName As String, ByRef FirstLineNr As Integer, ByRef LastLineNr As Integer)
                EnsureNodes()
                FirstLineNr = -1
                LastLineNr = -1
                Dim names As IEnumerable(Of String) = Nothing
                If NodeName = "#NotNamed#" Then
                    Dim firstNamed = If(_Lines.Count = 0, Integer.MaxValue, _Lines.Values.Min(Function(l) l.Key))
                    If _HasNotNamedArticles AndAlso firstNamed > 1 Then
                        FirstLineNr = 1
                        LastLineNr = If(firstNamed = Integer.MaxValue, Integer.MaxValue, firstNamed - 1)
                    End If
                    Return
                End If
                Dim key As String = ""
                Dim articlesOnly As Boolean = NodeName.StartsWith("#Articles#")
                If articlesOnly Then key = NodeName.Substring(10) Else If NodeName.StartsWith("#Branch#") Then key = NodeName.Substring(8)
                Dim node = _Nodes.FirstOrDefault(Function(n) n.Key = key)
                If node Is Nothing Then
                    node = _Nodes(0)
                    articlesOnly = False
                    NodeName = "#Branch#" & node.Key
                End If
                If node Is _Nodes(0) AndAlso Not articlesOnly Then
                    ' The top branch shows the whole database.
                    If _Lines.Count = 0 AndAlso Not _HasNotNamedArticles Then Return
                    FirstLineNr = 1
                    LastLineNr = If(_Lines.Count = 0, Integer.MaxValue, Math.Max(_Lines.Values.Max(Function(l) l.Value), 1))
                    If _HasNotNamedArticles AndAlso _Lines.Count = 0 Then LastLineNr = Integer.MaxValue
                    Return
                End If
                If articlesOnly Then
                    names = node.Articles
                Else
                    names = _Nodes.Where(Function(n) IsBelow(n, node)).SelectMany(Function(n) n.Articles.Concat(n.Sets))
                End If
                For Each name In names
                    Dim lines = _Lines(name)
                    If FirstLineNr = -1 OrElse lines.Key < FirstLineNr Then FirstLineNr = lines.Key
                    If lines.Value > LastLineNr Then LastLineNr = lines.Value
                Next
            End Sub

            ''' <summary>True when a node is the branch given or below it.</summary>
            Private Shared Function IsBelow(node As DbaseNode, branch As DbaseNode) As Boolean
                While node IsNot Nothing
                    If node Is branch Then Return True
                    node = node.ParentNode
                End While
                Return False
            End Function

            ''' <summary>
            ''' What the tree shows for a line of the database: the set it belongs to, else the node of
            ''' the articles of its branch ("#Articles#" when the branch also has sets, else "#Branch#"
            ''' and its key), else "#NotNamed#".
            ''' </summary>
            Public Function GetArticleNameFromLineNr(LineNumber As Integer) As String
                EnsureNodes()
                For Each pair In _Lines
                    If LineNumber >= pair.Value.Key AndAlso LineNumber <= pair.Value.Value Then
                        If IsSet(pair.Key) Then Return pair.Key
                        Dim node = _NodeOfArticle(pair.Key)
                        Return If(node.Sets.Count > 0, "#Articles#", "#Branch#") & node.Key
                    End If
                Next
                Return If(_HasNotNamedArticles, "#NotNamed#", "#Branch#" & _Nodes(0).Key)
            End Function
        End Class

#End Region

#Region "Snapshot for the converters"

        ''' <summary>A snapshot of the estimate for the converters of other formats: its items and the names of its global variables.</summary>
        Public Function GetDTO() As EstimateDTO
            Dim result As New EstimateDTO With {
                .FullPathOnDisk = FullPathOnDisk,
                .Title = Path.GetFileNameWithoutExtension(If(FullPathOnDisk, "")),
                .Currency = GetDefaultCurrency(),
                .Version = ProgressStatement}
            Dim creation = GetInformationValue("CreationDate")
            If creation > 0 Then result.CreationDate = Date.FromOADate(creation)
            For Each row As DataRow In GetDataTable("SELECT BoQHexIndex, BoQGuid, BoQLabel, BoQDescription, BoQUnit, BoQQuantity, BoQIsAMinute, BoQIsAnOption FROM BoQ " &
                                                    "WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 ORDER BY BoQPosOnScreen, BoQHexIndex", P("@Version", ProgressStatement)).Rows
                result.Tasks.Add(New EstimateDTO.TaskDTO With {
                    .HexIndex = CStr(row("BoQHexIndex")), .Guid = CStr(row("BoQGuid")), .Label = CStr(row("BoQLabel")), .Description = CStr(row("BoQDescription")),
                    .Unit = CStr(row("BoQUnit")), .Quantity = CDbl(row("BoQQuantity")), .IsAMinute = CLng(row("BoQIsAMinute")) <> 0, .IsAnOption = CLng(row("BoQIsAnOption")) <> 0})
            Next
            For Each row As DataRow In GlobalVars.Rows
                result.GlobalVariables.Add(CStr(row("VarName")))
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
