' Serializable wrapper around a single string, exposed through a read-write Value property.
Namespace Quick_Devis.NET
<Serializable()> _
Public Class clClipBoardFmt
    Private BoqImageStr As String

    Public Sub New(ByVal Boqimage As String)
        BoqImageStr = Boqimage
    End Sub

    Public Property Value() As String
        Get
            Return BoqImageStr
        End Get
        Set(ByVal value As String)
            BoqImageStr = value
        End Set
    End Property
End Class
End Namespace
