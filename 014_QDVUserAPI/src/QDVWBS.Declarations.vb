Imports Ixdaza.UserApi

''' <summary>
''' The state a version of the estimate (QDVWBS) works on: the estimate it belongs to, the two
''' special minutes (database of the estimate, overhead costs) and the legacy enumerations of its
''' members.
''' </summary>
Partial Public Class QDVWBS

    Private _CallingQDVEstimate As QDVEstimate
    Private _DatabaseOfEstimateMinuteTask As ITask
    Private _OverheadCostsMinuteTask As ITask

    ''' <summary>
    ''' The estimate of the API under the version (set through _underlyingEstimate).
    ''' </summary>
    Private underlyingEstimate As QDAPI.Estimate

    ''' <summary>
    ''' Where a value is read or written for a branch (same names as Ixdaza.UserApi.PositionInWbsBranch).
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.PositionInWbsBranch instead.")>
    Public Enum WhereInWBSBranches
        Auto
        Top
        Bottom
    End Enum

    ''' <summary>
    ''' How a minute value is compared (same names as Ixdaza.UserApi.WhereConditionType).
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.WhereConditionType instead.")>
    Public Enum WhereTypeEnum
        Equal = 1
        Contains = 2
        StartsWith = 3
        EndsWith = 4
        Differs = 5
    End Enum

End Class
