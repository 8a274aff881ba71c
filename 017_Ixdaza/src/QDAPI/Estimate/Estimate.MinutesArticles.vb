Imports System.Data
Imports System.IO

Namespace QDAPI

    Partial Public Class Estimate

#Region "Rows of the minutes from article databases"

        ' The articles come from article databases (.qdb) opened through the API of the estimate
        ' (MyAPI.OpenArticleDatabase, ArticleDatabase.GetArticleInfo): their fields are copied into
        ' the rows of the minutes under the same ColumnIDs.

        ''' <summary>Asked by UpdateRows when an article cannot be updated (declared here, beside the only member using it).</summary>
        Public Delegate Function ContinueUpdate(ByVal drow As DataRow, ByVal ErrorNumber As Integer, ByVal DbaseFullName As String, ByVal CurrentRow As Integer,
                                                ByVal LastRow As Boolean, ByVal IdentifyOn As Integer) As ContinueResult

        ''' <summary>What RecordArticleCheck found about recording a row as an article (declared here, beside the only member using it).</summary>
        Public Class RecordArticleCheckResult
            Public Description As String = ""
            Public Reference As String = ""
            Public Manufacturer As String = ""
            Public Family As String = ""
            Public UserField As String = ""
            Public DbaseNotExisting As Boolean
            ''' <summary>The full name of the database the row would be recorded in.</summary>
            Public DbaseFullPath As String = ""
            Public WrongReferences As Boolean
            ''' <summary>With WrongReferences: True when the row has no reference, False when its reference holds characters a reference cannot have.</summary>
            Public ReferenceRecognitionFlag As Boolean
            Public RecordArticleAllowed As Boolean = True
            Public AlreadyExists As Boolean
            Public ExcelInArticle As Boolean
            Public ExcelBlob As Boolean
            Public WordInArticle As Boolean
            Public WordBlob As Boolean
        End Class

        ''' <summary>
        ''' The fields of the minutes that come from articles (key = ColumnID, value Nothing), to be
        ''' filled by ArticleDatabase.GetArticleInfo.
        ''' </summary>
        Public Function GetAllArticleFields() As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            For Each name In {"Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "Unit", "ArticleDate", "AlterDate", "EmbeddedExcel", "EmbeddedWord"}
                result(name) = Nothing
            Next
            Dim definitions = LoadMinuteFieldDefinitions()
            For Each kvp In definitions
                If kvp.Value.Table.Columns.Contains("ForArticles") AndAlso CInt(kvp.Value("ForArticles")) <> 0 Then result(kvp.Key) = Nothing
            Next
            Return result
        End Function

        ''' <summary>The full name of a database from its path number and name.</summary>
        Friend Function DatabaseFullName(pathNumber As Integer, databaseName As String) As String
            If String.IsNullOrEmpty(databaseName) Then Return ""
            If Path.IsPathRooted(databaseName) OrElse MyAPI Is Nothing OrElse pathNumber <= 0 Then Return databaseName
            Return Common.CombineDatabasePath(MyAPI.GetDatabasePath(pathNumber, True, False), databaseName)
        End Function

        ''' <summary>
        ''' Fills Fields with the values of an article of a database (found by RowID, or by reference
        ''' when RowID is 0): the fields asked for and the fields the minutes keep in a place of their
        ''' own (columns of Minutes or of a set). Returns False when the database or the article cannot
        ''' be read.
        ''' </summary>
        Friend Function ReadArticleFromDatabase(fullName As String, rowID As Long, reference As String, fields As Dictionary(Of String, Object)) As Boolean
            If MyAPI Is Nothing OrElse fullName = "" OrElse Not File.Exists(fullName) Then Return False
            Dim database As ArticleDatabase = Nothing
            Try
                database = MyAPI.OpenArticleDatabase(fullName, True, False)
                If rowID <= 0 Then
                    Dim found = database.FindArticle(reference)
                    If Not found.HasValue Then Return False
                    rowID = found.Value
                End If
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                database.GetArticleInfo(rowID, values, True, "", True, GetGLVContext())
                Dim definitions = LoadMinuteFieldDefinitions()
                For Each kvp In values
                    If kvp.Key.Equals("RowID", StringComparison.OrdinalIgnoreCase) OrElse kvp.Key.Equals("LastUserInformation", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim wanted As Boolean = fields.ContainsKey(kvp.Key)
                    If Not wanted Then
                        Dim place = ResolveMinuteField(kvp.Key, definitions)
                        wanted = place IsNot Nothing AndAlso place.Table <> "DataMinutesExtended"
                    End If
                    If wanted Then fields(kvp.Key) = If(kvp.Value Is DBNull.Value, Nothing, kvp.Value)
                Next
                Return True
            Catch ex As QDAPIException
                Return False
            Finally
                If database IsNot Nothing Then database.Close()
            End Try
        End Function

        ''' <summary>
        ''' Inserts the articles of an image after the line Row of a task, one row each: the article is
        ''' read from its database (its fields under the ColumnIDs of Fields), then the values of the
        ''' image (quantity, depth, extra fields) are written over it. FieldsFirstRow receives the
        ''' fields written into the first row.
        ''' </summary>
        Public Sub InsertArticles(ArticlesImageObject As ArticleDatabase.ArticlesImage, Task As String, Row As Integer, Fields As Dictionary(Of String, Object),
                                  Optional Supplier As String = "", Optional KeepDepth As Boolean = False, Optional Depth As Integer = 0,
                                  Optional ByRef FieldsFirstRow As Dictionary(Of String, Object) = Nothing)
            If ArticlesImageObject Is Nothing OrElse ArticlesImageObject.Articles.Count = 0 Then Return
            Dim articles = ArticlesImageObject.Articles
            Dim owned = BeginOwnTransaction()
            Try
                InsertRowsIntoDetail(Task, Row, articles.Count, InsertRowMode.Inline, Common.RowType.Article)
                For i As Integer = 0 To articles.Count - 1
                    Dim article = articles(i)
                    Dim values As New Dictionary(Of String, Object)
                    If Fields IsNot Nothing Then
                        For Each key In Fields.Keys
                            values(key) = Nothing
                        Next
                    End If
                    Dim databaseName As String = If(article.DatabaseName, "")
                    Dim fullName As String = DatabaseFullName(article.Path, databaseName)
                    Dim fromDatabase As Boolean = databaseName.ToLowerInvariant().EndsWith(Common.ArticleDatabaseExtension) AndAlso
                                                  ReadArticleFromDatabase(fullName, article.RowID, article.Reference, values)
                    ' What the image tells is written over what the database gave.
                    Dim texts As New Dictionary(Of String, String) From {
                        {"Description", article.Description}, {"Reference", article.Reference}, {"Manufacturer", article.Manufacturer},
                        {"Family", article.Family}, {"UserDefinedField", article.UserDefinedField}, {"Unit", article.Unit}}
                    For Each kvp In texts
                        If kvp.Value IsNot Nothing AndAlso (kvp.Value <> "" OrElse Not fromDatabase) Then values(kvp.Key) = kvp.Value
                    Next
                    values("Quantity") = article.Quantity
                    If article.QuantityPerUnit <> 0 Then values("QuantityPerUnit") = article.QuantityPerUnit
                    values("SetDepth") = If(KeepDepth, article.SetDepth, Depth)
                    values("DatabasePath") = article.Path
                    values("DatabaseSource") = databaseName
                    If Not String.IsNullOrEmpty(Supplier) Then values("Supplier") = Supplier
                    If article.Fields IsNot Nothing Then
                        For Each kvp In article.Fields
                            values(kvp.Key) = kvp.Value
                        Next
                    End If
                    ' Fields the database left empty are not written.
                    Dim toWrite = values.Where(Function(kvp) kvp.Value IsNot Nothing).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    WriteRowInfo(toWrite, Task, Row + 1 + i, False, True, True)
                    If i = 0 Then FieldsFirstRow = toWrite
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Fills rows of a task with the articles their reference names (in the database DbaseInfo, or
        ''' in the database whose search prefix starts the reference: "PREFIX.REFERENCE"). Returns False
        ''' when an article could not be found; Reference then receives its reference and DbaseInfoLocal the database it was looked for in.
        ''' </summary>
        Public Function InsertReference(Task As String, LineNrs As List(Of Integer), Fields As Dictionary(Of String, Object), DbaseInfo As QDVDatabaseInfo,
                                        Optional ByRef DbaseInfoLocal As QDVDatabaseInfo = Nothing, Optional ByRef Reference As String = "") As Boolean
            Dim references As New List(Of TaskReference)
            For Each line In LineNrs
                references.Add(New TaskReference With {.Taskindex = Task, .Linenumber = line})
            Next
            Return InsertReference(references, Fields, DbaseInfo, LineNrs.Count = 1, DbaseInfoLocal, Reference)
        End Function

        Public Function InsertReference(TaskRefs As List(Of TaskReference), Fields As Dictionary(Of String, Object), DbaseInfo As QDVDatabaseInfo, SingleRow As Boolean,
                                        Optional ByRef DbaseInfoLocal As QDVDatabaseInfo = Nothing, Optional ByRef Reference As String = "") As Boolean
            Dim allFound As Boolean = True
            Dim HandledTaskRefs As New List(Of TaskReference)
            Dim prefixes As Dictionary(Of String, QDVDatabaseInfo) = Nothing
            For Each taskRef In TaskRefs
                Dim current As New Dictionary(Of String, Object) From {{"Reference", Nothing}}
                GetRowInfo(taskRef.Taskindex, taskRef.Linenumber, GetRowInfoMode.Normal, current)
                Dim text As String = CStr(If(current("Reference"), "")).Trim()
                If text = "" Then Continue For
                Dim info As QDVDatabaseInfo = DbaseInfo
                If info Is Nothing Then
                    Dim parts = text.Split("."c)
                    If parts.Length <> 2 Then Continue For
                    If prefixes Is Nothing Then prefixes = GetPrefixList()
                    If Not prefixes.ContainsKey(parts(0).ToUpperInvariant()) Then Continue For
                    info = prefixes(parts(0).ToUpperInvariant())
                    text = parts(1)
                End If
                Dim values As New Dictionary(Of String, Object)
                If Fields IsNot Nothing Then
                    For Each key In Fields.Keys
                        values(key) = Nothing
                    Next
                End If
                If ReadArticleFromDatabase(info.FullName, 0, text, values) Then
                    values("DatabasePath") = info.PathNo
                    values("DatabaseSource") = info.Name
                    Dim toWrite = values.Where(Function(kvp) kvp.Value IsNot Nothing).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    WriteRowInfo(toWrite, taskRef.Taskindex, taskRef.Linenumber, False, True, True)
                    HandledTaskRefs.Add(taskRef)
                Else
                    allFound = False
                    Reference = text
                    DbaseInfoLocal = info
                End If
            Next
            Return allFound
        End Function

        ''' <summary>
        ''' Reads again, from their databases, the articles of rows (of a task from FromRow to ToRow;
        ''' "All" = every task; "" = the rows of TaskRefs) and writes the fields of Fields. Rows from a
        ''' database of ExcludeDb are left. ContinueUpdate is asked what to do with an article not found.
        ''' </summary>
        Public Sub UpdateRows(Task As String, FromRow As Integer, ToRow As Integer, Fields As Dictionary(Of String, Object), Optional IdentifyOn As Integer = 0,
                              Optional ExcludeDb As String() = Nothing, Optional ContinueUpdate As ContinueUpdate = Nothing, Optional ExtraPath As Integer = 0,
                              Optional ExtraName As String = "", Optional TaskRefs As List(Of TaskReference) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing)
            Dim rows As List(Of MinuteRowImage)
            If TaskRefs IsNot Nothing Then
                rows = New List(Of MinuteRowImage)
                For Each taskRef In TaskRefs
                    rows.AddRange(LoadMinuteRows(taskRef.Taskindex, taskRef.Linenumber, taskRef.Linenumber))
                Next
            ElseIf Task = "All" OrElse Task = "" Then
                rows = LoadMinuteRowsWhere("ProgressStatementItBelongs = @Version AND LineNumber > 0 AND DatabaseSource <> ''", P("@Version", ProgressStatement))
            Else
                rows = LoadMinuteRows(Task, Math.Max(FromRow, 1), If(ToRow < FromRow, -1, ToRow))
            End If
            Dim alwaysAnswer As ContinueResult = ContinueResult.Cancel
            Dim hasAlwaysAnswer As Boolean = False
            Dim owned = BeginOwnTransaction()
            Try
                For i As Integer = 0 To rows.Count - 1
                    Dim image = rows(i)
                    Dim databaseName As String = CStr(image.Row("DatabaseSource"))
                    Dim reference As String = CStr(image.Row("Reference"))
                    If databaseName = "" OrElse reference = "" Then Continue For
                    If ExcludeDb IsNot Nothing AndAlso ExcludeDb.Contains(databaseName, StringComparer.OrdinalIgnoreCase) Then Continue For
                    If RestrictToDatabases IsNot Nothing AndAlso RestrictToDatabases.Count > 0 AndAlso Not RestrictToDatabases.Contains(databaseName, StringComparer.OrdinalIgnoreCase) Then Continue For
                    Dim fullName = DatabaseFullName(CInt(image.Row("DatabasePath")), databaseName)
                    Dim values As New Dictionary(Of String, Object)
                    For Each key In Fields.Keys
                        values(key) = Nothing
                    Next
                    Dim found = ReadArticleFromDatabase(fullName, 0, reference, values)
                    If Not found AndAlso ExtraName <> "" Then found = ReadArticleFromDatabase(DatabaseFullName(ExtraPath, ExtraName), 0, reference, values)
                    If Not found Then
                        Dim answer As ContinueResult = ContinueResult.Skip
                        If hasAlwaysAnswer Then
                            answer = alwaysAnswer
                        ElseIf ContinueUpdate IsNot Nothing Then
                            answer = ContinueUpdate(image.Row, If(File.Exists(fullName), 2, 1), fullName, i, i = rows.Count - 1, IdentifyOn)
                            If answer = ContinueResult.YesAlways OrElse answer = ContinueResult.RemoveReferenceAlways Then
                                hasAlwaysAnswer = True
                                alwaysAnswer = answer
                            End If
                        End If
                        Select Case answer
                            Case ContinueResult.Cancel
                                Exit For
                            Case ContinueResult.RemoveReference, ContinueResult.RemoveReferenceAlways
                                WriteRowInfo(New Dictionary(Of String, Object) From {{"DatabasePath", 0}, {"DatabaseSource", ""}}, CStr(image.Row("TaskIndex")), image.LineNumber)
                        End Select
                        Continue For
                    End If
                    values.Remove("RowID")
                    values.Remove("Reference")
                    Dim toWrite = values.Where(Function(kvp) kvp.Value IsNot Nothing AndAlso Fields.ContainsKey(kvp.Key)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    If toWrite.Count > 0 Then WriteRowInfo(toWrite, CStr(image.Row("TaskIndex")), image.LineNumber)
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>Tells whether a row can be recorded as an article of a database, and what the database already holds.</summary>
        Public Function RecordArticleCheck(TaskIndex As String, LineNumber As Integer, DatabasePath As Integer, DatabaseSource As String) As RecordArticleCheckResult
            Dim result As New RecordArticleCheckResult
            Dim rows = LoadMinuteRows(TaskIndex, LineNumber, LineNumber)
            If rows.Count = 0 Then
                result.RecordArticleAllowed = False
                Return result
            End If
            Dim row = rows(0).Row
            result.Description = CStr(row("Description"))
            result.Reference = CStr(row("Reference"))
            result.Manufacturer = CStr(row("Manufacturer"))
            result.Family = CStr(row("Family"))
            result.UserField = CStr(row("UserDefinedField"))
            result.ExcelBlob = TypeOf row("EmbeddedExcel") Is Byte()
            result.WordBlob = TypeOf row("EmbeddedWord") Is Byte()
            result.WrongReferences = result.Reference.Trim() = "" OrElse result.Reference.Contains("'")
            result.ReferenceRecognitionFlag = result.Reference.Trim() = ""
            Dim fullName = DatabaseFullName(DatabasePath, DatabaseSource)
            result.DbaseFullPath = fullName
            result.DbaseNotExisting = fullName = "" OrElse Not File.Exists(fullName)
            If Not result.DbaseNotExisting AndAlso Not result.WrongReferences Then
                Dim values As New Dictionary(Of String, Object) From {{"EmbeddedExcel", Nothing}, {"EmbeddedWord", Nothing}}
                result.AlreadyExists = ReadArticleFromDatabase(fullName, 0, result.Reference, values)
                result.ExcelInArticle = values("EmbeddedExcel") IsNot Nothing AndAlso CStr(values("EmbeddedExcel").ToString()) <> ""
                result.WordInArticle = values("EmbeddedWord") IsNot Nothing AndAlso CStr(values("EmbeddedWord").ToString()) <> ""
            End If
            result.RecordArticleAllowed = Not result.WrongReferences AndAlso Not result.DbaseNotExisting
            Return result
        End Function

        ''' <summary>
        ''' Records a row of the minutes as an article of a database (a new article, or the existing
        ''' one of the same reference when Overwrite). The workbook and the document of the row go
        ''' with it when asked. The row then refers to that database.
        ''' </summary>
        Public Sub RecordArticle(TaskIndex As String, LineNumber As Integer, DatabasePath As Integer, DatabaseSource As String, Overwrite As Boolean,
                                 WithExcelObject As Boolean, WithWordObject As Boolean, Silent As Boolean, Fields As Dictionary(Of String, Object), Update As Boolean)
            Dim fullName = DatabaseFullName(DatabasePath, DatabaseSource)
            If fullName = "" OrElse Not File.Exists(fullName) Then Throw New QDAPIException(30004)
            Dim values As New Dictionary(Of String, Object)(Fields)
            GetRowInfo(TaskIndex, LineNumber, GetRowInfoMode.Normal, values)
            values.Remove("RowID")
            If WithExcelObject Then values("EmbeddedExcel") = GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedExcel") Else values.Remove("EmbeddedExcel")
            If WithWordObject Then values("EmbeddedWord") = GetRowInfoBlob(TaskIndex, LineNumber, "EmbeddedWord") Else values.Remove("EmbeddedWord")
            Dim database = MyAPI.OpenArticleDatabase(fullName, False, False)
            Try
                Dim reference As String = CStr(If(values.ContainsKey("Reference"), values("Reference"), ""))
                Dim existing = database.FindArticle(reference)
                If existing.HasValue AndAlso Not (Overwrite OrElse Update) Then Return
                Dim rowID As Long
                If existing.HasValue Then
                    rowID = existing.Value
                Else
                    rowID = database.CreateArticle(reference, CStr(If(values.ContainsKey("Description"), values("Description"), "")),
                                                   CStr(If(values.ContainsKey("Family"), values("Family"), "")), CStr(If(values.ContainsKey("Manufacturer"), values("Manufacturer"), "")),
                                                   CStr(If(values.ContainsKey("UserDefinedField"), values("UserDefinedField"), "")))
                End If
                values("RowID") = rowID
                database.WriteArticleInfo(values, Silent)
            Finally
                database.Close()
            End Try
            WriteRowInfo(New Dictionary(Of String, Object) From {{"DatabasePath", DatabasePath}, {"DatabaseSource", DatabaseSource}, {"AlterDate", Date.Now}},
                         TaskIndex, LineNumber, False, True, False)
        End Sub

        ''' <summary>
        ''' The article databases by their search prefix (the part of a reference before the dot):
        ''' the databases the estimate opens quickly (information FastOpenDbases) that have a prefix.
        ''' </summary>
        Public Function GetPrefixList() As Dictionary(Of String, QDVDatabaseInfo)
            Dim result As New Dictionary(Of String, QDVDatabaseInfo)(StringComparer.OrdinalIgnoreCase)
            If MyAPI Is Nothing Then Return result
            For pathNumber As Integer = 1 To MyAPI.LastUsedDatabasePathNo
                Dim folder = MyAPI.GetDatabasePath(pathNumber, True, False)
                If folder = "" OrElse QdvDatabasePath.IsRemotePath(folder) OrElse Not Directory.Exists(folder) Then Continue For
                Dim list As New QDVDatabaseList
                list.Load(Nothing, folder, pathNumber)
                For Each info In list.ArticleDatabaseList.Concat(list.SetDatabaseList)
                    Dim prefix As String = ""
                    Try
                        If info.FullName.EndsWith(Common.ArticleDatabaseExtension, StringComparison.OrdinalIgnoreCase) Then
                            Dim database = MyAPI.OpenArticleDatabase(info, True, False)
                            Try
                                prefix = database.GetTechnicalInformation().SearchPrefix
                            Finally
                                database.Close()
                            End Try
                        Else
                            Dim database = MyAPI.OpenGroupDatabase(info, True)
                            Try
                                prefix = database.GetInformationText("SearchPrefix")
                            Finally
                                database.Close()
                            End Try
                        End If
                    Catch ex As Exception
                        prefix = ""
                    End Try
                    If prefix <> "" AndAlso Not result.ContainsKey(prefix) Then result.Add(prefix.ToUpperInvariant(), info)
                Next
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
