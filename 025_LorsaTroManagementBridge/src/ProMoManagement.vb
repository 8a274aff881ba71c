' Connects a host API to a project-management database and exposes its projects table. Project
' columns and values are passed as dictionaries keyed by "table.column" ids. Initialize must run
' first: it logs on and fills _pmApp, _pmDesc, _conMgr and the internal column list, which the
' other instance members read. Reads go through getProject or getProjectRow, which select the
' active row when the version is -1 and a given projectver otherwise. Updates, version assignment
' and purges run in transactions, and the descriptor's column permissions decide which custom
' columns are listed, read or written. The estimate-workflow members create, load, flag and delete
' child estimates stored as rows of the same projects table.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Linq
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports ProMoPlus.Apps
Imports QDAPI
Imports Ixdaza.CommonApi

''' <summary>
''' Implements both bridge interfaces over one logged-on application session. Most members wrap the
''' shared connection manager in a Using block and call OpenConnection again before issuing their
''' own commands.
''' </summary>
Public Class ProMoManagement
    Implements IManagementBridge
    Implements IPMEstimateWorkflow

    ''' <summary>
    ''' Created by Initialize. Supplies the descriptor, the connection manager, the owner-based read
    ''' and update permission checks, project loading and version insertion.
    ''' </summary>
    Private _pmApp As PMApplication
    ''' <summary>
    ''' Describes the columns, their tables, per-column permissions, series lists and delete
    ''' requests. checkColumnExists looks up PMcolumns by full "table.column" id.
    ''' </summary>
    Private _pmDesc As PMDescriptor
    Private _conMgr As ConnectionManager
    ''' <summary>
    ''' Holds the eight fixed projects-table columns that Initialize adds. Enumeration order decides
    ''' the order in which internal columns are listed and read.
    ''' </summary>
    Private _internalColumns As New List(Of ColumnDefiner)
    ''' <summary>
    ''' Host API object that is passed to every MgmtUtility column helper.
    ''' </summary>
    Private MyAPI As QDAPI.Common

    ''' <summary>
    ''' Only stores the API. Every other instance member, except CloseConnection, depends on fields
    ''' that are set later by Initialize.
    ''' </summary>
    Public Sub New(ByVal MyAPI As QDAPI.Common)
        Me.MyAPI = MyAPI
    End Sub

    Public ReadOnly Property IsProMoPlus() As Boolean Implements IManagementBridge.IsProMoPlus
        Get
            ' Constant true for this bridge implementation.
            Return True
        End Get
    End Property
    ''' <exception cref="DatabaseManagementNotExistsException"></exception>
    ''' <exception cref="UserNotAuthenticatedException"></exception>
    Public Sub Initialize(PMappName As String, useUserStoredCredentials As Boolean, login As String, psw As String) Implements IManagementBridge.Initialize
        ' Checking existence before any licensing or connection work means an unknown name fails
        ' fast with DatabaseManagementNotExistsException.
        If Not PMApplication.PMappExists(PMappName) Then
            Throw New DatabaseManagementNotExistsException(PMappName)
        End If
        ' Library-level initialization is done before the application object and its descriptor
        ' are built below.
        PMApplication.InitProMoPlus("", "<PROMOPLUS_LICENSE_KEY>")
        _pmApp = New PMApplication(PMappName, True)
        ' The descriptor must be initialized before PMDescriptor and ConMgr are read into the
        ' fields.
        _pmApp.InitializePMDescriptor(True)
        _pmDesc = _pmApp.PMDescriptor
        _conMgr = _pmApp.ConMgr
        ' The connection is scoped to the logon only. Later members open it again themselves.
        Using _conMgr
            _conMgr.OpenConnection()
            ' The stored-credentials path passes the stored login, password and user type
            ' unchanged. The explicit path encrypts the plain password and always logs on with the
            ' Application user type.
            If useUserStoredCredentials Then
                With _pmApp.UserSettings
                    _pmApp.LogOn(.ConnectLogin, .ConnectPassword, .UserType, False)
                End With
            Else
                _pmApp.LogOn(login, Crypto.EncryptData(psw), PMUserType.Application, False)
            End If
        End Using

        ' Success of LogOn is judged afterwards through CurrentUser, so a failed logon surfaces
        ' here as UserNotAuthenticatedException.
        If Not _pmApp.CurrentUser.IsAuthenticated Then
            Throw New UserNotAuthenticatedException
        End If

        'set internal column definitions
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "number", FieldFormat.Text, 1000, QDAPI.Common.AllowEntryE.NoLimits)
        ' Text columns get size 1000, except whoown, which gets 50. Number and DateTime columns
        ' get size 0. All eight columns are registered with NoLimits entry permission.
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "lastqdvpath", FieldFormat.Text, 1000, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "projectid", FieldFormat.ProMoGuid, 1000, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "projectver", FieldFormat.Number, 0, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "lastchguser", FieldFormat.Text, 1000, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "creationdate", FieldFormat.DateTime, 0, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "lastchgdate", FieldFormat.DateTime, 0, QDAPI.Common.AllowEntryE.NoLimits)
        MgmtUtility.AddInternalColumn(MyAPI, _internalColumns, "projects", "whoown", FieldFormat.Text, 50, QDAPI.Common.AllowEntryE.NoLimits)
    End Sub

    ''' <summary>
    ''' Why store columns id dictionary independently from columns' value?
    ''' To distinguish values that can be both zero and null (emtpy string, empty list, ...) for which the key must exist with a null value,
    ''' from columns with no value at all (empty or no project with the selected version)
    ''' that's useful for columns value evaluation, if empty or null it throws an error
    ''' The problem is that the existence of the key into the dictionary does not grant
    ''' the parsing of the column value
    ''' </summary>
    ''' <param name="projectTableLinkColumnID"></param>
    ''' <returns></returns>
    Public Function GetProjectColumns(projectTableLinkColumnID As String) As Dictionary(Of String, ColumnDefiner) Implements IManagementBridge.GetProjectColumns
        ' Stays empty unless the argument selects the main table. An empty name sends control to
        ' the link-column branch below.
        Dim currentTablename As String = ""
        Dim currentTableLinkColumnName = _pmDesc.MainTableName
        Dim reader As IDataReader = Nothing
        Try
            ' Nothing, an empty string or the main table name itself all select the main table.
            ' Any other value is treated as the id of a link column whose related table is listed.
            If String.IsNullOrEmpty(projectTableLinkColumnID) OrElse projectTableLinkColumnID = _pmDesc.MainTableName Then
                currentTablename = _pmDesc.MainTableName
            End If

            Dim internalColumns As New Dictionary(Of String, ColumnDefiner)

            ' Main table path: all eight internal columns are added, keyed with the "projects"
            ' prefix.
            If currentTablename = _pmDesc.MainTableName Then
                addInternalColumns(internalColumns)
            Else
                'Check if column exists in ProMo descriptor
                checkColumnExists(projectTableLinkColumnID)
                ' The link column's name becomes the id prefix, and its RelatedTable becomes the
                ' table whose columns are listed. This makes related columns distinguishable from
                ' main-table columns with the same name.
                currentTableLinkColumnName = MgmtUtility.GetColumnNameFromColumnId(projectTableLinkColumnID)
                currentTablename = _pmDesc.GetPMColumn(currentTableLinkColumnName).RelatedTable
                'Add mapped internal columns
                For Each Col As ColumnDefiner In _internalColumns
                    ' Only five internal columns apply to a related table. projectid, projectver
                    ' and lastqdvpath are projects-only, which matches the prefixes accepted by
                    ' checkColumnExists.
                    Select Case Col.HardColumnName
                        'project columns
                        Case "whoown", "number", "creationdate", "lastchguser", "lastchgdate"
                            ' Ids are built from the link column name. For a link column named
                            ' client, this entry becomes the id for client.whoown, with the
                            ' related table recorded as its table.
                            MgmtUtility.AddMgmtColumn(MyAPI, internalColumns, _
                                                   MgmtUtility.GetColumnId(currentTableLinkColumnName, Col.HardColumnName), _
                                                   currentTablename, _
                                                   Col.HardColumnName, Col.FieldFormat, Col.FieldSize, Nothing, Col.AllowEntry, 0)
                    End Select
                Next
            End If

            ' Custom columns are appended after the internal ones. On the main-table path the
            ' prefix is the main table name, so their ids share the "table.column" form.
            addCustomColumns(currentTablename, currentTableLinkColumnName, internalColumns)

            Return internalColumns

        Finally
            DataUtility.CloseReader(reader)
        End Try
    End Function

    Public Function GetProjectVersions(ByVal projectID As Guid) As List(Of Integer) Implements IManagementBridge.GetProjectVersions
        Dim versions As New List(Of Integer)
        Using _conMgr
            _conMgr.OpenConnection()
            ' Ordering by projectver makes the returned list ascending. whoown is read only to
            ' check permission on the first row.
            Using cmd = _conMgr.CreateCommand("SELECT projectver, whoown FROM projects WHERE projectid = @projectid " & _
                                              "ORDER BY projectver")
                _conMgr.AddParameter(cmd, "@projectid", DbType.Guid, projectID)
                Using reader = cmd.ExecuteReader()
                    ' Permission is checked once, on the first row. No rows at all means the
                    ' project is unknown, which is reported with version -1.
                    If reader.Read() Then
                        If Not _pmApp.CanReadProject(reader.GetString(1)) Then
                            Throw New ProjectAccessDeniedException("Current user does not have permission to read the project.")
                        End If
                        versions.Add(reader.GetInt32(0))
                    Else
                        Throw New ProjectVersionNotExistException(projectID, -1)
                    End If
                    ' The remaining rows are appended without further permission checks.
                    While reader.Read()
                        versions.Add(reader.GetInt32(0))
                    End While
                End Using
            End Using
        End Using
        Return versions
    End Function

    Public Function GetProjectData(ByVal projectID As Guid, ByVal projectVersion As Integer) As Dictionary(Of String, Object) Implements IManagementBridge.GetProjectData
        Dim reader As IDataReader = Nothing
        Try
            ' A projectVersion of -1 reads the active row (isactive = 1) instead of a numbered
            ' version.
            reader = getProject(projectID, projectVersion)
            If reader.Read() Then
                ' Permission is checked before any value is copied, so a denied caller gets no
                ' partial data.
                If Not _pmApp.CanReadProject(reader.GetString(reader.GetOrdinal("whoown"))) Then
                    Throw New ProjectAccessDeniedException("Current user does not have permission to read the project.")
                End If
                Dim projectData As New Dictionary(Of String, Object)
                ' Internal values come first, then readable custom values. Both use
                ' Dictionary.Add, so their key sets must not overlap or an ArgumentException is
                ' raised.
                addInternalColumnValues(projectData, reader)
                addCustomColumnValues(projectData, reader)

                Return projectData
            Else
                Throw New ProjectVersionNotExistException(projectID, projectVersion)
            End If
        Finally
            DataUtility.CloseReader(reader)
        End Try
    End Function

    Public Function GetProjectData(projectID As Guid, projectVersion As Integer, fields As List(Of String)) As Dictionary(Of String, Object) Implements IManagementBridge.GetProjectData

        ' Loads the whole row into a DataTable. Several fields, including sub-data lookups that
        ' open their own readers, can then be read without holding the project reader open.
        Dim projectRow As DataRow = getProjectRow(projectID, projectVersion)
        If Not IsNothing(projectRow) Then
            If Not _pmApp.CanReadProject(projectRow("whoown")) Then
                Throw New ProjectAccessDeniedException("Current user does not have permission to read the project.")
            End If
            Dim projectData As New Dictionary(Of String, Object)
            For Each field As String In fields
                ' Each field must have the form "prefix.column". A field without a dot makes
                ' parts(1) throw IndexOutOfRangeException.
                Dim parts() As String = Split(field, ".")
                Dim tableName As String = parts(0)
                Dim fieldName As String = parts(1)
                ' Main-table fields are read straight from the row. Any other prefix names a link
                ' column on the project row whose integer value is the id of a row in that
                ' column's related table.
                If tableName = _pmDesc.MainTableName Then
                    checkColumnExists(field)
                    Dim col As PMColumn = _pmDesc.GetPMColumn(fieldName)
                    ' A descriptor column with a ColumnId is readable only with ReadLicenseOnly or
                    ' NoLimits permission. Otherwise the whole call fails with
                    ' ProjectColumnReadDeniedException.
                    If col.ColumnId IsNot Nothing AndAlso Not {PMColumn.AllowEntryE.ReadLicenseOnly, PMColumn.AllowEntryE.NoLimits}.Contains(col.QDVPermission) Then
                        Throw New ProjectColumnReadDeniedException(col.ColumnId)
                    End If

                    ' DBNull is converted to Nothing, so callers never see DBNull.Value for
                    ' main-table fields.
                    projectData.Add(field, If(IsDBNull(projectRow(fieldName)), Nothing, projectRow(fieldName)))
                Else
                    Dim relatedTableName As String = _pmDesc.GetPMColumn(tableName).RelatedTable
                    checkColumnExists(MgmtUtility.GetColumnId(relatedTableName, fieldName))
                    ' A null link means the key is present with Nothing as its value.
                    If IsDBNull(projectRow(tableName)) Then
                        projectData.Add(field, Nothing)
                    Else
                        Dim reader As DbDataReader = Nothing
                        Try
                            ' Example: for field "client.name", if the row's client column holds
                            ' 42, the related table is queried for id = 42 and its name column is
                            ' read.
                            reader = getProjectSubData(relatedTableName, CInt(projectRow(tableName)))
                            ' If no related row exists, the field is left out of the dictionary
                            ' entirely. This differs from a null link, which adds the key with
                            ' Nothing.
                            If reader.Read Then
                                projectData.Add(field, DataUtility.GetReaderValue(reader, fieldName))
                            End If
                        Finally
                            DataUtility.CloseReader(reader)
                        End Try
                    End If
                End If
            Next
            Return projectData
        End If
        ' Reached only when no row matched the project and version.
        Throw New ProjectVersionNotExistException(projectID, projectVersion)
    End Function

    ''' <exception cref="ProjectSubDataUpdateNotSupportedException"></exception>
    ''' <exception cref="InvalidSeriesCodeException"></exception>
    ''' <exception cref="ProjectUpdateFailedException"></exception>
    ''' <exception cref="ProjectVersionNotExistException"></exception>
    ''' <exception cref="ProjectColumnWriteDeniedException"></exception>
    ''' <exception cref="ProjectAccessDeniedException"></exception>
    Public Sub UpdateProject(values As Dictionary(Of String, Object), projectID As Guid, projectVer As Integer) Implements IManagementBridge.UpdateProject

        ' Version -1 is reserved for the active-row lookup in getProject, so negative versions
        ' cannot be written.
        If projectVer < 0 Then
            Throw New ArgumentException("Project version must be for writing actual project version >= 0")
        End If

        'First exam if there is a column belonging to a related table (sub data) then throw an exception 
        For Each k As String In values.Keys
            ' Every key must begin with the main table name. For example, a "client.name" key is
            ' rejected before any database access.
            If Not k.StartsWith(_pmDesc.MainTableName) Then
                Throw New ProjectSubDataUpdateNotSupportedException
            End If
        Next

        ' If the requested version exists, that row is updated in place. Otherwise the active row
        ' is used, and a new version is inserted inside the transaction below.
        Dim row As DataRow = getProjectRow(projectID, projectVer)
        Dim isUpdatingLastVersion As Boolean = row IsNot Nothing

        ' check if the project exists with projectver but not with version = -1, consequently it has to be better not updated
        If Not isUpdatingLastVersion Then
            row = getProjectRow(projectID, -1)
            If row Is Nothing Then
                Throw New ProjectVersionNotExistException(projectID, projectVer)
            End If
        End If

        ' The owner check is made against whichever row was found: the requested version or the
        ' active row.
        If Not _pmApp.CanUpdateProject(row("whoown")) Then
            Throw New ProjectAccessDeniedException("Current user does not have permission to update the project.")
        End If

        ' projectid and projectver are passed in the key list and are also forced into values
        ' below, so the update targets the requested project and version.
        Dim cmd As New TableAdapter(_conMgr, "projects", True, _
                                               New List(Of String)(New String() {"projectid", "projectver"}), "id")

        ' lastchgdate is set through the database date function instead of a parameter value.
        cmd.UpdateFieldsWithSQLFunctions.Add("lastchgdate", _conMgr.GetDateFncName)

        cmd.AddParameter("projectid", DbType.Guid, 0, Nothing)
        cmd.AddParameter("projectver", DbType.Int32, 0, Nothing)
        cmd.AddParameter("lastchguser", DbType.String, 50, Nothing)

        ' These calls change the caller's dictionary. Any caller-supplied projectid, projectver or
        ' lastchguser is overwritten with the arguments and the current change user.
        addOrUpdateValue(values, "projects.projectid", projectID)
        addOrUpdateValue(values, "projects.projectver", projectVer)
        addOrUpdateValue(values, "projects.lastchguser", _pmApp.GetChangeUserName)
        For Each col As PMColumn In _pmDesc.PMcolumns.Values
            ' Only main-table, non-computed descriptor columns that the caller supplied get a
            ' parameter. Computed columns are skipped without an error.
            If col.TableName = _pmDesc.MainTableName AndAlso values.ContainsKey(col.ColumnId) AndAlso Not col.IsComputed Then
                'This is an editable column into the values dictionary
                If Not {PMColumn.AllowEntryE.NoLimits, PMColumn.AllowEntryE.WriteLicenseOnly}.Contains(col.QDVPermission) Then
                    Throw New ProjectColumnWriteDeniedException(col.ColumnId)
                End If

                ' Sub-data and special columns pass the prefix check above but are still refused
                ' here.
                If col.ColumnType = PMColumnType.SubData_OneToMany OrElse col.ColumnType = PMColumnType.SpecialColumnData Then
                    Throw New ProjectSubDataUpdateNotSupportedException
                End If
                Dim control As PMControl = _pmDesc.GetPMControldByColumnName(col.ColumnName, PMDescriptor.ViewModeE.projects)
                ' For a list-backed control, the value must be a key of the control's series.
                ' Example: if the row already holds a code that was later removed from the series,
                ' sending that same code is accepted, while any other code outside the series
                ' throws InvalidSeriesCodeException.
                If control IsNot Nothing AndAlso control.HasList AndAlso Not _pmDesc.PMseries(control.ControlName).ContainsKey(values(col.ColumnId)) Then
                    'Check if the value is actually an existing element in the list for the series
                    If row(col.ColumnName) <> values(col.ColumnId) Then
                        Throw New InvalidSeriesCodeException(col.ColumnId, values(col.ColumnId))
                    End If
                End If
                'Else is not editable so no need to be added into the update command
                cmd.AddParameter(col.ColumnName, DbTypeFromPMColumnType(col.ColumnType), col.FieldSize, Nothing)
            End If
        Next

        Dim tran As IDbTransaction = Nothing

        Try
            tran = _conMgr.BeginTransaction

            ' Inserting the new version inside the same transaction means a failed update also
            ' discards the new version.
            If Not isUpdatingLastVersion Then
                'the increasing of version affects only the main table (PROJECTS), because the change of the version keeps the same content for the SUBDATA tables
                _pmApp.InsertNewProjectVersion(projectID, projectVer, TryCast(tran, DbTransaction))
            End If

            cmd.Transaction = tran
            cmd.Update(values)

            tran.Commit()
        Catch ex As Exception
            DataUtility.SafeTranRollback(tran)
            Throw New ProjectUpdateFailedException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the key exists with the given value, whether or not the caller already supplied it.
    ''' </summary>
    Private Shared Sub addOrUpdateValue(values As Dictionary(Of String, Object), columnID As String, value As Object)
        If Not values.ContainsKey(columnID) Then
            values.Add(columnID, value)
        Else
            values(columnID) = value
        End If
    End Sub

    ''' <summary>
    ''' Ids always use the "projects" prefix, while the table name comes from each stored
    ''' definition.
    ''' </summary>
    Private Sub addInternalColumns(projectData As Dictionary(Of String, ColumnDefiner))
        For Each col As ColumnDefiner In _internalColumns
            MgmtUtility.AddMgmtColumn(MyAPI, projectData, _
                                   MgmtUtility.GetColumnId("projects", col.HardColumnName), _
                                   col.TableName, _
                                   col.HardColumnName, col.FieldFormat, col.FieldSize, Nothing, col.AllowEntry, 0)
        Next
    End Sub

    ''' <summary>
    ''' Lists descriptor columns of tableName that are not special and whose permission is above -1.
    ''' A negative permission hides the column completely.
    ''' </summary>
    Private Sub addCustomColumns(tableName As String, columnIdPrefix As String, projectData As Dictionary(Of String, ColumnDefiner))
        For Each col As PMColumn In _pmDesc.PMcolumns.Values
            If col.TableName = tableName AndAlso col.ColumnType <> PMColumnType.SpecialColumnData AndAlso col.QDVPermission > -1 Then
                'Add custom columns
                Dim lst As Dictionary(Of String, String) = Nothing
                'Check if is a main table column and if is a series to set the list
                If tableName = _pmDesc.MainTableName Then
                    Dim control As PMControl = _pmDesc.GetPMControldByColumnName(col.ColumnName, PMDescriptor.ViewModeE.projects)
                    If control IsNot Nothing AndAlso control.HasList Then
                        lst = _pmDesc.PMseries(control.ControlName)
                    End If
                End If

                ' The column's permission is passed as its allow-entry value.
                ' FieldFormatFromPMColumnType throws ArgumentException for any column type it does
                ' not map.
                MgmtUtility.AddMgmtColumn(MyAPI, projectData, _
                                          MgmtUtility.GetColumnId(columnIdPrefix, col.ColumnName), _
                                          tableName, col.ColumnName, FieldFormatFromPMColumnType(col.ColumnType), _
                                          col.FieldSize, lst, col.QDVPermission, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The reader must contain every internal column, or GetOrdinal throws. Values are copied raw,
    ''' so a null database value stays DBNull here.
    ''' </summary>
    Private Sub addInternalColumnValues(projectValues As Dictionary(Of String, Object), dbReader As DbDataReader)
        For Each Col As ColumnDefiner In _internalColumns
            projectValues.Add(MgmtUtility.GetColumnId(Col.TableName, Col.HardColumnName), dbReader.GetValue(dbReader.GetOrdinal(Col.HardColumnName)))
        Next
    End Sub

    ''' <summary>
    ''' Copies readable main-table values, keyed by descriptor column id. The permission rule is the
    ''' same as the one applied per field in GetProjectData with a field list.
    ''' </summary>
    Private Sub addCustomColumnValues(projectValues As Dictionary(Of String, Object), dbReader As DbDataReader)
        For Each col As PMColumn In _pmDesc.PMcolumns.Values
            'only main table and AllowEntry permission readable by the user columns are read
            If (col.TableName = _pmDesc.MainTableName AndAlso Not col.ColumnType = PMColumnType.SpecialColumnData) And _
               (col.QDVPermission = PMColumn.AllowEntryE.ReadLicenseOnly OrElse col.QDVPermission = PMColumn.AllowEntryE.NoLimits) Then
                projectValues.Add(col.ColumnId, DataUtility.GetReaderValue(dbReader, col.ColumnName))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps descriptor column types to the host's field formats for column definitions. Series
    ''' values are exposed as Integer, and one-to-many sub-data as Tree.
    ''' </summary>
    Private Function FieldFormatFromPMColumnType(colType As PMColumnType) As FieldFormat
        Select Case colType
            Case PMColumnType.Logical
                Return FieldFormat.SmallBoolean
            Case PMColumnType.DateTime
                Return FieldFormat.DateTime
            Case PMColumnType.Series
                Return FieldFormat.Integer
            Case PMColumnType.Number, PMColumnType.type_float
                Return FieldFormat.Number
            Case PMColumnType.Blob
                Return FieldFormat.Blob
            Case PMColumnType.Text, PMColumnType.type_memo
                Return FieldFormat.Text
            Case PMColumnType.SubData_OneToMany
                Return FieldFormat.Tree
            Case Else
                Throw New ArgumentException("ColumType not supported")
        End Select
    End Function

    ''' <summary>
    ''' Chooses the parameter DbType for UpdateProject. Sub-data and special columns map to Int32,
    ''' but UpdateProject refuses those types before calling this.
    ''' </summary>
    Private Shared Function DbTypeFromPMColumnType(colType As PMColumnType) As DbType
        Select Case colType
            Case PMColumnType.Text, PMColumnType.type_memo
                Return DbType.String
            Case PMColumnType.Number, PMColumnType.SubData_OneToMany, PMColumnType.SpecialColumnData
                Return DbType.Int32
            Case PMColumnType.Series, PMColumnType.type_float
                Return DbType.Double
            Case PMColumnType.Logical
                Return DbType.Boolean
            Case PMColumnType.DateTime
                Return DbType.DateTime
            Case PMColumnType.Blob
                Return DbType.Binary
            Case Else
                Throw New NotImplementedException("ColumType not supported")
        End Select
    End Function

    Private Function getProject(projectID As Guid, projectVersion As Integer) As IDataReader
        Dim versionClause As String = If(projectVersion = -1, "isactive = 1", "projectver = @projectver")
        Dim command As IDbCommand = _conMgr.CreateCommand("SELECT * FROM projects WHERE projectid = @projectid and " & versionClause)
        _conMgr.AddParameter(command, "@projectid", DbType.Guid, projectID)
        _conMgr.AddParameter(command, "@projectver", DbType.Int32, projectVersion)
        _conMgr.OpenConnection()
        Return command.ExecuteReader()
    End Function

    ''' <summary>
    ''' The table name is inserted into the SQL text and comes from the descriptor's RelatedTable.
    ''' The connection is not opened here and must already be open.
    ''' </summary>
    Private Function getProjectSubData(tableName As String, id As Integer) As IDataReader
        Dim command As IDbCommand = _conMgr.CreateCommand(String.Format("SELECT * FROM {0} WHERE id = @id", tableName))
        _conMgr.AddParameter(command, "@id", DbType.Int32, id)
        Return command.ExecuteReader()
    End Function

    ''' <summary>
    ''' Returns the first matching row, or Nothing. The reader is fully loaded and closed before
    ''' returning, so no reader stays open for the caller.
    ''' </summary>
    Private Function getProjectRow(projectID As Guid, projectVersion As Integer) As DataRow
        Dim reader As IDataReader = Nothing
        Dim dt As New DataTable
        Dim row As DataRow = Nothing
        Try
            reader = getProject(projectID, projectVersion)
            dt.Load(reader)
        Finally
            DataUtility.CloseReader(reader)
        End Try
        If dt.Rows.Count > 0 Then
            row = dt.Rows(0)
        End If
        Return row
    End Function

    Private Sub checkColumnExists(columnName As String)
        ' Five internal names are accepted under any prefix, which allows related-table ids such
        ' as client.whoown. lastqdvpath, projectid and projectver are accepted only with the
        ' projects prefix. Any other id must be a descriptor column id.
        If Not columnName Like "*.number" AndAlso _
           Not columnName = "projects.lastqdvpath" AndAlso _
           Not columnName = "projects.projectid" AndAlso _
           Not columnName = "projects.projectver" AndAlso _
           Not columnName Like "*.lastchguser" AndAlso _
           Not columnName Like "*.creationdate" AndAlso _
           Not columnName Like "*.lastchgdate" AndAlso _
           Not columnName Like "*.whoown" AndAlso _
           Not _pmDesc.PMcolumns.ContainsKey(columnName) Then
            Throw New ProjectColumnNotExistException(columnName)
        End If
    End Sub

    ''' <summary>
    ''' Shared, so it can list application names before any instance is initialized.
    ''' </summary>
    Public Shared Function GetDatabases() As List(Of String)
        Return PMApplication.GetPMApplicationList()
    End Function

    Public Sub CloseConnection() Implements IManagementBridge.CloseConnection
        ' A no-op if Initialize never ran.
        If _conMgr IsNot Nothing Then
            _conMgr.CloseConnection(False)
        End If
    End Sub

    Public Sub AssignProject(projectID As System.Guid, lastqdvpath As String) Implements IManagementBridge.AssignProject
        Using _conMgr
            _conMgr.OpenConnection()
            Using tran = _conMgr.BeginTransaction()
                ' Runs the descriptor's delete request for inactive versions before deleting the
                ' archived project rows, inside the same transaction.
                Using cmd = _conMgr.CreateCommand(_pmDesc.PMDeleteRequests("projectsInactiveVersions") & " DELETE FROM projects WHERE projectid = @projectid and isactive = 0", tran)
                    _conMgr.AddParameter(cmd, "@projectid", DbType.Guid, projectID)
                    cmd.ExecuteNonQuery()
                End Using
                ' After the archived rows are gone, the remaining row gets the new path and
                ' version 0. For example, an active version 5 becomes version 0 with no history
                ' left.
                Using cmd = _conMgr.CreateCommand("UPDATE projects SET lastqdvpath = @lastqdvpath, projectver = 0 WHERE projectid = @projectid", tran)
                    _conMgr.AddParameter(cmd, "@lastqdvpath", DbType.String, 250, lastqdvpath)
                    _conMgr.AddParameter(cmd, "@projectid", DbType.Guid, projectID)
                    cmd.ExecuteNonQuery()
                End Using
                tran.Commit()
            End Using
        End Using
    End Sub

    Public Sub UnAssignProject(projectID As Guid) Implements IManagementBridge.UnAssignProject
        Using _conMgr
            _conMgr.OpenConnection()
            ' Clears the path to an empty string, not NULL, in a single statement without a
            ' transaction.
            Using cmd = _conMgr.CreateCommand("UPDATE projects SET lastqdvpath = '' WHERE projectid = @projectid")
                _conMgr.AddParameter(cmd, "@projectid", DbType.Guid, projectID)
                cmd.ExecuteNonQuery()
            End Using
        End Using

    End Sub

    Public Sub PurgeProjectHistory(projectID As Guid, minVersionToDelete As Integer, maxVersionToDelete As Integer) Implements IManagementBridge.PurgeProjectHistory
        'purge is to migrate All non current project versions into history db or simply delete that versions

        If minVersionToDelete > maxVersionToDelete OrElse minVersionToDelete < 0 OrElse maxVersionToDelete < 0 Then
            Throw New ArgumentException("Min and Max version to delete must be greater than 0 and Max version >= Min version.")
        End If

        ' 1900-01-01 is a sentinel meaning that no archived creation date was found. The update
        ' below compares it as '19000101' to keep the active row's own date.
        Dim creationdate As Date = New Date(1900, 1, 1)

        Dim projectsIDsToDelete As New List(Of Integer)

        Using _conMgr
            _conMgr.OpenConnection()
            Using tran = _conMgr.BeginTransaction
                ' The descriptor's delete request uses "?" placeholders, which are rewritten to
                ' "@" names. @id starts at -1 and is set per archived row before each execution.
                Using delVersionCmd = _conMgr.CreateCommand(_pmDesc.PMDeleteRequests("projectsVersion").Replace("?", "@"), tran)
                    _conMgr.AddParameter(delVersionCmd, "@id", DbType.Int64, -1)
                    'Loop for each version to purge a delete statement has to be executed (it could be somethings to complicated to build
                    'a delete statement with @xxx1 and '@xxx2 for each column if required

                    'Before deleting the projects records, we get the creationdate of the lowest version if exists in archive table
                    'Later to be restored in the new "imported/analized" version
                    'In this way it is easier to manage this condition
                    'PS: to avoid replace(sql,"?","@") problems with null value, we used negative id (not significant...)
                    Using lowVersCmd = _conMgr.CreateCommand("SELECT id, creationdate FROM projects WHERE projectid = @projectid AND projectver = @projectver AND isactive=0", tran)
                        _conMgr.AddParameter(lowVersCmd, "@projectid", DbType.Guid, projectID)
                        _conMgr.AddParameter(lowVersCmd, "@projectver", DbType.Int32, -1)

                        ' Versions are scanned in ascending order, so the first archived version
                        ' found supplies the creation date. Example: purging 2 to 5 when only 3
                        ' and 4 are archived takes the date from version 3.
                        For v As Integer = minVersionToDelete To maxVersionToDelete
                            lowVersCmd.Parameters("@projectver").Value = v
                            Using lowerVersionRdr = lowVersCmd.ExecuteReader
                                'The isactive = 0 is necessary to be sure to have get only archive versions...
                                If lowerVersionRdr.Read Then
                                    projectsIDsToDelete.Add(CInt(lowerVersionRdr("id")))
                                    If creationdate = New Date(1900, 1, 1) Then
                                        creationdate = CDate(lowerVersionRdr("creationdate"))
                                    End If
                                End If
                            End Using
                        Next

                        ' Each archived row's dependent data is deleted by its row id before the
                        ' project rows themselves are removed.
                        For Each id In projectsIDsToDelete
                            delVersionCmd.Parameters("@id").Value = id
                            delVersionCmd.ExecuteNonQuery()
                        Next
                    End Using
                End Using
                ' Removes only archived rows in the range. The active row (isactive = 1) is never
                ' matched.
                Using delCmd = _conMgr.CreateCommand("DELETE projects WHERE projectid = @projectid AND projectver BETWEEN @minVersionToDelete AND @maxVersionToDelete and isactive=0", tran)
                    _conMgr.AddParameter(delCmd, "@projectid", DbType.Guid, projectID)
                    _conMgr.AddParameter(delCmd, "@minVersionToDelete", DbType.Int32, minVersionToDelete)
                    _conMgr.AddParameter(delCmd, "@maxVersionToDelete", DbType.Int32, maxVersionToDelete)
                    delCmd.ExecuteNonQuery()
                End Using
                ' Renumbers the active row to the highest remaining archived version plus one, or
                ' to 0 when none remain. For example, if archived versions 0 and 1 remain, the
                ' active row becomes 2. The date is replaced only when a purged version supplied
                ' one.
                Using updCmd = _conMgr.CreateCommand("UPDATE projects SET projectver = (SELECT ISNULL(MAX(projectver),-1)+1 FROM dbo.projects WHERE projectid = @projectID AND isactive=0), " & _
                                            "creationdate = case when @creationdate = '19000101' then creationdate else @creationdate end WHERE projectid = @projectID and isactive = 1", tran)
                    _conMgr.AddParameter(updCmd, "@projectid", DbType.Guid, projectID)
                    _conMgr.AddParameter(updCmd, "@creationdate", DbType.DateTime, creationdate)
                    updCmd.ExecuteNonQuery()
                End Using
                tran.Commit()
            End Using
        End Using
    End Sub


#Region "IPMEstimateWorkflow Implementation"

    Public Function CreateChildEstimate(parentID As Guid, estimatePath As String, issuedFor As String, issuedForGroup As Boolean) As PMEstimate Implements IPMEstimateWorkflow.CreateChildEstimate
        Dim childProj As PMProject
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Using tran = .BeginTransaction()
                    ' issuedFor is a group label when issuedForGroup is true, in which case the
                    ' list_tree id serves as the owner. Otherwise it is a user login whose owner
                    ' and group name come from the users table.
                    Dim getUserInfoSql As String = If(issuedForGroup, _
                            "select id as whoown, label as groupname from list_tree where source = 'users' and label = @issuedFor", _
                            "select whoown, dbo.GetGroupName('users',whoown) as groupname from users where login = @issuedFor")

                    Dim userID As String = ""
                    Dim groupName As String = ""
                    Using userCmd = .CreateCommand(getUserInfoSql, tran)
                        .AddParameter(userCmd, "@issuedFor", DbType.String, issuedFor)
                        Using rdr = userCmd.ExecuteReader()
                            ' If no match is found, userID and groupName stay empty and creation
                            ' still proceeds with those values.
                            If rdr.Read Then
                                userID = CStr(rdr("whoown"))
                                groupName = CStr(rdr("groupname"))
                            End If
                        End Using
                    End Using

                    ' The number builder is created lazily on first use and kept on the
                    ' application object.
                    If _pmApp.PMNumber Is Nothing Then
                        _pmApp.PMNumber = New PMNumber(_pmApp)
                    End If
                    ' The estimate number is built from the issued-for group name resolved above.
                    Dim estimateNumber As String = _pmApp.PMNumber.BuildPMNumber(True, Nothing, groupName, True)

                    Using cmd = _conMgr.CreateCommand("dbo.CreateChildEstimate", tran)
                        cmd.CommandType = CommandType.StoredProcedure

                        _conMgr.AddParameter(cmd, "@projectID", DbType.Guid, parentID)
                        _conMgr.AddParameter(cmd, "@number", DbType.String, 25, estimateNumber)
                        _conMgr.AddParameter(cmd, "@whoown", DbType.String, 50, userID)
                        _conMgr.AddParameter(cmd, "@lastqdvpath", DbType.String, estimatePath)
                        _conMgr.AddParameter(cmd, "@ewf_issued_for", DbType.String, issuedFor)
                        _conMgr.AddParameter(cmd, "@ewf_issued_for_group", DbType.Boolean, issuedForGroup)

                        ' Receives the id of the new projects row, which is used to reload it
                        ' below.
                        _conMgr.AddParameter(cmd, "@new_id", DbType.Int32, 0).Direction = ParameterDirection.Output

                        Dim retVal As IDbDataParameter = _conMgr.AddParameter(cmd, "@ReturnValue", DbType.Int32, -1)
                        retVal.Direction = ParameterDirection.ReturnValue

                        cmd.ExecuteNonQuery()

                        'Result 1 = The new project has bee not added into the database
                        If retVal.Value = 1 Then
                            Throw New PMEstimateNotExistsException
                        End If

                        ' Reloads the new row by id with the same column list as GetEstimate.
                        ' project_creationdate is included only when the application enables it.
                        Dim pDataTable As DataTable = _conMgr.GetDataTable3(String.Format("select id,number,creationdate{0},lastchgdate,projectid,projectver,isactive,lastqdvpath,dbo.GetUserGroupPath(whoown) as usergrouppath, ewf_parent_projectid, ewf_issuedate, ewf_mergedate, ewf_duedate, ewf_islocked, ewf_iscalculated, dbo.GetGroupName('users',whoown) as groupname, ewf_issued_for, ewf_issued_for_group from projects where id = {1}",
                                                            If(_pmApp.ProjectCreationDateEnabled, ",project_creationdate", ""),
                                                            cmd.Parameters("@new_id").Value))
                        childProj = _pmApp.LoadProject(pDataTable.Rows(0))
                    End Using
                    ' Committed only after the row has been loaded, so an exception earlier leaves
                    ' the transaction uncommitted.
                    tran.Commit()

                    Return GetPMEstimate(childProj)

                End Using
            End With
        End Using
    End Function

    Public Function GetEstimate(estimateID As Guid) As PMEstimate Implements IPMEstimateWorkflow.GetEstimate
        ' Reads the active row for the project id. The id is inserted as a quoted literal through
        ' SQLString. Nothing is returned when no active row exists.
        Dim dt As DataTable = _pmApp.ConMgr.GetDataTable3(String.Format("select id,number,creationdate{0},lastchgdate,projectid,projectver,isactive,lastqdvpath,dbo.GetUserGroupPath(whoown) as usergrouppath, ewf_parent_projectid, ewf_issuedate, ewf_mergedate, ewf_duedate, ewf_islocked, ewf_iscalculated, dbo.GetGroupName('users',whoown) as groupname, ewf_issued_for, ewf_issued_for_group from projects where projectid = {1} and isactive = 1",
                                                         If(_pmApp.ProjectCreationDateEnabled, ",project_creationdate", ""),
                                                         DataUtility.SQLString(estimateID.ToString)))
        If dt.Rows.Count = 0 Then
            Return Nothing
        End If
        Dim pmProj As PMProject = _pmApp.LoadProject(dt.Rows(0))
        Return GetPMEstimate(pmProj)
    End Function

    Public Function GetChildEstimates(parentID As Guid) As List(Of PMEstimate) Implements IPMEstimateWorkflow.GetChildEstimates
        Dim estimates As New List(Of PMEstimate)
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Dim estimateIDs As New List(Of Integer)
                ' Ids are collected first so this reader is closed before the per-id queries run
                ' on the same connection manager.
                Using cmd = .CreateCommand("select id from projects where ewf_parent_projectid = @parentID and isactive = 1")
                    .AddParameter(cmd, "@parentID", DbType.Guid, parentID)
                    Using rdr = cmd.ExecuteReader
                        While rdr.Read
                            estimateIDs.Add(CInt(rdr("id")))
                        End While
                    End Using
                End Using
                For Each estimateID In estimateIDs
                    Dim dt As DataTable = _pmApp.ConMgr.GetDataTable3(String.Format("select id,number,creationdate{0},lastchgdate,projectid,projectver,isactive,lastqdvpath,dbo.GetUserGroupPath(whoown) as usergrouppath, ewf_parent_projectid, ewf_issuedate, ewf_mergedate, ewf_duedate, ewf_islocked, ewf_iscalculated, dbo.GetGroupName('users',whoown) as groupname, ewf_issued_for, ewf_issued_for_group from projects where id = {1}",
                                                                                            If(_pmApp.ProjectCreationDateEnabled, ",project_creationdate", ""),
                                                                                            estimateID))
                    ' Rows that disappear between the two queries are skipped rather than
                    ' reported.
                    If dt.Rows.Count > 0 Then
                        Dim pmProj As PMProject = _pmApp.LoadProject(dt.Rows(0))
                        estimates.Add(GetPMEstimate(pmProj))
                    End If
                Next
            End With
        End Using
        Return estimates
    End Function

    Public Sub MergeEstimate(estimateID As Guid) Implements IPMEstimateWorkflow.MergeEstimate
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Using tran = .BeginTransaction
                    ' Merging only stamps the merge date on the active row. Zero affected rows
                    ' throws before Commit.
                    Using cmd = .CreateCommand("update projects set ewf_mergedate = getdate() where projectid = @projectid and isactive = 1", tran)
                        .AddParameter(cmd, "@projectid", DbType.Guid, estimateID)
                        If cmd.ExecuteNonQuery = 0 Then
                            Throw New PMEstimateNotExistsException
                        End If
                        tran.Commit()
                    End Using
                End Using
            End With
        End Using
    End Sub

    Public Sub SetEstimateStatus(estimateID As Guid, isCalculated As Boolean) Implements IPMEstimateWorkflow.SetEstimateStatus
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Using tran = .BeginTransaction
                    ' Sets only the calculated flag on the active row. An unknown estimate yields
                    ' PMEstimateNotExistsException.
                    Using cmd = .CreateCommand("update projects set ewf_iscalculated = @ewf_iscalculated where projectid = @projectid and isactive = 1", tran)
                        .AddParameter(cmd, "@projectid", DbType.Guid, estimateID)
                        .AddParameter(cmd, "@ewf_iscalculated", DbType.Boolean, isCalculated)
                        If cmd.ExecuteNonQuery = 0 Then
                            Throw New PMEstimateNotExistsException
                        End If
                        tran.Commit()
                    End Using
                End Using
            End With
        End Using
    End Sub

    Public Sub SetLockedStatus(estimateID As Guid, isLocked As Boolean) Implements IPMEstimateWorkflow.SetLockedStatus
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Using tran = .BeginTransaction
                    ' Sets only the locked flag on the active row, with the same not-found rule as
                    ' SetEstimateStatus.
                    Using cmd = .CreateCommand("update projects set ewf_islocked = @ewf_islocked where projectid = @projectid and isactive = 1", tran)
                        .AddParameter(cmd, "@projectid", DbType.Guid, estimateID)
                        .AddParameter(cmd, "@ewf_islocked", DbType.Boolean, isLocked)
                        If cmd.ExecuteNonQuery = 0 Then
                            Throw New PMEstimateNotExistsException
                        End If
                        tran.Commit()
                    End Using
                End Using
            End With
        End Using
    End Sub

    Public Sub DeleteChildEstimate(estimateID As Guid) Implements IPMEstimateWorkflow.DeleteChildEstimate
        Using estimateConMgr As ConnectionManager = _pmApp.ConMgr
            With estimateConMgr
                .OpenConnection()
                Using tran = .BeginTransaction
                    ' The descriptor's delete request for dependent data runs first. Then every
                    ' row of the project id, of every version, is deleted. An unknown id is not
                    ' reported as an error.
                    Using cmd = .CreateCommand(_pmDesc.PMDeleteRequests("projects"), tran)
                        .AddParameter(cmd, "@projectid", DbType.Guid, estimateID)
                        cmd.ExecuteNonQuery()
                    End Using
                    Using cmd = .CreateCommand("DELETE FROM projects WHERE projectid = @projectid", tran)
                        .AddParameter(cmd, "@projectid", DbType.Guid, estimateID)
                        cmd.ExecuteNonQuery()
                    End Using
                    tran.Commit()
                End Using
            End With
        End Using
    End Sub

    Public Function GroupExists(groupName As String) As Boolean Implements IPMEstimateWorkflow.GroupExists
        ' True when at least one user group has this exact label. The name is inserted as a quoted
        ' literal through SQLString.
        Return _pmApp.ConMgr.ExecuteScalar(String.Format("select count(*) from list_tree where source = 'users' and label = {0}", DataUtility.SQLString(groupName)), Nothing) > 0
    End Function

    Public Function UserExists(userName As String) As Boolean Implements IPMEstimateWorkflow.UserExists
        ' True when at least one user has this exact login, quoted the same way.
        Return _pmApp.ConMgr.ExecuteScalar(String.Format("select count(*) from users where login = {0}", DataUtility.SQLString(userName)), Nothing) > 0
    End Function

    Private Function GetPMEstimate(PMProj As PMProject) As PMEstimate
        ' Copies the loaded project's workflow fields into the estimate object that the interface
        ' returns.
        Return New PMEstimate With {.Id = PMProj.id,
                                    .EstimatePath = PMProj.lastqdvpath,
                                    .ProjectID = PMProj.projectid,
                                    .ParentID = PMProj.ParentID,
                                    .IsLocked = PMProj.IsLocked,
                                    .IsOpenedOnce = PMProj.IsOpenedOnce,
                                    .MergeDate = PMProj.MergeDate,
                                    .OwnerGroupName = PMProj.OwnerGroupName,
                                    .Number = PMProj.number,
                                    .IssuedFor = PMProj.IssuedFor,
                                    .IssuedForGroup = PMProj.IssuedForGroup}
    End Function

#End Region

    Public ReadOnly Property IsEnabled() As Boolean Implements IPMEstimateWorkflow.IsEnabled
        Get
            Try
                ' The workflow counts as enabled only when the projects table has the
                ' ewf_parent_projectid column. Any error, including calling this before
                ' Initialize, returns False.
                Return _conMgr.ColumnExists("projects", "ewf_parent_projectid")
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property


End Class
