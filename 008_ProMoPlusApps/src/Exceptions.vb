''' <summary>
''' Defines the exception types that the application's checks throw, each building its message from
''' the names or values it is given. The validation subclasses derive from PMValidationException, so
''' a caller can catch that one type to handle every failed definition check. A few types keep their
''' arguments as public fields for the handler to read. The project and user exceptions carry no
''' message and are told apart only by their type.
''' </summary>
Public Class PMApplicationAlreadyExistsException
    Inherits Exception
    Public Sub New()
    End Sub
End Class

Public Class PMApplicationNotExistsException
    Inherits ApplicationException

    ''' <summary>
    ''' The message names the missing application; no other data is stored.
    ''' </summary>
    Public Sub New(ByVal PMappName As String)
        MyBase.New(String.Format("PM application '{0}' does not exist.", PMappName))
    End Sub

End Class

Public Class PMApplicationInvalidVersionException
    Inherits ApplicationException

    Public PMappVersion As Double
    Public PMdbVersion As Double

    ''' <summary>
    ''' Both versions are kept as public fields as well as in the message, so a handler can compare
    ''' them without parsing the text.
    ''' </summary>
    Public Sub New(ByVal PMappVersion As Double, ByVal PMdbVersion As Double)
        MyBase.New(String.Format("ProMo+ version {0} is different than version {1} of your database, please upgrade your ProMo+ application/database.", PMappVersion, PMdbVersion))
        Me.PMappVersion = PMappVersion
        Me.PMdbVersion = PMdbVersion
    End Sub

End Class

' >>> Begin Generic Validation 
' >>> Note: Add all new Validation errors in this section in order to keep the   
'           core validation checks separate from any database specific checks
Public Class PMValidationException
    Inherits ApplicationException

    ' Generic exception for ease of identifying Validation errors.
    Public Sub New(ByVal mes As String)
        ' All validation messages pass through here; subclasses only format their own text.
        MyBase.New(mes)
    End Sub

End Class

Public Class PMInvalidTemplateException
    Inherits ApplicationException

    Public InvalidTemplateName As String

    ''' <summary>
    ''' The template name is kept in a field as well as in the message.
    ''' </summary>
    Public Sub New(ByVal invalidTemplateName As String)
        MyBase.New(String.Format("Invalid Template '{0}'", invalidTemplateName))
        Me.InvalidTemplateName = invalidTemplateName
    End Sub

End Class


Public Class DatabaseReservedWordException
    Inherits PMValidationException
    ''' <summary>
    ''' The message states the identifier is not allowed for table or column names, whichever of the
    ''' two it came from.
    ''' </summary>
    Public Sub New(ByVal identifer As String)
        MyBase.New(String.Format("The identifier '{0}' is reserved database word and is not allowed for table or column names.", identifer))
    End Sub
End Class

Public Class PMTableNameReservedWordException
    Inherits PMValidationException
    Public Sub New(ByVal tableName As String)
        ' The message lists the reserved table names and the required projects table.
        MyBase.New(String.Format("Table name '{0}' is a reserved table name, please rename it. You cannot use 'document_type', 'embededdocuments', 'list_permissions', 'list_relations', 'list_tree', 'list_values', 'rules', 'settings', 'upgrade', 'users', 'xlreports' as ProMo+ table names and you must have a table 'projects'.", tableName))
    End Sub
End Class

Public Class PMControlTableNameNotExistsException
    Inherits PMValidationException
    ''' <summary>
    ''' The arguments are in control-then-table order, but the message names the table first.
    ''' </summary>
    Public Sub New(ByVal controlName As String, ByVal tableName As String)
        MyBase.New(String.Format("The table name '{0}' of control '{1}' does not exist.", tableName, controlName))
    End Sub
End Class
Public Class PMControlColumnNameNotExistsException
    Inherits PMValidationException
    Public Sub New(ByVal controlName As String, ByVal columnName As String)
        MyBase.New(String.Format("The column name '{0}' of control '{1}' does not exist.", columnName, controlName))
    End Sub
End Class
Public Class PMControlParentNotExistsException
    Inherits PMValidationException
    Public Sub New(ByVal controlName As String, ByVal parentControlName As String)
        MyBase.New(String.Format("The parent control name '{0}' of control '{1}' does not exist.", parentControlName, controlName))
    End Sub
End Class

Public Class PMControlSeriesNotExistsException
    Inherits PMValidationException
    Public Sub New(ByVal controlName As String)
        MyBase.New(String.Format("The series for control name '{0}' does not exist.", controlName))
    End Sub
End Class

Public Class PMControlCellNotFoundException
    Inherits PMValidationException
    Public Sub New(ByVal controlName As String)
        ' The message tells the user to look in the Projects and Filters sheets or views.
        MyBase.New(String.Format("The cell for control '{0}' does not exist in Projects or Filters sheet/view.", controlName))
    End Sub
End Class

Public Class PMControlAlreadyExistsException
    Inherits PMValidationException
    Public Sub New(ByVal controlName As String)
        MyBase.New(String.Format("The control '{0}' already exists.", controlName))
    End Sub
End Class

Public Class PMColumnNotExistsException
    Inherits PMValidationException

    Public Sub New(ByVal sheetName As String, ByVal columnName As String)
        MyBase.New(String.Format("The column '{0}' referenced in sheet '{1}' does not exist.", columnName, sheetName))
    End Sub
End Class

Public Class PMTableNotExistsException
    Inherits PMValidationException

    Public Sub New(ByVal columnID As String, ByVal tableName As String)
        MyBase.New(String.Format("The related table '{0}' of column '{1}' does not exist.", tableName, columnID))
    End Sub
End Class

Public Class PMColumnRelatedTableException
    Inherits PMValidationException

    Public Sub New(ByVal columnID As String)
        MyBase.New(String.Format("The related table of column '{0}' is not defined.", columnID))
    End Sub
End Class

Public Class PMLabelNotExistsException
    Inherits PMValidationException

    Public Sub New(ByVal labelName As String, ByVal sheetName As String)
        MyBase.New(String.Format("The label '{0}' referenced in sheet '{1}' does not exist.", labelName, sheetName))
    End Sub
End Class
Public Class PMControlNotExistsException
    Inherits PMValidationException

    Public Sub New(ByVal controlName As String, ByVal sheetName As String)
        ' The same message covers a missing control and a duplicated one.
        MyBase.New(String.Format("The control '{0}' referenced in sheet '{1}' does not exist or it is duplicated control.", controlName, sheetName))
    End Sub
End Class

Public Class PMControlInvalidTypeException
    Inherits PMValidationException

    Public Sub New(ByVal controlName As String, ByVal ctlType As PMControlType, ByVal columnID As String, ByVal columnType As PMColumnType)
        ' Both enum values are shown by name through ToString.
        MyBase.New(String.Format("The type '{0}' of control '{1}' is incorrect for column '{2}' of type '{3}'.",
                                 ctlType.ToString, controlName, columnID, columnType.ToString))
    End Sub
End Class

Public Class PMSerieAlreadyExistsException
    Inherits PMValidationException
    Public Sub New(ByVal serieName As String, ByVal rowIdx As Integer)
        ' The row index is zero-based, so one is added to show the sheet's row number; index 4
        ' appears as row 5.
        MyBase.New(String.Format("The serie '{0}' in sheet 'Series' defined in row {1} already exits.", serieName, rowIdx + 1))
    End Sub
End Class

Public Class PMSerieKeyAlreadyExistsException
    Inherits PMValidationException
    Public Sub New(ByVal key As String, ByVal serieName As String, ByVal rowIdx As Integer)
        ' Row numbers are shown one-based as above, for a repeated key within one serie.
        MyBase.New(String.Format("The serie item '{0}' in column B of sheet 'Series' defined in row {1} for serie '{2}' already exits.", key, rowIdx + 1, serieName))
    End Sub
End Class

Public Class PMMissingNTGroupException
    Inherits PMValidationException
    Public Sub New(ByVal rowIdx As Integer)
        ' The one-based row points the user at column B of the tables sheet, where the group names
        ' must be entered.
        MyBase.New(String.Format("The virtual table NTAccount must have in 'tables' sheet, column B, row {0} one or more NT group names separated by ';' to limit the displayed users to users belonging to one of these NT groups.", rowIdx + 1))
    End Sub
End Class
' >>> End Generic Validation 

Public Class ProjectChangedException
    Inherits ApplicationException
    ''' <summary>
    ''' The project and user exceptions below are thrown with no message or data, so handlers tell
    ''' them apart by type alone.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class

Public Class ProjectNotExistsException
    Inherits ApplicationException
    Public Sub New()
        MyBase.New()
    End Sub

End Class

Public Class UserChangedException
    Inherits ApplicationException
    Public Sub New()
        MyBase.New()
    End Sub

End Class

Public Class PMUserNotExistsException
    Inherits ApplicationException
    Public Sub New()
        MyBase.New()
    End Sub
End Class

Public Class PMColumnInvalidTypeException
    Inherits PMValidationException

    Public Sub New(ByVal columnName As String, ByVal tableName As String, ByVal relatedTableName As String, ByVal columnType As PMColumnType)
        ' The column type enum is formatted by String.Format and so appears by its name.
        MyBase.New(String.Format("Column '{0}' of table '{1}' has defined related table '{2}', however is of type '{3}'. Please change it to 'tablelink' or remove the related table.", columnName, tableName, relatedTableName, columnType))
    End Sub
End Class
