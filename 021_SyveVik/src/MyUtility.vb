Public Class MyUtility
    'Si aucune ligne n'est retournée le champs clé peut être utilisé seul
    Public Shared Function ArticleCanUseReferenceOnlyIdentification(ByVal conMgr As LorsaTro.Data.ConnectionManager) As String
        ' Returns one duplicated, null or empty reference; no row means references alone identify
        ' articles.
        Dim value As Object = conMgr.ExecuteScalar("SELECT Reference FROM Articles GROUP BY Reference HAVING COUNT(*)>1 OR Reference is null OR Reference = ''", Nothing)
        If TypeOf value Is DBNull Then Return String.Empty
        Return CStr(value)
    End Function
End Class
