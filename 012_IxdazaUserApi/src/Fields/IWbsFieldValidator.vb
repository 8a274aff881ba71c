' Validates a field on its own or against availableFields, and returns an
' IWbsFieldValidationResult in both cases.
Imports System.Collections.Generic
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldValidator

    Function Validate(ByVal field As IWbsField) As IWbsFieldValidationResult
    Function Validate(ByVal field As IWbsField, ByVal availableFields As IEnumerable(Of IWbsField)) As IWbsFieldValidationResult

End Interface

End Namespace
