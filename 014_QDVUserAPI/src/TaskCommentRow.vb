' Holds one comment row of a task: item, quantity, multilingual description and unit, and the
' description's formatting. It converts the row to and from BoQTaskImage. A new row starts with
' empty text and with formatting copied from a shared default. The default is built once, from the
' first buffer entry of a new BoQTaskImage. LoadFromBoQTaskImage fills an existing row in place.
' ConvertToBoQTaskImage builds an image from any ITaskCommentRow.
Imports Ixdaza.CommonApi.BlobManagement
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields

Friend Class TaskCommentRow
    Implements ITaskCommentRow

    Private Shared ReadOnly Property DefaultDescriptionFormatting As IWbsDescriptionFormatting
        Get
            ' Built on first use and then shared by every row created afterwards.
            If _DefaultDescriptionFormatting IsNot Nothing Then Return _DefaultDescriptionFormatting

            Dim boqComment As New BoQTaskImage
            ' Sized to one entry so that BoQTaskBuffer(0) exists to read from.
            boqComment.SetSize(1)
            Dim f As New WbsDescriptionFormatting
            f.LoadFromBoQTaskImage(boqComment.BoQTaskBuffer(0))

            _DefaultDescriptionFormatting = f

            Return _DefaultDescriptionFormatting
        End Get
    End Property

    Private Shared _DefaultDescriptionFormatting As IWbsDescriptionFormatting = Nothing

    Public Property Item As String Implements ITaskCommentRow.Item

    Public ReadOnly Property Description As MultilanguageString Implements ITaskCommentRow.Description
    Public ReadOnly Property Unit As MultilanguageString Implements ITaskCommentRow.Unit
    Public Property Quantity As String Implements ITaskCommentRow.Quantity

    Public ReadOnly Property DescriptionFormatting As IWbsDescriptionFormatting Implements ITaskCommentRow.DescriptionFormatting
        Get
            Return _DescriptionFormatting
        End Get
    End Property

    Private _DescriptionFormatting As WbsDescriptionFormatting

    Public Sub New()
        Me.Item = ""
        Me._Description = New MultilanguageString("")
        Me.Quantity = "" : Me._Unit = New MultilanguageString("")
        Me._DescriptionFormatting = New WbsDescriptionFormatting
        ' Copies values into this row's own formatting, so editing a row leaves the default
        ' unchanged. The Font object itself is shared by reference.
        DefaultDescriptionFormatting.CopyTo(Me.DescriptionFormatting)
    End Sub

    Friend Sub LoadFromBoQTaskImage(srcInfo As BoQTaskImage)
        Item = srcInfo.Item : Quantity = srcInfo.Quantity
        ' Description and Unit are read-only, so their contents are replaced through RawString and
        ' the same instances are kept.
        Description.RawString = srcInfo.Description : Unit.RawString = srcInfo.Unit

        ' Loads into the row's existing formatting object rather than replacing it.
        _DescriptionFormatting.LoadFromBoQTaskImage(srcInfo)
    End Sub

    ''' <summary>
    ''' The font size goes through CInt, which rounds: for example 9.75 points becomes 10, and 10.5
    ''' becomes 10 because halves round to even.
    ''' </summary>
    Friend Shared Function ConvertToBoQTaskImage(row As ITaskCommentRow) As BoQTaskImage
        Dim result As New BoQTaskImage With {
            .Item = row.Item,
            .Quantity = row.Quantity,
            .Description = row.Description.RawString, .Unit = row.Unit.RawString,
            .BackColor = row.DescriptionFormatting.BackgroundColor, .ForeColor = row.DescriptionFormatting.ForeColor,
            .Halign = row.DescriptionFormatting.HorizontalAlign, .Orientation = row.DescriptionFormatting.Orientation,
            .Valign = row.DescriptionFormatting.VerticalAlign, .WrapText = row.DescriptionFormatting.WrapText,
            .FontBold = row.DescriptionFormatting.Font.Bold, .FontItalic = row.DescriptionFormatting.Font.Italic,
            .FontStrikeThrough = row.DescriptionFormatting.Font.Strikeout, .FontUnderlined = row.DescriptionFormatting.Font.Underline,
            .FontName = row.DescriptionFormatting.Font.Name, .FontSize = CInt(row.DescriptionFormatting.Font.SizeInPoints)
        }

        Return result
    End Function
End Class
