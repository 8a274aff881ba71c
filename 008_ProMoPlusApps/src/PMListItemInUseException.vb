''' <summary>
''' Exception derived from DbException whose only constructor sets no message.
''' </summary>
Public Class PMListItemInUseException
  Inherits System.Data.Common.DbException

#Region "Constructors"
  Public Sub New()
  End Sub
#End Region
End Class
