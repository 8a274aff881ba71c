' Obsolete extension of IQDVCell that adds mnemonic, parent, type, format and list-box data.
Imports Ixdaza.CommonApi

<Obsolete>
Public Interface IQDVField
    Inherits IQDVCell

    Property Mnemonic As String
    Property ParentName As String
    Property FieldType As Ixdaza.CommonApi.FieldFormat
    Property FieldFormat As String
    Property ListboxData As String
End Interface
