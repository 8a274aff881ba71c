''' <summary>
''' An item of a list or combo box: Name is shown, Value is what the item stands for.
''' </summary>
Public Class NameValuePair(Of TName, TValue)
    Public Property Name As TName
    Public Property Value As TValue

    Public Sub New(name As TName, value As TValue)
        Me.Name = name
        Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
        Return If(Name Is Nothing, "", Name.ToString())
    End Function
End Class

''' <summary>
''' A text shown for an integer value (for example an enumeration member).
''' </summary>
Public Class StringIntegerPair
    Inherits NameValuePair(Of String, Integer)

    Public Sub New(name As String, value As Integer)
        MyBase.New(name, value)
    End Sub
End Class
