''' <summary>
''' Thrown by ActiveDirectory when the Windows domain cannot be reached.
''' </summary>
Public Class DomainNotAccessibleException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("Domain is not accessible.")
    End Sub

    Public Sub New(innerException As Exception)
        MyBase.New("Domain is not accessible.", innerException)
    End Sub
End Class
