''' <summary>
''' Holds one global variable's name, type, access mode and value.
''' </summary>
Public Class GlobalVariableInfo
    Public Property Name As String

    Public Property Type As GlobalVariableType

    Public Property Access As GlobalVariableAccess

    Public Property Value As Object

End Class
