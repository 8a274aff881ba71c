Namespace DistributionCurves
Public Enum DistributionCurveDisplayMode
    ''' <summary>
    ''' Line is 0, the value an unset variable of this type holds.
    ''' </summary>
    Line = 0
    Curve = 1
    ' Names the user API implementation (014) uses for these values.
    Manual = Line
    Visual = Curve
End Enum
End Namespace
