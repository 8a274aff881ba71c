''' <summary>
''' The exception thrown when the execution of a query failed
''' </summary>
Public Class ExecuteQueryFailedException
    Inherits ApplicationException

    ''' <summary>
    ''' Constructor 
    ''' </summary>
    ''' <param name="query">Query's string</param>
    ''' <param name="innerEx">Exception encountered during the execution of the query</param>
    Public Sub New(query As String,
                   innerEx As Exception)

        ' The full query text is placed in the message, so any literal values in it show up there
        ' too; the cause stays available through InnerException.
        MyBase.New(String.Concat("Execution of query '", query, "' failed."), innerEx)
    End Sub
End Class
