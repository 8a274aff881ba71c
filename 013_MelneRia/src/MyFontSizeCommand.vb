' Command that sets one font size on the wrapped range and writes the size into the Undo_Fontsize
' text shown for undo.
Imports SpreadsheetGear
Public Class MyFontSizeCommand
    Inherits MyCommandRange

    Private FontSize As Double

    Public Sub New(ByVal range As IRange, FontSize As Double)
        MyBase.New(range)

        Me.FontSize = FontSize


    End Sub

#Region "SpreadsheetGear Command"
    Public Overrides ReadOnly Property UndoText As String
        Get
            ' String.Format uses the current culture, so a size of 10.5 may be shown as "10,5".
            Return String.Format(My.Resources.Undo_Fontsize, FontSize)
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.Font.Size = FontSize
        Return True
    End Function

#End Region
End Class
