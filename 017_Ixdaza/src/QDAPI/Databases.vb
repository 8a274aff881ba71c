' Wraps one article or set database, a SQLite file or a remote store, reached through a single
' ConnectionManager that the base constructor opens at once and Close releases. Every read and
' write goes through Command, which binds name/value pairs as parameters, and the Execute, Scalar
' and Table helpers built on it. These serve the shared tables: options, column definitions, tree
' items and macro blobs. Each subclass names its main table and its native fields. ArticleDatabase
' and GroupDatabase add row operations on top of ReadRow, WriteRow, FindRow and ReadBlob.
' GroupDatabase also reads a set's content from a workbook kept in a blob. CreateDatabaseFile
' builds a new file on its own connection, apart from any open instance.
Imports System.Data.Common
Imports System.IO
Imports LorsaTro.Data

Namespace QDAPI

    ''' <summary>
    ''' A database of articles (.qdb) or of sets (.grp): a SQLite file (or a remote database) with
    ''' one main table (Articles or Groups), its column definitions (ColumnDefinitions), its
    ''' information (GlobalOptions), its classification tree (TreeTable) and its blobs (Environ).
    ''' </summary>
    Public MustInherit Class QDVDatabase

        ''' <summary>
        ''' The field a classification tree is bound to, named as its column (the article manager takes the
        ''' name as the column id) and numbered as the tree editor lists them (Reference 0 ... internal article 5).
        ''' </summary>
        Public Enum IndexFields
            ''' <summary>
            ''' Values 0 to 8 follow the order the tree editor lists the fields in, so a stored
            ''' number converts straight back to a field with CType.
            ''' </summary>
            Reference = 0
            Description = 1
            Family = 2
            Manufacturer = 3
            UserDefinedField = 4
            InternalArticleName = 5
            Text2 = 6
            Text3 = 7
            Text4 = 8
            ''' <summary>
            ''' sTransport below shares the value 9, so both names compare equal, and turning 9 back
            ''' into a name may give either of them.
            ''' </summary>
            sTransport0_None = 9
            sTransport = sTransport0_None
            ''' <summary>No field (the row id).</summary>
            ID = 10
            ''' <summary>The keys of an item of the classification tree: its value (code), its text, a prefix or a mask of codes.</summary>
            FamilyValue = 20
            FamilyText = 21
            StartWith = 22
            Mask = 23
        End Enum

        ''' <summary>An item of the classification tree of a database (table TreeTable).</summary>
        Public Class TreeTableItem
            ''' <summary>
            ''' A RowID of 0 or less marks an item that is not stored yet: SetTreeItem then skips
            ''' the UPDATE and goes straight to delete and insert.
            ''' </summary>
            Public RowID As Long
            ''' <summary>
            ''' Selects one tree in the shared TreeTable. Several trees live in the same table, told
            ''' apart only by this number.
            ''' </summary>
            Public TreeID As Integer
            ''' <summary>The code of the family (the value the articles carry).</summary>
            Public FamilyValue As String = ""
            ''' <summary>The text in the current language.</summary>
            Public FamilyText As String = ""
            ''' <summary>The text in every language ("default{FR}texte"), as stored.</summary>
            Public ShownNameFull As String = ""
        End Class

        ''' <summary>Writing the classification tree of a database (through its connection manager).</summary>
        Public Class TreeTable

            Private Shared Function Cmd(conMgr As ConnectionManager, sql As String, ParamArray nameAndValues() As Object) As DbCommand
                Dim c = conMgr.CreateCommand(sql)
                For i As Integer = 0 To nameAndValues.Length - 2 Step 2
                    Dim p = c.CreateParameter()
                    p.ParameterName = CStr(nameAndValues(i))
                    p.Value = If(nameAndValues(i + 1), DBNull.Value)
                    c.Parameters.Add(p)
                Next
                Return c
            End Function

            ''' <summary>Writes an item: a known RowID is updated, otherwise the item of the same code in the tree is replaced.</summary>
            Public Shared Sub SetTreeItem(ByVal ConMgr As ConnectionManager, ByVal Item As TreeTableItem)
                ' ShownNameFull wins because it carries every language. FamilyText, the text in
                ' one language only, is used just when the full text is empty. Either way the
                ' result is stored in the FamilyText column.
                Dim text As String = If(String.IsNullOrEmpty(Item.ShownNameFull), If(Item.FamilyText, ""), Item.ShownNameFull)
                ' Updating in place keeps the item's RowID, so callers holding that id still find
                ' the row.
                If Item.RowID > 0 Then
                    Using c = Cmd(ConMgr, "UPDATE TreeTable SET TreeID = @tree, FamilyValue = @value, FamilyText = @text WHERE RowID = @id",
                                  "@tree", Item.TreeID, "@value", If(Item.FamilyValue, ""), "@text", text, "@id", Item.RowID)
                        ' The method returns only when a row was really changed. A stale RowID,
                        ' one whose row was deleted in the meantime, falls through to the
                        ' delete-and-insert path below, so the item is still written, under a new
                        ' RowID.
                        If c.ExecuteNonQuery() > 0 Then Return
                    End Using
                End If
                ' TreeTable has no unique key on (TreeID, FamilyValue). Deleting first keeps one
                ' row per code per tree, and the insert below then acts as a replace.
                Using c = Cmd(ConMgr, "DELETE FROM TreeTable WHERE TreeID = @tree AND FamilyValue = @value", "@tree", Item.TreeID, "@value", If(Item.FamilyValue, ""))
                    c.ExecuteNonQuery()
                End Using
                ' The new RowID is not read back, so the Item object passed in keeps its old RowID
                ' value.
                Using c = Cmd(ConMgr, "INSERT INTO TreeTable (TreeID, FamilyValue, FamilyText) VALUES (@tree, @value, @text)", "@tree", Item.TreeID, "@value", If(Item.FamilyValue, ""), "@text", text)
                    c.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' A RowID with no row deletes nothing and raises no error.
            ''' </summary>
            Public Shared Sub DeleteTreeItem(ByVal ConMgr As ConnectionManager, ByVal RowID As Long)
                Using c = Cmd(ConMgr, "DELETE FROM TreeTable WHERE RowID = @id", "@id", RowID)
                    c.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>
            ''' Only rows of this TreeID are removed; the other trees in the table stay.
            ''' </summary>
            Public Shared Sub DeleteAllTreeItems(ByVal ConMgr As ConnectionManager, ByVal TreeID As Integer)
                Using c = Cmd(ConMgr, "DELETE FROM TreeTable WHERE TreeID = @tree", "@tree", TreeID)
                    c.ExecuteNonQuery()
                End Using
            End Sub

            ''' <summary>The items of a tree (every tree when TreeID &lt; 0), by code.</summary>
            Public Shared Function GetTreeItems(ByVal ConMgr As ConnectionManager, ByVal TreeID As Integer) As List(Of TreeTableItem)
                ' Results come from the database on every call; nothing is cached between calls.
                Dim result As New List(Of TreeTableItem)
                ' With a negative TreeID the WHERE clause is left out, so every tree is read. The
                ' @tree parameter is bound in both cases. ORDER BY uses SQLite's default
                ' comparison of the FamilyValue text.
                Using c = Cmd(ConMgr, "SELECT RowID, TreeID, FamilyValue, FamilyText FROM TreeTable" & If(TreeID > -1, " WHERE TreeID = @tree", "") & " ORDER BY FamilyValue", "@tree", TreeID)
                    Using r = c.ExecuteReader()
                        While r.Read()
                            ' Column 3 holds the multi-language text. It is kept whole in
                            ' ShownNameFull, and FamilyText gets only its part for the current
                            ' language.
                            Dim full = If(r.IsDBNull(3), "", CStr(r(3)))
                            result.Add(New TreeTableItem With {.RowID = CLng(r(0)), .TreeID = If(r.IsDBNull(1), 0, CInt(r(1))), .FamilyValue = If(r.IsDBNull(2), "", CStr(r(2))),
                                       .ShownNameFull = full, .FamilyText = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(full, LocaliseUserSettingsAPI.CurrentLanguage)})
                        End While
                    End Using
                End Using
                Return result
            End Function

            ''' <summary>
            ''' Fills a tree view with a classification tree: one node per code (Tag = the code, Text = its
            ''' text in the language given, after the code unless HideCode); the parent of a code is the
            ''' longest other code it starts with. With filters (wildcards * % ? _), only the codes or
            ''' texts matching one of them are shown, with their parents. The expanded and selected
            ''' nodes (known by their tag through GetTag) stay so.
            ''' </summary>
            Public Shared Sub LoadTree(ByVal ConMgr As ConnectionManager, ByVal TreeID As Integer, ByVal Tree As TreeView, ByVal GetTag As Func(Of TreeNode, String),
                                       ByVal LanguageCode As String, ByVal HideCode As Boolean, Optional ByVal Filters As List(Of String) = Nothing)
                ' Tree state is captured before the nodes are cleared. It is keyed by GetTag, and
                ' nodes are later looked up by their code, so GetTag must return the code for the
                ' state to be restored.
                Dim expanded As New HashSet(Of String)
                Dim selected As String = Nothing
                ' The lambda is declared as Nothing first so that its body can call itself to walk
                ' child collections at any depth.
                Dim remember As Action(Of TreeNodeCollection) = Nothing
                remember = Sub(nodes As TreeNodeCollection)
                               For Each n As TreeNode In nodes
                                   If n.IsExpanded Then expanded.Add(GetTag(n))
                                   remember(n.Nodes)
                               Next
                           End Sub
                remember(Tree.Nodes)
                ' Only the tag of the selection is kept; the node object itself is discarded by
                ' Nodes.Clear below.
                If Tree.SelectedNode IsNot Nothing Then selected = GetTag(Tree.SelectedNode)

                ' Items with an empty code are dropped. An empty string is a prefix of every code,
                ' so keeping it would make it the parent of every root.
                Dim items = GetTreeItems(ConMgr, TreeID).Where(Function(i) i.FamilyValue <> "").ToList()
                ' Each filter becomes a case-insensitive regex anchored at both ends. Regex.Escape
                ' turns * and ? into \* and \?, which are then replaced by .* and . in turn. The %
                ' and _ signs are not escaped and are replaced directly. Example: the filter
                ' "1?_%" becomes "^1...*$". A dot in a filter stays a literal dot. Blank filters
                ' are ignored.
                Dim patterns = If(Filters, New List(Of String)).Where(Function(f) f.Trim() <> "").
                    Select(Function(f) New Text.RegularExpressions.Regex("^" & Text.RegularExpressions.Regex.Escape(f.Trim()).Replace("\*", ".*").Replace("%", ".*").Replace("\?", ".").Replace("_", ".") & "$",
                                                                         Text.RegularExpressions.RegexOptions.IgnoreCase)).ToList()
                ' Texts for display and for filter matching come from the LanguageCode passed in,
                ' not from the current language that GetTreeItems used for FamilyText.
                Dim textOf = Function(i As TreeTableItem) LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(i.ShownNameFull, If(LanguageCode, ""), False)
                Dim parentOf As New Dictionary(Of String, String)
                ' Codes are taken once each and sorted ordinally, the same order used to build the
                ' nodes below.
                Dim codes = items.Select(Function(i) i.FamilyValue).Distinct().OrderBy(Function(c) c, StringComparer.Ordinal).ToList()
                For Each code In codes
                    ' The parent is the longest other code that is a strict prefix of this one.
                    ' With the codes "1", "12", "123" and "13", "123" goes under "12", "13" under
                    ' "1", and "1" gets Nothing, which makes it a root. Missing levels are
                    ' skipped: with only "1" and "125", "125" goes under "1". Every code is
                    ' compared against every other, so the cost grows with the square of the
                    ' count.
                    parentOf(code) = codes.Where(Function(o) o.Length < code.Length AndAlso code.StartsWith(o, StringComparison.Ordinal)).
                                           OrderByDescending(Function(o) o.Length).FirstOrDefault()
                Next
                ' This set ends up holding each matching code plus all of its ancestors. Without
                ' filters it holds every code.
                Dim shown As New HashSet(Of String)
                For Each i In items
                    If patterns.Count = 0 OrElse patterns.Any(Function(p) p.IsMatch(i.FamilyValue) OrElse p.IsMatch(textOf(i))) Then
                        Dim code As String = i.FamilyValue
                        ' The walk up stops when shown.Add returns False. An already-shown code
                        ' already has its ancestors in the set, so the rest of the chain needs no
                        ' second visit.
                        While code IsNot Nothing AndAlso shown.Add(code)
                            code = parentOf(code)
                        End While
                    End If
                Next

                ' Redrawing is suspended while the nodes are rebuilt. The Finally block resumes it
                ' even if an exception is thrown.
                Tree.BeginUpdate()
                Try
                    Tree.Nodes.Clear()
                    Dim nodes As New Dictionary(Of String, TreeNode)
                    ' Under ordinal order a prefix sorts before every string that extends it, so
                    ' each parent node exists before its children are visited.
                    For Each i In items.OrderBy(Function(x) x.FamilyValue, StringComparer.Ordinal)
                        ' When TreeID is negative the same code can come from several trees. Only
                        ' the first item for a code becomes a node.
                        If Not shown.Contains(i.FamilyValue) OrElse nodes.ContainsKey(i.FamilyValue) Then Continue For
                        Dim text As String = textOf(i)
                        ' The code is dropped from the label only when HideCode is set and a text
                        ' exists. Code "12" with text "Pipes" reads "12 Pipes", or "Pipes" when
                        ' hidden. With no text it reads just "12", trimmed. Name holds the code as
                        ' well, so Nodes.Find works by code.
                        Dim node As New TreeNode(If(HideCode AndAlso text <> "", text, (i.FamilyValue & " " & text).Trim())) With {.Tag = i.FamilyValue, .Name = i.FamilyValue}
                        Dim parent As String = parentOf(i.FamilyValue)
                        ' A code with no parent, or whose parent is not among the nodes, becomes a
                        ' root.
                        If parent IsNot Nothing AndAlso nodes.ContainsKey(parent) Then nodes(parent).Nodes.Add(node) Else Tree.Nodes.Add(node)
                        nodes(i.FamilyValue) = node
                    Next
                    For Each kvp In nodes
                        ' With filters every node is expanded so that the matches can be seen.
                        ' Without filters, only the nodes open before the reload are expanded
                        ' again.
                        If patterns.Count > 0 OrElse expanded.Contains(kvp.Key) Then kvp.Value.Expand()
                    Next
                    ' If the code of the earlier selection is gone, nothing is selected.
                    If selected IsNot Nothing AndAlso nodes.ContainsKey(selected) Then Tree.SelectedNode = nodes(selected)
                Finally
                    Tree.EndUpdate()
                End Try
            End Sub

        End Class

        Public ReadOnly Property QdvApi As Common
        Public ReadOnly Property DatabaseInfo As QDVDatabaseInfo
        Public ReadOnly Property ConMgr As ConnectionManager
        ''' <summary>Opened for reading only: nothing is written.</summary>
        Public ReadOnly Property IsReadOnlyDatabase As Boolean
        ''' <summary>Kept open for the whole session (the databases of the fast access).</summary>
        Public Property PermanentlyOpen As Boolean
        ''' <summary>Opened by the article or set manager (not by an estimate).</summary>
        Public Property IsOpenedByManager As Boolean
        ''' <summary>Taken exclusively (not shared) by this opening: the others opening it read it only.</summary>
        Friend Property HoldsExclusiveAccess As Boolean
        Public ReadOnly Property IsEncrypted As Boolean = False

        ''' <summary>The main table (Articles or Groups).</summary>
        Friend MustOverride ReadOnly Property MainTable As String

        ''' <summary>
        ''' Builds the connection manager from the database info and opens it straight away, so
        ''' every instance holds an open connection until Close.
        ''' </summary>
        Protected Sub New(api As Common, info As QDVDatabaseInfo, readOnlyDatabase As Boolean)
            QdvApi = api
            DatabaseInfo = info
            IsReadOnlyDatabase = readOnlyDatabase
            ConMgr = info.OpenConnectionManager()
            ConMgr.OpenConnection()
        End Sub

        Public ReadOnly Property FullPathToDb As String
            Get
                Return DatabaseInfo.FullName
            End Get
        End Property

        ''' <summary>
        ''' The connection is closed before the database is removed from QdvApi's registry.
        ''' </summary>
        Public Overridable Sub Close()
            ConMgr.CloseConnection(True)
            QdvApi.UnregisterDatabase(Me)
        End Sub

#Region "SQL helpers"

        ''' <summary>
        ''' Wraps an identifier in double quotes and doubles any quote inside it, so my"col becomes
        ''' "my""col". This lets column names from definitions be placed in SQL text.
        ''' </summary>
        Friend Shared Function QuoteName(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        Friend Function Command(sql As String, ParamArray nameAndValues() As Object) As DbCommand
            Dim cmd = ConMgr.CreateCommand(sql)
            For i As Integer = 0 To nameAndValues.Length - 2 Step 2
                Dim p = cmd.CreateParameter()
                p.ParameterName = CStr(nameAndValues(i))
                p.Value = If(nameAndValues(i + 1), DBNull.Value)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Returns the number of rows the statement affected. Callers such as RemoveMacro use it to
        ''' tell whether anything changed.
        ''' </summary>
        Friend Function Execute(sql As String, ParamArray nameAndValues() As Object) As Integer
            Using cmd = Command(sql, nameAndValues)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' ADO.NET gives Nothing when no row comes back and DBNull when the value is NULL, so
        ''' callers test for both.
        ''' </summary>
        Friend Function Scalar(sql As String, ParamArray nameAndValues() As Object) As Object
            Using cmd = Command(sql, nameAndValues)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Friend Function Table(sql As String, ParamArray nameAndValues() As Object) As DataTable
            Using cmd = Command(sql, nameAndValues)
                Return ConMgr.GetDataTable(CType(cmd, DbCommand))
            End Using
        End Function

        ''' <summary>The columns of the main table that hold values (not the lowered copies for searching).</summary>
        Friend Function Columns() As List(Of String)
            Dim result As New List(Of String)
            ' WHERE 1 = 0 returns no rows but still exposes the column list of the main table.
            Using r = ConMgr.GetDataReader("SELECT * FROM " & MainTable & " WHERE 1 = 0")
                For i As Integer = 0 To r.FieldCount - 1
                    ' Lowered columns are left out for both kinds of database. The Groups table
                    ' has none, so nothing is removed there.
                    If Not ArticleDatabase.LoweredColumns.ContainsKey(r.GetName(i)) Then result.Add(r.GetName(i))
                Next
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Holds at most one open transaction at a time: a second BeginTransaction is ignored, and
        ''' Commit or Rollback with none open does nothing.
        ''' </summary>
        Private _Transaction As DbTransaction

        Public Sub BeginTransaction()
            If _Transaction Is Nothing Then _Transaction = ConMgr.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            If _Transaction Is Nothing Then Return
            _Transaction.Commit()
            _Transaction = Nothing
        End Sub

        Public Sub RollbackTransaction()
            If _Transaction Is Nothing Then Return
            _Transaction.Rollback()
            _Transaction = Nothing
        End Sub

        ''' <summary>
        ''' Each read makes a new command; the caller owns it and disposes of it.
        ''' </summary>
        Public ReadOnly Property GetNewCommand As DbCommand
            Get
                Return ConMgr.CreateCommand()
            End Get
        End Property

#End Region

#Region "Information"

        Public Sub SetInformation(ByVal Label As String, ByVal Value As Double, ByVal Text As String, Optional ByVal ForProfile As Object = Nothing)
            ' GlobalOptions has no unique key on the label, so the old row is deleted before the
            ' insert to keep one row per label. Only rows with the empty profile are touched.
            Execute("DELETE FROM GlobalOptions WHERE Profile = '' AND OptionLabel = @label", "@label", Label)
            Execute("INSERT INTO GlobalOptions (Profile, OptionLabel, OptionValue, OptionText) VALUES ('', @label, @value, @text)",
                    "@label", Label, "@value", Value, "@text", If(Text, ""))
        End Sub

        Public Function GetInformationValue(ByVal Label As String, Optional ByVal DefaultValue As Double = 0) As Double
            ' A missing label and a stored NULL both give DefaultValue.
            Dim v = Scalar("SELECT OptionValue FROM GlobalOptions WHERE Profile = '' AND OptionLabel = @label", "@label", Label)
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, DefaultValue, CDbl(v))
        End Function

        Public Function GetInformationText(ByVal Label As String, Optional ByVal DefaultText As String = "") As String
            Dim v = Scalar("SELECT OptionText FROM GlobalOptions WHERE Profile = '' AND OptionLabel = @label", "@label", Label)
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, DefaultText, CStr(v))
        End Function

        Friend Function GetFlag(label As String) As Boolean
            ' Any value other than zero reads as True, so a stored 1 counts as set just as
            ' SetFlag's -1 does.
            Return GetInformationValue(label) <> 0
        End Function

        Friend Sub SetFlag(label As String, value As Boolean)
            ' True is stored as -1, the numeric value of a Visual Basic True; False as 0.
            SetInformation(label, If(value, -1, 0), "")
        End Sub

        Public Property HideCodeInTree As Boolean
            Get
                ' Each get and set goes to the database; the value is not cached.
                Return GetFlag("HideCodeInTree")
            End Get
            Set(value As Boolean)
                SetFlag("HideCodeInTree", value)
            End Set
        End Property

#End Region

#Region "Column definitions"

        ''' <summary>The fields of the database by column id (table ColumnDefinitions).</summary>
        Public Function GetColumnDefinitionMap(Optional ByVal Reload As Boolean = False) As Dictionary(Of String, ColumnDefiner)
            ' Keys compare without case. If two stored ColumnIDs differ only by case, the row read
            ' last replaces the first. The table is read on every call, whatever Reload is.
            Dim result As New Dictionary(Of String, ColumnDefiner)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In Table("SELECT ColumnID, Definition FROM ColumnDefinitions").Rows
                Dim cd = ColumnDefiner.FromStorageString(CStr(row("Definition")))
                ' Each definition read is given the API object, so definitions coming from the
                ' database carry the same API reference as the rest of the session.
                cd.MyAPI = QdvApi
                result(CStr(row("ColumnID"))) = cd
            Next
            Return result
        End Function

        ''' <summary>Stores the definition of a field (it replaces the one of the same column id).</summary>
        Public Sub SetColumnDefinition(ByVal ColumnDefinition As ColumnDefiner, Optional ByVal AddPhysicalColumn As Boolean = False, Optional ByVal Reserved As Boolean = False)
            ' ColumnID is the primary key, so delete-then-insert replaces any definition with the
            ' same id.
            Execute("DELETE FROM ColumnDefinitions WHERE ColumnID = @id", "@id", ColumnDefinition.ColumnId)
            Execute("INSERT INTO ColumnDefinitions (ColumnID, Definition) VALUES (@id, @def)", "@id", ColumnDefinition.ColumnId, "@def", ColumnDefinition.ToStorageString())
            ' A physical column is added only when asked for, when the definition names a hard
            ' column, and when no column of that name exists yet, compared without case.
            If AddPhysicalColumn AndAlso ColumnDefinition.HardColumnName <> "" AndAlso Not Columns().Contains(ColumnDefinition.HardColumnName, StringComparer.OrdinalIgnoreCase) Then
                ' SqlTypeOf supplies a default for most types, so rows already in the table read 0
                ' or '' in the new column rather than NULL.
                ConMgr.ExecuteNonQuery("ALTER TABLE " & MainTable & " ADD COLUMN " & QuoteName(ColumnDefinition.HardColumnName) & " " & SqlTypeOf(ColumnDefinition.FieldFormat))
            End If
        End Sub

        ''' <summary>Removes fields: their definitions (native fields are kept) and their values (the physical columns stay, emptied).</summary>
        Public Sub FieldsDelete(ByVal ColumnIDs As IEnumerable(Of String))
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' Native field ids, taken from the subclass's defaults, are skipped below whatever the
            ' caller passes.
            Dim natives = DefaultColumns().Select(Function(c) c.ColumnId).ToList()
            Dim map = GetColumnDefinitionMap()
            Dim cols = Columns()
            For Each id In ColumnIDs
                If natives.Contains(id, StringComparer.OrdinalIgnoreCase) Then Continue For
                Dim cd As ColumnDefiner = Nothing
                ' Values are cleared only when the field has a definition that names a hard column
                ' present in the table. The clear sets that column to NULL in every row.
                If map.TryGetValue(id, cd) AndAlso cd.HardColumnName <> "" AndAlso cols.Contains(cd.HardColumnName, StringComparer.OrdinalIgnoreCase) Then
                    Execute("UPDATE " & MainTable & " SET " & QuoteName(cd.HardColumnName) & " = NULL")
                End If
                ' The definition row is removed even when no values were cleared; an id with no
                ' definition deletes nothing.
                Execute("DELETE FROM ColumnDefinitions WHERE ColumnID = @id", "@id", id)
            Next
        End Sub

        ''' <summary>The same, in the form the column layout code calls it.</summary>
        Public Sub SetColumnDefinition(ByVal View As Estimate.View, ByVal ColumnDefinition As ColumnDefiner, ByVal RecreateView As Boolean)
            ' The view and RecreateView are not used here; only the definition is stored, and no
            ' physical column is added.
            SetColumnDefinition(ColumnDefinition, False, False)
        End Sub

        ''' <summary>Stores the positions of the fields in the view of the database.</summary>
        Public Sub SetColumnPositions(ByVal View As Estimate.View, ByVal Positions As Dictionary(Of String, Integer))
            ' Ids in Positions that have no definition are skipped. Each known one is rewritten on
            ' its own through SetColumnDefinition.
            Dim map = GetColumnDefinitionMap()
            For Each kvp In Positions
                If map.ContainsKey(kvp.Key) Then
                    map(kvp.Key).PositionOfField = kvp.Value
                    SetColumnDefinition(map(kvp.Key), False, False)
                End If
            Next
        End Sub

        ''' <summary>Puts the native fields back to their default definitions (user fields are kept).</summary>
        Public Sub SetColumnDefinitionToDefault(ByVal View As Estimate.View)
            ' Each native definition is replaced whole, so any name, size or position set on a
            ' native field is lost. Definitions of user fields are not written.
            For Each cd In DefaultColumns()
                SetColumnDefinition(cd, False, False)
            Next
        End Sub

        ''' <summary>Gives the native fields their default names in the given languages; with Overwrite, names already set are replaced.</summary>
        Public Sub UpdateShownNames(ByVal Languages As List(Of String), ByVal Overwrite As Boolean)
            ' Replacement names come from the default definitions of the subclass.
            Dim defaults = DefaultColumns().ToDictionary(Function(c) c.ColumnId, StringComparer.OrdinalIgnoreCase)
            For Each cd In GetColumnDefinitionMap().Values
                ' Only native ids are touched. Without Overwrite, a field whose name is already
                ' filled keeps it.
                If defaults.ContainsKey(cd.ColumnId) AndAlso (Overwrite OrElse cd.ShownFieldName = "") Then
                    cd.ShownFieldName = defaults(cd.ColumnId).ShownFieldName
                    SetColumnDefinition(cd, False, False)
                End If
            Next
        End Sub

        ''' <summary>The native fields of this kind of database.</summary>
        Friend MustOverride Function DefaultColumns() As List(Of ColumnDefiner)

        Friend Shared Function NativeColumn(id As String, name As String, format As Ixdaza.CommonApi.FieldFormat, position As Integer, Optional size As Integer = 255) As ColumnDefiner
            ' The hard column name equals the id, so the definition points at the table column of
            ' the same name.
            Return New ColumnDefiner With {.ColumnId = id, .HardColumnName = id, .ShownFieldName = name, .FieldFormat = format,
                                           .FieldSize = size, .PositionOfField = position}
        End Function

        ''' <summary>
        ''' Dates are stored as REAL, matching the Julian day numbers that CreateArticle and
        ''' WriteRow write. Booleans are stored as INTEGER, binary fields as BLOB with no default,
        ''' and every other format as text.
        ''' </summary>
        Friend Shared Function SqlTypeOf(format As Ixdaza.CommonApi.FieldFormat) As String
            Select Case format
                Case Ixdaza.CommonApi.FieldFormat.FldInteger, Ixdaza.CommonApi.FieldFormat.FldBoolean : Return "INTEGER DEFAULT 0"
                Case Ixdaza.CommonApi.FieldFormat.FldDouble, Ixdaza.CommonApi.FieldFormat.FldDate : Return "REAL DEFAULT 0"
                Case Ixdaza.CommonApi.FieldFormat.FldLongBinary : Return "BLOB"
                Case Else : Return "TEXT DEFAULT ''"
            End Select
        End Function

        ''' <summary>Adds a set of fields (a cost and a currency, or a time and a kind) to the database.</summary>
        Public Sub SetOfFieldAdd(ByVal SetName As String, ByVal ShownName As String, ByVal Kind As String)
            Dim map = GetColumnDefinitionMap()
            ' New fields go after the highest position in use. If the highest is 13, the pair
            ' lands at 14 and 15. With no definitions at all, they start at 0.
            Dim position As Integer = If(map.Count = 0, 0, map.Values.Max(Function(c) c.PositionOfField) + 1)
            Dim fields As New List(Of ColumnDefiner)
            ' Any Kind other than WORKFORCE, compared without case, gives the cost and currency
            ' pair.
            If Kind.Equals("WORKFORCE", StringComparison.OrdinalIgnoreCase) Then
                fields.Add(NativeColumn(SetName & "_TimePerUnit", "Time per unit", Ixdaza.CommonApi.FieldFormat.FldDouble, position))
                fields.Add(NativeColumn(SetName & "_TimeKindID", "Kind", Ixdaza.CommonApi.FieldFormat.FldString, position + 1, 50))
            Else
                ' With SetName "Mat", the ids are "Mat_CostPerUnit" and "Mat_Currency", and the
                ' table columns get the same names.
                fields.Add(NativeColumn(SetName & "_CostPerUnit", "Cost per unit", Ixdaza.CommonApi.FieldFormat.FldDouble, position))
                fields.Add(NativeColumn(SetName & "_Currency", "Currency", Ixdaza.CommonApi.FieldFormat.FldString, position + 1, 10))
            End If
            For Each f In fields
                f.SetOfFields = SetName
                f.SetOfFieldName = ShownName
                ' Ids already defined are skipped, so a second call with the same set name changes
                ' nothing. New ones are stored with their physical column added.
                If Not map.ContainsKey(f.ColumnId) Then SetColumnDefinition(f, True, False)
            Next
        End Sub

#End Region

#Region "Rows"

        ''' <summary>The values of a row by column name; blobs are left out unless WithBlobs.</summary>
        Friend Function ReadRow(rowID As Long, withBlobs As Boolean) As Dictionary(Of String, Object)
            ' The table is read with SELECT *, so ReadRow sees every column of the main table, the
            ' lowered copies included.
            Dim dt = Table("SELECT * FROM " & MainTable & " WHERE RowID = @id", "@id", rowID)
            ' Nothing, rather than an empty dictionary, marks a row id with no row. The
            ' GetArticleInfo and GetGroupInfo methods turn it into an exception.
            If dt.Rows.Count = 0 Then Return Nothing
            Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each col As DataColumn In dt.Columns
                If ArticleDatabase.LoweredColumns.ContainsKey(col.ColumnName) Then Continue For
                Dim v = dt.Rows(0)(col)
                ' Blobs are recognised by the runtime type of the value. A NULL blob column is
                ' DBNull, not Byte(), so it is kept, as Nothing, even without withBlobs.
                If Not withBlobs AndAlso TypeOf v Is Byte() Then Continue For
                result(col.ColumnName) = If(TypeOf v Is DBNull, Nothing, v)
            Next
            Return result
        End Function

        ''' <summary>Writes the given fields of the row Fields("RowID"); fields that are no column are ignored.</summary>
        Friend Sub WriteRow(fields As Dictionary(Of String, Object))
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' The RowID entry is required: a missing key makes the dictionary throw before
            ' anything is written.
            Dim rowID As Long = CLng(fields("RowID"))
            Dim cols = Columns()
            Dim sets As New List(Of String)
            Dim args As New List(Of Object)
            Dim i As Integer = 0
            For Each kvp In fields
                ' Keys match columns without case, and the table's own spelling of the column goes
                ' into the SQL.
                Dim col = cols.FirstOrDefault(Function(c) c.Equals(kvp.Key, StringComparison.OrdinalIgnoreCase))
                ' RowID is used only in the WHERE clause and is never assigned.
                If col Is Nothing OrElse col.Equals("RowID", StringComparison.OrdinalIgnoreCase) Then Continue For
                ' Parameters are numbered in the order the fields are found: @p0, @p1 and so on.
                sets.Add(QuoteName(col) & " = @p" & i)
                args.Add("@p" & i) : args.Add(kvp.Value)
                i += 1
            Next
            ' When no key matched a column, the method returns without writing, and AlterDate is
            ' left unchanged.
            If sets.Count = 0 Then Return
            ' Every write that changes something also stamps AlterDate with the Julian day of the
            ' local time.
            sets.Add("AlterDate = @alter") : args.Add("@alter") : args.Add(Common.JulianDayFromDateTime(Now))
            args.Add("@rowid") : args.Add(rowID)
            Execute("UPDATE " & MainTable & " SET " & String.Join(", ", sets) & " WHERE RowID = @rowid", args.ToArray())
        End Sub

        Friend Function ReadBlob(rowID As Long, column As String) As Byte()
            ' The column name is placed into SQL text, so it is first checked against the real
            ' columns; an unknown name returns Nothing.
            If Not Columns().Contains(column, StringComparer.OrdinalIgnoreCase) Then Return Nothing
            Dim v = Scalar("SELECT " & QuoteName(column) & " FROM " & MainTable & " WHERE RowID = @id", "@id", rowID)
            ' A NULL or non-binary value also gives Nothing.
            Return If(TypeOf v Is Byte(), CType(v, Byte()), Nothing)
        End Function

        ''' <summary>The row id of the first row whose fields equal the given (non empty) values; -1 when none.</summary>
        Friend Function FindRow(reference As String, description As String, family As String, manufacturer As String, userDefinedField As String) As Long
            Dim conds As New List(Of String)
            Dim args As New List(Of Object)
            ' The column names are fixed strings and only the values are bound as parameters. Each
            ' empty or Nothing value drops its condition, so it matches anything. For reference
            ' "A1" and family "F" the clause is "Reference = @Reference AND Family = @Family".
            For Each pair In {({"Reference", reference}), ({"Description", description}), ({"Family", family}), ({"Manufacturer", manufacturer}), ({"UserDefinedField", userDefinedField})}
                If Not String.IsNullOrEmpty(pair(1)) Then
                    conds.Add(pair(0) & " = @" & pair(0))
                    args.Add("@" & pair(0)) : args.Add(pair(1))
                End If
            Next
            ' With every value empty there would be no WHERE clause at all, so the call is
            ' refused.
            If conds.Count = 0 Then Throw New QDAPIException(30112, "At least one field must be given to find a row.")
            ' When several rows match, the one with the lowest RowID is returned.
            Dim v = Scalar("SELECT RowID FROM " & MainTable & " WHERE " & String.Join(" AND ", conds) & " ORDER BY RowID LIMIT 1", args.ToArray())
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, -1, CLng(v))
        End Function

        ''' <summary>For autofill: the values of Field2 for the rows whose Field1 starts with a text.</summary>
        Public Function GetMatchingReferences(ByVal Field1 As String, ByVal StartOfValue As String, ByVal Field2 As String, ByVal Limit As Integer) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Dim cols = Columns()
            ' Field names go into SQL text, so an unknown name returns an empty result rather than
            ' running a query.
            If Not cols.Contains(Field1, StringComparer.OrdinalIgnoreCase) OrElse Not cols.Contains(Field2, StringComparer.OrdinalIgnoreCase) Then Return result
            ' A % sign is added after the prefix, so "AB" matches "AB", "AB12" and so on. A % or _
            ' inside StartOfValue also works as a wildcard. Limit is kept at least 1, so 0 gives
            ' one row. ORDER BY 1 sorts by Field1.
            For Each row As DataRow In Table("SELECT " & QuoteName(Field1) & ", " & QuoteName(Field2) & " FROM " & MainTable &
                                            " WHERE " & QuoteName(Field1) & " LIKE @start ORDER BY 1 LIMIT " & Math.Max(1, Limit),
                                            "@start", If(StartOfValue, "") & "%").Rows
                Dim key As String = If(TypeOf row(0) Is DBNull, "", CStr(row(0)))
                ' If several rows share a Field1 value, the first in sort order supplies its
                ' Field2. The result can hold fewer entries than Limit. NULL values become "".
                If Not result.ContainsKey(key) Then result.Add(key, If(TypeOf row(1) Is DBNull, "", CStr(row(1))))
            Next
            Return result
        End Function

        ''' <summary>Something was written that the user has not saved (the macros of the database).</summary>
        Public Property IsDirty As Boolean

        ''' <summary>
        ''' Macros share the Environ table with other blobs; this prefix on the ID keeps them apart
        ''' and is stripped again by GetAllMacros.
        ''' </summary>
        Private Const MacroPrefix As String = "#MACRO#"

        ''' <summary>Writes a macro kept in the database (its package) to a file. Nothing is written when the macro does not exist, or when the file exists and Replace is off.</summary>
        Public Sub GetMacro(ByVal MacroID As String, ByVal SavingLocation As String, Optional ByVal Replace As Boolean = True)
            ' TryCast gives Nothing both when no row exists and when the value is not binary; in
            ' either case no file is written.
            Dim data = TryCast(Scalar("SELECT BinaryData FROM Environ WHERE ID = @id", "@id", MacroPrefix & MacroID), Byte())
            If data Is Nothing Then Return
            If File.Exists(SavingLocation) AndAlso Not Replace Then Return
            ' GetFullPath gives a relative file name a real folder, which is created when it is
            ' missing.
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(SavingLocation))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            File.WriteAllBytes(SavingLocation, data)
        End Sub

        ''' <summary>Keeps a macro (the package file given) in the database, under its display name.</summary>
        Public Sub SaveMacro(ByVal MacroID As String, ByVal SourceLocation As String, Optional ByVal DisplayName As String = "")
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            Dim name As String = DisplayName
            ' Without a display name, the name already stored for this macro is reused; for a new
            ' macro the MacroID itself becomes the name.
            If name = "" Then name = CStr(If(Scalar("SELECT FileName FROM Environ WHERE ID = @id", "@id", MacroPrefix & MacroID), MacroID))
            ' ID is the primary key of Environ, so INSERT OR REPLACE overwrites an existing macro.
            ' The source file is read while the arguments are built, so a missing file throws
            ' before anything is written.
            Execute("INSERT OR REPLACE INTO Environ (ID, FileName, BinaryData) VALUES (@id, @name, @data)",
                    "@id", MacroPrefix & MacroID, "@name", name, "@data", File.ReadAllBytes(SourceLocation))
            IsDirty = True
        End Sub

        Public Sub RemoveMacro(ByVal MacroID As String)
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' The database is marked dirty only when a row was really deleted; an unknown id
            ' leaves IsDirty as it was.
            If Execute("DELETE FROM Environ WHERE ID = @id", "@id", MacroPrefix & MacroID) > 0 Then IsDirty = True
        End Sub

        Public Sub RenameMacro(ByVal MacroID As String, ByVal NewName As String)
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' As with RemoveMacro, an unknown id leaves IsDirty as it was. A Nothing name is
            ' stored as "".
            If Execute("UPDATE Environ SET FileName = @name WHERE ID = @id", "@id", MacroPrefix & MacroID, "@name", If(NewName, "")) > 0 Then IsDirty = True
        End Sub

        ''' <summary>The macros of the database: ID -> display name.</summary>
        Public Function GetAllMacros() As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            ' SQLite's LIKE ignores ASCII case, so an ID stored with the prefix in any case is
            ' listed too. The fixed prefix length is then cut off to give the MacroID.
            For Each row As DataRow In Table("SELECT ID, FileName FROM Environ WHERE ID LIKE @prefix ORDER BY ID", "@prefix", MacroPrefix & "%").Rows
                result(CStr(row(0)).Substring(MacroPrefix.Length)) = If(TypeOf row(1) Is DBNull, "", CStr(row(1)))
            Next
            Return result
        End Function

        Public Function MacroExists(ByVal MacroID As String) As Boolean
            ' COUNT(*) always returns one row, so the value is never Nothing.
            Return CLng(Scalar("SELECT COUNT(*) FROM Environ WHERE ID = @id", "@id", MacroPrefix & MacroID)) > 0
        End Function

        ''' <summary>
        ''' Adds (or renames) an item of the classification tree. Its place in the tree comes from its
        ''' code (the child of the longest code it starts with), so the level given needs no storing.
        ''' </summary>
        Public Sub AddTreeItem(ByVal FamilyValue As String, ByVal FamilyText As String, Optional ByVal Level As Integer = 1)
            ' Behaves like SetTreeItem without a RowID, on the tree of DatabaseInfo.TreeID. A
            ' Nothing FamilyValue is written as NULL; GetTreeItems reads it back as "" and
            ' LoadTree drops it.
            Execute("DELETE FROM TreeTable WHERE TreeID = @tree AND FamilyValue = @value", "@tree", DatabaseInfo.TreeID, "@value", FamilyValue)
            Execute("INSERT INTO TreeTable (TreeID, FamilyValue, FamilyText) VALUES (@tree, @value, @text)", "@tree", DatabaseInfo.TreeID, "@value", FamilyValue, "@text", If(FamilyText, ""))
        End Sub

#End Region

#Region "Creation"

        ''' <summary>
        ''' IF NOT EXISTS lets these statements run on a file that already has some of the tables.
        ''' Only ColumnID and the Environ ID are unique keys; the rest depends on the
        ''' delete-then-insert steps above.
        ''' </summary>
        Friend Shared ReadOnly CommonTables As String() = {
            "CREATE TABLE IF NOT EXISTS ColumnDefinitions (ColumnID TEXT PRIMARY KEY, Definition TEXT)",
            "CREATE TABLE IF NOT EXISTS GlobalOptions (RowID INTEGER PRIMARY KEY AUTOINCREMENT, Profile TEXT DEFAULT '', OptionLabel TEXT, OptionValue REAL DEFAULT 0, OptionText TEXT DEFAULT '')",
            "CREATE TABLE IF NOT EXISTS TreeTable (RowID INTEGER PRIMARY KEY AUTOINCREMENT, TreeID INTEGER DEFAULT 0, FamilyValue TEXT, FamilyText TEXT)",
            "CREATE TABLE IF NOT EXISTS Environ (ID TEXT PRIMARY KEY, FileName TEXT DEFAULT '', BinaryData BLOB, StringValue TEXT DEFAULT '')"}

        ''' <summary>Creates a database file: the tables, then the native column definitions.</summary>
        Friend Shared Sub CreateDatabaseFile(fullPath As String, overwrite As Boolean, mainTableSql As String, columns As List(Of ColumnDefiner), kind As String)
            ' An existing file is an error unless overwrite is set, in which case it is deleted
            ' before the new file is made.
            If File.Exists(fullPath) Then
                If Not overwrite Then Throw New QDAPIException(30004, "The database already exists: " & fullPath)
                File.Delete(fullPath)
            End If
            Dim dir = Path.GetDirectoryName(fullPath)
            ' A bare file name has an empty folder part, and no folder is created for it.
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            ' CreateFile makes an empty file; the tables are added over the connection opened
            ' below.
            Data.SQLite.SQLiteConnection.CreateFile(fullPath)
            Using con As New Data.SQLite.SQLiteConnection("Data Source=""" & fullPath & """")
                con.Open()
                ' Tables, column definitions and options are written in one transaction, so a
                ' failure before Commit leaves no partial schema: disposing an uncommitted
                ' transaction rolls it back.
                Using tran = con.BeginTransaction(), cmd = con.CreateCommand()
                    cmd.Transaction = tran
                    For Each statement In CommonTables.Concat({mainTableSql})
                        cmd.CommandText = statement
                        cmd.ExecuteNonQuery()
                    Next
                    cmd.CommandText = "INSERT INTO ColumnDefinitions (ColumnID, Definition) VALUES (@id, @def)"
                    ' The two parameters are added once and only their values change for each
                    ' column.
                    Dim pId = cmd.Parameters.Add("@id", DbType.String)
                    Dim pDef = cmd.Parameters.Add("@def", DbType.String)
                    For Each c In columns
                        pId.Value = c.ColumnId
                        pDef.Value = c.ToStorageString()
                        cmd.ExecuteNonQuery()
                    Next
                    ' The parameters of the column insert are cleared so they are not carried into
                    ' the option inserts.
                    cmd.Parameters.Clear()
                    ' The kind text stored here is what KindOfBase reads back.
                    cmd.CommandText = "INSERT INTO GlobalOptions (Profile, OptionLabel, OptionValue, OptionText) VALUES ('', 'DatabaseKind', 0, @kind)"
                    cmd.Parameters.AddWithValue("@kind", kind)
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "INSERT INTO GlobalOptions (Profile, OptionLabel, OptionValue, OptionText) VALUES ('', 'DatabaseVersion', 1, '')"
                    cmd.ExecuteNonQuery()
                    tran.Commit()
                End Using
            End Using
            ' Pooled connections are cleared so no connection kept in the pool still holds the new
            ' file open after this method returns.
            Data.SQLite.SQLiteConnection.ClearAllPools()
        End Sub

#End Region

    End Class

    ''' <summary>An article database (.qdb): table Articles, one row per article.</summary>
    Public Class ArticleDatabase
        Inherits QDVDatabase

        ''' <summary>
        ''' GetArticleInfo sets Normal when the row is found and NotFound just before it throws.
        ''' </summary>
        Public Enum ArticleInfoStatus
            Normal = 0
            NotFound = 1
            FoundInOtherDatabase = 2
        End Enum

        ''' <summary>The settings of an article database.</summary>
        Public Class TechnicalInfoArticlesDB
            ''' <summary>
            ''' These defaults match the defaults GetTechnicalInformation uses when a label is not
            ''' stored.
            ''' </summary>
            Public TreeStructureBoundOn As IndexFields = IndexFields.Family
            Public ReferenceRecognitionFlag As Boolean = True
            Public SearchPrefix As String = ""
            Public QueryForeignProgram As Boolean
            Public CentralizedStorage As Boolean
        End Class

        ''' <summary>A list of articles (as copied or imported), with the fields of each one.</summary>
        Public Class ArticlesImage
            Public Class ArticlesImg
                Public RowID As Long
                Public DatabaseName As String = ""
                ''' <summary>
                ''' Read from column 6 of a set's content sheet by GetSetContent.
                ''' </summary>
                Public Path As Integer
                Public Reference As String = ""
                Public Description As String = ""
                Public Family As String = ""
                Public Manufacturer As String = ""
                Public UserDefinedField As String = ""
                Public Unit As String = ""
                Public Quantity As Double
                ''' <summary>
                ''' GetSetContent fills it from the same cell as Quantity, so both hold the same
                ''' number there.
                ''' </summary>
                Public QuantityPerUnit As Double
                Public SetDepth As Integer
                ''' <summary>Flags of the row of a set (1 = set): always imported, bold, italic, underlined; its colour mark.</summary>
                Public AlwaysImport As Integer
                Public Bold As Integer
                Public Italic As Integer
                Public Underline As Integer
                Public Color As Integer
                ''' <summary>
                ''' Extra field values by field name, read from the name/value triples of the
                ''' content sheet.
                ''' </summary>
                Public Fields As New Dictionary(Of String, Object)
            End Class

            Public Articles As New List(Of ArticlesImg)
        End Class

        Friend Overrides ReadOnly Property MainTable As String = "Articles"

        ''' <summary>
        ''' The last two columns are computed by SQLite from Reference and Description and are never
        ''' written. Columns, ReadRow and ExportToExcel leave them out.
        ''' </summary>
        Friend Shared ReadOnly MainTableSql As String =
            "CREATE TABLE IF NOT EXISTS Articles (RowID INTEGER PRIMARY KEY AUTOINCREMENT, Reference TEXT DEFAULT '', Description TEXT DEFAULT '', " &
            "Family TEXT DEFAULT '', Manufacturer TEXT DEFAULT '', UserDefinedField TEXT DEFAULT '', Unit TEXT DEFAULT '', " &
            "ArticleDate REAL DEFAULT 0, AlterDate REAL DEFAULT 0, LastUserInformation TEXT DEFAULT '', EmbeddedExcel BLOB, EmbeddedWord BLOB, " &
            "LReference TEXT GENERATED ALWAYS AS (lower(Reference)) VIRTUAL, LDescription TEXT GENERATED ALWAYS AS (lower(Description)) VIRTUAL)"

        ''' <summary>
        ''' The lowered copies of the reference and the description (computed by the database) the article
        ''' manager sorts and searches file databases by, with the column each copies.
        ''' </summary>
        Friend Shared ReadOnly LoweredColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"LReference", "Reference"}, {"LDescription", "Description"}}

        Friend Sub New(api As Common, info As QDVDatabaseInfo, readOnlyDatabase As Boolean)
            MyBase.New(api, info, readOnlyDatabase)
            ' The base constructor has already opened the connection, so the check below can query
            ' the file straight away.
            EnsureLoweredColumns()
        End Sub

        ''' <summary>Adds the lowered columns to an article file made before they existed.</summary>
        Private Sub EnsureLoweredColumns()
            ' The check runs only for local files that already have an Articles table.
            If DatabaseInfo.QdvDbPath.RemotePath OrElse Not ConMgr.TableExists("Articles") Then Return
            Try
                Dim present As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' table_xinfo also lists generated columns, so lowered columns already present are
                ' seen and not added again.
                Using r = ConMgr.GetDataReader("PRAGMA table_xinfo(Articles)")
                    While r.Read()
                        present.Add(CStr(r("name")))
                    End While
                End Using
                For Each kvp In LoweredColumns
                    If present.Contains(kvp.Key) Then Continue For
                    ' Each missing copy is added as a VIRTUAL generated column, computed on read
                    ' and not stored in the rows.
                    ConMgr.ExecuteNonQuery("ALTER TABLE Articles ADD COLUMN " & kvp.Key & " TEXT GENERATED ALWAYS AS (lower(" & kvp.Value & ")) VIRTUAL")
                Next
            Catch ex As Exception
                ' A failure is only logged. The database still opens, without the lowered columns.
                Common.WriteToLog("Lowered columns of " & FullPathToDb & ": " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Positions run from 0 to 11, in the order of the Articles table.
        ''' </summary>
        Friend Shared Function NativeColumns() As List(Of ColumnDefiner)
            Dim f = Ixdaza.CommonApi.FieldFormat.FldString
            Dim cols As New List(Of ColumnDefiner) From {
                NativeColumn("RowID", "Row", Ixdaza.CommonApi.FieldFormat.FldInteger, 0),
                NativeColumn("Reference", "Reference", f, 1, 50), NativeColumn("Description", "Description", f, 2),
                NativeColumn("Family", "Family", f, 3, 100), NativeColumn("Manufacturer", "Manufacturer", f, 4, 100),
                NativeColumn("UserDefinedField", "User defined field", f, 5), NativeColumn("Unit", "Unit", f, 6, 20),
                NativeColumn("ArticleDate", "Date", Ixdaza.CommonApi.FieldFormat.FldDate, 7), NativeColumn("AlterDate", "Modified", Ixdaza.CommonApi.FieldFormat.FldDate, 8),
                NativeColumn("LastUserInformation", "Modified by", f, 9),
                NativeColumn("EmbeddedExcel", "Workbook", Ixdaza.CommonApi.FieldFormat.FldLongBinary, 10), NativeColumn("EmbeddedWord", "Document", Ixdaza.CommonApi.FieldFormat.FldLongBinary, 11)}
            ' Index 0 is RowID, index 8 AlterDate and index 9 LastUserInformation. Entry is turned
            ' off for the last two because CreateArticle and WriteRow fill them.
            cols(0).ReservedForSystem = True
            cols(8).AllowEntry = 0
            cols(9).AllowEntry = 0
            Return cols
        End Function

        Friend Overrides Function DefaultColumns() As List(Of ColumnDefiner)
            Return NativeColumns()
        End Function

        ''' <summary>Adds an article; its row id is returned.</summary>
        Public Function CreateArticle(ByVal Reference As String, Optional ByVal Description As String = "", Optional ByVal Family As String = "",
                                      Optional ByVal Manufacturer As String = "", Optional ByVal UserDefinedField As String = "") As Long
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' ArticleDate and AlterDate both get this one value, so a new article starts with
            ' equal dates.
            Dim now As Double = Common.JulianDayFromDateTime(Date.Now)
            Execute("INSERT INTO Articles (Reference, Description, Family, Manufacturer, UserDefinedField, ArticleDate, AlterDate, LastUserInformation) " &
                    "VALUES (@ref, @desc, @fam, @man, @udf, @now, @now, @user)",
                    "@ref", If(Reference, ""), "@desc", If(Description, ""), "@fam", If(Family, ""), "@man", If(Manufacturer, ""),
                    "@udf", If(UserDefinedField, ""), "@now", now, "@user", Environment.UserName)
            ' last_insert_rowid() reports the last insert made on this same connection, which is
            ' the row just added when nothing else inserts in between. References are not checked
            ' for duplicates.
            Return CLng(Scalar("SELECT last_insert_rowid()"))
        End Function

        ''' <summary>The row id of the article with this reference; Nothing when there is none.</summary>
        Public Function FindArticle(ByVal Reference As String) As Long?
            ' The match is exact and, under SQLite's default comparison, case-sensitive. Among
            ' duplicates the lowest RowID wins.
            Dim v = Scalar("SELECT RowID FROM Articles WHERE Reference = @ref ORDER BY RowID LIMIT 1", "@ref", If(Reference, ""))
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            Return CLng(v)
        End Function

        ''' <summary>The fields of an article (by row id) into Fields; blobs only with AllFields. InfoStatus tells when it was not found.</summary>
        Public Sub GetArticleInfo(ByVal RowID As Long, ByRef Fields As Dictionary(Of String, Object), ByVal AllFields As Boolean,
                                  Optional ByVal Language As String = "", Optional ByVal ForEstimate As Boolean = False,
                                  Optional ByVal GLVContext As Object = Nothing, Optional ByRef InfoStatus As ArticleInfoStatus = ArticleInfoStatus.Normal)
            ' A dictionary passed in is filled, not replaced: keys not in the row keep their
            ' values.
            If Fields Is Nothing Then Fields = New Dictionary(Of String, Object)
            Dim row = ReadRow(RowID, AllFields)
            If row Is Nothing Then
                InfoStatus = ArticleInfoStatus.NotFound
                ' InfoStatus is set before the throw, so a ByRef variable of the caller reads
                ' NotFound even though an exception follows.
                Throw New QDAPIException(30113, "The article " & RowID & " does not exist in " & FullPathToDb)
            End If
            InfoStatus = ArticleInfoStatus.Normal
            For Each kvp In row
                ' With a Language, only string values are cut down to that language; numbers,
                ' dates and blobs pass through unchanged.
                Fields(kvp.Key) = If(Language <> "" AndAlso TypeOf kvp.Value Is String, LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(CStr(kvp.Value), Language), kvp.Value)
            Next
        End Sub

        ''' <summary>The fields of the article that has the given values (at least one must be given).</summary>
        Public Sub GetArticleInfo(ByVal Reference As String, ByVal Description As String, ByVal Family As String, ByVal Manufacturer As String,
                                  ByVal UserDefinedField As String, ByRef Fields As Dictionary(Of String, Object), ByVal AllFields As Boolean,
                                  Optional ByVal Language As String = "", Optional ByVal ForEstimate As Boolean = False)
            Dim rowID As Long = FindRow(Reference, Description, Family, Manufacturer, UserDefinedField)
            ' FindRow throws its own error when every value is empty; this covers the case where
            ' values were given but nothing matched.
            If rowID < 0 Then Throw New QDAPIException(30113, "The article " & Reference & " does not exist in " & FullPathToDb)
            GetArticleInfo(rowID, Fields, AllFields, Language, ForEstimate)
        End Sub

        ''' <summary>Writes the fields of the article Fields("RowID").</summary>
        Public Sub WriteArticleInfo(ByVal Fields As Dictionary(Of String, Object), ByVal Silent As Boolean)
            WriteRow(Fields)
        End Sub

        Public Function GetArticleInfoBlob(ByVal RowID As Long, ByVal ColumnName As String) As Byte()
            Return ReadBlob(RowID, ColumnName)
        End Function

        ''' <summary>Deletes the article of the row id (or, with row id 0 or less, the article found by the given fields).</summary>
        Public Sub DeleteArticle(ByVal Reference As String, ByVal Description As String, ByVal Family As String, ByVal Manufacturer As String,
                                 ByVal UserDefinedField As String, Optional ByVal ArticleRowID As Long = 0)
            ' A row id above 0 is used as it is; the other values are then not checked.
            If ArticleRowID <= 0 Then ArticleRowID = FindRow(Reference, Description, Family, Manufacturer, UserDefinedField)
            If ArticleRowID <= 0 Then Throw New QDAPIException(30113, "The article " & Reference & " does not exist in " & FullPathToDb)
            ' An id with no row deletes nothing and raises no error.
            Execute("DELETE FROM Articles WHERE RowID = @id", "@id", ArticleRowID)
        End Sub

        Public Function GetAllArticleRowIDs() As IList(Of Long)
            ' Row ids come back in ascending order.
            Return Table("SELECT RowID FROM Articles ORDER BY RowID").Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0))).ToList()
        End Function

        Public Sub ClearArticleDatabase()
            ' Only the articles go; the tree, the definitions and the options stay.
            Execute("DELETE FROM Articles")
        End Sub

        ''' <summary>Writes every article (all fields but the blobs) to a workbook file, one row per article.</summary>
        Public Sub ExportToExcel(ByVal FileToExportTo As String)
            ' SELECT * is used, and blob columns and lowered columns are filtered out below by
            ' column.
            Dim dt = Table("SELECT * FROM Articles ORDER BY RowID")
            Dim wb = SpreadsheetGear.Factory.GetWorkbook()
            Dim ws = wb.Worksheets(0)
            ws.Name = "Articles"
            Dim c As Integer = 0
            Dim keep As New List(Of DataColumn)
            For Each col As DataColumn In dt.Columns
                ' Columns read as byte arrays are skipped, and so are the lowered copies. The
                ' header row and the data rows use the same kept list, so their indexes line up.
                If col.DataType Is GetType(Byte()) OrElse LoweredColumns.ContainsKey(col.ColumnName) Then Continue For
                ' Row 0 holds the column names; articles start at row 1.
                ws.Cells(0, c).Value = col.ColumnName
                keep.Add(col)
                c += 1
            Next
            For r As Integer = 0 To dt.Rows.Count - 1
                For i As Integer = 0 To keep.Count - 1
                    Dim v = dt.Rows(r)(keep(i))
                    ' NULL values leave their cell empty rather than writing a DBNull.
                    If Not TypeOf v Is DBNull Then ws.Cells(r + 1, i).Value = v
                Next
            Next
            ' Only a name ending in .xls gets the Excel8 format; any other extension is saved as
            ' an Open XML workbook.
            wb.SaveAs(FileToExportTo, If(FileToExportTo.EndsWith(".xls", StringComparison.OrdinalIgnoreCase), SpreadsheetGear.FileFormat.Excel8, SpreadsheetGear.FileFormat.OpenXMLWorkbook))
        End Sub

        ''' <summary>Adds a hidden system column (for the imports of estimates: set image, forced row type...).</summary>
        Public Sub AddSpecialColumn(ByVal ColumnName As String)
            ' A column that is already defined is left as it is.
            If GetColumnDefinitionMap().ContainsKey(ColumnName) Then Return
            ' The name test is case-sensitive: "SETIMAGE" gets a binary column, "SetImage" a text
            ' one.
            Dim cd = NativeColumn(ColumnName, ColumnName, If(ColumnName.Contains("IMAGE"), Ixdaza.CommonApi.FieldFormat.FldLongBinary, Ixdaza.CommonApi.FieldFormat.FldString), -1)
            cd.ReservedForSystem = True
            cd.PositionOfField = -1
            ' The definition is stored with its physical column added.
            SetColumnDefinition(cd, True, True)
        End Sub

        Public Function GetTechnicalInformation() As TechnicalInfoArticlesDB
            Return New TechnicalInfoArticlesDB With {
                .TreeStructureBoundOn = CType(CInt(GetInformationValue("TreeStructureBoundOn", IndexFields.Family)), IndexFields),
                .ReferenceRecognitionFlag = GetInformationValue("ReferenceRecognitionFlag", -1) <> 0,
                .SearchPrefix = GetInformationText("SearchPrefix"),
                .QueryForeignProgram = GetFlag("QueryForeignProgram"),
                .CentralizedStorage = GetFlag("CentralizedStorage")}
        End Function

        Public Sub WriteTechnicalInformation(ByVal Info As TechnicalInfoArticlesDB, Optional ByVal Reserved As Object = Nothing)
            SetInformation("TreeStructureBoundOn", CInt(Info.TreeStructureBoundOn), "")
            SetFlag("ReferenceRecognitionFlag", Info.ReferenceRecognitionFlag)
            ' The prefix lives in the text column; its number is 0 and unused.
            SetInformation("SearchPrefix", 0, Info.SearchPrefix)
            SetFlag("QueryForeignProgram", Info.QueryForeignProgram)
            SetFlag("CentralizedStorage", Info.CentralizedStorage)
        End Sub

        ''' <summary>Gives the native fields the names of the language of the user interface.</summary>
        Public Sub LocalizeArticleDB()
            ' Only fields without a shown name are filled, because Overwrite is False.
            UpdateShownNames(New List(Of String) From {LocaliseUserSettingsAPI.CurrentLanguage}, False)
        End Sub

        Public Property ManageDatabase As Boolean
            Get
                Return GetFlag("ManageDatabase")
            End Get
            Set(value As Boolean)
                SetFlag("ManageDatabase", value)
            End Set
        End Property

        Public ReadOnly Property IsManaged As Boolean
            Get
                ' Reads the same stored flag as ManageDatabase.
                Return ManageDatabase
            End Get
        End Property

        Public Property UseExternalRebates As Boolean
            Get
                Return GetFlag("UseExternalRebates")
            End Get
            Set(value As Boolean)
                SetFlag("UseExternalRebates", value)
            End Set
        End Property

        ''' <summary>
        ''' The flag is read-only here; it is written through SetMapNegotiationOnMaterial.
        ''' </summary>
        Public ReadOnly Property MapNegotiationOnMaterial As Boolean
            Get
                Return GetFlag("MapNegotiationOnMaterial")
            End Get
        End Property

        ''' <summary>
        ''' The flag is read-only here; it is written through SetMapEfficiencyOnWorkforce.
        ''' </summary>
        Public ReadOnly Property MapEfficiencyOnWorkforce As Boolean
            Get
                Return GetFlag("MapEfficiencyOnWorkforce")
            End Get
        End Property

        Public Sub SetMapNegotiationOnMaterial(ByVal Value As Boolean)
            SetFlag("MapNegotiationOnMaterial", Value)
        End Sub

        Public Sub SetMapEfficiencyOnWorkforce(ByVal Value As Boolean)
            SetFlag("MapEfficiencyOnWorkforce", Value)
        End Sub

        ''' <summary>The manufacturer the database is of (its description).</summary>
        Public ReadOnly Property ManufacturerName As String
            Get
                ' A stored ManufacturerName text wins; the description from DatabaseInfo is used
                ' only when no such label is stored.
                Return GetInformationText("ManufacturerName", DatabaseInfo.Description)
            End Get
        End Property

    End Class

    ''' <summary>A set (group) database (.grp): table Groups, one row per set; the content of a set is its SetImage.</summary>
    Public Class GroupDatabase
        Inherits QDVDatabase

        Friend Overrides ReadOnly Property MainTable As String = "Groups"

        ''' <summary>
        ''' Unlike Articles, this table has no lowered columns. GroupName and NumberOfUsers are
        ''' columns of the table but not native fields.
        ''' </summary>
        Friend Shared ReadOnly MainTableSql As String =
            "CREATE TABLE IF NOT EXISTS Groups (RowID INTEGER PRIMARY KEY AUTOINCREMENT, GroupName TEXT DEFAULT '', Reference TEXT DEFAULT '', " &
            "Description TEXT DEFAULT '', Family TEXT DEFAULT '', Manufacturer TEXT DEFAULT '', UserDefinedField TEXT DEFAULT '', Unit TEXT DEFAULT '', " &
            "Quantity REAL DEFAULT 1, KeepDepths INTEGER DEFAULT 0, NumberOfUsers INTEGER DEFAULT 0, ArticleDate REAL DEFAULT 0, AlterDate REAL DEFAULT 0, " &
            "LastUserInformation TEXT DEFAULT '', SetImage BLOB, EmbeddedExcel BLOB, EmbeddedWord BLOB)"

        Friend Sub New(api As Common, info As QDVDatabaseInfo, readOnlyDatabase As Boolean)
            MyBase.New(api, info, readOnlyDatabase)
        End Sub

        ''' <summary>
        ''' The native fields of the sets, placed as the set manager shows them: column 0 is its selection
        ''' column, then quantity, description, reference, family, user defined field, manufacturer, unit,
        ''' keep depths, the dates and the documents; the row id is a system column (101), not shown.
        ''' </summary>
        Friend Shared Function NativeColumns() As List(Of ColumnDefiner)
            ' Index 0 is RowID, 10 AlterDate, 11 LastUserInformation and 14 SetImage. The flags
            ' set below depend on these indexes.
            Dim f = Ixdaza.CommonApi.FieldFormat.FldString
            Dim cols As New List(Of ColumnDefiner) From {
                NativeColumn("RowID", "Row", Ixdaza.CommonApi.FieldFormat.FldInteger, 0),
                NativeColumn("Quantity", "Quantity", Ixdaza.CommonApi.FieldFormat.FldDouble, 1), NativeColumn("Description", "Description", f, 2),
                NativeColumn("Reference", "Reference", f, 3, 50), NativeColumn("Family", "Family", f, 4, 100),
                NativeColumn("UserDefinedField", "User defined field", f, 5), NativeColumn("Manufacturer", "Manufacturer", f, 6, 100),
                NativeColumn("Unit", "Unit", f, 7, 20), NativeColumn("KeepDepths", "Keep depths", Ixdaza.CommonApi.FieldFormat.FldBoolean, 8),
                NativeColumn("ArticleDate", "Date", Ixdaza.CommonApi.FieldFormat.FldDate, 9), NativeColumn("AlterDate", "Modified", Ixdaza.CommonApi.FieldFormat.FldDate, 10),
                NativeColumn("LastUserInformation", "Modified by", f, 11),
                NativeColumn("EmbeddedExcel", "Workbook", Ixdaza.CommonApi.FieldFormat.FldLongBinary, 12), NativeColumn("EmbeddedWord", "Document", Ixdaza.CommonApi.FieldFormat.FldLongBinary, 13),
                NativeColumn("SetImage", "Content", Ixdaza.CommonApi.FieldFormat.FldLongBinary, -1)}
            cols(0).ReservedForSystem = True
            ' The system position of RowID is 101, apart from the shown positions 1 to 13.
            cols(0).SystemPositionOfField = 101
            cols(10).AllowEntry = 0
            cols(11).AllowEntry = 0
            ' SetImage, the last entry, is reserved and placed at -1 like other hidden columns.
            cols.Last().ReservedForSystem = True
            Return cols
        End Function

        Friend Overrides Function DefaultColumns() As List(Of ColumnDefiner)
            Return NativeColumns()
        End Function

        ''' <summary>Adds a set; a reference already used is refused.</summary>
        Public Function CreateGroup(ByVal Reference As String, ByVal Description As String, Optional ByVal Family As String = "", Optional ByVal Manufacturer As String = "",
                                    Optional ByVal UserDefinedField As String = "", Optional ByVal KeepDepths As Boolean = False) As Long
            If IsReadOnlyDatabase Then Throw New QDAPIException(30004, "The database is opened read only: " & FullPathToDb)
            ' A Nothing reference is looked up as "", so a second set with an empty reference is
            ' refused as well.
            If GetGroupRowID(Reference) >= 0 Then Throw New QDAPIException(30115, "A set with the reference " & Reference & " already exists.")
            Dim now As Double = Common.JulianDayFromDateTime(Date.Now)
            ' The reference is written to GroupName as well as to Reference. KeepDepths is stored
            ' as 1 or 0.
            Execute("INSERT INTO Groups (GroupName, Reference, Description, Family, Manufacturer, UserDefinedField, KeepDepths, ArticleDate, AlterDate, LastUserInformation) " &
                    "VALUES (@ref, @ref, @desc, @fam, @man, @udf, @keep, @now, @now, @user)",
                    "@ref", If(Reference, ""), "@desc", If(Description, ""), "@fam", If(Family, ""), "@man", If(Manufacturer, ""),
                    "@udf", If(UserDefinedField, ""), "@keep", If(KeepDepths, 1, 0), "@now", now, "@user", Environment.UserName)
            ' As in CreateArticle, last_insert_rowid() gives the id of the row just inserted on
            ' this connection.
            Return CLng(Scalar("SELECT last_insert_rowid()"))
        End Function

        ''' <summary>
        ''' The row id of the set with this reference; -1 when there is none. A reference names one set
        ''' (CreateGroup refuses another), so the description and other fields callers give as well are
        ''' not needed to find it.
        ''' </summary>
        Public Function GetGroupRowID(ByVal GroupReference As String, Optional ByVal Description As String = Nothing, Optional ByVal Family As String = Nothing,
                                      Optional ByVal Manufacturer As String = Nothing, Optional ByVal UserDefinedField As String = Nothing) As Long
            ' Other arguments do not narrow the search. A Nothing reference matches sets whose
            ' reference is "".
            Dim v = Scalar("SELECT RowID FROM Groups WHERE Reference = @ref ORDER BY RowID LIMIT 1", "@ref", If(GroupReference, ""))
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, -1, CLng(v))
        End Function

        ''' <summary>The fields of a set into SetInfos (the content SetImage only with WithImage).</summary>
        Public Sub GetGroupInfo(ByVal SetID As Long, ByRef SetInfos As Dictionary(Of String, Object), ByVal WithImage As Boolean, Optional ByVal Language As String = "",
                                Optional ByVal Reserved1 As Object = Nothing, Optional ByVal Reserved2 As Object = Nothing, Optional ByVal Reserved3 As Object = Nothing,
                                Optional ByVal Reserved4 As Object = Nothing, Optional ByVal Reserved5 As Object = Nothing)
            If SetInfos Is Nothing Then SetInfos = New Dictionary(Of String, Object)
            ' Without WithImage, SetImage and the other blobs are left out of the result.
            Dim row = ReadRow(SetID, WithImage)
            If row Is Nothing Then Throw New QDAPIException(30116, "The set " & SetID & " does not exist in " & FullPathToDb)
            For Each kvp In row
                SetInfos(kvp.Key) = If(Language <> "" AndAlso TypeOf kvp.Value Is String, LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(CStr(kvp.Value), Language), kvp.Value)
            Next
        End Sub

        ''' <summary>
        ''' Finds a set by its reference (or, without one, by its description) and gives its fields
        ''' (in Parameters) and its content: Workbooks receives a workbook set holding the workbook of
        ''' the set. Returns the row id of the set (-1 when it is not found).
        ''' </summary>
        Public Function GetGroupInfo(ByVal Reference As String, ByVal Description As String, ByVal Family As String, ByVal Manufacturer As String, ByVal UserDefinedField As String,
                                     ByVal Reserved1 As Object, ByVal Reserved2 As Object, ByVal Reserved3 As Object, ByRef Parameters As Dictionary(Of String, Object),
                                     ByVal Reserved4 As Boolean, ByVal Depth As Integer, ByVal WithWorkbook As Boolean, ByVal Reserved5 As Boolean,
                                     ByRef Workbooks As SpreadsheetGear.IWorkbookSet, Optional ByVal Reserved6 As Object = Nothing, Optional ByVal Reserved7 As Boolean = False,
                                     Optional ByVal Quantity As Double = 1, Optional ByVal Reserved8 As Boolean = False) As Long
            ' The reference is tried first. The description is used only when no reference was
            ' given at all.
            Dim id As Long = GetGroupRowID(Reference)
            If id < 0 AndAlso String.IsNullOrEmpty(Reference) AndAlso Not String.IsNullOrEmpty(Description) Then
                Dim v = Scalar("SELECT RowID FROM Groups WHERE Description = @d ORDER BY RowID LIMIT 1", "@d", Description)
                If v IsNot Nothing AndAlso Not IsDBNull(v) Then id = CLng(v)
            End If
            ' A set that is not found gives -1 and leaves Parameters and Workbooks untouched.
            If id < 0 Then Return -1
            Dim fields As Dictionary(Of String, Object) = Nothing
            ' The fields are read without blobs; the content comes separately through ReadBlob
            ' below.
            GetGroupInfo(id, fields, False)
            If Parameters Is Nothing Then Parameters = New Dictionary(Of String, Object)
            ' Parameters works as a list of requested keys: only keys already in it are filled.
            ' Keys that are not columns of the set keep the caller's values. The keys are copied
            ' first so that values can be assigned while looping.
            For Each key In Parameters.Keys.ToList()
                If fields.ContainsKey(key) Then Parameters(key) = fields(key)
            Next
            ' Workbooks is replaced only when WithWorkbook is set.
            If WithWorkbook Then
                Workbooks = SpreadsheetGear.Factory.GetWorkbookSet()
                Dim blob = ReadBlob(id, "SetImage")
                If blob IsNot Nothing AndAlso blob.Length > 0 Then
                    ' The stored blob is passed through QdvApi.InflateByteArray before the
                    ' workbook is opened from memory.
                    Workbooks.Workbooks.OpenFromMemory(QdvApi.InflateByteArray(blob))
                Else
                    ' A set with no content still yields exactly one, blank, workbook, so callers
                    ' can rely on Workbooks.Workbooks(0).
                    Workbooks.Workbooks.Add()
                End If
            End If
            Return id
        End Function

        Public Sub WriteGroupInfo(ByVal Parameters As Dictionary(Of String, Object))
            WriteRow(Parameters)
        End Sub

        Public Function GetGroupInfoBlob(ByVal GroupID As Long, ByVal ColumnName As String) As Byte()
            Return ReadBlob(GroupID, ColumnName)
        End Function

        Public Sub DeleteGroup(ByVal SetID As Long)
            ' An id with no row deletes nothing.
            Execute("DELETE FROM Groups WHERE RowID = @id", "@id", SetID)
        End Sub

        ''' <summary>Deletes every set; with KeepTree the classification tree is kept.</summary>
        Public Sub ClearGroup(ByVal KeepTree As Boolean)
            Execute("DELETE FROM Groups")
            ' Without KeepTree, tree rows are deleted for every TreeID, not only this database's
            ' tree.
            If Not KeepTree Then Execute("DELETE FROM TreeTable")
        End Sub

        Public Sub LocalizeGroupDB()
            UpdateShownNames(New List(Of String) From {LocaliseUserSettingsAPI.CurrentLanguage}, False)
        End Sub

        ''' <summary>Writes a copy of the set database to another file.</summary>
        Public Sub SaveSetDatabase(ByVal FileName As String, ByVal Overwrite As Boolean)
            ' The copy is a plain file copy of FullPathToDb, made while this database keeps its
            ' connection open.
            If File.Exists(FileName) AndAlso Not Overwrite Then Throw New QDAPIException(30004, "The file already exists: " & FileName)
            ' File.Copy without its overwrite argument throws on an existing file, so the file is
            ' deleted first.
            If File.Exists(FileName) Then File.Delete(FileName)
            File.Copy(FullPathToDb, FileName)
        End Sub

        Public Property ReferenceRecognitionFlag As Boolean
            Get
                ' With no stored value, the default -1 makes the flag read as True.
                Return GetInformationValue("ReferenceRecognitionFlag", -1) <> 0
            End Get
            Set(value As Boolean)
                SetFlag("ReferenceRecognitionFlag", value)
            End Set
        End Property

        Public Property CentralizedStorage As Boolean
            Get
                Return GetFlag("CentralizedStorage")
            End Get
            Set(value As Boolean)
                SetFlag("CentralizedStorage", value)
            End Set
        End Property

        Public Property HideLevels As Integer
            Get
                ' The stored number goes through CInt, so a stored 2.6 reads as 3.
                Return CInt(GetInformationValue("HideLevels"))
            End Get
            Set(value As Integer)
                SetInformation("HideLevels", value, "")
            End Set
        End Property

        ''' <summary>Raised on the events of a set (its macros run through the handler); Canceled stops the action.</summary>
        Public Event UserEventTriggering(ByVal EventName As String, ByVal SetReference As String, ByVal SetID As Long, ByVal SetWorkbook As SpreadsheetGear.IWorkbook, ByRef Canceled As Boolean)

        ''' <summary>Fires a user event of a set; True when a handler cancelled it.</summary>
        Public Function FireUserEvent(ByVal EventName As String, ByVal SetReference As String, ByVal SetID As Long, ByVal SetWorkbook As SpreadsheetGear.IWorkbook) As Boolean
            ' Every handler gets this same variable by reference, so each sees what earlier
            ' handlers set. With no handler the result is False.
            Dim canceled As Boolean = False
            RaiseEvent UserEventTriggering(EventName, SetReference, SetID, SetWorkbook, canceled)
            Return canceled
        End Function

        ''' <summary>
        ''' The rows of the content of a set (its SetImage: the first sheet of a workbook, from row 3:
        ''' quantity, description, reference, family, manufacturer, user field, path, database, depth,
        ''' -, always/bold/italic/underline "Y", colour, colour number, then field name / - / value).
        ''' </summary>
        Public Function GetSetContent(ByVal SetID As Long) As ArticleDatabase.ArticlesImage
            Dim result As New ArticleDatabase.ArticlesImage
            Dim blob = ReadBlob(SetID, "SetImage")
            ' A set with no content yields an empty list, not Nothing.
            If blob Is Nothing OrElse blob.Length = 0 Then Return result
            ' The workbook is opened in a new workbook set of its own and closed in the Finally
            ' block, whether or not reading succeeds.
            Dim wb = SpreadsheetGear.Factory.GetWorkbookSet().Workbooks.OpenFromMemory(QdvApi.InflateByteArray(blob))
            Try
                Dim ws = wb.Worksheets(0)
                ' Cell indexes are zero-based. The last row is the first used row plus the used
                ' row count, minus one: rows 0 to 9 used give 9.
                Dim last = ws.UsedRange.Row + ws.UsedRange.RowCount - 1
                ' Reading starts at index 2, the third row.
                For r = 2 To last
                    Dim reference = ws.Cells(r, 2).Text
                    Dim description = ws.Cells(r, 1).Text
                    ' Rows with neither a reference nor a description are skipped, so blank
                    ' separator rows add no article.
                    If reference = "" AndAlso description = "" Then Continue For
                    ' A cell that is empty or not numeric counts as 0.
                    Dim num = Function(c As Integer) As Double
                                  Dim v = ws.Cells(r, c).Value
                                  Return If(v IsNot Nothing AndAlso IsNumeric(v), CDbl(v), 0)
                              End Function
                    ' Columns 9 and 14 are not read: the colour comes from column 15, and the
                    ' flags from columns 10 to 13, each set only by the exact text "Y".
                    Dim a As New ArticleDatabase.ArticlesImage.ArticlesImg With {
                        .Quantity = num(0), .QuantityPerUnit = num(0), .Description = description, .Reference = reference, .Family = ws.Cells(r, 3).Text,
                        .Manufacturer = ws.Cells(r, 4).Text, .UserDefinedField = ws.Cells(r, 5).Text, .Path = CInt(num(6)), .DatabaseName = ws.Cells(r, 7).Text,
                        .SetDepth = CInt(num(8)), .AlwaysImport = If(ws.Cells(r, 10).Text = "Y", 1, 0), .Bold = If(ws.Cells(r, 11).Text = "Y", 1, 0),
                        .Italic = If(ws.Cells(r, 12).Text = "Y", 1, 0), .Underline = If(ws.Cells(r, 13).Text = "Y", 1, 0), .Color = CInt(num(15))}
                    ' The name "VIRTUALARTICLE" is stored as an empty database name.
                    If a.DatabaseName = "VIRTUALARTICLE" Then a.DatabaseName = ""
                    Dim fieldColumn = 16
                    ' Extra fields are read in groups of three columns from column 16: name,
                    ' skipped cell, value. With "Price" at 16 and 12.5 at 18, Fields("Price")
                    ' becomes 12.5 and reading goes on at column 19. The first empty name ends the
                    ' loop.
                    While ws.Cells(r, fieldColumn).Text <> ""
                        ' Value is taken rather than Text, so numbers keep their numeric type.
                        a.Fields(ws.Cells(r, fieldColumn).Text) = ws.Cells(r, fieldColumn + 2).Value
                        fieldColumn += 3
                    End While
                    result.Articles.Add(a)
                Next
            Finally
                wb.Close()
            End Try
            Return result
        End Function

        Public ReadOnly Property KindOfBase As String
            Get
                ' A set file with no stored kind reads as "GROUP".
                Return GetInformationText("DatabaseKind", "GROUP")
            End Get
        End Property

        Public ReadOnly Property DatabaseProvider As String
            Get
                Return DatabaseInfo.QdvDbPath.ProviderName
            End Get
        End Property

    End Class

End Namespace
