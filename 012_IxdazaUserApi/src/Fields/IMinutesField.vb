' Editable definition of one minutes field: names, comment, column type, list box data, formulas,
' totals, replacement, default value, update and uniqueness rules, progress link, group and set
' copy rules, visibility and allowed views. The mnemonic is read-only, while the other settings
' can be changed.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IMinutesField

    ' general
    ReadOnly Property Mnemonic As String

    ''' <summary>
    ''' FieldName and ParentName can be set, but their MultilanguageString forms are read-only.
    ''' </summary>
    Property FieldName As String
    ReadOnly Property FieldNameMultilingual As MultilanguageString

    Property ParentName As String
    ReadOnly Property ParentNameMultilingual As MultilanguageString

    Property Comment As String

    Property ColumnType As FieldColumnType

    Property ListBoxData As String

    Property ConditionalFormula As String
    Property Formula As String

    Property ShowInTotals As FieldShowInTotalsKind

    Property ReplacementField As String

    ' default value
    Property DefaultValue As String
    Property ShowDefaultValue As Boolean

    Property PartOf As FieldIsPartOfKind

    Property IgnoreFromDatabaseOfEstimate As Boolean

    Property ReplaceWhenUpdating As FieldReplaceWhenUpdatingKind

    Property UniqueField As Boolean

    ''' <summary>
    ''' Links to a progress field given by name, with ProgressStatement held as an Integer.
    ''' </summary>
    Property ProgressField As String
    Property ProgressStatement As Integer

    ' show field only in the specified group row
    Property ShowRowsGrouped As FieldShowRowsGroupedKind
    Property SpecialFormula As String
    Property CopyInsideGroup As Boolean
    Property CopyInsideSet As Boolean

    ' visible in user interface
    Property VisibleInEstimate As Boolean
    Property VisibleInProgress As Boolean

    ''' <summary>
    ''' Two separate settings: Allowed takes a FieldAllowedView, EntryAllowed a
    ''' FieldEntryAllowedView.
    ''' </summary>
    Property Allowed As FieldAllowedView
    Property EntryAllowed As FieldEntryAllowedView

    Property ForNomenclaturesOnly As Boolean

    Property DifferentiatorForArticles As Boolean

    Property SharedField As Boolean

End Interface
End Namespace
