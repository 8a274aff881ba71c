''' <summary>
''' Holds assembly-internal query text selecting all columns of rules rows where internalindex is 1.
''' </summary>
Friend Class SQL
    Friend Const RULES As String = "SELECT * FROM rules WHERE internalindex = 1"
End Class
