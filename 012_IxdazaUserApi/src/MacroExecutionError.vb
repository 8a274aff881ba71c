''' <summary>
''' Filled in through the ByRef parameter of RunIxdazaMacro. As a structure, it is copied on every
''' assignment.
''' </summary>
Public Structure MacroExecutionError
    Public ErrorMessage As String
    Public ErrorNumber As Integer
End Structure
