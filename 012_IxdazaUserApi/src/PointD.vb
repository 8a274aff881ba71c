''' <summary>
''' A point with Double coordinates (a point of a distribution curve: X along the duration, Y the
''' value at that place).
''' </summary>
Public Structure PointD

    Public Sub New(x As Double, y As Double)
        Me.X = x
        Me.Y = y
    End Sub

    Public Property X As Double

    Public Property Y As Double

End Structure
