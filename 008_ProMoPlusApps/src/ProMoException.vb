''' <summary>
''' Exceptions raised while validating or saving a project. Four of them derive from
''' PMValidationException and build a formatted message naming the offending control, column, item,
''' validation or worksheet. Three derive from ApplicationException: one carries a directory name,
''' one has no message, and one names a missing Oidc login attribute.
''' </summary>
Public Class PMControlInvalidSourceTableException
    Inherits PMValidationException

    Public Sub New(ByVal controlName As String, ByVal sourceTableName As String, ByVal columnName As String)
        MyBase.New(String.Format("Control '{0}' uses a related table '{1}', however the source project's column '{2}' is not of (multi)tablelink type.", controlName, sourceTableName, columnName))
    End Sub
End Class

Public Class PMControlTooLargeTextBoxSize
    Inherits PMValidationException

    Public Sub New(ByVal controlName As String, ByVal columnName As String, ByVal controlSize As Integer, ByVal columnSize As Integer)
        ' The arguments are reordered so the message reads control, size, column, size.
        MyBase.New(String.Format("Control '{0}' has defined Size '{1}', however the source project's column '{2}' has defined Size {3}.", controlName, controlSize, columnName, columnSize))
    End Sub
End Class

Public Class PMInvalidDefaultValueException
    Inherits PMValidationException

    Public Sub New(ByVal defValue As Object, ByVal itemName As String)
		MyBase.New(String.Format("The default value '{0}' of '{1}' is invalid.", defValue, itemName))
	End Sub
End Class

Public Class PMProjectDirectoryLinkAlreadyExistsException
    Inherits ApplicationException
    ''' <summary>
    ''' The directory name is exposed as a field, and no message is passed to the base.
    ''' </summary>
    Public DirectoryName As String
    Public Sub New(ByVal dirName As String)
        Me.DirectoryName = dirName
    End Sub
End Class

Public Class PMValidationDuplicatedValidation
    Inherits PMValidationException
    Public Sub New(ByVal wshtName As String, ByVal validationName As String, ByVal rowIdx As Integer)
	' rowIdx is zero-based, so rowIdx 0 is reported as row number 1.
	MyBase.New(String.Format("The validation '{0}' defined in row number {1} in worksheet '{2}' already exists.", validationName, rowIdx + 1, wshtName))
	End Sub
End Class

Public Class PMBeforeSavingProjectFailed
    Inherits ApplicationException

    ''' <summary>
    ''' With no arguments, the base class supplies its default message.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

Public Class PMMissingOidcLoginAttribute
    Inherits ApplicationException

    Public Sub New(ByVal loginAttribute As String)
        MyBase.New(String.Format("The Oidc login attribute '{0}' is missing.", loginAttribute))
    End Sub
End Class
