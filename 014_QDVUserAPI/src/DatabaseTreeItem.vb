' Represents one node of a DatabaseTree: a code, a multilanguage text, and parent and child links
' that the owning tree sets directly through the Friend fields. Changing Code, or changing the
' RawString of Text, calls back into the tree, which writes the change to the database and, for a
' code, re-keys the item and rebuilds the structure. Once the tree has invalidated the item, _Tree
' is Nothing and those callbacks throw.
Imports Ixdaza.UserApi
Imports LorsaTro.Data

Friend Class DatabaseTreeItem
    Implements IDatabaseTreeItem

    ''' <summary>
    ''' Set to Nothing by the tree when the item is removed or the tree reloads.
    ''' </summary>
    Friend _Tree As DatabaseTree

    Public ReadOnly Property Tree As IDatabaseTree Implements IDatabaseTreeItem.Tree
        Get
            Return _Tree
        End Get
    End Property

    Private _Code As String = ""
    Friend _ParentItem As DatabaseTreeItem = Nothing
    ReadOnly _SubItems As New DatabaseTreeItemList

    Public Property Code As String Implements IDatabaseTreeItem.Code
        Set(value As String)
            ' VB string comparison treats Nothing like "", so assigning Nothing to an empty code
            ' does nothing. Otherwise it is stored as "".
            If value <> _Code Then
                Dim oldCode As String = _Code
                _Code = If(value, "")
                ' _Code must already hold the new value here, because the tree finds the old key
                ' by scanning for this instance. A refused code (one already in use) puts the old
                ' code back.
                Try
                    _Tree.OnItemModified(Me, DatabaseTree.ItemModificationKind.Code)
                Catch
                    _Code = oldCode
                    Throw
                End Try
            End If
        End Set
        Get
            Return _Code
        End Get
    End Property

    ReadOnly Property ParentItem As IDatabaseTreeItem Implements IDatabaseTreeItem.ParentItem
        Get
            Return _ParentItem
        End Get
    End Property

    Public ReadOnly Property SubItems As IReadOnlyList(Of IDatabaseTreeItem) Implements IDatabaseTreeItem.SubItems
        Get
            Return _SubItems
        End Get
    End Property

    ''' <summary>
    ''' The same instance as SubItems, given with its concrete type so the tree can clear it and add
    ''' children.
    ''' </summary>
    Public ReadOnly Property SubItemsWritable As DatabaseTreeItemList
        Get
            Return _SubItems
        End Get
    End Property

    Private _Text As MultilanguageString
    ReadOnly Property Text As MultilanguageString Implements IDatabaseTreeItem.Text
        Get
            Return _Text
        End Get
    End Property

    ''' <summary>
    ''' The code is stored as given, without the Nothing-to-"" conversion the Code setter does.
    ''' </summary>
    Friend Sub New(tree As DatabaseTree, code As String, rawText As String)
        _Tree = tree
        _Code = code
        _Text = New MultilanguageString(rawText)
        AddHandler Text.PropertyChanged, AddressOf Text_PropertyChanged
    End Sub

    Private Sub Text_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only RawString notifications are written back to the database. Other property changes
        ' are ignored.
        If e.PropertyName = "RawString" Then
            _Tree.OnItemModified(Me, DatabaseTree.ItemModificationKind.Text)
        End If
    End Sub

#Region "Deprecated members"

    ''' <summary>
    ''' The deprecated members only forward to Text, so any RawString change they cause is written
    ''' back through Text_PropertyChanged.
    ''' </summary>
    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Public Sub SetText(text As String, locale As String) Implements IDatabaseTreeItem.SetText
        Me.Text.SetText(text, locale)
    End Sub

    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Public Sub ClearText() Implements IDatabaseTreeItem.ClearText
        Text.Clear()
    End Sub

    <Obsolete("Use IDatabaseTreeItem.Text property instead.")>
    Public Function GetText(locale As String) As String Implements IDatabaseTreeItem.GetText
        Return Text.GetText(locale)
    End Function

#End Region

End Class
