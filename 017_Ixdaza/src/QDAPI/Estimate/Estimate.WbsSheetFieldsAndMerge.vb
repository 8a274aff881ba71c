Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Columns of the WBS sheet"

        ''' <summary>
        ''' The columns of the WBS as the expanded sheet of the WBS workbook defines them, keyed by
        ''' their column in the sheet. Its hidden header rows tell what a column shows: row 0 the kind
        ''' ("Condensed" a column of the item itself, "Field" / "ExpandedField" a field of the minutes
        ''' summed up, "User" / "Expanded" a free column), row 1 the reference number of the column
        ''' (for the item's own columns: 0 item, 1 description, 2 unit, 3 quantity ...), row 7 the
        ''' field, rows 10 and 11 the caption, row 12 the model row of the values.
        ''' </summary>
        Public Function GetColumnDefinitionWBS() As Dictionary(Of Integer, Common.ColumnsWBS)
            Dim result As New Dictionary(Of Integer, Common.ColumnsWBS)
            Dim workbook = GetWBSWorkbook(-1)
            If workbook Is Nothing OrElse workbook.Worksheets.Count < 2 Then Return result
            Dim sheet As IWorksheet = workbook.Worksheets(1)
            Dim lastColumn As Integer = Math.Min(255, sheet.UsedRange.Column + sheet.UsedRange.ColumnCount - 1)
            For column As Integer = 0 To lastColumn
                ' Column 25 holds the choice "take / ignore" of the rows, not a column of the WBS.
                If column = 25 Then Continue For
                Dim kind As String = sheet.Cells(0, column).Text
                If kind = "" Then Continue For
                Dim reference As Integer = -1
                Dim referenceValue = sheet.Cells(1, column).Value
                If referenceValue IsNot Nothing AndAlso IsNumeric(referenceValue) Then reference = CInt(referenceValue)
                Dim columnID As String = sheet.Cells(7, column).Text
                Dim info As New Common.ColumnsWBS With {.Column = column, .ColumnKey = reference}
                Select Case kind
                    Case "Condensed"
                        info.TypeOfColumn = If(reference >= 0 AndAlso reference <= 2, Common.TypeOfBoQColumn.Article, Common.TypeOfBoQColumn.WBSSystemProperty)
                        If columnID = "" AndAlso [Enum].IsDefined(GetType(Common.SystemProperties_CapSpecific), reference) Then
                            columnID = "WBS_" & [Enum].GetName(GetType(Common.SystemProperties_CapSpecific), reference)
                        End If
                    Case "Field", "ExpandedField"
                        info.TypeOfColumn = Common.TypeOfBoQColumn.ColumnToFieldsDefinedIntoPrices
                        columnID = GetFieldMnemonic(columnID)
                    Case Else
                        Dim upper As String = columnID.ToUpperInvariant()
                        info.TypeOfColumn = If(upper.StartsWith("DESCRIPTION_") OrElse upper.StartsWith("UNIT_"), Common.TypeOfBoQColumn.WBS, Common.TypeOfBoQColumn.SuppColumn)
                End Select
                info.ColumnID = columnID
                Dim caption As String = (sheet.Cells(10, column).Text & " " & sheet.Cells(11, column).Text).Trim()
                info.ShownName = If(caption = "", columnID, caption)
                info.Width = sheet.Cells(0, column).ColumnWidth
                info.Visible = info.Width > 0 AndAlso Not sheet.Cells(0, column).EntireColumn.Hidden
                info.NumberFormat = sheet.Cells(12, column).NumberFormat
                result(column) = info
            Next
            Return result
        End Function

#End Region

#Region "Extensions of the columns of progress statements"

        ' A column of the WBS showing a field of another progress statement carries an extension
        ' after its field: "$n" for the progress statement number n, "$_n" for the one n steps
        ' before the version loaded; the version loaded has no extension.

        ''' <summary>The extension of the columns of each version (ProgressStatement) the estimate keeps.</summary>
        Public Function GetProgressExtensions() As Dictionary(Of Integer, String)
            Dim result As New Dictionary(Of Integer, String)
            For Each pair In GetProgressLevels()
                If Not result.ContainsKey(pair.Value) Then result.Add(pair.Value, "$" & pair.Key.ToString(CultureInfo.InvariantCulture))
            Next
            result(ProgressStatement) = ""
            Return result
        End Function

        ''' <summary>The version (ProgressStatement) each extension of a column stands for ("" = the version loaded).</summary>
        Public Function GetExtensionsProgess() As Dictionary(Of String, Integer)
            Dim result As New Dictionary(Of String, Integer)
            Dim levels = GetProgressLevels()
            Dim current As Integer = GetProgressNumber()
            For Each pair In levels
                result("$" & pair.Key.ToString(CultureInfo.InvariantCulture)) = pair.Value
                If pair.Key < current Then result("$_" & (current - pair.Key).ToString(CultureInfo.InvariantCulture)) = pair.Value
            Next
            result("") = ProgressStatement
            Return result
        End Function

#End Region

#Region "Rows of the WBS, scenarios"

        ''' <summary>Every item of the WBS of the version loaded, in the order of the screen.</summary>
        Public Function GetBoQRows() As List(Of EstimateData.BoQRow)
            Return EstimateData.BoQRow.ReadAll(Me)
        End Function

        ''' <summary>The scenarios of quantities of the estimate (its scenarios workbook kept in the estimate).</summary>
        Public ReadOnly Property Scenarios As clScenarios
            Get
                Return New clScenarios(Me, Nothing)
            End Get
        End Property

#End Region

#Region "Global variables, free columns"

        ''' <summary>Writes a global variable of the current version; an existing variable keeps its access.</summary>
        Public Function WriteGlobalVariable(VarName As String, VarType As EGlobalVarType, Value As Object) As Boolean
            Dim access As EGlobalVarAccess = EGlobalVarAccess.ReadWrite
            Dim existing = GlobalVars.Rows.Find(VarName)
            If existing IsNot Nothing Then access = CType(CInt(existing("Access")), EGlobalVarAccess)
            Return WriteGlobalVariable(VarName, VarType, Value, access)
        End Function

        ''' <summary>The items of the WBS by their row on screen (BoQPosOnScreen).</summary>
        Private Function ItemsByPositionOnScreen() As Dictionary(Of Integer, String)
            Dim result As New Dictionary(Of Integer, String)
            Using dt = GetDataTable("SELECT BoQPosOnScreen, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0", P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    result(CInt(row(0))) = CStr(row(1))
                Next
            End Using
            Return result
        End Function

        Private Function ValuesByItem(Values As IEnumerable(Of ImageOfDataBOQFreeCols)) As Dictionary(Of String, ImageOfDataBOQFreeCols)
            Dim items = ItemsByPositionOnScreen()
            Dim result As New Dictionary(Of String, ImageOfDataBOQFreeCols)
            If Values Is Nothing Then Return result
            For Each value In Values
                Dim hex As String = Nothing
                If items.TryGetValue(value.rowinWBS, hex) Then result(hex) = value
            Next
            Return result
        End Function

        ''' <summary>Writes the values of a free column; each value goes to the item at its row on screen (rowinWBS).</summary>
        Public Sub FillFullFreeColumn(ColumnID As String, Values As List(Of ImageOfDataBOQFreeCols))
            FillFullFreeColumn(ColumnID, ValuesByItem(Values))
        End Sub

        ''' <summary>Writes the quantities given; each value goes to the item at its row on screen (rowinWBS).</summary>
        Public Sub FillQuantityColumn(Values As List(Of ImageOfDataBOQFreeCols))
            FillQuantityColumn(ValuesByItem(Values))
        End Sub

        ''' <summary>
        ''' Gives an item the values of the free columns of its parent branch it lacks (one column, or
        ''' every column with ""); with OnlyWhereEmpty a value the item has, even empty, is kept only
        ''' when it is not empty. The columns of the item itself (documents, workbooks, marks of the
        ''' merges: ids starting with "_") are not copied.
        ''' </summary>
        Public Sub CopyFromParentBranch(HexID As String, ColumnID As String, OnlyWhereEmpty As Boolean)
            Dim item = ResolveTaskKey(HexID)
            Dim parent = ParentIndexOf(item)
            If parent = "" Then Return
            Dim itemRowID = GetRowIDOfTask(item)
            Dim parentRowID = GetRowIDOfTask(parent)
            If itemRowID < 0 OrElse parentRowID < 0 Then Return
            Dim own As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT RowID, ColumnID, TextValue, NumericValues, UseWhat FROM DataBoQFreeCols WHERE IDInBoQ = @ID", P("@ID", itemRowID)).Rows
                own(CStr(row("ColumnID"))) = row
            Next
            For Each row As DataRow In GetDataTable("SELECT ColumnID, TextValue, NumericValues, UseWhat FROM DataBoQFreeCols WHERE IDInBoQ = @ID", P("@ID", parentRowID)).Rows
                Dim column As String = CStr(row("ColumnID"))
                If column.StartsWith("_") Then Continue For
                If ColumnID <> "" AndAlso Not column.Equals(ColumnID, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim existing As DataRow = Nothing
                If own.TryGetValue(column, existing) Then
                    Dim isEmpty As Boolean = If(CDbl(existing("UseWhat")) = 0, CDbl(existing("NumericValues")) = 0, CStr(existing("TextValue")) = "")
                    If Not OnlyWhereEmpty OrElse Not isEmpty Then Continue For
                    ExecSql("UPDATE DataBoQFreeCols SET TextValue = @Text, NumericValues = @Number, UseWhat = @UseWhat WHERE RowID = @RowID",
                            P("@Text", row("TextValue")), P("@Number", row("NumericValues")), P("@UseWhat", row("UseWhat")), P("@RowID", existing("RowID")))
                Else
                    ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat) VALUES (@ID, @Column, @Text, @Number, @UseWhat)",
                            P("@ID", itemRowID), P("@Column", column), P("@Text", row("TextValue")), P("@Number", row("NumericValues")), P("@UseWhat", row("UseWhat")))
                End If
            Next
            mustrecord = True
        End Sub

#End Region

#Region "Workbook of the WBS variables of an item"

        Private Const VariablesWorkbookColumn As String = "_VariablesWorkbook"

        ''' <summary>The workbook (xlsx bytes) that writes the WBS variables of an item; Nothing when it has none.</summary>
        Public Function GetWBSVariablesWorkbook(HexID As String) As Byte()
            Dim data = Scalar("SELECT d.Anydocument FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ " &
                              "WHERE b.ProgressStatementItBelongs = @Version AND b.BoQHexIndex = @Hex AND d.ColumnID = @Column",
                              P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(HexID)), P("@Column", VariablesWorkbookColumn))
            Return TryCast(data, Byte())
        End Function

        ''' <summary>Keeps the workbook of the WBS variables of an item (Nothing removes it).</summary>
        Public Sub SetWBSVariablesWorkbook(HexID As String, Data As Byte())
            Dim rowID = GetRowIDOfTask(HexID)
            If rowID < 0 Then Return
            If Data Is Nothing OrElse Data.Length = 0 Then
                ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ = @ID AND ColumnID = @Column", P("@ID", rowID), P("@Column", VariablesWorkbookColumn))
            Else
                ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat, Anydocument) VALUES (@ID, @Column, 'x', 0, 1, @Data) " &
                        "ON CONFLICT (IDInBoQ, ColumnID) DO UPDATE SET TextValue = excluded.TextValue, UseWhat = excluded.UseWhat, Anydocument = excluded.Anydocument",
                        P("@ID", rowID), P("@Column", VariablesWorkbookColumn), P("@Data", Data))
            End If
            mustrecord = True
        End Sub

#End Region

#Region "Removing fields and sets of fields"

        ''' <summary>Removes fields of the minutes: their definitions, their look in every view and their values.</summary>
        Public Sub FieldsDelete(ColumnIDs As IEnumerable(Of String))
            If ColumnIDs Is Nothing Then Return
            Dim owned = BeginOwnTransaction()
            Try
                For Each id In ColumnIDs
                    For Each table In New String() {"MinColsFormatting", "MinColsDefinition", "DataMinutesExtended", "DataMinutesPLDetail", "VarsUsage"}
                        ExecSql("DELETE FROM " & table & " WHERE ColumnID = @ID", P("@ID", id))
                    Next
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            LoadFieldFlags()
            _SlaveLists = Nothing
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Removes a set of fields: its fields, the data of the rows in that set, its information, its
        ''' kinds and its sheet in the overhead.
        ''' </summary>
        Public Sub SetOfFieldDelete(Mnemonic As String)
            If String.IsNullOrEmpty(Mnemonic) Then Return
            Dim ids As New List(Of String)
            For Each row As DataRow In GetDataTable("SELECT ColumnID FROM MinColsDefinition WHERE UPPER(SetOfFields) = UPPER(@Set)", P("@Set", Mnemonic)).Rows
                ids.Add(CStr(row(0)))
            Next
            Dim owned = BeginOwnTransaction()
            Try
                For Each table In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "Material", "Workforce", "TimeFrameRates"}
                    ExecSql("DELETE FROM " & table & " WHERE UPPER(SetOfFields) = UPPER(@Set)", P("@Set", Mnemonic))
                Next
                ExecSql("DELETE FROM SetOfFieldInfo WHERE UPPER(SetOfFieldsID) = UPPER(@Set)", P("@Set", Mnemonic))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            FieldsDelete(ids)
            Dim workbook = GetOverheadWorkbook()
            Dim sheet = SheetOfSetOfFields(workbook, Mnemonic)
            If sheet IsNot Nothing AndAlso workbook.Worksheets.Count > 1 Then
                sheet.Delete()
                SaveOverheadWorkbook()
            End If
            SetMightNeedRecalc()
        End Sub

#End Region

#Region "Merging a child estimate: the tasks pasted from the child"

        ''' <summary>
        ''' Takes a shared task of the child estimate (attached as ChildEstimate; its index there
        ''' ChildTaskIndex) into the task of the same guid of this estimate (ParentTaskIndex). With
        ''' MergeWholeBranch the minute of the child's task replaces the minute of the task (PasteTarget
        ''' = the task). Otherwise the child's branch (its items, minutes, free columns and WBS
        ''' variables, guids kept) is pasted just after the task, which the caller then deletes;
        ''' PasteTarget receives the index of the pasted branch. Links of pasted items to tasks outside
        ''' the branch are kept through their guid when Transparency (marked "X", resolved by the
        ''' caller), else the items take their own minute. Comment is written on the description of
        ''' the header row of the minute taken.
        ''' </summary>
        Public Sub PasteFromShared(ChildTaskIndex As String, ParentTaskIndex As String, FirstTaskOfMerge As Boolean, MergeWholeBranch As Boolean,
                                   ByRef PasteTarget As String, Transparency As Boolean, Comment As String)
            Const Child As String = "ChildEstimate."
            Dim version As String = ProgressStatement.ToString(CultureInfo.InvariantCulture)
            Dim owned = BeginOwnTransaction()
            Try
                If MergeWholeBranch Then
                    PasteTarget = ResolveTaskKey(ParentTaskIndex)
                    DeleteMinuteRows(PasteTarget)
                    CopyRowsWithKey(Child & "Minutes", "Minutes", "Minutes", "TaskIndex", "@Target", version, "ProgressStatementItBelongs = @Version AND TaskIndex = @Child",
                                    P("@Target", PasteTarget), P("@Version", ProgressStatement), P("@Child", ChildTaskIndex))
                    Dim mapMinutes = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM " & Child & "Minutes o INNER JOIN Minutes n ON n.ProgressStatementItBelongs = @Version AND n.TaskIndex = @Target AND n.LineNumber = o.LineNumber " &
                                     "WHERE o.ProgressStatementItBelongs = @Version AND o.TaskIndex = @Child"
                    CopyChildRowsBetween(Child, "", mapMinutes, P("@Target", PasteTarget), P("@Version", ProgressStatement), P("@Child", ChildTaskIndex))
                Else
                    Dim childRoot = SignificantPartOf(ChildTaskIndex)
                    ' A blank task after the task of the parent, replaced by the branch of the child.
                    Dim newRoot = CreateNewTask(ParentTaskIndex, False)
                    DeleteMinuteRows(newRoot)
                    Dim position = PositionOf(newRoot)
                    ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", newRoot))
                    Dim rootPart = SignificantPartOf(newRoot)
                    Dim keyOf = "SUBSTR(@Root || SUBSTR(BoQHexIndex, " & (childRoot.Length + 1).ToString(CultureInfo.InvariantCulture) & ") || '000000000000000000000000', 1, 24)"
                    Dim branch = childRoot & "%"
                    CopyRowsWithKey(Child & "BoQ", "BoQ", "BoQ", "BoQHexIndex", keyOf, version, "ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Branch",
                                    P("@Root", rootPart), P("@Version", ProgressStatement), P("@Branch", branch))
                    ' The branch takes the place of the blank task on screen.
                    PlaceAt(newRoot, position)
                    CopyRowsWithKey(Child & "Minutes", "Minutes", "Minutes", "TaskIndex", keyOf.Replace("BoQHexIndex", "TaskIndex"), version, "ProgressStatementItBelongs = @Version AND TaskIndex LIKE @Branch",
                                    P("@Root", rootPart), P("@Version", ProgressStatement), P("@Branch", branch))
                    Dim mapMinutes = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM " & Child & "Minutes o INNER JOIN Minutes n ON n.ProgressStatementItBelongs = @Version AND n.TaskIndex = " &
                                     keyOf.Replace("BoQHexIndex", "o.TaskIndex") & " AND n.LineNumber = o.LineNumber WHERE o.ProgressStatementItBelongs = @Version AND o.TaskIndex LIKE @Branch"
                    CopyChildRowsBetween(Child, "", mapMinutes, P("@Root", rootPart), P("@Version", ProgressStatement), P("@Branch", branch))
                    Dim mapBoQ = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM " & Child & "BoQ o INNER JOIN BoQ n ON n.ProgressStatementItBelongs = @Version AND n.BoQHexIndex = " &
                                 keyOf.Replace("BoQHexIndex", "o.BoQHexIndex") & " WHERE o.ProgressStatementItBelongs = @Version AND o.BoQHexIndex LIKE @Branch"
                    CopyFreeColumnsBetween(Child, "", mapBoQ, P("@Root", rootPart), P("@Version", ProgressStatement), P("@Branch", branch))
                    ' Links to tasks outside the branch.
                    Dim outside = "ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Pasted AND BoQLinkedToParent NOT LIKE @Pasted"
                    If Transparency Then
                        ExecSql("UPDATE BoQ SET BoQLinkedToParent = 'X' WHERE " & outside & " AND BoQLinkedGuid <> ''", P("@Version", ProgressStatement), P("@Pasted", rootPart & "%"))
                        ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex WHERE " & outside & " AND BoQLinkedToParent <> 'X'", P("@Version", ProgressStatement), P("@Pasted", rootPart & "%"))
                    Else
                        ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex, BoQLinkedGuid = '' WHERE " & outside, P("@Version", ProgressStatement), P("@Pasted", rootPart & "%"))
                    End If
                    ' A task of the branch without its minute gets an empty one.
                    For Each row As DataRow In GetDataTable("SELECT BoQHexIndex FROM BoQ b WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Pasted AND BoQIsAMinute <> 0 " &
                                                            "AND BoQLinkedToParent = BoQHexIndex AND NOT EXISTS (SELECT 1 FROM Minutes m WHERE m.ProgressStatementItBelongs = b.ProgressStatementItBelongs AND m.TaskIndex = b.BoQHexIndex)",
                                                            P("@Version", ProgressStatement), P("@Pasted", rootPart & "%")).Rows
                        ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 0, @Guid)", P("@Version", ProgressStatement), P("@Hex", row(0)), P("@Guid", NewGuid()))
                    Next
                    RenumberPositionsOnScreen()
                    PasteTarget = newRoot
                End If
                If Not String.IsNullOrEmpty(Comment) Then WriteCommentOnHeader(PasteTarget, Comment)
                FlagAllRowsAsDirty(PasteTarget)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.EstimateStructure)
        End Sub

        ''' <summary>Adds a comment on the description of the header row of the minute of a task.</summary>
        Private Sub WriteCommentOnHeader(taskIndex As String, comment As String)
            Dim text = Scalar("SELECT NewFreeTextField FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = 0",
                              P("@Version", ProgressStatement), P("@Task", taskIndex))
            Dim taskComments = Comments.DeSerialize(If(text Is Nothing, "", CStr(text)))
            taskComments.AddComment("Description", comment)
            ExecSql("UPDATE Minutes SET NewFreeTextField = @Text WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = 0",
                    P("@Text", taskComments.Serialize), P("@Version", ProgressStatement), P("@Task", taskIndex))
        End Sub

#End Region

    End Class

End Namespace
