' Command that turns one font style on or off across the wrapped range. A tag string picks the
' style and the checked flag gives the state. The undo text shows the tag after it passes through
' MyWbkViewUtility.TranslateTags.
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports SpreadsheetGear.Drawing.Color
Imports QDAPI
Public Class MyFontCommand
    Inherits MyCommandRange


    Private value As String
    Private tag As String
    Private checked As Boolean


    Public Sub New(ByVal range As IRange, ByVal tag As String, ByVal checked As Boolean)
        MyBase.New(range)
        Me.value = value
        Me.tag = tag
        Me.checked = checked
    End Sub

#Region "Spreadsheetgear Command"
    Public Overrides ReadOnly Property UndoText As String
        Get
            Return String.Format(My.Resources.Undo_Font, MyWbkViewUtility.TranslateTags(tag))
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        ' Tags are matched exactly against Bold, Italic, Strikeout and Underline. Any other tag
        ' changes nothing, yet Execute still returns True.
        Select Case tag
            Case "Bold"
                rng.Font.Bold = checked
            Case "Italic"
                rng.Font.Italic = checked
            Case "Strikeout"
                rng.Font.Strikethrough = checked
            Case "Underline"
                ' Underline is a style rather than a Boolean, so checked maps to Single and
                ' unchecked to None.
                If checked = True Then
                    rng.Font.Underline = UnderlineStyle.Single
                Else
                    rng.Font.Underline = UnderlineStyle.None
                End If

        End Select
        Return True

    End Function
#End Region

End Class
