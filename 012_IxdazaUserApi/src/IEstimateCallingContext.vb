''' <summary>
''' Description of a calling context with a reference to an estimate.
''' </summary>
Public Interface IEstimateCallingContext
    Inherits ICallingContext

    ''' <summary>
    ''' Gets a reference to the active estimate.
    ''' </summary>
    ''' <returns>The active estimate or Nothing</returns>
    ReadOnly Property Estimate As IEstimate

    ReadOnly Property ManagementDbInfo As ManagementDbContextInfo
End Interface
