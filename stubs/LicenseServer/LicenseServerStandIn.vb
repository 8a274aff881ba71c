' Stand-in for the licensor's licence server (tokens, borrowing, usage records): there is no
' such server here, so every request is refused.

''' <summary>
''' The licence server as seen by LicenseVersion. Every request is refused: no server information,
''' no token, no borrowing.
''' </summary>
Friend NotInheritable Class LicenseServerStandIn

    ''' <summary>
    ''' The answer of the server to one request.
    ''' </summary>
    Friend Class Answer
        Public Accepted As Boolean
        ''' <summary>
        ''' Set when the server refused this user rather than failing to answer.
        ''' </summary>
        Public UserNotAllowed As Boolean
        Public ServerID As String = ""
        Public ServerCode As String = ""
        Public ScanInterval As Integer
        Public MaxTokensOnServer As Integer
        Public MaxDurationInDays As Integer
        Public MaxMissingInDays As Integer
        Public ServerDate As Double
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Sends the request to the server at address; the answer is always a refusal that does not
    ''' blame the user (as when the server cannot be reached).
    ''' </summary>
    Friend Shared Function Request(address As String, requestName As String, data As String) As Answer
        Return New Answer With {.Accepted = False, .UserNotAllowed = False}
    End Function

End Class
