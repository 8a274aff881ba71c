''' <summary>
''' An exception that adds no members to ApplicationException, so only its type tells it apart.
''' </summary>
Public Class PMEstimateNotExistsException
    Inherits ApplicationException

End Class
