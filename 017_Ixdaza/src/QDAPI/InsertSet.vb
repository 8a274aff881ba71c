' Builds task minutes from an image of articles and sets. CreateGroup walks the top-level elements
' and passes each to InsertElement. InsertElement records what it is inserting at its depth and
' notifies the window. It then writes either one article row, or a set row followed by the set's
' content inserted recursively one depth lower. Line numbers are threaded through: each call
' returns the last line it wrote, and the next call inserts after that line. Set databases opened
' during a run are shared through a cache closed at the end of CreateGroup, and any error reported
' through Fail may set the stop flag that unwinds every level.
Namespace QDAPI

    ''' <summary>
    ''' Inserts sets of a set database (.grp) into the minutes of a task: the row of the set, then
    ''' its content, sets within sets one level deeper; articles come from their databases. The
    ''' window following the insertion is told of each level (ShowInfo) and asked what to do on an
    ''' error (ErrorHandling returns True to stop).
    ''' </summary>
    Public Class clInsertSet

        ''' <summary>What is being inserted at a level.</summary>
        Public Class InsertedSetInfo
            ''' <summary>
            ''' Filled by InsertElement from the element at a depth; Path and Database are the pair
            ''' Estimate.DatabaseFullName combines into FullPath.
            ''' </summary>
            Public Path As Integer
            Public Database As String = ""
            Public FullPath As String = ""
            Public Reference As String = ""
            Public Description As String = ""
            Public Manufacturer As String = ""
            Public Family As String = ""
            Public UserDefinedField As String = ""
            ''' <summary>
            ''' True when Database ends with the set database extension, compared without regard to
            ''' case.
            ''' </summary>
            Public IsSet As Boolean
        End Class

        ''' <summary>
        ''' Carries the GroupDatabase just opened by OpenSetDatabase; because opened databases are
        ''' cached until CreateGroup ends, the event fires once per distinct full path in a run.
        ''' </summary>
        Public Class TemporarySetDatabaseOpenedArgs
            Inherits EventArgs
            Public ReadOnly Property SetDatabase As GroupDatabase
            Public Sub New(setDatabase As GroupDatabase)
                Me.SetDatabase = setDatabase
            End Sub
        End Class

        ''' <summary>Raised when a set database is opened for the insertion (so that its user events can be handled).</summary>
        Public Event TemporarySetDatabaseOpened(ByVal sender As clInsertSet, ByVal args As TemporarySetDatabaseOpenedArgs)

        ''' <summary>
        ''' InsertElement throws when the depth exceeds this, so with PrimaryDepth 19 a set at 19
        ''' holding a set at 20 can insert that set's children at 21 only as errors.
        ''' </summary>
        Public Const MaximumDepth As Integer = 20

        Private ReadOnly _Estimate As Estimate
        Private ReadOnly _ShowInfo As Action(Of Integer)
        Private ReadOnly _ErrorHandling As Func(Of Exception, Boolean, Boolean)
        ''' <summary>
        ''' Holds the last element seen at each depth; entries are overwritten but never removed, so
        ''' after a deep branch the deeper keys keep their old values, even across CreateGroup
        ''' calls.
        ''' </summary>
        Private ReadOnly _Infos As New Dictionary(Of Integer, InsertedSetInfo)
        ''' <summary>
        ''' Keys are full paths compared case-insensitively, so two spellings of one path share one
        ''' open database.
        ''' </summary>
        Private ReadOnly _Databases As New Dictionary(Of String, GroupDatabase)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Reset by CreateGroup and set only by Fail; each loop checks it after every element so a
        ''' stop requested deep in a nested set unwinds every level.
        ''' </summary>
        Private _Stopped As Boolean

        Public ReadOnly Property InsertGroupTitle As Boolean
        Public ReadOnly Property InsertSubGroupTitle As Boolean
        Public ReadOnly Property BlankRowsBetweenSets As Boolean
        Public ReadOnly Property MarkImportedGroup As Boolean
        Public ReadOnly Property Silent As Boolean
        ''' <summary>The fields written into the row of the first set inserted.</summary>
        Public Property FieldsOfFirstSet As Dictionary(Of String, Object)
        ''' <summary>The first element inserted was a set (not an article).</summary>
        Public Property FirstSetInsertedAsSet As Boolean

        ''' <summary>
        ''' ShowInfo and ErrorHandling may be Nothing: the first is then skipped, and with no error
        ''' handler Fail rethrows instead of deciding whether to stop.
        ''' </summary>
        Public Sub New(ByVal Estimate As Estimate, ByVal ShowInfo As Action(Of Integer), ByVal ErrorHandling As Func(Of Exception, Boolean, Boolean),
                       ByVal InsertGroupTitle As Boolean, ByVal InsertSubGroupTitle As Boolean, ByVal BlankRowsBetweenSets As Boolean,
                       ByVal MarkImportedGroup As Boolean, ByVal Silent As Boolean)
            _Estimate = Estimate
            _ShowInfo = ShowInfo
            _ErrorHandling = ErrorHandling
            Me.InsertGroupTitle = InsertGroupTitle
            Me.InsertSubGroupTitle = InsertSubGroupTitle
            Me.BlankRowsBetweenSets = BlankRowsBetweenSets
            Me.MarkImportedGroup = MarkImportedGroup
            Me.Silent = Silent
        End Sub

        ''' <summary>What is being inserted at a depth (an empty information when nothing is).</summary>
        Public Function SetInfo(ByVal Depth As Integer) As InsertedSetInfo
            ' Returns a fresh empty InsertedSetInfo for a depth never reached; that object is not
            ' stored, so changing it has no effect on later calls.
            Dim info As InsertedSetInfo = Nothing
            If _Infos.TryGetValue(Depth, info) Then Return info
            Return New InsertedSetInfo
        End Function

        ''' <summary>
        ''' Inserts the elements of an image (sets and articles) after the line LineNr of a task, at
        ''' the depth PrimaryDepth. Returns the line following the last one inserted, -1 when the
        ''' insertion was stopped.
        ''' </summary>
        Public Function CreateGroup(ByVal Image As ArticleDatabase.ArticlesImage, ByVal TaskIndex As String, ByVal LineNr As Integer, ByVal PrimaryDepth As Integer,
                                    ByVal AtTheEnd As Boolean, ByVal WithTitles As Boolean, ByVal KeepDepths As Boolean, ByVal Reserved As Object,
                                    ByVal RecordFirstSet As Boolean, ByVal OnlyAlwaysImported As Boolean) As Integer
            ' Cleared first so a stop from an earlier call doesn't end this one at its first
            ' check.
            _Stopped = False
            ' A missing image gives the same result as an empty one: LineNr + 1, with nothing
            ' written.
            If Image Is Nothing Then Return LineNr + 1
            Dim line = LineNr
            Try
                ' Only the first element that passes the filter can record FieldsOfFirstSet, and
                ' only when RecordFirstSet is True.
                Dim first = True
                For Each element In Image.Articles
                    If OnlyAlwaysImported AndAlso element.AlwaysImport <> 1 Then Continue For
                    line = InsertElement(element, TaskIndex, line, PrimaryDepth, first AndAlso RecordFirstSet)
                    first = False
                    ' Returning here still runs the Finally block, so cached set databases are
                    ' closed on a stop too.
                    If _Stopped Then Return -1
                    If BlankRowsBetweenSets AndAlso element.DatabaseName.EndsWith(Common.GroupDatabaseExtension, StringComparison.OrdinalIgnoreCase) Then
                        _Estimate.InsertRowsIntoDetail(TaskIndex, line, 1)
                        line += 1
                    End If
                Next
                Return line + 1
            Finally
                ' Each close is guarded on its own, so one failing database neither leaves the
                ' others open nor replaces the function's result or exception.
                For Each db In _Databases.Values
                    Try
                        db.Close()
                    Catch
                    End Try
                Next
                ' Emptied so the next CreateGroup reopens its databases and raises
                ' TemporarySetDatabaseOpened again.
                _Databases.Clear()
            End Try
        End Function

        ''' <summary>
        ''' With a handler, its answer becomes the stop flag and is returned; onlyStop is passed
        ''' through unchanged.
        ''' </summary>
        Private Function Fail(ex As Exception, onlyStop As Boolean) As Boolean
            If _ErrorHandling Is Nothing Then Throw ex
            _Stopped = _ErrorHandling(ex, onlyStop)
            Return _Stopped
        End Function

        ''' <summary>
        ''' A cached database is returned without raising the event again; only a first open per run
        ''' notifies listeners.
        ''' </summary>
        Private Function OpenSetDatabase(fullPath As String) As GroupDatabase
            Dim db As GroupDatabase = Nothing
            If _Databases.TryGetValue(fullPath, db) Then Return db
            db = _Estimate.MyAPI.OpenGroupDatabase(fullPath, True)
            _Databases(fullPath) = db
            RaiseEvent TemporarySetDatabaseOpened(Me, New TemporarySetDatabaseOpenedArgs(db))
            Return db
        End Function

        ''' <summary>Inserts one element after a line; returns the last line written.</summary>
        Private Function InsertElement(element As ArticleDatabase.ArticlesImage.ArticlesImg, task As String, afterLine As Integer, depth As Integer, recordFirst As Boolean) As Integer
            ' Computed for articles as well, only so the depth's InsertedSetInfo can show the full
            ' path.
            Dim fullPath = _Estimate.DatabaseFullName(element.Path, element.DatabaseName)
            Dim isSet = element.DatabaseName.EndsWith(Common.GroupDatabaseExtension, StringComparison.OrdinalIgnoreCase)
            ' Recorded and shown before any check can throw, so ShowInfo and ErrorHandling can
            ' read the failing element through SetInfo(depth).
            _Infos(depth) = New InsertedSetInfo With {.Path = element.Path, .Database = element.DatabaseName, .FullPath = fullPath, .Reference = element.Reference,
                                                      .Description = element.Description, .Manufacturer = element.Manufacturer, .Family = element.Family,
                                                      .UserDefinedField = element.UserDefinedField, .IsSet = isSet}
            If _ShowInfo IsNot Nothing Then _ShowInfo(depth)
            Try
                If depth > MaximumDepth Then Throw New QDAPIException(CInt(QDAPIErrors.QDV_UnsupportedSetDepthReached), "Sets are nested deeper than " & MaximumDepth & " levels.")
                If Not isSet Then
                    ' The article is wrapped in a one-element image so InsertArticles can be
                    ' reused; it lands on afterLine + 1, which is the line returned.
                    Dim one As New ArticleDatabase.ArticlesImage
                    one.Articles.Add(element)
                    Dim written As Dictionary(Of String, Object) = Nothing
                    _Estimate.InsertArticles(one, task, afterLine, Nothing, "", False, depth, written)
                    ' FieldsOfFirstSet takes whatever written holds once InsertArticles returns.
                    If recordFirst Then
                        FieldsOfFirstSet = written
                        FirstSetInsertedAsSet = False
                    End If
                    ApplyAttributes(element, task, afterLine + 1, afterLine + 1)
                    Return afterLine + 1
                End If
                ' A set: its row, then its content one level deeper.
                Dim db = OpenSetDatabase(fullPath)
                Dim id = db.GetGroupRowID(element.Reference)
                ' An unknown reference raises error 30181, caught below, so nothing is inserted
                ' and the caller continues after afterLine.
                If id < 0 Then Throw New QDAPIException(30181, "The set " & element.Reference & " does not exist in " & fullPath)
                Dim setFields As Dictionary(Of String, Object) = Nothing
                db.GetGroupInfo(id, setFields, False)
                Dim content = db.GetSetContent(id)
                ' A True result from the set database's user event skips the set entirely: no row
                ' is written and afterLine is returned.
                If db.FireUserEvent("On_Before_Insert_Set", element.Reference, id, Nothing) Then Return afterLine
                Dim headerLine = afterLine + 1
                ' The set row is inserted after afterLine, so it sits on headerLine; its children
                ' go below it.
                _Estimate.InsertRowsIntoDetail(task, afterLine, 1, Estimate.InsertRowMode.Inline, Common.RowType.Set)
                ' Indexing setFields with a key GetGroupInfo did not supply throws
                ' KeyNotFoundException, which the Catch below hands to Fail.
                Dim header As New Dictionary(Of String, Object) From {
                    {"Description", If(element.Description <> "", element.Description, setFields("Description"))},
                    {"Reference", element.Reference}, {"Family", setFields("Family")}, {"Manufacturer", setFields("Manufacturer")},
                    {"UserDefinedField", setFields("UserDefinedField")}, {"Unit", setFields("Unit")}, {"Quantity", element.Quantity},
                    {"QuantityPerUnit", 1.0}, {"SetDepth", depth}, {"DatabasePath", element.Path}, {"DatabaseSource", element.DatabaseName}}
                If MarkImportedGroup Then header("IsGroupHeader") = 1
                ' The element's own fields are applied last, so they override any value built
                ' above, including Quantity or SetDepth.
                For Each kvp In element.Fields
                    header(kvp.Key) = kvp.Value
                Next
                ' Nothing and DBNull values are dropped, so a set without a unit leaves the row's
                ' Unit untouched rather than writing an empty value.
                Dim toWrite = header.Where(Function(kvp) kvp.Value IsNot Nothing AndAlso Not IsDBNull(kvp.Value)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                _Estimate.WriteRowInfo(toWrite, task, headerLine, False, True, True)
                If recordFirst Then
                    FieldsOfFirstSet = toWrite
                    FirstSetInsertedAsSet = True
                End If
                ApplyAttributes(element, task, headerLine, headerLine)
                Dim line = headerLine
                For Each child In content.Articles
                    ' Quantities multiply down the levels: a set of quantity 3 whose child has
                    ' QuantityPerUnit 2 gives the child 6, and that child's own children are
                    ' scaled by 6.
                    child.Quantity = child.QuantityPerUnit * element.Quantity
                    line = InsertElement(child, task, line, depth + 1, False)
                    ' On a stop the lines written so far are returned, and SetStatusOfSet is not
                    ' applied to this set.
                    If _Stopped Then Return line
                Next
                If line > headerLine Then _Estimate.SetStatusOfSet(task, headerLine, line, depth, True)
                Return line
            Catch ex As Exception
                ' When the handler returns False, the caller goes on with the next element after
                ' afterLine; without a handler, Fail rethrows and each enclosing level's Catch
                ' passes it upward.
                Fail(ex, False)
                Return afterLine
            End Try
        End Function

        Private Sub ApplyAttributes(element As ArticleDatabase.ArticlesImage.ArticlesImg, task As String, fromLine As Integer, toLine As Integer)
            ' Elements without any formatting skip the call entirely.
            If element.Bold = 0 AndAlso element.Italic = 0 AndAlso element.Underline = 0 AndAlso element.Color = 0 Then Return
            Try
                ' A positive Color is used as the marking; zero or negative is passed as -1.
                _Estimate.SetAttributesOnRow(task, fromLine, toLine, element.Bold, element.Italic, element.Underline, 0, CType(If(element.Color > 0, element.Color, -1), Estimate.ColorMarking))
            Catch ex As Exception
                ' Formatting failures are only logged, never passed to ErrorHandling, so they
                ' cannot stop an insertion.
                Common.WriteToLog("Attributes of an inserted row: " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
