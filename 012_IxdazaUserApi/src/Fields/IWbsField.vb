' Definition of one Wbs field: identity and kind, names and subheader, formulas, totals, progress
' link, visibility, edit and display contexts, breakdown details and column formatting. NumericID,
' Kind and EditAllowed are read-only, while EditContext can be set. FieldDefinitionEquals compares
' this definition with another field's.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsField

    #Region "Common properties for all field kinds"

    ReadOnly Property NumericID As Integer
    ReadOnly Property Kind As WbsFieldKind

    Property Mnemonic As String
    Property FieldName As String
    ReadOnly Property FieldNameMultilingual As MultilanguageString
    Property SubHeader As String
    ReadOnly Property SubHeaderMultilingual As MultilanguageString

    Property Comment As String

    ''' <summary>
    ''' HasFormula is a separate flag from the ConditionalFormula and Formula strings, so it is set
    ''' apart from them.
    ''' </summary>
    Property HasFormula As Boolean
    Property ConditionalFormula As String
    Property Formula As String

    Property ShowInTotals As FieldShowInTotalsKind

    Property ReturnValueToQuantityOfEstimate As Boolean
    Property ReturnValueToQuantityOfProgress As Boolean

    Property ProgressField As String
    Property ProgressStatement As Integer

    Property VisibleInEstimate As Boolean
    Property VisibleInProgress As Boolean

    ReadOnly Property EditAllowed As Boolean
    Property EditContext As WbsFieldAllowedContext

    Property DisplayContext As WbsFieldAllowedContext

    ReadOnly Property IsTotalField As Boolean
    ReadOnly Property IsMulticolumnBreakdownMasterField As Boolean
    ''' <summary>
    ''' BreakdownInfo holds the master and discrete-value details. IsMulticolumnBreakdownMasterField
    ''' is a read-only flag kept apart from it.
    ''' </summary>
    ReadOnly Property BreakdownInfo As IWbsFieldBreakdownInfo

    #End Region

    #Region "Formatting"

    ReadOnly Property Formatting As IColumnFormatting

    #End Region

    #Region "FieldKind = Text, Long Text or Dropdown list"

    Property DataType As WbsFieldDataType

    #End Region

    Function FieldDefinitionEquals(otherField As IWbsField) As Boolean

End Interface
End Namespace
