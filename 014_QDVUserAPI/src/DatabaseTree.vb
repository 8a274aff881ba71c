' Keeps an in-memory tree of items loaded from TreeTable rows and mirrors each addition, removal
' and change back to the database as it happens. Items are stored by code in a dictionary. Parent
' and child links are not stored: RebuildTreeStructure derives them by sorting the codes and
' making each item a child of the nearest earlier item whose code is a prefix of its own. The
' constructor does not read anything, so Initialize must run before the tree is used. Items call
' OnItemModified when their code or text changes. Items that are removed or reloaded are detached
' through InvalidateItem.
Imports System.Data.Common
Imports Ixdaza.UserApi
Imports LorsaTro.Data
Imports QDAPI
Imports QDAPI.QDVDatabase

Friend MustInherit Class DatabaseTree
    Implements IDatabaseTree

    Public MustOverride Property HideCode As Boolean Implements IDatabaseTree.HideCode
    Public MustOverride Property KeyField As DatabaseTreeKeyField Implements IDatabaseTree.KeyField

    Private connectionMgr As ConnectionManager
    ''' <summary>
    ''' When greater than -1, SQL statements are limited to rows of this tree. At -1 or below, they
    ''' match rows of every tree.
    ''' </summary>
    Private treeID As Integer

    ' Ici on stocke tous les items, même ceux qui ne sont pas dans les racines de `Me.Items`
    Private allItems As New Dictionary(Of String, DatabaseTreeItem)

    Private isDirty As Boolean = False
    ''' <summary>
    ''' Holds only the root items, meaning those with no parent. RebuildTreeStructure refills it
    ''' after every change of codes.
    ''' </summary>
    Private ReadOnly _Items As New DatabaseTreeItemList

    ''' <summary>
    ''' Minimalistic constructor. Does NOT read items from the database
    ''' </summary>
    Public Sub New(connectionMgr As ConnectionManager, treeID As Integer)
        If connectionMgr Is Nothing Then Throw New ArgumentNullException(NameOf(connectionMgr))
        Me.connectionMgr = connectionMgr
        Me.treeID = treeID
    End Sub

    Public Sub Initialize()
        ReadItemsFromDb()
        RebuildTreeStructure()
    End Sub

    ReadOnly Property Items As IReadOnlyList(Of IDatabaseTreeItem) Implements IDatabaseTree.Items
        Get
            Return _Items
        End Get
    End Property

    ''' <summary>
    ''' Adds a new item with the given code. Items with empty code are allowed
    ''' </summary>
    Public Function AddItem(code As String) As IDatabaseTreeItem Implements IDatabaseTree.AddItem
        ' The item starts with empty raw text. Dictionary.Add throws if the code is already used
        ' or is Nothing, and nothing is written to the database in that case.
        Dim item As New DatabaseTreeItem(Me, code, "")
        allItems.Add(item.Code, item)
        isDirty = True
        WriteItemToDb(item)
        RebuildTreeStructure()
        Return item
    End Function

    ''' <summary>
    ''' Retrieve an item by its code. Returns NOTHING if not found
    ''' </summary>
    Public Function GetItem(code As String) As IDatabaseTreeItem Implements IDatabaseTree.GetItem
        Dim result As DatabaseTreeItem = Nothing
        allItems.TryGetValue(code, result)
        Return result
    End Function

    ''' <summary>
    ''' Removes an item by its code. If an item is found, it is set into an invalid state,
    ''' and can no longer be used (attempting to change or read its properties will throw)
    ''' </summary>
    Public Function RemoveItem(code As String) As Boolean Implements IDatabaseTree.RemoveItem
        Dim item As DatabaseTreeItem = Nothing
        If allItems.TryGetValue(code, item) Then
            isDirty = True
            ' The database row goes first, so if the delete throws, the item stays in memory and
            ' usable.
            DeleteItemInDb(code)
            ' The item is detached before it leaves the dictionary, so callbacks from it fail from
            ' now on.
            InvalidateItem(item)
            allItems.Remove(code)
            RebuildTreeStructure()
            Return True
        Else
            Return False
        End If
    End Function

    Friend Enum ItemModificationKind
        Code
        Text
    End Enum

    ''' <summary>
    ''' Called by DatabaseTreeItem after its _Code already holds the new value, or after its text's
    ''' RawString changed.
    ''' </summary>
    Friend Sub OnItemModified(item As DatabaseTreeItem, modificationKind As ItemModificationKind)
        isDirty = True
        Select Case modificationKind
            Case ItemModificationKind.Code
                ' On ne sait pas quelle était l'ancienne clef, car elle est déjà écrasée
                ' Il faut chercher l'ancienne clef par rapport à l'item
                Dim oldKey As String = Nothing
                ' Matches by reference. If the item is not found, oldKey stays Nothing and
                ' DeleteItemInDb does nothing.
                For Each kvp In allItems
                    If kvp.Value Is item Then oldKey = kvp.Key
                Next
                ' A new code equal to another item's code throws here, before the database is
                ' changed, because codes are dictionary keys.
                Dim existingItem As DatabaseTreeItem = Nothing
                If allItems.TryGetValue(item.Code, existingItem) AndAlso existingItem IsNot item Then
                    Throw New ArgumentException($"An item with the code '{item.Code}' already exists.")
                End If
                ' The old row is deleted and the new one written before the dictionary is
                ' re-keyed, and the structure is rebuilt because parents depend on codes.
                DeleteItemInDb(oldKey)
                WriteItemToDb(item)
                allItems.Remove(oldKey)
                allItems.Add(item.Code, item)
                RebuildTreeStructure()
            Case ItemModificationKind.Text
                ' A text change leaves the tree shape alone, since parents depend only on codes,
                ' so only the row is rewritten.
                WriteItemToDb(item)
        End Select
    End Sub

    ''' <summary>
    ''' Builds a row with the code as FamilyValue and the raw multilanguage text as ShownNameFull.
    ''' Any failure of SetTreeItem is wrapped in a QdvApiException.
    ''' </summary>
    Private Sub WriteItemToDb(item As DatabaseTreeItem)
        Dim dbItem As New TreeTableItem
        dbItem.FamilyText = ""
        dbItem.FamilyValue = item.Code
        dbItem.RowID = 0
        dbItem.ShownNameFull = item.Text.RawString
        dbItem.TreeID = treeID
        Try
            TreeTable.SetTreeItem(connectionMgr, dbItem)
        Catch ex As Exception
            Throw New QdvApiException($"Cannot write the tree item (family code='{item.Code}') in the database.",
                                      ErrorIDs.CannotWriteTreeItemToDb, ex)
        End Try
    End Sub

    Private Sub DeleteItemInDb(familyCode As String)
        ' Nothing means there is no row to remove, for example when OnItemModified found no old
        ' key.
        If familyCode IsNot Nothing Then
            Try
                ' Without the TreeID clause (treeID of -1 or below), every row with this
                ' FamilyValue in any tree is deleted.
                Using cmd = connectionMgr.CreateCommand("DELETE FROM TreeTable WHERE FamilyValue = @FamilyValue" & If(treeID > -1, " AND TreeID = @TreeID", ""))
                    cmd.AddParameter("@FamilyValue", DbType.String, familyCode)
                    If treeID > -1 Then cmd.AddParameter("@TreeID", DbType.Int32, treeID)
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Throw New QdvApiException($"Cannot delete the tree item (family code='{familyCode}') from the database.",
                                      10880, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Existing items are detached first, so references held elsewhere cannot keep changing the
    ''' reloaded tree.
    ''' </summary>
    Private Sub ReadItemsFromDb()
        For Each item In allItems.Values
            InvalidateItem(item)
        Next
        allItems.Clear()
        Dim reader As DbDataReader = Nothing
        ' Rows come sorted by FamilyValue. Two rows with the same value make allItems.Add throw.
        Dim cmd = connectionMgr.CreateCommand(
                $"SELECT FamilyValue, FamilyText FROM TreeTable {If(treeID > -1, "WHERE TreeID = " & treeID.ToString(), "")} ORDER BY FamilyValue")
        Try
            reader = cmd.ExecuteReader()
            While reader.Read()
                Dim code As String = ToStr(DataUtility.GetReaderValue(reader, "FamilyValue"))
                Dim rawText As String = ToStr(DataUtility.GetReaderValue(reader, "FamilyText"))
                Dim item As New DatabaseTreeItem(Me, code, rawText)
                allItems.Add(item.Code, item)
            End While
        Finally
            DataUtility.CloseReader(reader)
            cmd.Dispose()
        End Try
        isDirty = False
    End Sub

    ''' <summary>
    ''' Turns Nothing into "", so a missing column value gives an empty code or empty text.
    ''' </summary>
    Private Function ToStr(obj As Object) As String
        If obj IsNot Nothing Then
            Return obj.ToString()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' With _Tree set to Nothing, any later code or text change on the item throws when it calls
    ''' back into the tree.
    ''' </summary>
    Private Sub InvalidateItem(item As DatabaseTreeItem)
        If item IsNot Nothing Then
            item._Tree = Nothing
            item._ParentItem = Nothing
            item.SubItemsWritable.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Example with codes 1, 10, 101, 11, 2. 10 and 101 chain under 1 and 10. 11 walks up from 101
    ''' to 10 to 1 and lands under 1. 2 walks up past 1 and becomes a root. An item with an empty
    ''' code sorts first and is a prefix of every code, so the items whose walk reaches it end up
    ''' under it.
    ''' </summary>
    Private Sub RebuildTreeStructure()
        For Each item In allItems.Values
            If item IsNot Nothing Then
                item._ParentItem = Nothing
                item.SubItemsWritable.Clear()
            End If
        Next

        Dim allSortedKeys As New List(Of String)(allItems.Keys)
        allSortedKeys.Sort()
        Dim lastItemInChain As DatabaseTreeItem = Nothing
        For Each code In allSortedKeys
            Dim item = allItems(code)
            Dim parentItem = FindParentInChain(lastItemInChain, item)
            item._ParentItem = parentItem
            If parentItem IsNot Nothing Then parentItem.SubItemsWritable.Add(item)
            lastItemInChain = item
        Next

        ' The roots are added in dictionary order. DatabaseTreeItemList sorts them when they are
        ' read.
        _Items.Clear()
        For Each item In allItems.Values
            If item IsNot Nothing AndAlso item.ParentItem Is Nothing Then
                _Items.Add(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorting puts every prefix before its extensions, so the parent is the previous item or one
    ''' of its ancestors. The loop climbs that chain until a code prefixes item.Code, or returns
    ''' Nothing for a root.
    ''' </summary>
    Private Function FindParentInChain(lastItemInChain As DatabaseTreeItem, item As DatabaseTreeItem) As DatabaseTreeItem
        Do While lastItemInChain IsNot Nothing AndAlso Not item.Code.StartsWith(lastItemInChain.Code)
            lastItemInChain = lastItemInChain._ParentItem
        Loop
        Return lastItemInChain
    End Function

    ''' <summary>
    ''' Any IndexFields value not listed maps to Value, and ToInternalFormat maps back to
    ''' FamilyValue, so the pair round-trips only for the four listed members.
    ''' </summary>
    Protected Function FromInternalFormat(keyField As IndexFields) As DatabaseTreeKeyField
        Select Case keyField
            Case IndexFields.FamilyText
                Return DatabaseTreeKeyField.Text
            Case IndexFields.StartWith
                Return DatabaseTreeKeyField.StartWith
            Case IndexFields.Mask
                Return DatabaseTreeKeyField.Mask
            Case Else
                Return DatabaseTreeKeyField.Value
        End Select
    End Function

    Protected Function ToInternalFormat(keyField As DatabaseTreeKeyField) As IndexFields
        Select Case keyField
            Case DatabaseTreeKeyField.Text
                Return IndexFields.FamilyText
            Case DatabaseTreeKeyField.StartWith
                Return IndexFields.StartWith
            Case DatabaseTreeKeyField.Mask
                Return IndexFields.Mask
            Case Else
                Return IndexFields.FamilyValue
        End Select
    End Function

End Class
