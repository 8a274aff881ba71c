' Command that applies one horizontal alignment to the wrapped range and puts the alignment's enum
' name into the Undo_Alignment text.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Public Class MyHorAlignCommand
    Inherits MyCommandRange


    Private Alignment As HAlign
    Public Sub New(ByVal range As IRange,
                  Horalign As HAlign)

        MyBase.New(range)

        Me.Alignment = Horalign

    End Sub
#Region "SpreadsheetGear Command"

    Public Overrides ReadOnly Property UndoText As String
        Get
            ' ToString gives the enum member name, such as Center, not a translated label.
            Return String.Format(My.Resources.Undo_Alignment, Alignment.ToString)
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Values
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        rng.HorizontalAlignment = Alignment
        Return True
    End Function

#End Region


End Class
