' One discrete value of a breakdown, with the master IWbsField it belongs to.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldBreakdownDiscreteValue

    ReadOnly Property Value As String
    ReadOnly Property MasterBreakdownField As IWbsField

    Function Equals(ByVal obj As Object) As Boolean

End Interface
End Namespace
