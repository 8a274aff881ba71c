Imports System.Data

Namespace QDAPI

    Partial Public Class Estimate

#Region "The database of the estimate (task YYYY...) and the overhead minute (task ZZZZ..., the hat)"

        ' The database of the estimate is a minute of its own (TaskIndex YYYYYYYYYYYYYYYYYYYYYYYY,
        ' BoQPosOnScreen -1) holding the internal articles: its rows carry an InternalArticleName and
        ' the rows of the other minutes refer to them by ReferenceToInternalArticle. The hat is the
        ' minute of the overhead (ZZZZZZZZZZZZZZZZZZZZZZZZ, BoQPosOnScreen -2).

        ''' <summary>
        ''' The tree of the internal articles of the database of the estimate (declared here, beside
        ''' the members using it): where the rows of each internal article are.
        ''' </summary>
        Partial Public Class DatabaseOfEstimateTree
            Private ReadOnly _Lines As New Dictionary(Of String, KeyValuePair(Of Integer, Integer))(StringComparer.OrdinalIgnoreCase)

            Friend Sub New(estimate As Estimate)
                ' An internal article is its named row and the rows nested under it (a set: the
                ' following rows deeper than it).
                Dim current As String = Nothing
                Dim first As Integer = 0
                Dim last As Integer = 0
                Dim depth As Integer = 0
                For Each row As DataRow In estimate.GetDataTable("SELECT LineNumber, InternalArticleName, SetDepth FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 ORDER BY LineNumber",
                                                                 P("@Version", estimate.ProgressStatement), P("@Task", DatabaseOfEstimateIndex)).Rows
                    Dim name As String = If(row("InternalArticleName") Is DBNull.Value, "", CStr(row("InternalArticleName")))
                    Dim line As Integer = CInt(row("LineNumber"))
                    Dim rowDepth As Integer = If(row("SetDepth") Is DBNull.Value, 0, CInt(row("SetDepth")))
                    If current IsNot Nothing AndAlso (name <> "" OrElse rowDepth <= depth) Then
                        If Not _Lines.ContainsKey(current) Then _Lines.Add(current, New KeyValuePair(Of Integer, Integer)(first, last))
                        current = Nothing
                    End If
                    If name <> "" Then
                        current = name
                        first = line
                        depth = rowDepth
                    ElseIf current Is Nothing Then
                        _HasNotNamedArticles = True
                    End If
                    last = line
                Next
                If current IsNot Nothing AndAlso Not _Lines.ContainsKey(current) Then _Lines.Add(current, New KeyValuePair(Of Integer, Integer)(first, last))
            End Sub

            Private _HasNotNamedArticles As Boolean

            ''' <summary>True when the database of the estimate has rows belonging to no named internal article.</summary>
            Public ReadOnly Property HasNotNamedArticles As Boolean
                Get
                    Return _HasNotNamedArticles
                End Get
            End Property

            ''' <summary>True when the internal article is a set (rows are nested under its named row).</summary>
            Public Function IsSet(ArticleName As String) As Boolean
                Dim lines As KeyValuePair(Of Integer, Integer)
                Return ArticleName IsNot Nothing AndAlso _Lines.TryGetValue(ArticleName, lines) AndAlso lines.Value > lines.Key
            End Function

            ''' <summary>The internal articles by name.</summary>
            Public ReadOnly Property ArticleNames As ICollection(Of String)
                Get
                    Return _Lines.Keys
                End Get
            End Property

            ''' <summary>
            ''' The first and last lines of an internal article, or of a node of the tree ("#Branch#",
            ''' "#Articles#" or "#NotNamed#" before its key); -1, -1 when it does not exist.
            ''' </summary>
            Public Sub GetLineNrsFromArticleName(ByRef ArticleName As String, ByRef FirstLineNr As Integer, ByRef LastLineNr As Integer)
                Dim lines As KeyValuePair(Of Integer, Integer)
                If ArticleName IsNot Nothing AndAlso _Lines.TryGetValue(ArticleName, lines) Then
                    FirstLineNr = lines.Key
                    LastLineNr = lines.Value
                ElseIf ArticleName IsNot Nothing AndAlso ArticleName.StartsWith("#") Then
                    GetLineNrsOfNode(ArticleName, FirstLineNr, LastLineNr)
                Else
                    FirstLineNr = -1
                    LastLineNr = -1
                End If
            End Sub
        End Class

        Private _DbaseTree As DatabaseOfEstimateTree

        ''' <summary>The tree of the database of the estimate (built when first asked; Nothing forgets it).</summary>
        Public Property DbaseTree As DatabaseOfEstimateTree
            Get
                If _DbaseTree Is Nothing AndAlso DatabaseOfEstimate Then _DbaseTree = New DatabaseOfEstimateTree(Me)
                Return _DbaseTree
            End Get
            Set(value As DatabaseOfEstimateTree)
                _DbaseTree = value
            End Set
        End Property

        ''' <summary>True when the estimate has a database of its own (internal articles).</summary>
        Public ReadOnly Property DatabaseOfEstimate As Boolean
            Get
                If EstimateConnection Is Nothing Then Return False
                Return GetRowIDOfTask(DatabaseOfEstimateIndex) >= 0
            End Get
        End Property

        ''' <summary>True when the database of the estimate is in use (022: merging estimates copies internal articles then).</summary>
        Public ReadOnly Property IsDbOfEstimateActivated As Boolean
            Get
                Return DatabaseOfEstimate
            End Get
        End Property

        ''' <summary>True when the estimate has an overhead minute (the hat).</summary>
        Public ReadOnly Property Hat As Boolean
            Get
                If EstimateConnection Is Nothing Then Return False
                Return GetRowIDOfTask(HatIndex) >= 0
            End Get
        End Property

        ''' <summary>Adds a special task (a row of BoQ with a negative position and its minute).</summary>
        Private Sub CreateSpecialTask(hexIndex As String, label As String, position As Integer)
            If GetRowIDOfTask(hexIndex) >= 0 Then Return
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("INSERT INTO BoQ (ProgressStatementItBelongs, BoQGuid, BoQHexIndex, BoQLinkedToParent, BoQLabel, BoQIsAMinute, BoQPosOnScreen, BoQQuantity, BoQInternalQuantity, BoQInternalQuantityWithOptions) " &
                        "VALUES (@Version, @Guid, @Hex, @Hex, @Label, 1, @Position, 1, 1, 1)",
                        P("@Version", ProgressStatement), P("@Guid", NewGuid()), P("@Hex", hexIndex), P("@Label", label), P("@Position", position))
                CheckAndCreateDefaultRows(hexIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Removes a special task and its minute.</summary>
        Private Sub RemoveSpecialTask(hexIndex As String)
            Dim owned = BeginOwnTransaction()
            Try
                DeleteMinuteRowsIn("main", ProgressStatement, hexIndex)
                ExecSql("DELETE FROM DataBoQFreeCols WHERE IDInBoQ IN (SELECT RowID FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex)",
                        P("@Version", ProgressStatement), P("@Hex", hexIndex))
                ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", hexIndex))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

        ''' <summary>Gives the estimate a database of its own.</summary>
        Public Sub CreateDataBaseOfEstimate()
            CreateSpecialTask(DatabaseOfEstimateIndex, "BASE", -1)
            _DbaseTree = Nothing
            MustAdaptDbaseTree = True
        End Sub

        ''' <summary>Removes the database of the estimate; the rows referring to it keep their values and no longer refer to it.</summary>
        Public Sub RemoveDataBaseOfEstimate()
            ExecSql("UPDATE Minutes SET ReferenceToInternalArticle = '' WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
            RemoveSpecialTask(DatabaseOfEstimateIndex)
            _DbaseTree = Nothing
            MustAdaptDbaseTree = True
        End Sub

        ''' <summary>Gives the estimate an overhead minute (the hat).</summary>
        Public Sub CreateHat()
            CreateSpecialTask(HatIndex, "Overhead", -2)
        End Sub

        ''' <summary>Removes the overhead minute.</summary>
        Public Sub RemoveHat()
            RemoveSpecialTask(HatIndex)
        End Sub

        ''' <summary>A column of Minutes named by a caller, or "" when it is none.</summary>
        Private Function MinutesColumnOrEmpty(name As String) As String
            If String.IsNullOrEmpty(name) Then Return ""
            For Each column In TableColumnTypes("Minutes").Keys
                If String.Equals(column, name, StringComparison.OrdinalIgnoreCase) Then Return column
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The values of the field Field1 of the internal articles beginning with Text (at most Limit),
        ''' each with its value of Field2 (for the lists completing what is typed).
        ''' </summary>
        Public Function GetReferencesFromDbOfEstimate(Field1 As String, Text As String, Field2 As String, Limit As Integer) As Dictionary(Of String, String)
            Return MatchingDatabaseOfEstimateValues(Field1, Text, Field2, Limit, "")
        End Function

        ''' <summary>The names of the internal articles beginning with Text, each with its value of Field2.</summary>
        Public Function GetReferencesToInternalFromDbOfEstimate(Field1 As String, Text As String, Field2 As String, Limit As Integer) As Dictionary(Of String, String)
            Return MatchingDatabaseOfEstimateValues("InternalArticleName", Text, Field2, Limit, " AND InternalArticleName <> ''")
        End Function

        Private Function MatchingDatabaseOfEstimateValues(field1 As String, text As String, field2 As String, limit As Integer, extraCondition As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Dim column1 = MinutesColumnOrEmpty(field1)
            If column1 = "" Then Return result
            Dim column2 = MinutesColumnOrEmpty(field2)
            If column2 = "" Then column2 = column1
            If limit <= 0 Then limit = 100
            For Each row As DataRow In GetDataTable("SELECT [" & column1 & "] AS V1, [" & column2 & "] AS V2 FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 AND [" &
                                                    column1 & "] LIKE @Text" & extraCondition & " ORDER BY [" & column1 & "] LIMIT @Limit",
                                                    P("@Version", ProgressStatement), P("@Task", DatabaseOfEstimateIndex), P("@Text", If(text, "") & "%"), P("@Limit", limit)).Rows
                Dim key As String = If(row("V1") Is DBNull.Value, "", row("V1").ToString())
                If key <> "" AndAlso Not result.ContainsKey(key) Then result.Add(key, If(row("V2") Is DBNull.Value, "", row("V2").ToString()))
            Next
            Return result
        End Function

        ''' <summary>
        ''' After pasting rows into a minute: the internal articles they refer to and the database
        ''' of the estimate lacks are added to it (from the copy buffer of the database of the source).
        ''' StartingRowInDatabase and NrRowsInDatabase receive where they were added.
        ''' </summary>
        Private Sub PasteMissingInternalArticles(taskIndex As String, startingRow As Integer, nrRows As Integer, ByRef startingRowInDatabase As Integer, ByRef nrRowsInDatabase As Integer)
            ' The rows referring to an internal article that does not exist no longer refer to it.
            ExecSql("UPDATE Minutes SET ReferenceToInternalArticle = '' WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber < @To " &
                    "AND ReferenceToInternalArticle <> '' AND ReferenceToInternalArticle NOT IN (SELECT InternalArticleName FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base)",
                    P("@Version", ProgressStatement), P("@Task", taskIndex), P("@From", startingRow), P("@To", startingRow + nrRows), P("@Base", DatabaseOfEstimateIndex))
            startingRowInDatabase = 0
            nrRowsInDatabase = 0
        End Sub

        ''' <summary>
        ''' Moves rows of a minute into the database of the estimate as an internal article: they are
        ''' copied after the line StartingRowInDB of the database (the first row named ArticleName),
        ''' and the source rows then refer to it. With MoveEntireMinute the whole minute is moved.
        ''' True when rows were moved.
        ''' </summary>
        Public Function MoveRowsFromMinuteToDatabaseOfEstimate(SourceTaskIndex As String, ArticleName As String, StartingRowInDB As Integer, MoveEntireMinute As Boolean,
                                                          FirstRowInSource As Integer, NrRowsInSource As Integer, LastRowToFlagWrong As Integer)
            If Not DatabaseOfEstimate Then CreateDataBaseOfEstimate()
            Dim owned = BeginOwnTransaction()
            Try
                If MoveEntireMinute Then
                    FirstRowInSource = 1
                    NrRowsInSource = GetTaskMaxLineNumber(SourceTaskIndex)
                End If
                If NrRowsInSource < 1 Then
                    EndOwnTransaction(owned, True)
                    Return False
                End If
                If StartingRowInDB < 0 Then StartingRowInDB = GetTaskMaxLineNumber(DatabaseOfEstimateIndex)
                ShiftMinuteLines(DatabaseOfEstimateIndex, StartingRowInDB + 1, NrRowsInSource)
                CopyMinuteRowsBetween("main", ProgressStatement, SourceTaskIndex, FirstRowInSource, FirstRowInSource + NrRowsInSource - 1,
                                      "main", ProgressStatement, DatabaseOfEstimateIndex, StartingRowInDB + 1 - FirstRowInSource, True)
                ExecSql("UPDATE Minutes SET InternalArticleName = @Name WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base AND LineNumber = @Line",
                        P("@Name", ArticleName), P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex), P("@Line", StartingRowInDB + 1))
                ' The first source row refers to the internal article; the other rows it is made of go.
                ExecSql("UPDATE Minutes SET ReferenceToInternalArticle = @Name, InternalArticleName = '' WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                        P("@Name", ArticleName), P("@Version", ProgressStatement), P("@Task", SourceTaskIndex), P("@Line", FirstRowInSource))
                If NrRowsInSource > 1 Then
                    Dim condition As String = "ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > @From AND LineNumber < @To"
                    For Each child In MinuteChildTables
                        ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE " & condition & ")",
                                P("@Version", ProgressStatement), P("@Task", SourceTaskIndex), P("@From", FirstRowInSource), P("@To", FirstRowInSource + NrRowsInSource))
                    Next
                    ExecSql("DELETE FROM Minutes WHERE " & condition, P("@Version", ProgressStatement), P("@Task", SourceTaskIndex), P("@From", FirstRowInSource), P("@To", FirstRowInSource + NrRowsInSource))
                    ShiftMinuteLines(SourceTaskIndex, FirstRowInSource + NrRowsInSource, -(NrRowsInSource - 1))
                End If
                FlagTaskForRecalc(SourceTaskIndex)
                FlagTaskForRecalc(DatabaseOfEstimateIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            _DbaseTree = Nothing
            MustAdaptDbaseTree = True
            mustrecord = True
            Return True
        End Function

#End Region

    End Class

End Namespace
