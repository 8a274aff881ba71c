' Manages minutes fields and sets of fields: it can add, find, check, update and delete them, add
' special fields by kind, and show or hide fields in a columns view for a user scope. ApplyChanges
' is a separate call from the edits themselves.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IMinutesFieldManager

    ReadOnly Property Fields As IEnumerable(Of IMinutesField)
    ReadOnly Property SetsOfFields As IEnumerable(Of SetOfFieldsInformation)

    Function AddField(ByVal mnemonic As String, ByVal name As String) As IMinutesField
    Sub DeleteField(ByVal mnemonic As String)

    ''' <summary>
    ''' Reports its outcome as a Boolean. Deleting a set needs the same SetOfFieldType, while
    ''' GetSetOfFields and SetOfFieldsExists take only the mnemonic.
    ''' </summary>
    Function AddSetOfFields(ByVal mnemonic As String, ByVal name As String, ByVal type As SetOfFieldType) As Boolean

    Function UpdateSetOfFields(ByVal mnemonic As String, ByVal newSetInfo As SetOfFieldsInformation) As Boolean

    ' add special field
    Function AddSpecialField(ByVal fieldKind As SpecialFieldKind, Optional ByVal language As String = "", Optional ByVal progress As String = "") As IMinutesField

    Sub DeleteSetOfFields(ByVal mnemonic As String, ByVal Type As SetOfFieldType)
    Function GetField(ByVal mnemonic As String) As IMinutesField
    ''' <summary>
    ''' FieldExists and SetOfFieldsExists give a Boolean check that can be made before GetField or
    ''' GetSetOfFields.
    ''' </summary>
    Function FieldExists(ByVal mnemonic As String) As Boolean

    Function GetSetOfFields(ByVal mnemonic As String) As SetOfFieldsInformation
    Function SetOfFieldsExists(ByVal mnemonic As String) As Boolean

    ' bisogna fare la apply per tutti
    Sub ApplyChanges()

    ' helper functions
    ' make fields visible in columns view for a specified profile
    Sub MakeFieldsVisible(ByVal fields As IEnumerable(Of String), ByVal view As EstimateColumnsView, ByVal forUsers As FieldUserScope)
    ''' <summary>
    ''' Overload that also places the fields relative to referenceField, as set by fieldsPlacement.
    ''' </summary>
    Sub MakeFieldsVisible(ByVal fields As IEnumerable(Of String), ByVal view As EstimateColumnsView, ByVal forUsers As FieldUserScope, ByVal fieldsPlacement As FieldPlacementPosition, ByVal referenceField As String)

    ' make fields invisible in columns view for a specified profile
    Sub MakeFieldsInvisible(ByVal fields As IEnumerable(Of String), ByVal view As EstimateColumnsView, ByVal forUsers As FieldUserScope)

End Interface
End Namespace
