' Records one failed check on a field: the constructor stores the message, the error kind, the
' field's numeric ID and an untyped extra payload, which are read-only from then on.
Namespace Ixdaza.CommonApi
    Public Class WbsFieldValidationError
        Public ReadOnly Property Text As String
        Public ReadOnly Property Kind As WbsFieldValidationErrorKind
        Public ReadOnly Property FieldNumericID As Integer
        Public ReadOnly Property Data As Object
        Public Sub New(text As String, kind As WbsFieldValidationErrorKind, fieldNumericID As Integer, data As Object)
            Me.Text = text
            Me.Kind = kind
            Me.FieldNumericID = fieldNumericID
            Me.Data = data
        End Sub
    End Class
End Namespace
