''' <summary>
''' API exception with an optional integer Id. Id stays -1 when only a message is given; otherwise
''' it holds the passed value.
''' </summary>
Public Class IxdazaApiException
    Inherits Exception

    Public ReadOnly Property Id As Integer = -1


    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, id As Integer)
        MyBase.New(message)

        Me.Id = id
    End Sub

    Public Sub New(message As String, id As Integer, innerException As Exception)
        MyBase.New(message, innerException)

        Me.Id = id
    End Sub

End Class
