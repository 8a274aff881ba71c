#Region "IDatabaseTree"


''' <summary>
''' Represents a tree of database items
''' </summary>
Public Interface IDatabaseTree

    ''' <summary>
    ''' Specifies whether items codes should be hidden or not
    ''' </summary>
    ''' <returns>When True indicates that the tree is hiding items codes</returns>
    ''' <value>True to hide items codes, False otherwise</value>
    Property HideCode As Boolean ' Whether the tree should hide codes or not

    ''' <summary>
    ''' Indicates what key field is used for the tree items
    ''' </summary>
    ''' <returns>When returning DatabaseTreeKeyField.Code, the Code property must be used to set items, otherwise the Text property</returns>
    ''' <value>DatabaseTreeKeyField.Code or DatabaseTreeKeyField.Text</value>
    Property KeyField As DatabaseTreeKeyField

    ''' <summary>
    ''' Retrieves a collection of all items of the tree
    ''' </summary>
    ''' <returns>A IList(Of IDatabaseTreeItem) object</returns>
    ReadOnly Property Items As IReadOnlyList(Of IDatabaseTreeItem)

    ''' <summary>
    ''' AddItem, GetItem and RemoveItem all take a code. Per KeyField, the Code property is the
    ''' one used to set items only when KeyField is Code.
    ''' </summary>
    Function AddItem(code As String) As IDatabaseTreeItem    ' Inserts at root level a new item with the provided code and returns a reference to it
    ''' <summary>
    ''' Test the result against Nothing before using it.
    ''' </summary>
    Function GetItem(code As String) As IDatabaseTreeItem    ' Returns a reference to a tree item with the provided code; returns Nothing when no item matches the code
    Function RemoveItem(code As String) As Boolean           ' Removes the item with the specified code and returns a boolean specifying success
End Interface

#End Region
