' Holds the Wbs fields: reload, list and find them, add, update and delete them, create new
' instances by kind, fill in default contexts, names and subheaders, evaluate localized formulas
' and import fields from another repository. Its Validator checks fields before they are stored.
Imports System.Collections.Generic
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldsRepository

    ReadOnly Property Validator As IWbsFieldValidator

    Sub Reload()

    #Region "Repository access"

    ''' <summary>
    ''' Two separate listings, GetAllFields and GetFields; ReservedVirtualFields is a third set of
    ''' fields.
    ''' </summary>
    Function GetAllFields() As IEnumerable(Of IWbsField)
    Function GetFields() As IEnumerable(Of IWbsField)
    Function GetField(ByVal fieldNumericID As Integer) As IWbsField
    Function GetFieldByMnemonic(ByVal mnemonic As String) As IWbsField

    #End Region

    #Region "Add / Update / Delete WbsField (and save)"

    Sub AddField(ByVal field As IWbsField)
    Sub UpdateField(ByVal field As IWbsField, ByVal onlyFormatting As Boolean)

    ''' <summary>
    ''' Takes a map from one mnemonic string to another and reports the outcome as a Boolean.
    ''' </summary>
    Function UpdateWithChangedMnemonics(changedMenmonics As IDictionary(Of String, String)) As Boolean

    ''' <summary>
    ''' Deletion goes by NumericID, while fields can also be looked up by mnemonic.
    ''' </summary>
    Sub DeleteField(ByVal fieldNumericID As Integer)

    Sub RepaintWbsWithChanges()

    #End Region

    #Region "Creating a new WbsField"

    Function CreateFieldInstance(ByVal fieldKind As WbsFieldKind, ByVal mnemonic As String) As IWbsField

    #End Region

    #Region "Field specific informations (and helper methods)"

    Function IsColumnVisible(ByVal field As IWbsField) As Boolean

    Function IsFieldAvailableToAdmin(ByVal field As IWbsField) As Boolean
    Function GetReferencedFieldOfProgressField(ByVal progressField As IWbsField) As IWbsField

    #End Region

    #Region "Default values"

    Sub SetFieldDefaultAllowedContexts(field As IWbsField)

    Sub SetFieldDefaultNameAndSubheader(field As IWbsField, availableFields As IEnumerable(Of IWbsField), multiLang As Boolean)

    #End Region

    Function EvaluateLocalizedFormula(ByVal formula As String) As String

    Sub ImportWbsFieldsFromRepository(sourceRepository As IWbsFieldsRepository)

    ReadOnly Property ReservedVirtualFields As IEnumerable(Of IWbsField)
End Interface
End Namespace
