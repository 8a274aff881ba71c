' Read-only view of one field: its mnemonic, and its own and parent names, each as a string and as
' a MultilanguageString.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IField

    ReadOnly Property Mnemonic As String
    ReadOnly Property FieldName As String
    ReadOnly Property FieldNameMultilingual As MultilanguageString

    ReadOnly Property ParentName As String
    ReadOnly Property ParentNameMultilingual As MultilanguageString

End Interface
End Namespace
