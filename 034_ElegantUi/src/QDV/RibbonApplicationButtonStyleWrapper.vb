' Pairs a ribbon application button style value with a preview image so the pair can be listed in
' a control, with ToString giving its display text.
Namespace QDV
' Класс для обертки элементов перечисления ApplicationButtonStyle
' переопределяет ToString
Public Class RibbonApplicationButtonStyleWrapper
    Public Sub New(ByVal element As RibbonApplicationButtonStyle, ByVal image As Image)
        _applicationButtonStyleElement = element
        _innerImage = image
    End Sub

    Private ReadOnly _applicationButtonStyleElement As RibbonApplicationButtonStyle

    Private ReadOnly _innerImage As Image
    Public ReadOnly Property ApplicationButtonStyleElement() As RibbonApplicationButtonStyle
        Get
            Return _applicationButtonStyleElement
        End Get
    End Property

    ''' <summary>
    ''' Removes every occurrence of Office2010 from the enum member name; names without it come back
    ''' unchanged.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ApplicationButtonStyleElement.ToString().Replace("Office2010", "")
    End Function

    Public ReadOnly Property Image() As Image
        Get
            Return _innerImage
        End Get
    End Property
End Class
End Namespace
