' Exposes one row of a management-database table through the user API, passing reads and writes to
' the underlying database row and resolving column names through the owning table. Writes through
' SetFieldValue mark the row dirty. Save clears that flag after checking that every identifier
' column holds a non-empty value. Errors from the underlying layer are rethrown as QdvApiException
' with a specific error ID, keeping the original as the inner exception.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase

Friend Class ManagementDatabaseTableRow
    Implements IManagementDatabaseTableRow

    Private underlyingRow As Database_Management_API.DatabaseRow
    Private _UnderlyingDb As Database_Management_API.DB_API = Nothing

    Protected ReadOnly Property UnderlyingDb As Database_Management_API.DB_API
        Get
            If _UnderlyingDb Is Nothing Then
                _UnderlyingDb = Database_Management_API.DB_API.DB_APIShared(Table.Database.Path)
            End If
            Return _UnderlyingDb
        End Get
    End Property

    Private _Table As ManagementDatabaseTable = Nothing
    Public ReadOnly Property Table As IManagementDatabaseTable Implements IManagementDatabaseTableRow.Table
        Get
            Return _Table
        End Get
    End Property

    Private _Guid As String
    Public ReadOnly Property Guid As String Implements IManagementDatabaseTableRow.Guid
        Get
            Return _Guid
        End Get
    End Property
    Private _ParentRowGuid As String
    Public ReadOnly Property ParentRowGuid As String Implements IManagementDatabaseTableRow.ParentRowGuid
        Get
            Return _ParentRowGuid
        End Get
    End Property

    ''' <summary>
    ''' True when a field was changed since construction or since the last successful Save; the
    ''' constructor can also start it as True.
    ''' </summary>
    Private _IsDirty As Boolean
    Public ReadOnly Property IsDirty As Boolean Implements IManagementDatabaseTableRow.IsDirty
        Get
            Return _IsDirty
        End Get
    End Property

    Sub New(ByVal table As ManagementDatabaseTable, ByVal internalRow As Database_Management_API.DatabaseRow,
                   ByVal isDirty As Boolean)
        Initialize(table, internalRow, isDirty)
    End Sub

    Private Sub Initialize(ByVal table As ManagementDatabaseTable, ByVal internalRow As Database_Management_API.DatabaseRow,
                           ByVal isDirty As Boolean)

        ' Both arguments are required. The GUIDs are copied here, so they reflect the underlying
        ' row at construction time.
        If table Is Nothing Then Throw New ArgumentNullException("table")
        If internalRow Is Nothing Then Throw New ArgumentNullException("internalRow")

        _Table = table
        underlyingRow = internalRow
        _Guid = internalRow.GUID
        _ParentRowGuid = internalRow.GUIDParent
        _IsDirty = isDirty
    End Sub

    Public Sub Save() Implements IManagementDatabaseTableRow.Save
        'check if every identifier fields are set
        Dim missingIdentifiers As String = ""
        ' Identifier checks go through GetFieldValue, so a column the table can't resolve reads as
        ' Nothing and is reported as missing. For example, with identifier columns CODE and NAME
        ' both empty, the message ends with "CODE, NAME".
        For Each column As IManagementDatabaseColumnMapping In Table.Columns
            If column.IsIdentifier Then
                Dim value As Object = GetFieldValue(column.Mnemonic)
                If value Is Nothing OrElse value.ToString = "" Then
                    If missingIdentifiers.Length > 0 Then missingIdentifiers &= ", "
                    missingIdentifiers &= column.Mnemonic
                End If
            End If
        Next

        If missingIdentifiers.Length > 0 Then
            Throw New QdvApiException(String.Format("Couldn't save the row ({0}). All identifier fields must be set: {1}", Guid, missingIdentifiers),
                                      ErrorIDs.CouldntSaveManagementDatabaseTableRow)
        End If

        ' The row is saved only after the identifier check passes, and the dirty flag is cleared
        ' only if the underlying save doesn't throw.
        Try
            underlyingRow.Save()
            _IsDirty = False
        Catch ex As Exception
            Throw New QdvApiException("Couldn't save the row.", ErrorIDs.CouldntSaveManagementDatabaseTableRow, ex)
        End Try
    End Sub

    Public Sub SetFieldValue(columnName As String, newValue As Object) Implements IManagementDatabaseTableRow.SetFieldValue
        Dim column As Database_Management_API.Column = GetInternalColumn(columnName)

        ' Unknown column names fail here, unlike GetFieldValue, which returns Nothing for them.
        If column Is Nothing Then
            Dim outOfRangeEx As New ArgumentOutOfRangeException(String.Format("The specified column {0} doesn't exist in the table.", columnName))
            outOfRangeEx.Data.Add("QdvExceptionID", ErrorIDs.GenericManagementDatabaseTableError)
            Throw outOfRangeEx
        End If

        Dim tmpValue As Object = underlyingRow.GetFieldValue(column, False)
        ' Any numeric type bound for a number column is turned into a Double through its string
        ' form; for example, Integer 5 becomes 5.0. A string such as "5" is not converted, because
        ' IsNumber only accepts numeric types.
        If column.UseWhatEnum = Database_Management_API.UseWhat.Number AndAlso IsNumber(newValue) Then
            Dim tmpDbl As Double
            If Double.TryParse(newValue.ToString, tmpDbl) Then
                newValue = tmpDbl
            End If
        End If

        If underlyingRow.SetFieldValue(column, newValue) Then
            _IsDirty = True
        Else
            ' When the underlying write returns False, an exception is raised only for a non-null
            ' value aimed at a number column that is still not a Double, such as the string "5".
            ' Other rejected writes return quietly and leave IsDirty as it was.
            Dim throwEx As Boolean = False
            If newValue IsNot Nothing Then
                If column.UseWhatEnum = Database_Management_API.UseWhat.Number AndAlso Not TypeOf (newValue) Is Double Then
                    throwEx = True
                End If
            End If
            If throwEx Then
                Throw New QdvApiException(String.Format("Couldn't write the value of the field: {0}", columnName),
                                          ErrorIDs.CouldntSetManagementDatabaseTableRowFieldValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Covers the signed and unsigned integer types plus Single, Double and Decimal; Nothing,
    ''' strings and Boolean return False.
    ''' </summary>
    Private Shared Function IsNumber(ByVal value As Object) As Boolean
        Return TypeOf value Is SByte OrElse TypeOf value Is Byte OrElse
            TypeOf value Is Int16 OrElse TypeOf value Is UInt16 OrElse
            TypeOf value Is Int32 OrElse TypeOf value Is UInt32 OrElse
            TypeOf value Is Int64 OrElse TypeOf value Is UInt64 OrElse
            TypeOf value Is Single OrElse TypeOf value Is Double OrElse
            TypeOf value Is Decimal
    End Function

    Public Function GetFieldValue(columnName As String) As Object Implements IManagementDatabaseTableRow.GetFieldValue
        ' Column lookup and read both sit inside the Try, so a failure in either surfaces as a
        ' QdvApiException wrapping the cause.
        Try
            Dim column As Database_Management_API.Column = GetInternalColumn(columnName)
            If column IsNot Nothing Then
                Return underlyingRow.GetFieldValue(column, False)
            End If
            Return Nothing
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Couldn't read the value of the field: {0}", columnName),
                                      ErrorIDs.CouldntGetManagementDatabaseTableRowFieldValue, ex)
        End Try
    End Function

    Private Function GetInternalColumn(columnName As String) As Database_Management_API.Column
        Return _Table.GetInternalColumn(columnName)
    End Function

    Private Function ToDisplayString() As String Implements IManagementDatabaseTableRow.ToDisplayString
        Return underlyingRow.ToString
    End Function

End Class
