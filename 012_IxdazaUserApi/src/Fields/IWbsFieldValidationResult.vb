' Result of validating one field: the field itself, whether it is valid, and its errors.
Imports System.Collections.Generic
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldValidationResult

    ReadOnly Property Field As IWbsField
    ReadOnly Property IsValid As Boolean
    ReadOnly Property Errors As IEnumerable(Of WbsFieldValidationError)

End Interface

End Namespace
