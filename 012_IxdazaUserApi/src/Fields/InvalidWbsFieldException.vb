' Exception for a WBS field that failed validation. Its message adds the validation result's text
' on a new line, and the result itself stays readable through ValidationResult.
Namespace Fields
    Public Class InvalidWbsFieldException
        Inherits System.Exception

        Public ReadOnly Property ValidationResult As IWbsFieldValidationResult


        Friend Sub New(validationResult As IWbsFieldValidationResult)
            MyBase.New("The WBS field is invalid." & GetValidationInfo(validationResult))

            Me.ValidationResult = validationResult
        End Sub


        Private Shared Function GetValidationInfo(validationResult As IWbsFieldValidationResult) As String
            ' A missing result adds nothing, so the message is just the fixed sentence.
            If validationResult Is Nothing Then
                Return ""
            Else
                Return vbNewLine & validationResult.ToString
            End If
        End Function

    End Class
End Namespace
