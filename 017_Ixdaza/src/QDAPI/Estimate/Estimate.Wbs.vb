Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Hex indexes of the WBS"

        ' A WBS item is identified by 24 hex characters: 8 levels of 3 digits, "000" where the
        ' item has no deeper level. The root is 001000000000000000000000; its children 001001..., 001002...

        ''' <summary>The level of an item (1 = the root).</summary>
        Friend Shared Function SignificantLevelOf(hexIndex As String) As Integer
            If hexIndex Is Nothing Then Return 0
            Dim level As Integer = 0
            For i As Integer = 0 To Math.Min(hexIndex.Length, 24) \ 3 - 1
                If hexIndex.Substring(i * 3, 3) = "000" Then Exit For
                level += 1
            Next
            Return level
        End Function

        ''' <summary>The hex index without its trailing "000" groups (the prefix of its branch).</summary>
        Friend Shared Function SignificantPartOf(hexIndex As String) As String
            If String.IsNullOrEmpty(hexIndex) Then Return ""
            Return hexIndex.Substring(0, SignificantLevelOf(hexIndex) * 3)
        End Function

        Private Shared Function PadIndex(index As String) As String
            Return index.PadRight(24, "0"c)
        End Function

        ''' <summary>The parent item ("" for the root).</summary>
        Friend Shared Function ParentIndexOf(hexIndex As String) As String
            Dim level = SignificantLevelOf(hexIndex)
            If level <= 1 Then Return ""
            Return PadIndex(hexIndex.Substring(0, (level - 1) * 3))
        End Function

        Private Shared Function GroupOf(hexIndex As String, level As Integer) As Integer
            Return Integer.Parse(hexIndex.Substring((level - 1) * 3, 3), NumberStyles.HexNumber)
        End Function

        Private Shared Function WithGroup(hexIndex As String, level As Integer, value As Integer) As String
            If value > 4095 Then Throw New QDAPIException(30018)
            Return hexIndex.Substring(0, (level - 1) * 3) & value.ToString("X3") & hexIndex.Substring(level * 3)
        End Function

        ''' <summary>The default item number of an index: the numbers of its levels joined with dots ("1.2.3").</summary>
        Friend Shared Function DefaultLabelOf(hexIndex As String) As String
            Dim parts As New List(Of String)
            For level As Integer = 1 To SignificantLevelOf(hexIndex)
                parts.Add(GroupOf(hexIndex, level).ToString(CultureInfo.InvariantCulture))
            Next
            Return String.Join(".", parts)
        End Function

        ''' <summary>The hex index of an item given by its hex index (possibly shortened) or by its guid.</summary>
        Friend Function ResolveTaskKey(key As String) As String
            If String.IsNullOrEmpty(key) Then Return ""
            If key.Length = 32 Then
                Dim found = Scalar("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid = @Guid", P("@Version", ProgressStatement), P("@Guid", key))
                If found IsNot Nothing Then Return CStr(found)
            End If
            If key.Length >= 24 Then Return key.Substring(0, 24)
            Return PadIndex(key)
        End Function

        ''' <summary>The RowID of an item in the table BoQ of the current version (-1 when it does not exist).</summary>
        Friend Function GetRowIDOfTask(hexIndex As String) As Long
            Dim found = Scalar("SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(hexIndex)))
            If found Is Nothing Then Return -1
            Return CLng(found)
        End Function

#End Region

#Region "Task data"

        Private Shared ReadOnly TaskColumns As String() = {
            "HexIndex:BoQHexIndex", "Guid:BoQGuid", "Label:BoQLabel", "Description:BoQDescription", "Unit:BoQUnit", "Quantity:BoQQuantity",
            "InternalQuantity:BoQInternalQuantity", "InternalQuantityWithOptions:BoQInternalQuantityWithOptions", "ByTotal:BoQByTotal",
            "IsAMinute:BoQIsAMinute", "IsAnOption:BoQIsAnOption", "TheTaskOwner:BoQTheTaskOwner", "LinkedToParent:BoQLinkedToParent",
            "LinkID:BoQLinkID", "TypeOfLink:BoQTypeOfLink", "PosOnScreen:BoQPosOnScreen", "DataMemo:BoQDataMemo", "DataIsWrong:BOQDataIsWrong",
            "SellingDataIsWrong:BOQSellingDataIsWrong", "Coeff:BOQCoeff", "PricePerUnit:BOQPricePerUnit", "TotalPrice:BOQTotalPrice",
            "SellingPricePerUnit:BOQSellingPricePerUnit", "SPPerUnitAfterCoeffs:BOQSPPerUnitAfterCoeffs", "SPTotalAfterCoeffs:BOQSPTotalAfterCoeffs",
            "ForcedMode:BOQForcedMode", "ForcedCoeff:BOQForcedCoeff", "ForcedPrice:BOQForcedPrice", "ForcedSellingPricePerUnit:BOQForcedSellingPricePerUnit",
            "ForcedSellingTotalPrice:BOQForcedSellingTotalPrice", "CostDataFromMinute:BOQCostDataFromMinute", "SellingDataFromMinute:BOQSellingDataFromMinute"}

        Private Shared ReadOnly CoCColumns As String() = {"BOQCoCValue00", "BOQCoCValue01", "BOQCoCValue02", "BOQCoCValue03", "BOQCoCValue04"}

        ''' <summary>
        ''' Reads an item of the WBS (given by hex index or guid) into Info; with Info.UseTaskMask only
        ''' the fields flagged in Info.TaskMaskObject are read. Returns False when the item does not exist.
        ''' </summary>
        Public Function GetTaskInfo(HexID As String, ByRef Info As TaskInfo) As Boolean
            If Info Is Nothing Then Info = New TaskInfo
            Using dt = GetDataTable("SELECT * FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(HexID)))
                If dt.Rows.Count = 0 Then Return False
                Dim row = dt.Rows(0)
                Dim mask = If(Info.UseTaskMask, Info.TaskMaskObject, Nothing)
                For Each pair In TaskColumns
                    Dim names = pair.Split(":"c)
                    If mask IsNot Nothing AndAlso Not CBool(GetType(TaskMask).GetField(names(0)).GetValue(mask)) Then Continue For
                    Dim field = GetType(TaskInfo).GetField(names(0))
                    Dim value = row(names(1))
                    If value Is DBNull.Value Then
                        If field.FieldType Is GetType(String) Then field.SetValue(Info, "") Else If field.FieldType Is GetType(Byte()) Then field.SetValue(Info, Nothing)
                        Continue For
                    End If
                    If field.FieldType.IsEnum Then
                        field.SetValue(Info, [Enum].ToObject(field.FieldType, CInt(value)))
                    ElseIf field.FieldType Is GetType(Boolean) Then
                        field.SetValue(Info, CLng(value) <> 0)
                    ElseIf field.FieldType Is GetType(Byte()) Then
                        field.SetValue(Info, TryCast(value, Byte()))
                    Else
                        field.SetValue(Info, Convert.ChangeType(value, field.FieldType, CultureInfo.InvariantCulture))
                    End If
                Next
                If mask Is Nothing OrElse mask.CoCValues Then
                    Info.CoCValue00 = CDbl(row("BOQCoCValue00"))
                    Info.CoCValue01 = CDbl(row("BOQCoCValue01"))
                    Info.CoCValue02 = CDbl(row("BOQCoCValue02"))
                    Info.CoCValue03 = CDbl(row("BOQCoCValue03"))
                    Info.CoCValue04 = CDbl(row("BOQCoCValue04"))
                End If
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Writes an item of the WBS (given by hex index, shortened hex index or guid) from Info; with
        ''' Info.UseTaskMask only the flagged fields are written. Returns False when the item does not exist.
        ''' </summary>
        Public Function WriteTaskInfo(Info As TaskInfo, HexID As String) As Boolean
            Dim hexIndex = ResolveTaskKey(HexID)
            Dim rowID = GetRowIDOfTask(hexIndex)
            If rowID < 0 Then Return False
            Dim mask = If(Info.UseTaskMask, Info.TaskMaskObject, Nothing)
            Dim sets As New List(Of String)
            Dim params As New List(Of SQLiteParameter)
            ' The window shows the description of an item from its memo (the image of its rows): a description written goes to the memo's first row.
            Dim describe = (mask Is Nothing OrElse mask.Description) AndAlso Not String.IsNullOrEmpty(Info.Description)
            If describe Then
                Dim image = BlobManager.GetBoqTaskImage(If(mask Is Nothing OrElse mask.DataMemo, Info.DataMemo, TryCast(Scalar("SELECT BoQDataMemo FROM BoQ WHERE RowID = @RowID", P("@RowID", rowID)), Byte())))
                image.BoQTaskBuffer(0).Description = Info.Description
                sets.Add("BoQDataMemo = @BoQDataMemo")
                params.Add(P("@BoQDataMemo", image.ToBytes()))
            End If
            For Each pair In TaskColumns
                Dim names = pair.Split(":"c)
                If names(0) = "HexIndex" OrElse (describe AndAlso names(0) = "DataMemo") Then Continue For ' the index is changed by moving the item, not here
                If mask Is Nothing AndAlso names(0) = "Guid" AndAlso String.IsNullOrEmpty(Info.Guid) Then Continue For
                If mask IsNot Nothing AndAlso Not CBool(GetType(TaskMask).GetField(names(0)).GetValue(mask)) Then Continue For
                Dim value = GetType(TaskInfo).GetField(names(0)).GetValue(Info)
                If TypeOf value Is Boolean Then value = If(CBool(value), 1, 0)
                If value IsNot Nothing AndAlso value.GetType().IsEnum Then value = CInt(value)
                sets.Add(names(1) & " = @" & names(1))
                params.Add(P("@" & names(1), value))
            Next
            If mask Is Nothing OrElse mask.CoCValues Then
                Dim values = Info.CoCValue
                For i As Integer = 0 To 4
                    sets.Add(CoCColumns(i) & " = @" & CoCColumns(i))
                    params.Add(P("@" & CoCColumns(i), values(i)))
                Next
            End If
            If sets.Count = 0 Then Return True
            params.Add(P("@RowID", rowID))
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("UPDATE BoQ SET " & String.Join(", ", sets) & " WHERE RowID = @RowID", params.ToArray())
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            Return True
        End Function

#End Region

#Region "Creating, moving and deleting items"

        ''' <summary>The items of the current version whose index starts with the given prefix, deepest and last first.</summary>
        Private Function ItemsUnder(prefix As String) As List(Of String)
            Dim result As New List(Of String)
            Using dt = GetDataTable("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix ORDER BY BoQHexIndex DESC",
                                    P("@Version", ProgressStatement), P("@Prefix", prefix & "%"))
                For Each row As DataRow In dt.Rows
                    result.Add(CStr(row(0)))
                Next
            End Using
            Return result
        End Function

        ''' <summary>A free index under a parent: the first number none of its children has (an item keeps its index whatever is inserted or deleted beside it, and a branch an undo puts back takes its own again).</summary>
        Private Function NewChildIndex(parentIndex As String) As String
            Dim level = SignificantLevelOf(parentIndex) + 1
            Dim taken As New HashSet(Of Integer)(ItemsUnder(SignificantPartOf(parentIndex)).Where(Function(i) i.Length = 24 AndAlso SignificantLevelOf(i) >= level).Select(Function(i) GroupOf(i, level)))
            Dim number As Integer = 1
            While taken.Contains(number)
                number += 1
            End While
            Return WithGroup(parentIndex, level, number)
        End Function

        ''' <summary>The place on screen of an item (its BoQPosOnScreen).</summary>
        Private Function PositionOf(hexIndex As String) As Object
            Return Scalar("SELECT BoQPosOnScreen FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", hexIndex))
        End Function

        ''' <summary>Puts an item at a place on screen (a branch copied in takes the place of the blank task it replaces).</summary>
        Private Sub PlaceAt(hexIndex As String, position As Object)
            ExecSql("UPDATE BoQ SET BoQPosOnScreen = @Position WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Position", position), P("@Version", ProgressStatement), P("@Hex", hexIndex))
        End Sub

        ''' <summary>Adds the row of a new task (its own minute with a header line and one empty line), on screen just after the item at "position".</summary>
        Private Sub InsertTaskRow(hexIndex As String, owner As String, position As Object)
            Dim quantity As Double = If(MyAPI IsNot Nothing AndAlso MyAPI.CommonSettings IsNot Nothing AndAlso MyAPI.CommonSettings.DefaultQtyIs1, 1, 0)
            ExecSql("INSERT INTO BoQ (ProgressStatementItBelongs, BoQGuid, BoQHexIndex, BoQLinkedToParent, BoQLabel, BoQIsAMinute, BoQPosOnScreen, BoQQuantity, BoQInternalQuantity, BoQInternalQuantityWithOptions, BoQTheTaskOwner) " &
                    "VALUES (@Version, @Guid, @Hex, @Hex, @Label, 1, @Position, 1, 1, 1, @Owner)",
                    P("@Version", ProgressStatement), P("@Guid", NewGuid()), P("@Hex", hexIndex), P("@Label", DefaultLabelOf(hexIndex)), P("@Position", position), P("@Owner", If(owner, "")))
            If CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", hexIndex))) = 0 Then
                ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 0, @Guid)",
                        P("@Version", ProgressStatement), P("@Hex", hexIndex), P("@Guid", NewGuid()))
                ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid, Quantity) VALUES (@Version, @Hex, 1, @Guid, @Quantity)",
                        P("@Version", ProgressStatement), P("@Hex", hexIndex), P("@Guid", NewGuid()), P("@Quantity", quantity))
            End If
        End Sub

        ''' <summary>
        ''' Numbers the rows of the WBS on screen in the order of the tree, from 1 without gaps (the
        ''' window shows position p on sheet row p + 1); special rows keep their negative position.
        ''' Each item comes right after its parent, brothers in the order of their positions (then
        ''' indexes): a new item given the position of the one it follows comes just after it.
        ''' </summary>
        Friend Sub RenumberPositionsOnScreen()
            Using dt = GetDataTable("SELECT RowID, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND BoQHexIndex NOT LIKE 'Y%' AND BoQHexIndex NOT LIKE 'Z%' ORDER BY BoQPosOnScreen, BoQHexIndex",
                                    P("@Version", ProgressStatement))
                Dim rank As New Dictionary(Of String, String)
                For Each row As DataRow In dt.Rows
                    rank(CStr(row(1))) = rank.Count.ToString("D6")
                Next
                ' The ranks of an item's parents and its own, from the root down, sort it in the tree.
                Dim treeOrder = Function(hexIndex As String) String.Join(".", Enumerable.Range(1, SignificantLevelOf(hexIndex)).Select(Function(l) rank(PadIndex(hexIndex.Substring(0, l * 3)))))
                Dim position As Integer = 1
                Using cmd = NewCommand("UPDATE BoQ SET BoQPosOnScreen = @Position WHERE RowID = @RowID")
                    Dim pPosition = cmd.Parameters.Add("@Position", DbType.Int32)
                    Dim pRowID = cmd.Parameters.Add("@RowID", DbType.Int64)
                    For Each row As DataRow In dt.Rows.Cast(Of DataRow).OrderBy(Function(r) treeOrder(CStr(r(1))), StringComparer.Ordinal).ToList()
                        pPosition.Value = position
                        pRowID.Value = row(0)
                        cmd.ExecuteNonQuery()
                        position += 1
                    Next
                End Using
            End Using
        End Sub

        Private Function OwnerOf(hexIndex As String) As String
            Dim owner = Scalar("SELECT BoQTheTaskOwner FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", hexIndex))
            Return If(owner Is Nothing, "", CStr(owner))
        End Function

        ''' <summary>
        ''' Creates a blank task just after the given item, at its level; from a macro, through the
        ''' window of the estimate when it is open (it shows the task in its WBS). Returns the index of the new task.
        ''' </summary>
        Public Function CreateNewTask(HexID As String, Optional FromMacro As Boolean = False) As String
            If FromMacro AndAlso _InterfaceFrmEstimate IsNot Nothing Then Return _InterfaceFrmEstimate.CreateNewTask(ResolveTaskKey(HexID))
            Dim fromIndex = ResolveTaskKey(HexID)
            Dim level = SignificantLevelOf(fromIndex)
            If level <= 1 Then Throw New InvalidOperationException("No task can be created beside the root of the WBS.")
            If GetRowIDOfTask(fromIndex) < 0 Then Throw New ArgumentException("The task " & HexID & " does not exist.")
            Dim parentIndex = ParentIndexOf(fromIndex)
            Dim newIndex = NewChildIndex(parentIndex)
            Dim owned = BeginOwnTransaction()
            Try
                InsertTaskRow(newIndex, OwnerOf(parentIndex), PositionOf(fromIndex))
                RenumberPositionsOnScreen()
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.TaskAdded)
            Return newIndex
        End Function

        ''' <summary>
        ''' Creates a blank task as the first child of the given item. When the item was a task, it
        ''' becomes a branch and its minute goes to the new sub-task; from a macro, through the window of
        ''' the estimate when it is open (it shows the task in its WBS). Returns the index of the new task.
        ''' </summary>
        Public Function CreateNewSubTask(HexID As String, Optional FromMacro As Boolean = False) As String
            If FromMacro AndAlso _InterfaceFrmEstimate IsNot Nothing Then Return _InterfaceFrmEstimate.CreateNewSubTask(ResolveTaskKey(HexID))
            Dim parentIndex = ResolveTaskKey(HexID)
            Dim level = SignificantLevelOf(parentIndex)
            If level >= 8 Then Throw New InvalidOperationException("The WBS has no deeper level than 8.")
            Dim parentInfo As New TaskInfo
            If Not GetTaskInfo(parentIndex, parentInfo) Then Throw New ArgumentException("The task " & HexID & " does not exist.")
            Dim newIndex = NewChildIndex(parentIndex)
            Dim owned = BeginOwnTransaction()
            Try
                If parentInfo.IsAMinute Then
                    ' The minute of the task goes down to its first sub-task.
                    ExecSql("UPDATE Minutes SET TaskIndex = @New WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Old",
                            P("@New", newIndex), P("@Old", parentIndex), P("@Version", ProgressStatement))
                    ExecSql("UPDATE BoQ SET BoQLinkedToParent = @New WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Old AND BoQHexIndex <> @Old",
                            P("@New", newIndex), P("@Old", parentIndex), P("@Version", ProgressStatement))
                    ExecSql("UPDATE BoQ SET BoQIsAMinute = 0, BoQLinkedToParent = BoQHexIndex WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                            P("@Version", ProgressStatement), P("@Hex", parentIndex))
                End If
                InsertTaskRow(newIndex, parentInfo.TheTaskOwner, parentInfo.PosOnScreen)
                RenumberPositionsOnScreen()
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.TaskAdded)
            Return newIndex
        End Function

        ''' <summary>Removes the minute rows of a task (with their data in the child tables).</summary>
        Friend Sub DeleteMinuteRows(taskIndex As String, Optional fromLine As Integer = 0)
            Dim filter As String = "SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From"
            For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (" & filter & ")", P("@Version", ProgressStatement), P("@Task", taskIndex), P("@From", fromLine))
            Next
            ExecSql("DELETE FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From",
                    P("@Version", ProgressStatement), P("@Task", taskIndex), P("@From", fromLine))
        End Sub

        ''' <summary>
        ''' Deletes an item of the WBS with its branch, its minutes and its data. The items after it
        ''' move up one place on screen (they keep their index). When the parent has no child left it
        ''' becomes a task again; with AllowMoveDataUp the minute of a deleted single child goes up to it.
        ''' </summary>
        Public Sub DeleteTask(HexID As String, Optional AllowMoveDataUp As Boolean = False, Optional MarkAsChanged As Boolean = True, Optional AutoRenumbering As Boolean = True)
            Dim hexIndex = ResolveTaskKey(HexID)
            Dim level = SignificantLevelOf(hexIndex)
            If level <= 1 Then Throw New InvalidOperationException("The root of the WBS cannot be deleted.")
            If GetRowIDOfTask(hexIndex) < 0 Then Return
            Dim parentIndex = ParentIndexOf(hexIndex)
            Dim prefix = SignificantPartOf(hexIndex)
            Dim owned = BeginOwnTransaction()
            Try
                Dim siblings = CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Parent AND LENGTH(BoQHexIndex) = 24",
                                           P("@Version", ProgressStatement), P("@Parent", SignificantPartOf(parentIndex) & "___" & New String("0"c, 24 - level * 3))))
                Dim moveUp As Boolean = AllowMoveDataUp AndAlso siblings <= 1 AndAlso
                                        CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix AND BoQHexIndex <> @Hex",
                                                    P("@Version", ProgressStatement), P("@Prefix", prefix & "%"), P("@Hex", hexIndex))) = 0
                For Each item In ItemsUnder(prefix)
                    If moveUp AndAlso item = hexIndex Then
                        ExecSql("UPDATE Minutes SET TaskIndex = @Parent WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex",
                                P("@Parent", parentIndex), P("@Version", ProgressStatement), P("@Hex", hexIndex))
                    Else
                        DeleteMinuteRows(item)
                    End If
                    ' Items linked to a deleted minute keep their own (empty) minute.
                    ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Hex",
                            P("@Version", ProgressStatement), P("@Hex", item))
                    ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex)",
                            P("@Version", ProgressStatement), P("@Hex", item))
                    ExecSql("DELETE FROM LocalVars WHERE IDInWBS IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex)",
                            P("@Version", ProgressStatement), P("@Hex", item))
                    ExecSql("DELETE FROM WBS WHERE ProgressStatementItBelongs = @Version AND WBSHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item))
                    ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item))
                Next
                If siblings <= 1 Then
                    ' The parent has no child left: it is a task again, with a minute of its own.
                    ExecSql("UPDATE BoQ SET BoQIsAMinute = 1, BoQLinkedToParent = BoQHexIndex WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                            P("@Version", ProgressStatement), P("@Hex", parentIndex))
                    If CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex AND LineNumber = 0", P("@Version", ProgressStatement), P("@Hex", parentIndex))) = 0 Then
                        ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 0, @Guid)",
                                P("@Version", ProgressStatement), P("@Hex", parentIndex), P("@Guid", NewGuid()))
                    End If
                    If CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex AND LineNumber > 0", P("@Version", ProgressStatement), P("@Hex", parentIndex))) = 0 Then
                        ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 1, @Guid)",
                                P("@Version", ProgressStatement), P("@Hex", parentIndex), P("@Guid", NewGuid()))
                    End If
                End If
                RenumberPositionsOnScreen()
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            If MarkAsChanged Then mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.TaskDeleted)
        End Sub

        ''' <summary>
        ''' Empties the WBS of the current version: every item under the root goes (with its minutes
        ''' and data), so that the root is a task again with an empty minute. The minutes of the
        ''' database of the estimate and of the overhead costs (the hat) are emptied when asked.
        ''' </summary>
        Public Sub EmptyCompleteWBS(Optional EmptyDatabaseOfTheEstimate As Boolean = False, Optional EmptyOverheadCostsTask As Boolean = False)
            Const Root As String = "001000000000000000000000"
            Dim owned = BeginOwnTransaction()
            Try
                ' The children of the root, the last first (each goes with its branch).
                Dim children = ItemsUnder(SignificantPartOf(Root)).Where(Function(i) i.Length = 24 AndAlso SignificantLevelOf(i) = 2).ToList()
                For Each child In children
                    DeleteTask(child, False, False)
                Next
                ' What is left in the minute of the root, and in the special minutes asked for.
                Dim emptied As New List(Of String) From {Root}
                If EmptyDatabaseOfTheEstimate Then emptied.Add(DatabaseOfEstimateIndex)
                If EmptyOverheadCostsTask Then emptied.Add(HatIndex)
                For Each taskIndex In emptied
                    DeleteMinuteRows(taskIndex, 1)
                Next
                ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 1, @Guid)",
                        P("@Version", ProgressStatement), P("@Hex", Root), P("@Guid", NewGuid()))
                RenumberPositionsOnScreen()
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.TaskDeleted)
        End Sub

        ''' <summary>The number of rows of the WBS (current version), special rows included.</summary>
        Public Function GetRecordCountInBoQ() As Integer
            Return CInt(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement)))
        End Function

#End Region

#Region "Links between tasks (a task using the minute of another)"

        ''' <summary>True when other tasks use the minute of this task; NrOfLinks receives their number.</summary>
        Public Function CheckIfParent(HexID As String, Optional ByRef NrOfLinks As Integer = 0) As Boolean
            Dim hexIndex = ResolveTaskKey(HexID)
            NrOfLinks = CInt(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Hex AND BoQHexIndex <> @Hex",
                                    P("@Version", ProgressStatement), P("@Hex", hexIndex)))
            Return NrOfLinks > 0
        End Function

        ''' <summary>The task whose minute this task uses (itself when it is not linked).</summary>
        Public Function GetParentTask(HexID As String) As String
            Dim found = Scalar("SELECT BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", ResolveTaskKey(HexID)))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>Every linked task (key) with the task whose minute it uses (value).</summary>
        Public Function GetParenttaskList() As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Using dt = GetDataTable("SELECT BoQHexIndex, BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent <> BoQHexIndex AND BoQLinkedToParent <> ''",
                                    P("@Version", ProgressStatement))
                For Each row As DataRow In dt.Rows
                    result(CStr(row(0))) = CStr(row(1))
                Next
            End Using
            Return result
        End Function

        ''' <summary>Copies the minute rows of a task (with their data in the child tables) to another task, after its last line.</summary>
        Friend Sub CopyMinuteRows(fromTask As String, toTask As String, Optional fromVersion As Integer = -1, Optional toVersion As Integer = -1)
            Dim sourceVersion = VersionOf(fromVersion)
            Dim targetVersion = VersionOf(toVersion)
            Dim minuteColumns = GetAllColumnsFromTable("Minutes")
            Using dt = GetDataTable("SELECT RowID, LineNumber FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task ORDER BY LineNumber",
                                    P("@Version", sourceVersion), P("@Task", fromTask))
                For Each row As DataRow In dt.Rows
                    Dim selectList = minuteColumns.Replace("ProgressStatementItBelongs", "@TargetVersion AS ProgressStatementItBelongs").Replace("TaskIndex", "@Target AS TaskIndex")
                    ExecSql("INSERT INTO Minutes (" & minuteColumns & ") SELECT " & selectList & " FROM Minutes WHERE RowID = @RowID",
                            P("@TargetVersion", targetVersion), P("@Target", toTask), P("@RowID", row("RowID")))
                    Dim newRowID = CLng(Scalar("SELECT last_insert_rowid()"))
                    If sourceVersion = targetVersion Then
                        ExecSql("UPDATE Minutes SET Guid = @Guid WHERE RowID = @RowID", P("@Guid", NewGuid()), P("@RowID", newRowID))
                    End If
                    For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                        Dim childColumns = GetAllColumnsFromTable(child)
                        ExecSql("INSERT INTO " & child & " (" & childColumns & ") SELECT " & childColumns.Replace("IDInMinutes", "@NewID AS IDInMinutes") & " FROM " & child & " WHERE IDInMinutes = @OldID",
                                P("@NewID", newRowID), P("@OldID", row("RowID")))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Makes a task use the minute of another task (its own minute is removed). Returns False when either does not exist.</summary>
        Public Function LinkTasks(ParentHexID As String, ChildHexID As String, Optional Recalculate As Boolean = True) As Boolean
            Dim parentIndex = ResolveTaskKey(ParentHexID)
            Dim childIndex = ResolveTaskKey(ChildHexID)
            If parentIndex = childIndex OrElse GetRowIDOfTask(parentIndex) < 0 OrElse GetRowIDOfTask(childIndex) < 0 Then Return False
            Dim owned = BeginOwnTransaction()
            Try
                DeleteMinuteRows(childIndex)
                ExecSql("UPDATE BoQ SET BoQLinkedToParent = @Parent, BoQLinkedGuid = (SELECT BoQGuid FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Parent) " &
                        "WHERE ProgressStatementItBelongs = @Version AND (BoQHexIndex = @Child OR BoQLinkedToParent = @Child)",
                        P("@Parent", parentIndex), P("@Version", ProgressStatement), P("@Child", childIndex))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            Return True
        End Function

        ''' <summary>Gives a linked task a minute of its own again (a copy of the minute it used). Returns the task it was linked to.</summary>
        Public Function DeleteLink(HexID As String, Optional OldParent As String = "") As String
            Dim childIndex = ResolveTaskKey(HexID)
            Dim parentIndex = GetParentTask(childIndex)
            If parentIndex = "" OrElse parentIndex = childIndex Then Return If(OldParent, "")
            Dim owned = BeginOwnTransaction()
            Try
                CopyMinuteRows(parentIndex, childIndex)
                ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex, BoQLinkedGuid = '' WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Child",
                        P("@Version", ProgressStatement), P("@Child", childIndex))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            Return parentIndex
        End Function

        ''' <summary>Removes every link; with CopyContents each linked task gets a copy of the minute it used, otherwise an empty minute.</summary>
        Public Sub DeleteAllLinks(CopyContents As Boolean)
            For Each pair In GetParenttaskList()
                If CopyContents Then
                    DeleteLink(pair.Key)
                Else
                    ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex, BoQLinkedGuid = '' WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Child",
                            P("@Version", ProgressStatement), P("@Child", pair.Key))
                    If CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", pair.Key))) = 0 Then
                        ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 0, @Guid)",
                                P("@Version", ProgressStatement), P("@Hex", pair.Key), P("@Guid", NewGuid()))
                        ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 1, @Guid)",
                                P("@Version", ProgressStatement), P("@Hex", pair.Key), P("@Guid", NewGuid()))
                    End If
                End If
            Next
            mustrecord = True
        End Sub

#End Region

#Region "Guids"

        ''' <summary>Gives a guid to every WBS item that has none.</summary>
        Public Sub EnsureBoQGuids()
            Using dt = GetDataTable("SELECT RowID FROM BoQ WHERE BoQGuid = '' OR BoQGuid IS NULL")
                For Each row As DataRow In dt.Rows
                    ExecSql("UPDATE BoQ SET BoQGuid = @Guid WHERE RowID = @RowID", P("@Guid", NewGuid()), P("@RowID", row(0)))
                Next
            End Using
        End Sub

        ''' <summary>Gives a guid to every minute row that has none.</summary>
        Public Sub EnsureMinuteGuids()
            Using dt = GetDataTable("SELECT RowID FROM Minutes WHERE Guid = '' OR Guid IS NULL")
                For Each row As DataRow In dt.Rows
                    ExecSql("UPDATE Minutes SET Guid = @Guid WHERE RowID = @RowID", P("@Guid", NewGuid()), P("@RowID", row(0)))
                Next
            End Using
        End Sub

        ''' <summary>The guid of a WBS item ("" when it does not exist).</summary>
        Public Function GetGuidFromHexIndex(HexID As String, Optional Version As Integer = -1) As String
            Dim found = Scalar("SELECT BoQGuid FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", VersionOf(Version)), P("@Hex", PadIndex(HexID)))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>The guid of the same item in another version ("" when the item is not in that version). Guids stay across versions.</summary>
        Public Function GetCorrespondingGuidInVersion(Guid As String, Version As Integer) As String
            Dim found = Scalar("SELECT BoQGuid FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid = @Guid", P("@Version", Version), P("@Guid", Guid))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>Every item of a version: hex index (key) and guid.</summary>
        Public Function GetWBSGUIDsAndHexIndexes(Optional Version As Integer = -1) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Using dt = GetDataTable("SELECT BoQGuid, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid <> ''", P("@Version", VersionOf(Version)))
                For Each row As DataRow In dt.Rows
                    result(CStr(row(1))) = CStr(row(0))
                Next
            End Using
            Return result
        End Function

        ''' <summary>The items of a branch: hex index (key) and "label description" of each.</summary>
        Public Function GetAllItemsForBranchByHexIndexes(HexID As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Using dt = GetDataTable("SELECT BoQHexIndex, BoQLabel, BoQDescription FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix ORDER BY BoQHexIndex",
                                    P("@Version", ProgressStatement), P("@Prefix", SignificantPartOf(HexID) & "%"))
                For Each row As DataRow In dt.Rows
                    result(CStr(row(0))) = (CStr(row(1)) & " " & CStr(row(2))).Trim()
                Next
            End Using
            Return result
        End Function

        ''' <summary>The items of a branch: guid (key) and "label description" of each.</summary>
        Public Function GetAllItemsForBranchByGUIDs(HexID As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Using dt = GetDataTable("SELECT BoQGuid, BoQLabel, BoQDescription FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix AND BoQGuid <> '' ORDER BY BoQHexIndex",
                                    P("@Version", ProgressStatement), P("@Prefix", SignificantPartOf(HexID) & "%"))
                For Each row As DataRow In dt.Rows
                    result(CStr(row(0))) = (CStr(row(1)) & " " & CStr(row(2))).Trim()
                Next
            End Using
            Return result
        End Function

#End Region

#Region "Events"

        ''' <summary>Raised when a part of the estimate changed.</summary>
        Public Event EstimateChanged(sender As Object, e As EstimateChangedEventArgs)

        Friend Sub RaiseEstimateChanged(what As WhatIsChanged)
            MustBeSaved = True
            RaiseEvent EstimateChanged(Me, New EstimateChangedEventArgs(what))
        End Sub

#End Region

    End Class

End Namespace
