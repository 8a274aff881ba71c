' Breakdown details of a field: kind, unit and totals flags, the master breakdown, the discrete
' value, and GetMasterField for the master.
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsFieldBreakdownInfo

    ReadOnly Property Kind As WbsBreakdownFieldKind

    Property UseUnit As Boolean
    Property ShowTotals As Boolean

    ReadOnly Property MasterBreakdown As IWbsFieldMasterBreakdownInfo
    ReadOnly Property DiscreteValue As IWbsFieldBreakdownDiscreteValue

    Function GetMasterField() As IWbsField

    Function Equals(ByVal obj As Object) As Boolean

End Interface
End Namespace
