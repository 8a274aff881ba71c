Namespace DistributionCurves
Public Enum DistributionCurveDisplayMode
    ''' <summary>
    ''' Line is 0, the value an unset variable of this type holds.
    ''' </summary>
    Line = 0
    Curve = 1
End Enum
End Namespace
