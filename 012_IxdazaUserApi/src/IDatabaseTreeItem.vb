#Region "IDatabaseTree"


''' <summary>
''' Represents an item in a tree of database items
''' </summary>
Public Interface IDatabaseTreeItem

    ''' <summary>
    ''' Retrieves a reference to the tree to which this item belongs
    ''' </summary>
    ''' <value>A IDatabaseTree object</value>
    ReadOnly Property Tree As IDatabaseTree

    ''' <summary>
    ''' Retrieves or sets the code of the item
    ''' </summary>
    ''' <value>A string containing the new code</value>
    ''' <returns>A string containing the item code</returns>
    Property Code As String

    ''' <summary>
    ''' Gets a reference to the parent item of this item
    ''' </summary>
    ''' <value>A IDatabaseTreeItem object or Nothing in case the item is at root level</value>
    ReadOnly Property ParentItem As IDatabaseTreeItem

    ''' <summary>
    ''' Retrieves a collection of items that are subitems of this item
    ''' </summary>
    ''' <returns>A IList(Of IDatabaseTreeItem) object</returns>
    ReadOnly Property SubItems As IReadOnlyList(Of IDatabaseTreeItem)

    ''' <summary>
    ''' Gets the item multi-language text
    ''' </summary>
    ''' <value>A <see cref="MultilanguageString"/> object</value>
    ReadOnly Property Text As MultilanguageString

    ''' <summary>
    ''' All three text members are obsolete in favour of the Text MultilanguageString property.
    ''' </summary>
    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Function GetText(ByVal locale As String) As String ' Obtains the text of the item in the provided locale
    ''' <summary>
    ''' Argument order is the text first, then the locale.
    ''' </summary>
    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Sub SetText(ByVal text As String, ByVal locale As String) ' Sets the text of the item in the provided locale
    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Sub ClearText() ' Clears the text of the item

End Interface

#End Region
