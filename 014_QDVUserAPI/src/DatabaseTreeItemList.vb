' Holds a list of tree items sorted by Code, sorting lazily. Add, Insert and the indexer setter
' only mark the list as unsorted, and the indexer getter, CopyTo, IndexOf and enumeration sort
' before reading. Count, Contains, Remove, RemoveAt and Clear do not depend on order and do not
' sort. The position given to Insert or the setter therefore lasts only until the next read that
' sorts.
Imports Ixdaza.UserApi

Friend Class DatabaseTreeItemList
    Implements IList(Of IDatabaseTreeItem), IReadOnlyList(Of IDatabaseTreeItem)

    Dim innerList As New List(Of IDatabaseTreeItem)
    ''' <summary>
    ''' Set by every operation that can break the order. Cleared only after a sort.
    ''' </summary>
    Dim anyItemAddedSinceLastSort As Boolean = False

    Private Class TreeItemComparer
        Implements IComparer(Of IDatabaseTreeItem)

        Public Function Compare(x As IDatabaseTreeItem, y As IDatabaseTreeItem) As Integer Implements IComparer(Of IDatabaseTreeItem).Compare
            ' Uses culture-sensitive String.CompareTo. A Nothing Code on x throws, so items built
            ' with a Nothing code cannot be sorted here.
            Return x.Code.CompareTo(y.Code)
        End Function
    End Class

    Dim comparer As New TreeItemComparer

    Public Sub New()

    End Sub

    Public Property Item(index As Integer) As IDatabaseTreeItem Implements IList(Of IDatabaseTreeItem).Item, IReadOnlyList(Of IDatabaseTreeItem).Item
        Get
            SortIfNeeded()
            Return innerList(index)
        End Get
        Set(ByVal value As IDatabaseTreeItem)
            innerList(index) = value
            anyItemAddedSinceLastSort = True
        End Set
    End Property

    Public ReadOnly Property Count As Integer Implements IList(Of IDatabaseTreeItem).Count, IReadOnlyList(Of IDatabaseTreeItem).Count
        Get
            Return innerList.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements IList(Of IDatabaseTreeItem).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub Insert(index As Integer, item As IDatabaseTreeItem) Implements IList(Of IDatabaseTreeItem).Insert
        innerList.Insert(index, item)
        anyItemAddedSinceLastSort = True
    End Sub

    Public Sub RemoveAt(index As Integer) Implements IList(Of IDatabaseTreeItem).RemoveAt
        innerList.RemoveAt(index)
    End Sub

    Public Sub Add(item As IDatabaseTreeItem) Implements IList(Of IDatabaseTreeItem).Add
        innerList.Add(item)
        anyItemAddedSinceLastSort = True
    End Sub

    Public Sub Clear() Implements IList(Of IDatabaseTreeItem).Clear
        innerList.Clear()
    End Sub

    Public Sub CopyTo(array() As IDatabaseTreeItem, arrayIndex As Integer) Implements IList(Of IDatabaseTreeItem).CopyTo
        SortIfNeeded()
        innerList.CopyTo(array, arrayIndex)
    End Sub

    Public Function IndexOf(item As IDatabaseTreeItem) As Integer Implements IList(Of IDatabaseTreeItem).IndexOf
        SortIfNeeded()
        Return innerList.IndexOf(item)
    End Function

    Public Function Contains(item As IDatabaseTreeItem) As Boolean Implements IList(Of IDatabaseTreeItem).Contains
        Return innerList.Contains(item)
    End Function

    Public Function Remove(item As IDatabaseTreeItem) As Boolean Implements IList(Of IDatabaseTreeItem).Remove
        Return innerList.Remove(item)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of IDatabaseTreeItem) Implements IReadOnlyList(Of IDatabaseTreeItem).GetEnumerator
        SortIfNeeded()
        Return innerList.GetEnumerator()
    End Function

    ''' <summary>
    ''' Non-generic enumeration goes through the generic enumerator, so it is sorted as well.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Private Sub SortIfNeeded()
        If anyItemAddedSinceLastSort Then
            ' List.Sort is not stable, so items with equal codes may swap places between sorts.
            innerList.Sort(comparer)
            anyItemAddedSinceLastSort = False
        End If
    End Sub
End Class
