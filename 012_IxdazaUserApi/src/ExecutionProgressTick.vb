''' <summary>
''' Progress callback whose ByRef exitRequested flag carries a value back to the caller.
''' </summary>
Public Delegate Sub ExecutionProgressTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
