Imports System.Data
Imports System.IO

Namespace QDAPI

    Partial Public Class Estimate

        ' Branches of the WBS are copied into the buffer file of the program (an estimate file attached
        ' as UndoRedoBuffer). In the buffer a branch is stored under a key: "x" (undo/redo buffers) or
        ' "c" (copy buffers), the buffer number on 2 digits, then the 21 last characters of the index of
        ' each item relative to the root of the branch. Its minutes go with it.

        Private Const BufferAlias As String = "UndoRedoBuffer"

        ''' <summary>The buffer file all estimates of the process share.</summary>
        Friend Shared Property SharedBufferFile As String = ""

        Private _AttachedBuffer As String = ""

        ''' <summary>Attaches the buffer file when it is not attached yet (a new one is made when the program has none).</summary>
        Private Sub EnsureBuffer()
            If SharedBufferFile = "" OrElse Not File.Exists(SharedBufferFile) Then
                Dim folder = If(MyAPI IsNot Nothing, MyAPI.GeneralTempDirectory, Path.GetTempPath())
                SharedBufferFile = Path.Combine(folder, "buffer_" & Process.GetCurrentProcess().Id & ".s3db")
                If Not File.Exists(SharedBufferFile) Then CreateEstimateFile(SharedBufferFile, True)
            End If
            If _AttachedBuffer <> SharedBufferFile Then
                If _AttachedBuffer <> "" Then AttachEstimate("", BufferAlias, False)
                AttachEstimate(SharedBufferFile, BufferAlias, True)
                _AttachedBuffer = SharedBufferFile
            End If
        End Sub

        Private Shared Function BufferPrefix(bufferID As Integer, useUndoRedoBuffer As Boolean) As String
            Return If(useUndoRedoBuffer, "x", "c") & (bufferID Mod 100).ToString("00")
        End Function

        ''' <summary>Removes a branch buffer.</summary>
        Public Sub DeleteFromBoqBuffer(BufferID As Integer, UseUndoRedoBuffer As Boolean)
            EnsureBuffer()
            Dim prefix = P("@Prefix", BufferPrefix(BufferID, UseUndoRedoBuffer) & "%")
            For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                ExecSql("DELETE FROM " & BufferAlias & "." & child & " WHERE IDInMinutes IN (SELECT RowID FROM " & BufferAlias & ".Minutes WHERE TaskIndex LIKE @Prefix)", P("@Prefix", BufferPrefix(BufferID, UseUndoRedoBuffer) & "%"))
            Next
            ExecSql("DELETE FROM " & BufferAlias & ".DataBoQFreeCols WHERE IDInBoQ IN (SELECT RowID FROM " & BufferAlias & ".BoQ WHERE BoQHexIndex LIKE @Prefix)", P("@Prefix", BufferPrefix(BufferID, UseUndoRedoBuffer) & "%"))
            ExecSql("DELETE FROM " & BufferAlias & ".LocalVars WHERE IDInWBS IN (SELECT RowID FROM " & BufferAlias & ".BoQ WHERE BoQHexIndex LIKE @Prefix)", P("@Prefix", BufferPrefix(BufferID, UseUndoRedoBuffer) & "%"))
            ExecSql("DELETE FROM " & BufferAlias & ".Minutes WHERE TaskIndex LIKE @Prefix", prefix)
            ExecSql("DELETE FROM " & BufferAlias & ".BoQ WHERE BoQHexIndex LIKE @Prefix", P("@Prefix", BufferPrefix(BufferID, UseUndoRedoBuffer) & "%"))
        End Sub

        ''' <summary>Copies the rows of a table between the estimate and the buffer with new keys (SQL expression) for the index column.</summary>
        Private Sub CopyRowsWithKey(fromTable As String, toTable As String, table As String, keyColumn As String, keyExpression As String, versionExpression As String, where As String, ParamArray params As SQLite.SQLiteParameter())
            Dim columns = GetColumnNames(table).Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim selectList = String.Join(", ", columns.Select(Function(c)
                                                                  If c.Equals(keyColumn, StringComparison.OrdinalIgnoreCase) Then Return keyExpression
                                                                  If c = "ProgressStatementItBelongs" Then Return versionExpression
                                                                  If table = "BoQ" AndAlso c = "BoQLinkedToParent" Then Return "CASE WHEN BoQLinkedToParent LIKE @Branch THEN " & keyExpression.Replace("BoQHexIndex", "BoQLinkedToParent") & " ELSE BoQLinkedToParent END"
                                                                  Return c
                                                              End Function))
            ExecSql("INSERT INTO " & toTable & " (" & String.Join(", ", columns) & ") SELECT " & selectList & " FROM " & fromTable & " WHERE " & where, params)
        End Sub

        Private Sub CopyChildRowsBetween(fromSchema As String, toSchema As String, parentMapSql As String, ParamArray params As SQLite.SQLiteParameter())
            ' parentMapSql gives (OldID, NewID) pairs of minute rows.
            For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                Dim columns = GetColumnNames(child).Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
                Dim selectList = String.Join(", ", columns.Select(Function(c) If(c = "IDInMinutes", "m.NewID", "d." & c)))
                ExecSql("INSERT INTO " & toSchema & child & " (" & String.Join(", ", columns) & ") SELECT " & selectList & " FROM " & fromSchema & child & " d INNER JOIN (" & parentMapSql & ") m ON m.OldID = d.IDInMinutes", params)
            Next
        End Sub

        Private Sub CopyFreeColumnsBetween(fromSchema As String, toSchema As String, parentMapSql As String, ParamArray params As SQLite.SQLiteParameter())
            ' parentMapSql gives (OldID, NewID) pairs of WBS rows.
            Dim tables = {"DataBoQFreeCols", "LocalVars"}
            Dim keyColumns = {"IDInBoQ", "IDInWBS"}
            For i As Integer = 0 To 1
                Dim keyColumn = keyColumns(i)
                Dim columns = GetColumnNames(tables(i)).Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
                Dim selectList = String.Join(", ", columns.Select(Function(c) If(c = keyColumn, "m.NewID", "d." & c)))
                ExecSql("INSERT INTO " & toSchema & tables(i) & " (" & String.Join(", ", columns) & ") SELECT " & selectList & " FROM " & fromSchema & tables(i) & " d INNER JOIN (" & parentMapSql & ") m ON m.OldID = d." & keyColumn, params)
            Next
        End Sub

        ''' <summary>
        ''' Copies a branch of the WBS (with its minutes and free columns) into a buffer. Shared: the
        ''' estimate is given, so that a branch of one estimate can be pasted into another.
        ''' </summary>
        Public Shared Sub CopyToBufferFromBoq(HexID As String, BufferID As Integer, UseUndoRedoBuffer As Boolean, Estimate As Estimate, Optional WithDatabaseOfEstimate As Boolean = False)
            Estimate.CopyBranchToBuffer(Estimate.ResolveTaskKey(HexID), BufferID, UseUndoRedoBuffer)
        End Sub

        Private Sub CopyBranchToBuffer(hexIndex As String, bufferID As Integer, useUndoRedoBuffer As Boolean)
            If GetRowIDOfTask(hexIndex) < 0 Then Throw New ArgumentException("The task " & hexIndex & " does not exist.")
            DeleteFromBoqBuffer(bufferID, useUndoRedoBuffer)
            Dim level = SignificantLevelOf(hexIndex)
            Dim start = level * 3 + 1 ' 1-based start of the part below the root of the branch
            Dim keyOf = "@Prefix || SUBSTR(BoQHexIndex, " & start & ") || SUBSTR('000000000000000000000000', 1, " & (level - 1) * 3 & ")"
            Dim branch = SignificantPartOf(hexIndex) & "%"
            Dim prefix = BufferPrefix(bufferID, useUndoRedoBuffer)
            CopyRowsWithKey("BoQ", BufferAlias & ".BoQ", "BoQ", "BoQHexIndex", keyOf, "0", "ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Branch",
                            P("@Prefix", prefix), P("@Version", ProgressStatement), P("@Branch", branch))
            CopyRowsWithKey("Minutes", BufferAlias & ".Minutes", "Minutes", "TaskIndex", keyOf.Replace("BoQHexIndex", "TaskIndex"), "0", "ProgressStatementItBelongs = @Version AND TaskIndex LIKE @Branch",
                            P("@Prefix", prefix), P("@Version", ProgressStatement), P("@Branch", branch))
            Dim mapMinutes = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM Minutes o INNER JOIN " & BufferAlias & ".Minutes n ON n.TaskIndex = " & keyOf.Replace("BoQHexIndex", "o.TaskIndex") & " AND n.LineNumber = o.LineNumber " &
                             "WHERE o.ProgressStatementItBelongs = @Version AND o.TaskIndex LIKE @Branch"
            CopyChildRowsBetween("", BufferAlias & ".", mapMinutes, P("@Prefix", prefix), P("@Version", ProgressStatement), P("@Branch", branch))
            Dim mapBoQ = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM BoQ o INNER JOIN " & BufferAlias & ".BoQ n ON n.BoQHexIndex = " & keyOf.Replace("BoQHexIndex", "o.BoQHexIndex") & " " &
                         "WHERE o.ProgressStatementItBelongs = @Version AND o.BoQHexIndex LIKE @Branch"
            CopyFreeColumnsBetween("", BufferAlias & ".", mapBoQ, P("@Prefix", prefix), P("@Version", ProgressStatement), P("@Branch", branch))
        End Sub

        ''' <summary>
        ''' Pastes a branch kept in a buffer after a task (or as its first sub-branch with PasteAsSubTask),
        ''' with its minutes and free columns (Full: the paste ends a cut). With Full, MovedTaskOrBranch names a branch
        ''' that is moved: it is deleted once pasted, and its items keep their guids. IDofFirstNodePasted
        ''' receives the index of the pasted branch. Returns "" (the tasks that could not be pasted: none).
        ''' </summary>
        Public Function PasteFromBufferToBoq(HexID As String, PasteAsSubTask As Boolean, BufferID As Integer, UseUndoRedoBuffer As Boolean, ByRef IDofFirstNodePasted As String,
                                             Optional Full As Boolean = True, Optional MovedTaskOrBranch As String = "", Optional KeepLinks As Boolean = True,
                                             Optional WithDatabaseOfEstimate As Boolean = False, Optional ByRef StartingRowInDBase As Integer = 0, Optional ByRef NrRowsInBase As Integer = 0) As String
            EnsureBuffer()
            StartingRowInDBase = 0
            NrRowsInBase = 0
            Dim prefix = BufferPrefix(BufferID, UseUndoRedoBuffer)
            If CLng(Scalar("SELECT COUNT(*) FROM " & BufferAlias & ".BoQ WHERE BoQHexIndex LIKE @Prefix", P("@Prefix", prefix & "%"))) = 0 Then
                Throw New InvalidOperationException("The buffer holds no branch.")
            End If
            ' A paste that ends no cut moves nothing (the caller may still hold the index of an earlier cut).
            If Not Full Then MovedTaskOrBranch = ""
            Dim owned = BeginOwnTransaction()
            Try
                ' A moved branch is marked first: the paste may change its index.
                Dim movedGuid As String = ""
                If Not String.IsNullOrEmpty(MovedTaskOrBranch) Then
                    Dim moved = ResolveTaskKey(MovedTaskOrBranch)
                    EnsureBoQGuids()
                    movedGuid = "M" & GetGuidFromHexIndex(moved)
                    ExecSql("UPDATE BoQ SET BoQGuid = 'M' || BoQGuid WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Branch", P("@Version", ProgressStatement), P("@Branch", SignificantPartOf(moved) & "%"))
                End If
                ' A blank task at the place of the branch, whose rows are then replaced by the branch.
                Dim newRoot = If(PasteAsSubTask, CreateNewSubTask(HexID, False), CreateNewTask(HexID, False))
                DeleteMinuteRows(newRoot)
                Dim position = PositionOf(newRoot)
                ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", newRoot))
                Dim level = SignificantLevelOf(newRoot)
                ' Buffer key -> index in the estimate: the root part, then the 21 characters kept.
                Dim keyOf = "SUBSTR(@Root || SUBSTR(BoQHexIndex, 4), 1, 24)"
                Dim rootPart = SignificantPartOf(newRoot)
                Dim branch = prefix & "%"
                Dim version = ProgressStatement.ToString(Globalization.CultureInfo.InvariantCulture)
                CopyRowsWithKey(BufferAlias & ".BoQ", "BoQ", "BoQ", "BoQHexIndex", keyOf, version, "BoQHexIndex LIKE @Branch", P("@Root", rootPart), P("@Branch", branch))
                ' The branch takes the place of the blank task on screen.
                PlaceAt(newRoot, position)
                Dim mapBoQ = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM " & BufferAlias & ".BoQ o INNER JOIN BoQ n ON n.ProgressStatementItBelongs = @Version AND n.BoQHexIndex = " & keyOf.Replace("BoQHexIndex", "o.BoQHexIndex") & " WHERE o.BoQHexIndex LIKE @Branch"
                CopyRowsWithKey(BufferAlias & ".Minutes", "Minutes", "Minutes", "TaskIndex", keyOf.Replace("BoQHexIndex", "TaskIndex"), version, "TaskIndex LIKE @Branch", P("@Root", rootPart), P("@Branch", branch))
                Dim mapMinutes = "SELECT o.RowID AS OldID, n.RowID AS NewID FROM " & BufferAlias & ".Minutes o INNER JOIN Minutes n ON n.ProgressStatementItBelongs = @Version AND n.TaskIndex = " & keyOf.Replace("BoQHexIndex", "o.TaskIndex") & " AND n.LineNumber = o.LineNumber WHERE o.TaskIndex LIKE @Branch"
                CopyChildRowsBetween(BufferAlias & ".", "", mapMinutes, P("@Root", rootPart), P("@Branch", branch), P("@Version", ProgressStatement))
                CopyFreeColumnsBetween(BufferAlias & ".", "", mapBoQ, P("@Root", rootPart), P("@Branch", branch), P("@Version", ProgressStatement))
                ' Tasks without their minute (a link that is not kept) get an empty one.
                Using dt = GetDataTable("SELECT BoQHexIndex, BoQLinkedToParent, BoQIsAMinute FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Branch",
                                        P("@Version", ProgressStatement), P("@Branch", rootPart & "%"))
                    For Each row As DataRow In dt.Rows
                        Dim item = CStr(row(0))
                        Dim linked = CStr(row(1))
                        If linked <> item AndAlso (Not KeepLinks OrElse linked.StartsWith("x") OrElse linked.StartsWith("c") OrElse GetRowIDOfTask(linked) < 0) Then
                            ExecSql("UPDATE BoQ SET BoQLinkedToParent = BoQHexIndex, BoQLinkedGuid = '' WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item))
                            linked = item
                        End If
                        If CLng(row(2)) <> 0 AndAlso linked = item AndAlso CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item))) = 0 Then
                            ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 0, @Guid)", P("@Version", ProgressStatement), P("@Hex", item), P("@Guid", NewGuid()))
                            ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Hex, 1, @Guid)", P("@Version", ProgressStatement), P("@Hex", item), P("@Guid", NewGuid()))
                        End If
                        ' A label that numbered the item at its old place numbers it at the new one.
                        Dim label = CStr(Scalar("SELECT BoQLabel FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", item)))
                        If label = "" OrElse Text.RegularExpressions.Regex.IsMatch(label, "^[0-9]+(\.[0-9]+)*$") Then
                            ExecSql("UPDATE BoQ SET BoQLabel = @Label WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Label", DefaultLabelOf(item)), P("@Version", ProgressStatement), P("@Hex", item))
                        End If
                    Next
                End Using
                Dim rootGuid As String
                If String.IsNullOrEmpty(MovedTaskOrBranch) Then
                    ' A copy: new guids.
                    Using dt = GetDataTable("SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Branch", P("@Version", ProgressStatement), P("@Branch", rootPart & "%"))
                        For Each row As DataRow In dt.Rows
                            ExecSql("UPDATE BoQ SET BoQGuid = @Guid WHERE RowID = @RowID", P("@Guid", NewGuid()), P("@RowID", row(0)))
                        Next
                    End Using
                    Using dt = GetDataTable("SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex LIKE @Branch", P("@Version", ProgressStatement), P("@Branch", rootPart & "%"))
                        For Each row As DataRow In dt.Rows
                            ExecSql("UPDATE Minutes SET Guid = @Guid WHERE RowID = @RowID", P("@Guid", NewGuid()), P("@RowID", row(0)))
                        Next
                    End Using
                    rootGuid = GetGuidFromHexIndex(newRoot)
                Else
                    ' A move: the original branch goes (its items keep their guids in their new place).
                    rootGuid = GetGuidFromHexIndex(newRoot)
                    Dim movedNow = Scalar("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid = @Guid", P("@Version", ProgressStatement), P("@Guid", movedGuid))
                    If movedNow IsNot Nothing Then DeleteTask(CStr(movedNow), False, False)
                End If
                RenumberPositionsOnScreen()
                Dim found = Scalar("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid = @Guid", P("@Version", ProgressStatement), P("@Guid", rootGuid))
                IDofFirstNodePasted = If(found Is Nothing, newRoot, CStr(found))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            RaiseEstimateChanged(WhatIsChanged.EstimateStructure)
            Return ""
        End Function

        ''' <summary>Copies a branch into the copy buffer (used by macros; PasteBranch pastes it).</summary>
        Public Sub CopyBranch(HexID As String)
            CopyBranchToBuffer(ResolveTaskKey(HexID), 1, False)
        End Sub

        ''' <summary>Pastes the branch of the copy buffer after a task, or as its first sub-branch. Returns the index of the pasted branch.</summary>
        Public Function PasteBranch(HexID As String, PasteToNextLevel As Boolean) As String
            Dim first As String = ""
            PasteFromBufferToBoq(HexID, PasteToNextLevel, 1, False, first)
            Return first
        End Function

    End Class

End Namespace
