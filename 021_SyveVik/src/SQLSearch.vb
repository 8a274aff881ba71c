''' <summary>
''' Holds a search field name and value and a sort field name and value as four public strings with
''' no behavior.
''' </summary>
Friend Class SQLSearch
    Public SearchFieldName As String
    Public SearchValue As String
    Public SortFieldName As String
    Public SortValue As String

End Class
