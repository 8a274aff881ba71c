''' <summary>
''' Application exception whose only constructor always sets a fixed "domain not accessible"
''' message.
''' </summary>
Public Class DomainNotAccessibleException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("Domain is not accessible.")
    End Sub
End Class
