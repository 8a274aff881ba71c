' Immutable name and image pair for a theme entry; both are set only through the constructor, so
' the String.Empty default applies only until it runs.
Namespace QDV
Public Class Theme
    Private ReadOnly _themeName As String = String.Empty
    Private ReadOnly _themeImage As Image

    Public Sub New(ByVal name As String, ByVal image As Image)
        _themeImage = image
        _themeName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _themeName
        End Get
    End Property

    Public ReadOnly Property Image() As Image
        Get
            Return _themeImage
        End Get
    End Property
End Class
End Namespace
