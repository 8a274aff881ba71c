' Command that sets one font colour on the whole wrapped range. The System.Drawing colour given to
' the constructor is converted to a SpreadsheetGear colour when it is stored.
Imports SpreadsheetGear

Public Class MyForecolorCommand
    Inherits MyCommandRange


    Private FontColor As SpreadsheetGear.Drawing.Color
    Public Sub New(ByVal range As IRange,
                  color As System.Drawing.Color)
        MyBase.New(range)

        Me.FontColor = color

    End Sub

#Region "SpreadsheetGear Command"
    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_Color
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        ' Every cell gets the same colour; undo relies on the Values flag alone.
        rng.Font.Color = FontColor
        Return True
    End Function

#End Region

End Class
