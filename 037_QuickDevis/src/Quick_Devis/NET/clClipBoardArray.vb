' Pairs a byte array with a file name in a serializable object; the constructor sets both, and
' read-only properties return them unchanged.
Namespace Quick_Devis.NET
<Serializable()>
Public Class clClipBoardArray
    Private ByteArray() As Byte

    Private _FileName As String

    Public Sub New(ByVal blob() As Byte, ByVal FileName As String)
        ' Only the array reference is stored, so later changes to the caller's array also show
        ' through blob.
        Me.ByteArray = blob

        _FileName = FileName
    End Sub

    Public ReadOnly Property blob() As Byte()
        Get
            Return Me.ByteArray
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property
End Class
End Namespace
