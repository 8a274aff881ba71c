Public Enum RestoreWhatOnCalculationChange
    ''' <summary>
    ''' OverwriteOldFactors is 0, the value an unset variable of this type holds.
    ''' </summary>
    OverwriteOldFactors = 0
    RestoreOldFactors = 1
    RestoreOldFormulas = 2
    ' Names the user API implementation (014) uses for these values.
    RestoreTotals = RestoreOldFactors
    ComputeAll = RestoreOldFormulas
End Enum
