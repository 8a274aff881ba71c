Imports System.Data
Imports System.Data.SQLite

Namespace QDAPI

    Partial Public Class Estimate

        ' Every version of the estimate stays in the same file: the rows of each table carry the
        ' version they belong to (ProgressStatementItBelongs). Version 0 is the estimate being worked
        ' on; pushing a version copies it to the number after its letter (A = 1, B = 2, ...) and gives
        ' the estimate the next letter. The table Versions holds one row per version kept.

        ''' <summary>The tables whose rows belong to a version.</summary>
        Private Shared ReadOnly VersionedTables As String() = {"GlobalVars", "Environ", "Gantt", "WBS"}

        ''' <summary>Set when every version must be sent again to the project management.</summary>
        Public Property AllVersionsMustBePushed As Boolean

        ''' <summary>True when the version now loaded is frozen (it cannot be changed any more).</summary>
        Public Property VersionFrozen As Boolean
            Get
                Dim row = GlobalVars.Rows.Find("SYS_Version_Frozen")
                Return row IsNot Nothing AndAlso CDbl(row("DoubleValue")) <> 0
            End Get
            Set(value As Boolean)
                WriteGlobalVariable("SYS_Version_Frozen", EGlobalVarType.Double, If(value, 1, 0), EGlobalVarAccess.ReadOnly, True)
            End Set
        End Property

        ''' <summary>The letter(s) of a version number (0 = A, 25 = Z, 26 = AA).</summary>
        Friend Shared Function VersionLetter(number As Integer) As String
            Dim result As String = ""
            Dim n As Integer = number + 1
            While n > 0
                Dim r = (n - 1) Mod 26
                result = ChrW(AscW("A"c) + r) & result
                n = (n - 1) \ 26
            End While
            Return result
        End Function

        Friend Shared Function VersionNumber(letter As String) As Integer
            Dim n As Integer = 0
            For Each c In letter.ToUpperInvariant()
                If c < "A"c OrElse c > "Z"c Then Continue For
                n = n * 26 + (AscW(c) - AscW("A"c) + 1)
            Next
            Return n - 1
        End Function

        ''' <summary>The letter of the version now loaded (A, B, ...).</summary>
        Public Function GetVersionID() As String
            Dim found = Scalar("SELECT VersionID FROM Versions WHERE ProgressStatement = @Version AND @Version > 0", P("@Version", ProgressStatement))
            Return If(found Is Nothing OrElse CStr(found) = "", VersionLetter(CurrentVersionNumber()), CStr(found))
        End Function

        ''' <summary>The number of the estimate being worked on: the one after the latest version kept, or that one while it is frozen.</summary>
        Private Function CurrentVersionNumber() As Integer
            Dim latest = Scalar("SELECT MAX(ProgressStatement) FROM Versions WHERE ProgressStatement > 0")
            If latest Is Nothing Then Return 0
            Return If(VersionFrozen, CInt(latest) - 1, CInt(latest))
        End Function

        ''' <summary>The number of the version now loaded (A = 0, B = 1, ...).</summary>
        Public Function GetVersionNr() As Integer
            Return VersionNumber(GetVersionID())
        End Function

        ''' <summary>True when the version now loaded is a progress statement (at least one progress statement was pushed before it).</summary>
        Public ReadOnly Property IsProgressStatement As Boolean
            Get
                Return GetProgressNumber() > 0
            End Get
        End Property

        ''' <summary>The number of progress statements pushed before the version now loaded.</summary>
        Public Function GetProgressNumber() As Integer
            Dim current = GetVersionNr()
            Dim count As Integer = 0
            Using dt = GetDataTable("SELECT VersionID, Type FROM Versions WHERE ProgressStatement > 0")
                For Each row As DataRow In dt.Rows
                    If CInt(row("Type")) = 1 AndAlso VersionNumber(CStr(row("VersionID"))) < current Then count += 1
                Next
            End Using
            Return count
        End Function

        ''' <summary>The progress statements kept in the file: progress number (1, 2, ...) and the version they are stored in.</summary>
        Public Function GetProgressLevels() As Dictionary(Of Integer, Integer)
            Dim result As New Dictionary(Of Integer, Integer)
            Using dt = GetDataTable("SELECT ProgressStatement, VersionID FROM Versions WHERE ProgressStatement > 0 AND Type = 1")
                Dim ordered = dt.Rows.Cast(Of DataRow).OrderBy(Function(r) VersionNumber(CStr(r("VersionID")))).ToList()
                For i As Integer = 0 To ordered.Count - 1
                    result(i + 1) = CInt(ordered(i)("ProgressStatement"))
                Next
            End Using
            Return result
        End Function

        ''' <summary>The version (ProgressStatement) holding the version number i (0 = A); 0 for the version being worked on, -1 when unknown.</summary>
        Public Function GetProgressStatementOfVersion(VersionNr As Integer) As Integer
            Dim found = Scalar("SELECT ProgressStatement FROM Versions WHERE VersionID = @Letter ORDER BY ProgressStatement DESC", P("@Letter", VersionLetter(VersionNr)))
            If found Is Nothing Then Return If(VersionNr = CurrentVersionNumber(), 0, -1)
            Return CInt(found)
        End Function

        ''' <summary>Every version: letter (key) and the ProgressStatement it is stored in.</summary>
        Public Function GetCollectionOfVersions() As Dictionary(Of String, Integer)
            Dim result As New Dictionary(Of String, Integer)
            Using dt = GetDataTable("SELECT VersionID, ProgressStatement FROM Versions ORDER BY ProgressStatement")
                For Each row As DataRow In dt.Rows
                    result(CStr(row(0))) = CInt(row(1))
                Next
            End Using
            If Not result.ContainsKey(VersionLetter(CurrentVersionNumber())) Then result(VersionLetter(CurrentVersionNumber())) = 0
            Return result
        End Function

        ''' <summary>Every version with its letter, kind and comments, keyed by ProgressStatement.</summary>
        Public Function GetFullVersionsInfo() As Dictionary(Of Integer, VersionInfo)
            Dim result As New Dictionary(Of Integer, VersionInfo)
            Using dt = GetDataTable("SELECT ProgressStatement, VersionID, Type, Comment, Comment2 FROM Versions ORDER BY ProgressStatement")
                For Each row As DataRow In dt.Rows
                    Dim info As New VersionInfo With {.ID = CInt(row("ProgressStatement")), .Letter = CStr(row("VersionID")),
                                                      .OpeningComment = CStr(row("Comment2")), .ClosingComment = CStr(row("Comment"))}
                    Select Case CInt(row("Type"))
                        Case 0 : info.VersionType = TypeOfVersion.Version
                        Case 1 : info.VersionType = If(info.ID = 0, TypeOfVersion.Estimate, TypeOfVersion.Progress)
                        Case 2 : info.VersionType = TypeOfVersion.Estimate
                        Case Else : info.VersionType = TypeOfVersion.Unknown
                    End Select
                    result(info.ID) = info
                Next
            End Using
            If Not result.ContainsKey(0) Then result(0) = New VersionInfo With {.ID = 0, .Letter = VersionLetter(CurrentVersionNumber()), .OpeningComment = "", .ClosingComment = "", .VersionType = TypeOfVersion.Estimate}
            Return result
        End Function

        ''' <summary>Removes every row of a version (with the rows of the child tables).</summary>
        Private Sub DeleteVersionData(version As Integer)
            Dim v = P("@Version", version)
            For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version)", P("@Version", version))
            Next
            ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version)", P("@Version", version))
            ExecSql("DELETE FROM LocalVars WHERE IDInWBS IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version)", P("@Version", version))
            For Each table In New String() {"Minutes", "BoQ", "GlobalVars", "Environ", "Gantt", "WBS"}
                ExecSql("DELETE FROM " & table & " WHERE ProgressStatementItBelongs = @Version", P("@Version", version))
            Next
            ExecSql("DELETE FROM VersionWBSInfo WHERE ProgressStatement = @Version", v)
        End Sub

        ''' <summary>The select list copying a table into another version (ProgressStatementItBelongs replaced).</summary>
        Private Function VersionCopyList(table As String, prefix As String) As String
            Return String.Join(", ", GetColumnNames(table).Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).
                               Select(Function(c) If(c = "ProgressStatementItBelongs", "@Target", prefix & c)))
        End Function

        ''' <summary>Copies the rows of child tables of a parent table into the copy of the parent (matched by its key columns).</summary>
        Private Sub CopyChildRows(child As String, parentKeyColumn As String, parent As String, parentMatch As String, fromVersion As Integer, toVersion As Integer)
            Dim columns = GetColumnNames(child).Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim selectList = String.Join(", ", columns.Select(Function(c) If(c.Equals(parentKeyColumn, StringComparison.OrdinalIgnoreCase), "np.RowID", "d." & c)))
            ExecSql("INSERT INTO " & child & " (" & String.Join(", ", columns) & ") SELECT " & selectList & " FROM " & child & " d " &
                    "INNER JOIN " & parent & " op ON op.RowID = d." & parentKeyColumn & " AND op.ProgressStatementItBelongs = @From " &
                    "INNER JOIN " & parent & " np ON np.ProgressStatementItBelongs = @To AND " & parentMatch,
                    P("@From", fromVersion), P("@To", toVersion))
        End Sub

        ''' <summary>Copies all the data of a version into another one (whose data is replaced).</summary>
        Private Sub CopyVersionData(fromVersion As Integer, toVersion As Integer, copyBoQ As Boolean, copyEnviron As Boolean)
            DeleteVersionData(toVersion)
            Dim tables As New List(Of String) From {"BoQ", "Minutes", "GlobalVars", "Gantt", "WBS"}
            If copyEnviron Then tables.Add("Environ")
            For Each table In tables
                Dim columns = GetAllColumnsFromTable(table)
                ExecSql("INSERT INTO " & table & " (" & columns & ") SELECT " & VersionCopyList(table, "") & " FROM " & table & " WHERE ProgressStatementItBelongs = @From",
                        P("@Target", toVersion), P("@From", fromVersion))
            Next
            CopyChildRows("DataBoQFreeCols", "IDInBoQ", "BoQ", "np.BoQHexIndex = op.BoQHexIndex", fromVersion, toVersion)
            CopyChildRows("LocalVars", "IDInWBS", "BoQ", "np.BoQHexIndex = op.BoQHexIndex", fromVersion, toVersion)
            For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                CopyChildRows(child, "IDInMinutes", "Minutes", "np.TaskIndex = op.TaskIndex AND np.LineNumber = op.LineNumber", fromVersion, toVersion)
            Next
            If Not copyBoQ Then
                ' The customer BoQ of the version is not kept.
                ExecSql("DELETE FROM Environ WHERE ProgressStatementItBelongs = @To AND ID IN ('#ORIGINALBOQ#', '#WBSBOQ_Formatted#')", P("@To", toVersion))
            End If
        End Sub

        ''' <summary>
        ''' Pushes a version: the estimate as it is now is kept as a new frozen version, and the
        ''' estimate goes on with the next letter. Type: 0 = version, 1 = progress statement, 2 = estimate.
        ''' </summary>
        Public Sub CreateNewProgressStatement(Type As Integer, CloseComment As String, CreationDate As Date, CreationComment As String, UserName As String, FreezeDate As Date,
                                              Optional CopyBoQ As Boolean = True, Optional CopyTechDoc As Boolean = True)
            Dim owned = BeginOwnTransaction()
            Try
                If VersionFrozen Then
                    ' A frozen estimate is kept already: it goes on, no longer frozen, with the next letter.
                    ExecSql("UPDATE GlobalVars SET DoubleValue = 0 WHERE ProgressStatementItBelongs = 0 AND VarName = 'SYS_Version_Frozen'")
                Else
                    Dim letter = VersionLetter(CurrentVersionNumber())
                    Dim newNumber = CurrentVersionNumber() + 1
                    CopyVersionData(0, newNumber, CopyBoQ, True)
                    If Not CopyTechDoc Then ExecSql("DELETE FROM Environ WHERE ProgressStatementItBelongs = @To AND ID LIKE 'TechDoc_%'", P("@To", newNumber))
                    ' The version kept takes the creation details of the estimate as it was opened.
                    ExecSql("INSERT INTO Versions (ProgressStatement, VersionID, Type, CreationDate, ValidationDate, Comment, Comment2, ValidationName) " &
                            "VALUES (@To, @Letter, @Type, @Date, @Validation, @Close, @Open, @User)",
                            P("@To", newNumber), P("@Letter", letter), P("@Type", Type), P("@Date", Common.JulianDayFromDateTime(CreationDate)), P("@Validation", Common.JulianDayFromDateTime(FreezeDate)),
                            P("@Close", If(CloseComment, "")), P("@Open", If(CreationComment, "")), P("@User", If(UserName, "")))
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            InvalidateGlobalVariables()
            WriteGlobalVariable("SYS_Version_Letter", EGlobalVarType.String, GetVersionID(), EGlobalVarAccess.ReadOnly)
            WriteGlobalVariable("SYS_Version_Num", EGlobalVarType.Double, GetVersionNr(), EGlobalVarAccess.ReadOnly)
            WriteGlobalVariable("SYS_Date_Of_Current_Version", EGlobalVarType.Date, FreezeDate, EGlobalVarAccess.ReadOnly)
            mustrecord = True
        End Sub

        ''' <summary>Copies the data of a kept version into another version (by default into the estimate being worked on).</summary>
        Public Sub CopyProgressStatement(FromVersion As Integer, Optional ToVersion As Integer = 0, Optional CopyBoQ As Boolean = True, Optional CopyEnviron As Boolean = True)
            Dim owned = BeginOwnTransaction()
            Try
                CopyVersionData(FromVersion, ToVersion, CopyBoQ, CopyEnviron)
                If Not CopyEnviron AndAlso ToVersion <> FromVersion Then
                    ' The blobs of the target stay as they were.
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            If ToVersion = ProgressStatement Then InvalidateGlobalVariables()
            mustrecord = True
        End Sub

        ''' <summary>Removes the last version kept; the estimate being worked on takes its letter back.</summary>
        Public Sub RemoveLatestVersion()
            Dim latest = Scalar("SELECT MAX(ProgressStatement) FROM Versions WHERE ProgressStatement > 0")
            If latest Is Nothing Then Return
            Dim number = CInt(latest)
            Dim owned = BeginOwnTransaction()
            Try
                Dim letter = CStr(Scalar("SELECT VersionID FROM Versions WHERE ProgressStatement = @Number", P("@Number", number)))
                DeleteVersionData(number)
                ExecSql("DELETE FROM Versions WHERE ProgressStatement = @Number", P("@Number", number))
                ExecSql("UPDATE Versions SET VersionID = @Letter WHERE ProgressStatement = 0", P("@Letter", letter))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            InvalidateGlobalVariables()
            mustrecord = True
        End Sub

        ''' <summary>Removes every kept version (the estimate being worked on stays).</summary>
        Public Sub RemoveAllProgressStatements()
            Dim owned = BeginOwnTransaction()
            Try
                Using dt = GetDataTable("SELECT DISTINCT ProgressStatementItBelongs FROM BoQ WHERE ProgressStatementItBelongs > 0 UNION SELECT ProgressStatement FROM Versions WHERE ProgressStatement > 0")
                    For Each row As DataRow In dt.Rows
                        DeleteVersionData(CInt(row(0)))
                    Next
                End Using
                ExecSql("DELETE FROM Versions WHERE ProgressStatement > 0")
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Gives the items of the kept versions the guid of the same item (same index) in the estimate, where they have none.</summary>
        Public Sub FillProgressGuids(Optional AlsoMinutes As Boolean = False)
            EnsureBoQGuids()
            ExecSql("UPDATE BoQ SET BoQGuid = (SELECT c.BoQGuid FROM BoQ c WHERE c.ProgressStatementItBelongs = 0 AND c.BoQHexIndex = BoQ.BoQHexIndex) " &
                    "WHERE ProgressStatementItBelongs > 0 AND EXISTS (SELECT 1 FROM BoQ c WHERE c.ProgressStatementItBelongs = 0 AND c.BoQHexIndex = BoQ.BoQHexIndex)")
            If AlsoMinutes Then EnsureMinuteGuids()
        End Sub

        ''' <summary>Fills the table VersionWBSInfo: the quantity of every WBS item (by guid) in every kept version.</summary>
        Public Sub FillVersionWBSInfoTable()
            ExecSql("DELETE FROM VersionWBSInfo")
            ExecSql("INSERT INTO VersionWBSInfo (ProgressStatement, Guid, ColumnDefiner, WBSValue) " &
                    "SELECT ProgressStatementItBelongs, BoQGuid, 'WBS_Quantity', BoQQuantity FROM BoQ WHERE BoQGuid <> '' AND BoQPosOnScreen >= 0")
        End Sub

    End Class

End Namespace
