' Command that enters text into the wrapped range and rolls the entry back when the cells' data
' validation rejects it. Execute saves the old content only if validation exists, then writes the
' new text and checks the validation result. On failure it restores the old content, sets
' HasValidationProblem and returns False.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Public Class MyEditCommand
    Inherits MyCommandRange


    Private value As String
    ''' <summary>
    ''' Set only by a failed Execute and never cleared, so callers read it after running the
    ''' command.
    ''' </summary>
    Private ValidationProblem As Boolean = False

    Public ReadOnly Property HasValidationProblem As Boolean
        Get
            Return ValidationProblem
        End Get
    End Property

    Public Sub New(ByVal range As IRange,
                   value As String)

        MyBase.New(range)
        Me.value = value

    End Sub

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return String.Format(My.Resources.Undo_Entry, value)
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Formulas Or Commands.CommandRangeUndoFlags.Recalc
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        Dim old_value As Object = Nothing
        Dim old_formula As String = ""
        ' Old content is captured only for validated ranges, because only they can be rolled back.
        If rng.HasValidation = True Then
            old_value = rng.Value
            old_formula = rng.Formula
        End If

        ' Text starting with "=" goes in as a formula and anything else as a value; for example
        ' "=A1*2" versus "12".
        If value.StartsWith("=") Then
            rng.Formula = value
        Else
            rng.Value = value
        End If

        If rng.HasValidation = True AndAlso rng.Validation.Value = False Then
            ' The old content is put back as a formula if it was one, otherwise as the saved
            ' value.
            If old_formula.StartsWith("=") Then
                rng.Formula = old_formula
            Else
                rng.Value = old_value

            End If

            ValidationProblem = True
            Return False
        Else
            Return True
        End If

    End Function

End Class
