' Lists all fields, or finds one field by its mnemonic.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IFieldsRepository

    Function GetFields() As IEnumerable(Of IField)
    Function GetFieldByMnemonic(ByVal mnemonic As String) As IField

End Interface
End Namespace
