Imports System.Runtime.CompilerServices
Imports Ixdaza.UserApi

''' <summary>
''' Marks an exception with the user API error ID, under the "QdvExceptionID" key of its Data (as
''' the other members of the API do before throwing).
''' </summary>
Friend Module ExceptionExtensions

    <Extension>
    Friend Function AsQdvException(Of T As Exception)(ex As T, errorId As ErrorIDs) As T
        ex.Data.Add("QdvExceptionID", errorId)
        Return ex
    End Function

End Module
