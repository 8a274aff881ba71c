' Master side of a breakdown: the main field and the breakdown-by field given as strings, and the
' discrete-value fields, which are added, fetched and removed by their value string.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldMasterBreakdownInfo

    Property BreakdownMainField As String
    Property BreakdownByField As String

    ReadOnly Property BreakdownByDiscreteValues As IEnumerable(Of IWbsField)

    Property ShowMultipleFields As Boolean

    Function AddDiscreteValue(ByVal discreteValue As String) As IWbsField
    Function GetDiscreteValue(ByVal discreteValue As String) As IWbsField
    Sub RemoveDiscreteValue(ByVal discreteValue As String)

    Function Equals(ByVal obj As Object) As Boolean

End Interface
End Namespace
