''' <summary>
''' Groups a sort column, a filter column and a list of filter strings into a key whose equality
''' compares the two column names and the filters joined by semicolons.
''' </summary>
Friend Structure ScrollingKey
    Public ReadOnly SortedColumnName As String
    Public ReadOnly FilterColumnName As String
    Public ReadOnly Filters As List(Of String)

    Public ReadOnly Property FilterString() As String
        Get
            ' Filters {"x","y"} gives "x;y"; a Nothing list makes String.Join throw.
            Return String.Join(";", CType(Filters, IEnumerable(Of String)))
        End Get
    End Property

    Public Sub New(sortedColumnName As String, filterColumnName As String, filters As List(Of String))
        Me.SortedColumnName = sortedColumnName
        Me.FilterColumnName = filterColumnName
        ' Only the list reference is stored, so later changes to the caller's list change this
        ' key's FilterString and equality.
        Me.Filters = filters
    End Sub

   Public Overrides Function Equals(obj As Object) As Boolean
       Dim other As ScrollingKey = CType(obj, ScrollingKey)
       ' Filters compare by joined text, so two separate lists holding the same items in the same
       ' order count as equal.
       Return (Me.SortedColumnName = other.SortedColumnName AndAlso Me.FilterColumnName = other.FilterColumnName AndAlso Me.FilterString = other.FilterString)
   End Function
End Structure
