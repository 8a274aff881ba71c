' Holds the formatting of a description cell: alignment, colours, wrapping, orientation and a
' System.Drawing Font. CopyTo copies every property to another IWbsDescriptionFormatting.
' Interface callers reach it through a private explicit implementation. LoadFromBoQTaskImage fills
' the properties from an image and combines its four font flags into one FontStyle.
Imports System.Drawing
Imports Ixdaza.CommonApi.BlobManagement
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi.Fields

Friend Class WbsDescriptionFormatting
    Implements IWbsDescriptionFormatting

    Public Property HorizontalAlign As ColumnHalign Implements IWbsDescriptionFormatting.HorizontalAlign

    Public Property VerticalAlign As ColumnValign Implements IWbsDescriptionFormatting.VerticalAlign

    Public Property ForeColor As Color Implements IWbsDescriptionFormatting.ForeColor

    Public Property BackgroundColor As Color Implements IWbsDescriptionFormatting.BackgroundColor

    Public Property WrapText As Boolean Implements IWbsDescriptionFormatting.WrapText

    Public Property Orientation As Integer Implements IWbsDescriptionFormatting.Orientation

    Public Property Font As Font Implements IWbsDescriptionFormatting.Font

    ''' <summary>
    ''' The Font is assigned by reference, so source and destination end up holding the same Font
    ''' instance.
    ''' </summary>
    Protected Sub CopyTo(destFormatting As IWbsDescriptionFormatting)
        destFormatting.Font = Font
        destFormatting.BackgroundColor = BackgroundColor
        destFormatting.ForeColor = ForeColor
        destFormatting.HorizontalAlign = HorizontalAlign
        destFormatting.Orientation = Orientation
        destFormatting.VerticalAlign = VerticalAlign
        destFormatting.WrapText = WrapText
    End Sub

    ''' <summary>
    ''' Explicit interface member that forwards to the protected CopyTo; callers outside the class
    ''' use this path.
    ''' </summary>
    Private Sub IWbsDescriptionFormatting_CopyTo(destFormatting As IWbsDescriptionFormatting) Implements IWbsDescriptionFormatting.CopyTo
        Me.CopyTo(destFormatting)
    End Sub

    Friend Sub LoadFromBoQTaskImage(srcInfo As BoQTaskImage)
        BackgroundColor = srcInfo.BackColor : ForeColor = srcInfo.ForeColor
        HorizontalAlign = srcInfo.Halign : Orientation = srcInfo.Orientation
        VerticalAlign = srcInfo.Valign : WrapText = srcInfo.WrapText

        ' Example: bold and underlined give Bold Or Underline; with no flags set the style stays
        ' Regular.
        Dim style As FontStyle = FontStyle.Regular
        If srcInfo.FontBold Then style = style Or FontStyle.Bold
        If srcInfo.FontItalic Then style = style Or FontStyle.Italic
        If srcInfo.FontStrikeThrough Then style = style Or FontStyle.Strikeout
        If srcInfo.FontUnderlined Then style = style Or FontStyle.Underline
        ' A new Font on every load, sized in points. The System.Drawing Font constructor rejects a
        ' size of zero or less.
        Font = New Font(srcInfo.FontName, srcInfo.FontSize, style, GraphicsUnit.Point)
    End Sub
End Class
