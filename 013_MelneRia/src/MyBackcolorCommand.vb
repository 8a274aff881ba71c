' Command that fills the whole wrapped range with one background colour. The manager runs it, so
' it can be undone. The System.Drawing colour given to the constructor is converted to a
' SpreadsheetGear colour when it is stored. Execute then assigns it.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Public Class MyBackcolorCommand
    Inherits MyCommandRange


    Private FillColor As SpreadsheetGear.Drawing.Color
    Public Sub New(ByVal range As IRange,
                  color As System.Drawing.Color)
        MyBase.New(range)

        Me.FillColor = color
    End Sub

#Region "Spreadsheetgear Command"
    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_BackgroundColor
        End Get
    End Property

    ''' <summary>
    ''' Only the Values undo flag is asked for, with no Recalc, unlike the merge and format-cells
    ''' commands.
    ''' </summary>
    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Interior.Color = FillColor
        Return True
    End Function

#End Region

End Class
