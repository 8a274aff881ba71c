''' <summary>
''' The rounding (decimals, negative for tens, hundreds...) that WBS amounts up to Quantity get when
''' the rounding is proportional. Changing Rounding raises RoundingChanged.
''' </summary>
Public Class WbsProportionalRounding

    Public Sub New(quantity As Long, rounding As Integer)
        _Quantity = quantity
        _Rounding = rounding
    End Sub

    Public Event RoundingChanged As EventHandler

    Private ReadOnly _Quantity As Long
    Public ReadOnly Property Quantity As Long
        Get
            Return _Quantity
        End Get
    End Property

    Private _Rounding As Integer
    Public Property Rounding As Integer
        Get
            Return _Rounding
        End Get
        Set(value As Integer)
            If _Rounding <> value Then
                _Rounding = value
                RaiseEvent RoundingChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

End Class
