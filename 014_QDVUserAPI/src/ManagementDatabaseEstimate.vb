' Wraps one Estimate2 record from a management database so callers can read and edit it through
' IManagementDatabaseEstimate. Each setter first checks that the estimate is the editable version
' (Version 0). It writes to the wrapped record only when the value actually changes and then
' raises the dirty flag, which Save clears once the shared DB_API has stored the record.
' GetFieldValue and SetFieldValue resolve a column name through the owning table to a Column and
' then take one of three routes: a fixed property chosen by RowID, a linked DatabaseRow when the
' column shows another table, or the record's own generic field storage. The DB_API handle is
' fetched lazily from the table's database path and reused afterwards.
Imports Database_Management_API
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase
Imports QDAPI
Imports QDAPI.Common

Friend Class ManagementDatabaseEstimate
    Implements IManagementDatabaseEstimate
    ''' <summary>
    ''' The wrapped record; every property reads and writes through it, and it is the object Save
    ''' hands to the database.
    ''' </summary>
    Private underlyingEstimate As Estimate2
    ''' <summary>
    ''' Cached handle, filled on first use by UnderlyingDb.
    ''' </summary>
    Private _UnderlyingDb As DB_API = Nothing
    Private _Table As ManagementDatabaseTable = Nothing
    Private _Guid As String
    ''' <summary>
    ''' Starts from the constructor argument, is raised by any change made through this class and is
    ''' cleared only after a successful Save.
    ''' </summary>
    Private _IsDirty As Boolean

    ''' <summary>
    ''' Resolves the handle from Table.Database.Path the first time it is needed, so the table must
    ''' already be set; the constructor guarantees this before any database call can happen.
    ''' </summary>
    Protected ReadOnly Property UnderlyingDb As DB_API
        Get
            If _UnderlyingDb Is Nothing Then
                _UnderlyingDb = DB_API.DB_APIShared(Table.Database.Path)
            End If
            Return _UnderlyingDb
        End Get
    End Property

    ''' <summary>
    ''' Layer of the wrapped record; 0 is the only value EnsureEstimateVersionIsEditable accepts.
    ''' </summary>
    Public ReadOnly Property Version As Integer Implements IManagementDatabaseEstimate.Version
        Get
            Return underlyingEstimate.Layer
        End Get
    End Property

    Public ReadOnly Property VersionLetter As String Implements IManagementDatabaseEstimate.VersionLetter
        Get
            Return underlyingEstimate.LayerColumn
        End Get
    End Property

    Public Property BoundDateTime As Date Implements IManagementDatabaseEstimate.BoundDateTime
        Get
            ' Dates are stored as Julian values, so they are turned into OLE Automation dates and
            ' then into a Date.
            Return DateTime.FromOADate(CDbl(Settings.JulianToOA(underlyingEstimate.BoundDateTime)))
        End Get
        Set(value As Date)
            EnsureEstimateVersionIsEditable()
            ' The stored value goes through the same conversion as the getter, so two Dates are
            ' compared; assigning the current date leaves the dirty flag untouched.
            Dim originalValue = DateTime.FromOADate(CDbl(Settings.JulianToOA(underlyingEstimate.BoundDateTime)))

            If value <> originalValue Then
                underlyingEstimate.BoundDateTime = Settings.OAToJulian(value.ToOADate)
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property PostponedDateTime As Date Implements IManagementDatabaseEstimate.PostponedDateTime
        Get
            Return DateTime.FromOADate(CDbl(Settings.JulianToOA(underlyingEstimate.PostponedDateTime)))
        End Get
        Set(value As Date)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = DateTime.FromOADate(CDbl(Settings.JulianToOA(underlyingEstimate.PostponedDateTime)))

            If value <> originalValue Then
                underlyingEstimate.PostponedDateTime = Settings.OAToJulian(value.ToOADate)
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property EstimateNumber As String Implements IManagementDatabaseEstimate.EstimateNumber
        Get
            Return underlyingEstimate.EstimateNumber
        End Get
        Set(value As String)
            EnsureEstimateVersionIsEditable()
            ' This check runs before the comparison, so with a fixed numbering rule even assigning
            ' the current number is refused.
            If UnderlyingDb.HasFixedNumberingRule Then
                Dim numberingException As New NotSupportedException("The estimate number cannot be set, if numbering rules are applied.")
                ' The Data entry lets callers read the error ID from an exception that is not a
                ' QdvApiException.
                numberingException.Data.Add("QdvExceptionID", ErrorIDs.CannotSetEstimateNumberInManagementDb)
                Throw numberingException
            End If

            If String.IsNullOrEmpty(value) Then
                Throw New QdvApiException($"The estimate number is empty.", ErrorIDs.InvalidEstimateNumberInManagementDb)
            End If
            Dim originalValue = underlyingEstimate.EstimateNumber

            If value <> originalValue Then
                ' Uniqueness is checked only for records not yet stored; changing the number of an
                ' existing record skips both lookups.
                If underlyingEstimate.IsNew Then
                    ' Case-insensitive match against the layer-0 estimates known to the shared
                    ' handle, so "E-001" clashes with "e-001"; CheckEstExist is asked only when
                    ' this list has no match.
                    Dim estimateAlreadyExistsInTable As Boolean = UnderlyingDb.LstEstimates.GetEstimatesFromLayer(0).FirstOrDefault(Function(est) est.EstimateNumber.ToLower = value.ToLower) IsNot Nothing

                    If Not estimateAlreadyExistsInTable Then
                        estimateAlreadyExistsInTable = UnderlyingDb.CheckEstExist(value)
                    End If

                    If estimateAlreadyExistsInTable Then
                        Throw New QdvApiException($"The estimate number already exists in the management database: '{value}'", ErrorIDs.InvalidEstimateNumberInManagementDb)
                    End If
                End If
                underlyingEstimate.EstimateNumber = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property Title As String Implements IManagementDatabaseEstimate.Title
        Get
            Return underlyingEstimate.Title
        End Get
        Set(value As String)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = underlyingEstimate.Title

            If value <> originalValue Then
                underlyingEstimate.Title = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property Price As Double Implements IManagementDatabaseEstimate.Price
        Get
            Return underlyingEstimate.Price
        End Get

        Set(value As Double)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = underlyingEstimate.Price

            If value <> originalValue Then
                underlyingEstimate.Price = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property EstimatedPrice As Double Implements IManagementDatabaseEstimate.EstimatedPrice
        Get
            Return underlyingEstimate.EstimatedPrice
        End Get
        Set(value As Double)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = underlyingEstimate.EstimatedPrice

            If value <> originalValue Then
                underlyingEstimate.EstimatedPrice = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property Currency As String Implements IManagementDatabaseEstimate.Currency
        Get
            Return underlyingEstimate.Currency
        End Get
        Set(value As String)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = underlyingEstimate.Currency

            If value <> originalValue Then
                underlyingEstimate.Currency = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public Property FullPath As String Implements IManagementDatabaseEstimate.FullPath
        Get
            Return underlyingEstimate.FullPath
        End Get
        Set(value As String)
            EnsureEstimateVersionIsEditable()
            Dim originalValue = underlyingEstimate.FullPath

            If value <> originalValue Then
                underlyingEstimate.FullPath = value
                _IsDirty = True
            End If
        End Set
    End Property

    Public ReadOnly Property Table As IManagementDatabaseTable Implements IManagementDatabaseEstimate.Table
        Get
            Return _Table
        End Get
    End Property

    Public ReadOnly Property Guid As String Implements IManagementDatabaseEstimate.Guid
        Get
            Return _Guid
        End Get
    End Property

    Public ReadOnly Property ParentRowGuid As String Implements IManagementDatabaseEstimate.ParentRowGuid
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsDirty As Boolean Implements IManagementDatabaseEstimate.IsDirty
        Get
            Return _IsDirty
        End Get
    End Property

    ''' <summary>
    ''' The isDirty argument lets the creator mark a record that still has to be saved.
    ''' </summary>
    Public Sub New(table As ManagementDatabaseTable, internalEstimate As Estimate2, isDirty As Boolean)
        Initialize(table, internalEstimate, isDirty)
    End Sub

    ''' <summary>
    ''' The Guid is read once here and returned from then on by the Guid property.
    ''' </summary>
    Private Sub Initialize(table As ManagementDatabaseTable, internalEstimate As Estimate2, isDirty As Boolean)
        If table Is Nothing Then
            Throw New ArgumentNullException(NameOf(table))
        End If

        If internalEstimate Is Nothing Then
            Throw New ArgumentNullException(NameOf(internalEstimate))
        End If

        Me._Table = table
        Me.underlyingEstimate = internalEstimate
        Me._Guid = internalEstimate.Guid
        Me._IsDirty = isDirty
    End Sub

    ''' <summary>
    ''' An empty estimate number is refused before the database is touched. Any failure from
    ''' DB_API.Save, called with throwOnError, is wrapped in a QdvApiException and leaves the dirty
    ''' flag set.
    ''' </summary>
    Public Sub Save() Implements IManagementDatabaseEstimate.Save
        Dim hasValidEstimateNumber As Boolean = False

        ' The flag becomes True only for a null or empty number, so the throw below happens
        ' exactly in that case.
        If String.IsNullOrEmpty(EstimateNumber) Then
            hasValidEstimateNumber = True
        End If

        If hasValidEstimateNumber Then
            Dim tempEstimateNumber = EstimateNumber
            Throw New QdvApiException($"The estimate number is empty, invalid or it already exists in the management database: '{tempEstimateNumber}'", ErrorIDs.InvalidEstimateNumberInManagementDb)
        End If

        Try
            UnderlyingDb.Save(underlyingEstimate, throwOnError:=True)
            _IsDirty = False
        Catch ex As Exception
            Throw New QdvApiException("Couldn't save the estimate.", ErrorIDs.CannotSaveEstimateInManagementDb, ex)
        End Try
    End Sub

    ''' <summary>
    ''' An unknown column yields Nothing instead of an error. Any exception raised inside, including
    ''' from the property getters, is wrapped in a QdvApiException that names the column.
    ''' </summary>
    Public Function GetFieldValue(columnName As String) As Object Implements IManagementDatabaseEstimate.GetFieldValue, IManagementDatabaseTableRow.GetFieldValue
        Try
            Dim internalColumn = GetInternalColumn(columnName)

            If internalColumn Is Nothing Then
                Return Nothing
            End If

            ' RowIDs 1 and 3 to 9 map to the fixed properties; every other RowID falls through to
            ' the generic handling.
            Select Case internalColumn.RowID
                Case 1
                    Return Me.BoundDateTime
                Case 3
                    Return Me.EstimateNumber
                Case 4
                    Return Me.Title
                Case 5
                    Return Me.PostponedDateTime
                Case 6
                    Return Me.EstimatedPrice
                Case 7
                    Return Me.Price
                Case 8
                    Return Me.Currency
                Case 9
                    Return Me.FullPath
                Case Else
                    ' For a column that shows a row of another table, the value is the GUID of the
                    ' linked row whose BelongsToID equals IDToShow, or Nothing when no row is
                    ' linked.
                    If internalColumn.IDToShow > 0 Then
                        Dim row = underlyingEstimate.DatabaseRows.FirstOrDefault(Function(r) r.BelongsToID = internalColumn.IDToShow)

                        If row IsNot Nothing Then
                            Return row.GUID
                        Else
                            Return Nothing
                        End If
                    Else
                        Dim value = underlyingEstimate.GetFieldValue(internalColumn, False)

                        If value Is Nothing Then
                            Return Nothing
                        End If

                        ' Date columns hold a Julian day number, which is returned as a DateTime
                        ' instead.
                        If internalColumn.UseWhatEnum = UseWhat.datum Then
                            value = QDAPI.Common.DateTimeFromJulianDay(Convert.ToDouble(value), 0)
                        End If

                        Return value
                    End If
            End Select
        Catch ex As Exception
            Throw New QdvApiException($"Couldn't read the value of the field: {columnName}", ErrorIDs.CannotReadManagementDbField, ex)
        End Try
    End Function

    Public Sub SetFieldValue(columnName As String, newValue As Object) Implements IManagementDatabaseEstimate.SetFieldValue, IManagementDatabaseTableRow.SetFieldValue
        ' The version check runs before the column lookup, so an older version is refused even for
        ' an unknown column name.
        EnsureEstimateVersionIsEditable()

        Dim internalColumn = GetInternalColumn(columnName)

        If internalColumn Is Nothing Then
            Dim columnException As New ArgumentOutOfRangeException($"The specified column {columnName} doesn't exist in the table.")
            columnException.Data.Add("QdvExceptionID", ErrorIDs.ColumnDoesntExistInManagementDb)
            Throw columnException
        End If

        ' Fixed columns go through the property setters and so get the same checks and change
        ' detection. Convert errors are not wrapped: for example, "abc" for Price raises a
        ' FormatException.
        Select Case internalColumn.RowID
            Case 1
                BoundDateTime = Convert.ToDateTime(newValue)
            Case 3
                EstimateNumber = Convert.ToString(newValue)
            Case 4
                Title = Convert.ToString(newValue)
            Case 5
                PostponedDateTime = Convert.ToDateTime(newValue)
            Case 6
                EstimatedPrice = Convert.ToDouble(newValue)
            Case 7
                Price = Convert.ToDouble(newValue)
            Case 8
                Currency = Convert.ToString(newValue)
            Case 9
                FullPath = Convert.ToString(newValue)
            Case Else
                If internalColumn.IDToShow > 0 Then
                    Dim row As DatabaseRow = underlyingEstimate.DatabaseRow(internalColumn.IDToShow)

                    ' Linked-row columns take the GUID of the target row, compared ignoring case,
                    ' so "ABC" for a row linked as "abc" changes nothing.
                    If newValue IsNot Nothing Then
                        If row Is Nothing OrElse newValue.ToString.ToLower <> row.GUID.ToLower Then
                            ' The target must exist among the rows of table IDToShow; the old link
                            ' and its child are removed before the new row is added.
                            Dim newRow As DatabaseRow = TryCast(UnderlyingDb.GetDBRows(internalColumn.IDToShow, False).Where(Function(r) String.Equals(r.Guid, newValue.ToString, StringComparison.OrdinalIgnoreCase)).FirstOrDefault, DatabaseRow)

                            If newRow Is Nothing Then
                                Throw New QdvApiException($"Couldn't write the value of the field {columnName}, the row {newValue.ToString} doesn't exist.", ErrorIDs.CannotWriteManagementDbField)
                            End If
                            DeleteDbRowWithChildren(row)
                            underlyingEstimate.DatabaseRows.Add(newRow)
                            _IsDirty = True
                        End If
                    Else
                        ' Nothing clears the link; the dirty flag is raised only if a link
                        ' existed.
                        DeleteDbRowWithChildren(row)
                    End If
                Else
                    ' Any numeric CLR value is turned into a Double through its string form, so
                    ' Integer 5 becomes Double 5.0 before it reaches the generic store; ToString
                    ' and TryParse both use the current culture.
                    If internalColumn.UseWhatEnum = UseWhat.numeric AndAlso IsNumber(newValue) Then
                        Dim convertedNumber As Double

                        If Double.TryParse(newValue.ToString, convertedNumber) Then
                            newValue = convertedNumber
                        End If
                    End If

                    ' The store reports whether it accepted the value; only acceptance marks the
                    ' record dirty.
                    If underlyingEstimate.SetFieldValue(internalColumn, newValue) Then
                        _IsDirty = True
                    Else
                        ' A refusal raises an error only for a non-null value that is not a Double
                        ' on a numeric column, such as "abc". A refused Nothing, or a refusal on
                        ' any other column type, raises nothing.
                        Dim expectedException As Boolean = False

                        If newValue IsNot Nothing Then
                            Select Case internalColumn.UseWhatEnum
                                Case UseWhat.numeric
                                    If Not TypeOf newValue Is Double Then
                                        expectedException = True
                                    End If
                            End Select
                        End If

                        If expectedException Then
                            Throw New QdvApiException($"Couldn't write the value of the estimate: {columnName}", ErrorIDs.CannotWriteManagementDbField)
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Covers the built-in numeric types; strings and Nothing return False, so text such as "12"
    ''' skips the Double conversion.
    ''' </summary>
    Private Shared Function IsNumber(value As Object) As Boolean
        Return TypeOf value Is SByte OrElse TypeOf value Is Byte OrElse TypeOf value Is Short OrElse TypeOf value Is UShort OrElse
            TypeOf value Is Integer OrElse TypeOf value Is UInteger OrElse TypeOf value Is Long OrElse TypeOf value Is ULong OrElse
            TypeOf value Is Single OrElse TypeOf value Is Double OrElse TypeOf value Is Decimal
    End Function

    ''' <summary>
    ''' Does nothing for Nothing. Otherwise it removes the row from the record and, when the row has
    ''' children, also removes the first record row whose GUIDParent equals its GUID.
    ''' </summary>
    Private Sub DeleteDbRowWithChildren(row As DatabaseRow)
        If row IsNot Nothing Then
            underlyingEstimate.RemoveDatabaseRow(row.GUID)
            _IsDirty = True
            'Remove the child database row
            If row.Childs.Count > 0 Then
                Dim childRow = underlyingEstimate.DatabaseRows.FirstOrDefault(Function(r) r.GUIDParent = row.GUID)
                If childRow IsNot Nothing Then
                    underlyingEstimate.RemoveDatabaseRow(childRow.GUID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only layer 0 may change; every property setter and SetFieldValue call this before doing
    ''' anything else.
    ''' </summary>
    Private Sub EnsureEstimateVersionIsEditable()
        If Version <> 0 Then
            Throw New QdvApiException("The estimate version is not editable. Editable version must be the latest one.", ErrorIDs.EstimateVersionIsNotEditable)
        End If
    End Sub

    ''' <summary>
    ''' Column resolution belongs to the owning table; both callers treat Nothing as meaning that no
    ''' such column exists.
    ''' </summary>
    Private Function GetInternalColumn(columnName As String) As Column
        Return _Table.GetInternalColumn(columnName)
    End Function

    ''' <summary>
    ''' The text comes from the wrapped record's own ToString.
    ''' </summary>
    Public Function ToDisplayString() As String Implements IManagementDatabaseEstimate.ToDisplayString, IManagementDatabaseTableRow.ToDisplayString
        Return underlyingEstimate.ToString
    End Function
End Class
