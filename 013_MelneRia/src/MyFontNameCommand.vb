' Command that sets one font name on the whole wrapped range and puts that name into the Undo_Font
' text, the resource MyFontCommand also uses.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Public Class MyFontNameCommand
    Inherits MyCommandRange


    Private FontName As String

    Public Sub New(ByVal range As IRange,
                  FontName As String)
        MyBase.New(range)

        Me.FontName = FontName

    End Sub

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return String.Format(My.Resources.Undo_Font, FontName)
        End Get
    End Property

    ''' <summary>
    ''' Only the Values undo flag is asked for, as with the other single-attribute commands.
    ''' </summary>
    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Font.Name = FontName
        Return True
    End Function

End Class
