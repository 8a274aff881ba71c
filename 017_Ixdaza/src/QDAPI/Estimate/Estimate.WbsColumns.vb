Imports System.Data
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "The WBS workbook (condensed and expanded sheets of the WBS)"

        Private Const WbsWorkbookBlob As String = "#WBSBOQ#"
        Private ReadOnly _WbsWorkbooks As New Dictionary(Of Integer, IWorkbook)

        ''' <summary>The WBS workbook of a version (-1 or 0 = the version now loaded) read from the estimate; Nothing while it holds none (the window then builds it from its template).</summary>
        Public Function GetWBSWorkbook(Optional Version As Integer = -1) As IWorkbook
            Dim v = If(Version <= 0, ProgressStatement, Version)
            Dim wb As IWorkbook = Nothing
            If _WbsWorkbooks.TryGetValue(v, wb) Then Return wb
            Dim data = GetBlobFromEnviron(WbsWorkbookBlob, v, False)
            If data IsNot Nothing Then
                Try
                    wb = Factory.GetWorkbookSet(Globalization.CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(data)
                Catch ex As Exception
                    wb = Nothing
                End Try
            End If
            If wb Is Nothing Then Return Nothing
            _WbsWorkbooks(v) = wb
            Return wb
        End Function

        ''' <summary>The WBS workbook of the version now loaded.</summary>
        Public ReadOnly Property WBSWorkbook As IWorkbook
            Get
                Return GetWBSWorkbook(-1)
            End Get
        End Property

        ''' <summary>The WBS workbook of a kept version (progress statement).</summary>
        Public Function GetWbsWorkbook2(ProgressStatementNr As Integer) As IWorkbook
            Return GetWBSWorkbook(ProgressStatementNr)
        End Function

        ''' <summary>Forgets the WBS workbook (it is built again from the WBS the next time).</summary>
        Public Sub RemoveWbsWorkbook()
            _WbsWorkbooks.Remove(ProgressStatement)
            SaveBlobToEnviron(WbsWorkbookBlob, Nothing, -1, False)
            mustrecord = True
        End Sub

        ''' <summary>Writes the WBS workbooks kept in memory into the estimate.</summary>
        Private Sub StoreWbsWorkbooks()
            For Each pair In _WbsWorkbooks
                SaveBlobToEnviron(WbsWorkbookBlob, pair.Value.SaveToMemory(FileFormat.OpenXMLWorkbook), pair.Key, False)
            Next
        End Sub

        ''' <summary>Removes the WBS feature: the WBS entries of every version and the feature flag.</summary>
        Public Sub RemoveWBSFeature()
            ExecSql("DELETE FROM WBS")
            WBSFeature = False
        End Sub

        ''' <summary>Makes the WBS entries follow the WBS: entries of items that no longer exist are removed.</summary>
        Public Sub AdaptWBSEntries()
            ExecSql("DELETE FROM WBS WHERE ProgressStatementItBelongs = @Version AND WBSHexIndex NOT IN (SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version)",
                    P("@Version", ProgressStatement))
        End Sub

#End Region

#Region "Free columns of the WBS (table DataBoQFreeCols)"

        ''' <summary>True when the column is a free column of the WBS (its values are kept in DataBoQFreeCols, not in BoQ).</summary>
        Public Function IsFreeWbsColumn(ColumnID As String) As Boolean
            If String.IsNullOrEmpty(ColumnID) Then Return False
            If ColumnID.StartsWith("_") Then Return True
            Return Not GetColumnNames("BoQ").Any(Function(c) c.Equals(ColumnID, StringComparison.OrdinalIgnoreCase) OrElse c.Equals("BoQ" & ColumnID, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Writes the value of a free column on a WBS item: a number is kept as a number, anything else as text.</summary>
        Public Sub WriteFreeColumnValue(HexID As String, ColumnID As String, Value As Object)
            Dim rowID = GetRowIDOfTask(HexID)
            If rowID < 0 Then Return
            Dim number As Double
            Dim isNumber = Value IsNot Nothing AndAlso Not TypeOf Value Is String AndAlso Double.TryParse(Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number)
            ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat) VALUES (@ID, @Column, @Text, @Number, @UseWhat) " &
                    "ON CONFLICT (IDInBoQ, ColumnID) DO UPDATE SET TextValue = excluded.TextValue, NumericValues = excluded.NumericValues, UseWhat = excluded.UseWhat",
                    P("@ID", rowID), P("@Column", ColumnID), P("@Text", If(isNumber, "", If(Value Is Nothing, "", CStr(Value)))), P("@Number", If(isNumber, number, 0)), P("@UseWhat", If(isNumber, 0, 1)))
            mustrecord = True
        End Sub

        ''' <summary>The values of the free columns of a WBS item: column (key) and value (number or text).</summary>
        Public Function GetFreeColumnValues(HexID As String) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            Using dt = GetDataTable("SELECT d.ColumnID, d.TextValue, d.NumericValues, d.UseWhat FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ " &
                                    "WHERE b.ProgressStatementItBelongs = @Version AND b.BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(HexID)))
                For Each row As DataRow In dt.Rows
                    result(CStr(row(0))) = If(CDbl(row(3)) = 0, CObj(CDbl(row(2))), CObj(CStr(row(1))))
                Next
            End Using
            Return result
        End Function

        ''' <summary>The values of a free column on the given items (hex indexes; all items when the list is empty).</summary>
        Public Function GetValuesForFreeColumn(ColumnID As String, Optional HexIDs As IEnumerable(Of String) = Nothing) As Dictionary(Of String, ImageOfDataBOQFreeCols)
            Dim result As New Dictionary(Of String, ImageOfDataBOQFreeCols)
            Dim wanted = If(HexIDs Is Nothing, Nothing, New HashSet(Of String)(HexIDs))
            Using dt = GetDataTable("SELECT b.BoQHexIndex, b.BoQPosOnScreen, d.UseWhat, d.NumericValues, d.TextValue FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ " &
                                    "WHERE b.ProgressStatementItBelongs = @Version AND d.ColumnID = @Column", P("@Version", ProgressStatement), P("@Column", ColumnID))
                For Each row As DataRow In dt.Rows
                    Dim hex = CStr(row(0))
                    If wanted IsNot Nothing AndAlso wanted.Count > 0 AndAlso Not wanted.Contains(hex) Then Continue For
                    result(hex) = New ImageOfDataBOQFreeCols With {.rowinWBS = CInt(row(1)), .useWhat = CInt(row(2)), .numericValue = CDbl(row(3)), .textValue = CStr(row(4))}
                Next
            End Using
            Return result
        End Function

        ''' <summary>The quantities of the given WBS items (all when the list is empty), in the shape of free column values.</summary>
        Public Function GetValuesForWBSQuantityColumn(Optional HexIDs As IEnumerable(Of String) = Nothing) As Dictionary(Of String, ImageOfDataBOQFreeCols)
            Dim result As New Dictionary(Of String, ImageOfDataBOQFreeCols)
            Dim wanted = If(HexIDs Is Nothing, Nothing, New HashSet(Of String)(HexIDs))
            Using dt = GetDataTable("SELECT BoQHexIndex, BoQPosOnScreen, BoQQuantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0", P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    Dim hex = CStr(row(0))
                    If wanted IsNot Nothing AndAlso wanted.Count > 0 AndAlso Not wanted.Contains(hex) Then Continue For
                    result(hex) = New ImageOfDataBOQFreeCols With {.rowinWBS = CInt(row(1)), .useWhat = 0, .numericValue = CDbl(row(2))}
                Next
            End Using
            Return result
        End Function

        ''' <summary>Removes the values of a free column, except on the given items.</summary>
        Public Sub ClearFreeColumnRecords(ColumnID As String, Optional KeepHexIDs As IEnumerable(Of String) = Nothing)
            Dim keep = If(KeepHexIDs Is Nothing, New HashSet(Of String), New HashSet(Of String)(KeepHexIDs))
            Using dt = GetDataTable("SELECT d.RowID, b.BoQHexIndex FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ WHERE b.ProgressStatementItBelongs = @Version AND d.ColumnID = @Column",
                                    P("@Version", ProgressStatement), P("@Column", ColumnID))
                For Each row As DataRow In dt.Rows
                    If Not keep.Contains(CStr(row(1))) Then ExecSql("DELETE FROM DataBoQFreeCols WHERE RowID = @RowID", P("@RowID", row(0)))
                Next
            End Using
            mustrecord = True
        End Sub

        ''' <summary>Writes the values of a free column on the items given (hex index -> value).</summary>
        Public Sub FillFullFreeColumn(ColumnID As String, Values As Dictionary(Of String, ImageOfDataBOQFreeCols))
            If Values Is Nothing Then Return
            For Each pair In Values
                WriteFreeColumnValue(pair.Key, ColumnID, If(pair.Value.useWhat = 0, CObj(pair.Value.numericValue), CObj(pair.Value.textValue)))
            Next
        End Sub

        ''' <summary>Sets the quantity of every WBS item to 0, except on the given items.</summary>
        Public Sub SetZeroToAllQuantities(Optional KeepHexIDs As IEnumerable(Of String) = Nothing)
            Dim keep = If(KeepHexIDs Is Nothing, New HashSet(Of String), New HashSet(Of String)(KeepHexIDs))
            Using dt = GetDataTable("SELECT RowID, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0", P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    If Not keep.Contains(CStr(row(1))) Then ExecSql("UPDATE BoQ SET BoQQuantity = 0 WHERE RowID = @RowID", P("@RowID", row(0)))
                Next
            End Using
            mustrecord = True
        End Sub

        ''' <summary>Writes the quantities of the items given (hex index -> value).</summary>
        Public Sub FillQuantityColumn(Values As Dictionary(Of String, ImageOfDataBOQFreeCols))
            If Values Is Nothing Then Return
            For Each pair In Values
                Dim quantity As Double = If(pair.Value.useWhat = 0, pair.Value.numericValue, Val(pair.Value.textValue))
                ExecSql("UPDATE BoQ SET BoQQuantity = @Quantity WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                        P("@Quantity", quantity), P("@Version", ProgressStatement), P("@Hex", pair.Key))
            Next
            mustrecord = True
        End Sub

        ''' <summary>Removes every value of a free column (in every version).</summary>
        Public Sub RemoveFreeWbsColumnValues(ColumnID As String)
            ExecSql("DELETE FROM DataBoQFreeCols WHERE ColumnID = @Column", P("@Column", ColumnID))
            mustrecord = True
        End Sub

        ''' <summary>Gives a free column another ID (its values follow).</summary>
        Public Sub ChangeFreeWbsColumnID(OldColumnID As String, NewColumnID As String)
            ExecSql("UPDATE DataBoQFreeCols SET ColumnID = @New WHERE ColumnID = @Old", P("@New", NewColumnID), P("@Old", OldColumnID))
            mustrecord = True
        End Sub

        ''' <summary>Writes back the values a free column had (hex index -> value), as the undo of a change kept them.</summary>
        Public Sub RestoreOldFreeFields(OldValues As Dictionary(Of String, Object), ColumnID As String)
            If OldValues Is Nothing Then Return
            For Each pair In OldValues
                If pair.Value Is Nothing Then
                    ExecSql("DELETE FROM DataBoQFreeCols WHERE ColumnID = @Column AND IDInBoQ IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex)",
                            P("@Column", ColumnID), P("@Version", ProgressStatement), P("@Hex", pair.Key))
                Else
                    WriteFreeColumnValue(pair.Key, ColumnID, pair.Value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes a value in a free column of an item and, by Children, of the items below it.
        ''' "KeyInGantt" and "_Owner" are columns of the WBS itself. With AdaptParent, a parent whose
        ''' children all carry the value gets it too. OldValues, when given, receives the values
        ''' replaced (hex index -> value; Nothing where there was none). Returns True when written.
        ''' </summary>
        Public Function PerformEditFreeField(Value As String, ColumnID As String, HexID As String, Optional Children As ChildOptions = ChildOptions.Current,
                                             Optional AdaptParent As Boolean = False, Optional OldValues As Dictionary(Of String, Object) = Nothing) As Boolean
            Dim hexIndex = ResolveTaskKey(HexID)
            If GetRowIDOfTask(hexIndex) < 0 Then Return False
            Dim items As New List(Of String)
            If Children = ChildOptions.Current Then
                items.Add(hexIndex)
            Else
                items.AddRange(ItemsUnder(SignificantPartOf(hexIndex)))
            End If
            For Each item In items
                WriteItemField(item, ColumnID, Value, OldValues)
            Next
            If AdaptParent Then
                Dim parent = ParentIndexOf(hexIndex)
                While parent <> ""
                    Dim level = SignificantLevelOf(parent) + 1
                    Dim childrenValues = ItemsUnder(SignificantPartOf(parent)).Where(Function(i) SignificantLevelOf(i) = level).Select(Function(i) ReadItemField(i, ColumnID)).Distinct().ToList()
                    If childrenValues.Count <> 1 OrElse childrenValues(0) <> If(Value, "") Then Exit While
                    WriteItemField(parent, ColumnID, Value, OldValues)
                    parent = ParentIndexOf(parent)
                End While
            End If
            mustrecord = True
            Return True
        End Function

        Private Function ReadItemField(item As String, columnID As String) As String
            Select Case columnID
                Case "KeyInGantt"
                    Return CStr(If(Scalar("SELECT BoQKeyInGantt FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item)), ""))
                Case "_Owner"
                    Return OwnerOf(item)
                Case Else
                    Dim values = GetFreeColumnValues(item)
                    Return If(values.ContainsKey(columnID), Convert.ToString(values(columnID), Globalization.CultureInfo.InvariantCulture), "")
            End Select
        End Function

        Private Sub WriteItemField(item As String, columnID As String, value As String, oldValues As Dictionary(Of String, Object))
            If oldValues IsNot Nothing AndAlso Not oldValues.ContainsKey(item) Then
                Dim values = GetFreeColumnValues(item)
                oldValues(item) = If(columnID = "KeyInGantt" OrElse columnID = "_Owner", ReadItemField(item, columnID), If(values.ContainsKey(columnID), values(columnID), Nothing))
            End If
            Select Case columnID
                Case "KeyInGantt"
                    ExecSql("UPDATE BoQ SET BoQKeyInGantt = @Value WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Value", If(value, "")), P("@Version", ProgressStatement), P("@Hex", item))
                Case "_Owner"
                    ExecSql("UPDATE BoQ SET BoQTheTaskOwner = @Value WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Value", If(value, "")), P("@Version", ProgressStatement), P("@Hex", item))
                Case Else
                    WriteFreeColumnValue(item, columnID, If(value, ""))
            End Select
        End Sub

#End Region

#Region "Owners of the items (shared estimates)"

        ''' <summary>Gives an owner to an item and, by ChildMode, to the items below it.</summary>
        Public Sub PerformEditOwner(Owner As String, HexID As String, Optional ChildMode As ChildOptions = ChildOptions.All)
            PerformEditFreeField(Owner, "_Owner", HexID, ChildMode)
        End Sub

        ''' <summary>Writes back the owners items had (hex index -> owner).</summary>
        Public Sub RestoreOldOwners(OldOwners As Dictionary(Of String, String))
            If OldOwners Is Nothing Then Return
            For Each pair In OldOwners
                ExecSql("UPDATE BoQ SET BoQTheTaskOwner = @Owner WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                        P("@Owner", If(pair.Value, "")), P("@Version", ProgressStatement), P("@Hex", pair.Key))
            Next
            mustrecord = True
        End Sub

        ''' <summary>Removes the owners that are no user of the estimate any more.</summary>
        Public Sub CleanUpTaskOwners()
            Dim users = GetUserNames()
            Using dt = GetDataTable("SELECT DISTINCT BoQTheTaskOwner FROM BoQ WHERE BoQTheTaskOwner <> ''")
                For Each row As DataRow In dt.Rows
                    Dim owner = CStr(row(0))
                    If Not users.Any(Function(u) owner.StartsWith(u, StringComparison.OrdinalIgnoreCase)) Then
                        ExecSql("UPDATE BoQ SET BoQTheTaskOwner = '' WHERE BoQTheTaskOwner = @Owner", P("@Owner", owner))
                    End If
                Next
            End Using
        End Sub

        ''' <summary>The user paths of the users of the shared estimate (table UserNames).</summary>
        Public Function GetUserNames() As List(Of String)
            Dim result As New List(Of String)
            Using dt = GetDataTable("SELECT UserName FROM UserNames ORDER BY UserName")
                For Each row As DataRow In dt.Rows
                    result.Add(CStr(row(0)))
                Next
            End Using
            Return result
        End Function

        ''' <summary>True when the item is a branch (it has items below it) of the WBS.</summary>
        Public Function hexIDMatchesABranch(HexID As String) As Boolean
            Dim hexIndex = ResolveTaskKey(HexID)
            Return CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix AND BoQHexIndex <> @Hex",
                               P("@Version", ProgressStatement), P("@Prefix", SignificantPartOf(hexIndex) & "%"), P("@Hex", hexIndex))) > 0
        End Function

        ''' <summary>True when the item exists in a kept version (a progress statement was pushed with it).</summary>
        Public Function TaskHasProgressStatement(HexID As String) As Boolean
            Dim guid = GetGuidFromHexIndex(ResolveTaskKey(HexID))
            If guid = "" Then Return False
            Return CLng(Scalar("SELECT COUNT(*) FROM BoQ b INNER JOIN Versions v ON v.ProgressStatement = b.ProgressStatementItBelongs WHERE b.ProgressStatementItBelongs > 0 AND v.Type = 1 AND b.BoQGuid = @Guid",
                               P("@Guid", guid))) > 0
        End Function

        ''' <summary>Moves every link to an old parent task to a new one.</summary>
        Public Sub ChangeLinks(OldParent As String, NewParent As String)
            ExecSql("UPDATE BoQ SET BoQLinkedToParent = @New WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Old AND BoQHexIndex <> @Old",
                    P("@New", ResolveTaskKey(NewParent)), P("@Old", ResolveTaskKey(OldParent)), P("@Version", ProgressStatement))
            mustrecord = True
        End Sub

        ''' <summary>Makes a task the owner of the minute that another task shares: the minute moves to it and the links follow.</summary>
        Public Sub ChangeParentLink(OldParent As String, NewParent As String)
            Dim oldIndex = ResolveTaskKey(OldParent)
            Dim newIndex = ResolveTaskKey(NewParent)
            DeleteMinuteRows(newIndex)
            ExecSql("UPDATE Minutes SET TaskIndex = @New WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Old", P("@New", newIndex), P("@Old", oldIndex), P("@Version", ProgressStatement))
            ExecSql("UPDATE BoQ SET BoQLinkedToParent = @New WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Old", P("@New", newIndex), P("@Old", oldIndex), P("@Version", ProgressStatement))
            mustrecord = True
        End Sub

        ''' <summary>Sets BoQLinkedToParent from BoQLinkedGuid on the items chosen by the extra condition (for example "AND BOQLinkedToParent = 'X'").</summary>
        Public Sub FillLinkedToParentFromLinkedGuid(Condition As String, Optional KeepOwnWhenNotFound As Boolean = True)
            ExecSql("UPDATE BoQ SET BoQLinkedToParent = COALESCE((SELECT p.BoQHexIndex FROM BoQ p WHERE p.ProgressStatementItBelongs = BoQ.ProgressStatementItBelongs AND p.BoQGuid = BoQ.BoQLinkedGuid AND BoQ.BoQLinkedGuid <> ''), " &
                    If(KeepOwnWhenNotFound, "BoQHexIndex", "''") & ") WHERE ProgressStatementItBelongs = @Version " & Condition, P("@Version", ProgressStatement))
        End Sub

#End Region

#Region "The fields of the WBS"

        Private _WbsFieldsRepository As WbsFieldsRepository = Nothing

        ''' <summary>The fields (columns) of the WBS of the estimate, read from the estimate at first use.</summary>
        Public ReadOnly Property WbsFieldsRepository As WbsFieldsRepository
            Get
                If _WbsFieldsRepository Is Nothing Then _WbsFieldsRepository = New WbsFieldsRepository(Me)
                Return _WbsFieldsRepository
            End Get
        End Property

#End Region

    End Class

End Namespace
