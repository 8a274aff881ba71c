Imports System.Collections.Generic
Imports System.Linq
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase
''' <summary>
''' Custom table whose rows are cached in memory. Inserts and edits stay in memory, and
''' deletions are queued in deletedRows; none of them reach the database until Save.
''' </summary>
Friend Class ManagementDatabaseCustomTable
    Inherits ManagementDatabaseTable
    Implements IManagementDatabaseCustomTable

#Region "Private Fields"


    ''' <summary>
    ''' The list of deleted rows.
    ''' </summary>
    Private ReadOnly deletedRows As New List(Of Database_Management_API.DatabaseRow)

#End Region

#Region "IManagementDatabaseCustomTable Members"

    ''' <summary>
    ''' Built once, on first access, from workbookInfo.LstDRows(False) and keyed by row GUID.
    ''' After that it is kept in step only by InsertRow and DeleteRow.
    ''' </summary>
    Private _allRows As IDictionary(Of String, IManagementDatabaseTableRow) = Nothing

    ''' <summary>
    ''' Gets all loaded rows.
    ''' </summary>
    Private ReadOnly Property allRows As IDictionary(Of String, IManagementDatabaseTableRow)
        Get
            If _allRows Is Nothing Then

                _allRows = New Dictionary(Of String, IManagementDatabaseTableRow)

                For Each dRow As Database_Management_API.DatabaseRow In workbookInfo.LstDRows(False)

                    Dim result As New ManagementDatabaseTableRow(Me, dRow, isDirty:=False)

                    ' Dictionary.Add throws ArgumentException if two loaded rows share a GUID.
                    _allRows.Add(result.Guid, result)

                Next

            End If
            Return _allRows
        End Get
    End Property

    ''' <summary>
    ''' Gets all loaded rows.
    ''' </summary>
    ''' <returns>The rows.</returns>
    Public ReadOnly Property Rows As IEnumerable(Of IManagementDatabaseTableRow) Implements IManagementDatabaseCustomTable.Rows
        Get
            Return allRows.Values
        End Get
    End Property

    ''' <summary>
    ''' Gets the parent database table of a custom table within a Management Database.
    ''' </summary>
    ''' <returns>Parent table.</returns>
    Public ReadOnly Property ParentTable As IManagementDatabaseCustomTable Implements IManagementDatabaseCustomTable.ParentTable
        Get
            Return _ParentTable
        End Get
    End Property
    Private _ParentTable As IManagementDatabaseCustomTable = Nothing


    ''' <summary>
    ''' Gets the child database table of a custom table within a Management Database.
    ''' </summary>
    ''' <returns>Child table.</returns>
    Public ReadOnly Property ChildTable As IManagementDatabaseCustomTable Implements IManagementDatabaseCustomTable.ChildTable
        Get
            Return _ChildTable
        End Get
    End Property
    Private _ChildTable As IManagementDatabaseCustomTable = Nothing

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ManagementDatabaseCustomTable" /> class.
    ''' </summary>
    ''' <param name="database">The database where this table belongs.</param>
    ''' <param name="workbookInfo">The database workbook information.</param>
    Public Sub New(database As ManagementDatabase, workbookInfo As Database_Management_API.WorkbookInfo)
        MyBase.New(database, workbookInfo)
    End Sub

    ''' <summary>
    ''' Sets the parent table.
    ''' </summary>
    ''' <param name="parentTable">The parent table.</param>
    Friend Sub SetParentTable(parentTable As ManagementDatabaseCustomTable)

        ' Links both directions. A parent holds a single ChildTable, so a second child set on
        ' the same parent replaces the first.
        _ParentTable = parentTable
        parentTable._ChildTable = Me

    End Sub

    ''' <summary>
    ''' Deletes a row with the given unique GUID.
    ''' </summary>
    ''' <param name="rowGuid">Row GUID.</param>
    ''' <exception cref="QdvApiException"></exception>
    Public Sub DeleteRow(rowGuid As String) Implements IManagementDatabaseCustomTable.DeleteRow

        Try

            Dim dRow As Database_Management_API.DatabaseRow = GetInternalRow(rowGuid)
            If dRow Is Nothing Then
                Throw New ArgumentException("No loaded row has the given GUID.")
            End If

            ' The row leaves the workbook list and the cache now. The database delete waits in
            ' deletedRows until Save.
            workbookInfo.LstDRows(False).Remove(dRow)
            allRows.Remove(rowGuid)

            deletedRows.Add(dRow)

        Catch ex As Exception

            Throw New QdvApiException("Couldn't delete the row.", ErrorIDs.MngDatabase_DeleteRowFailed, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a row into a table.
    ''' </summary>
    ''' <param name="parentRowGuid">The parent row GUID, must be specified for non root tables.</param>
    ''' <returns>The new table record referenced in an <see cref="IManagementDatabaseTableRow" /> implementation.</returns>
    ''' <exception cref="QdvApiException"></exception>
    Function InsertRow(parentRowGuid As String) As IManagementDatabaseTableRow Implements IManagementDatabaseCustomTable.InsertRow

        ' A child table requires a parent GUID. A root table discards any GUID it is given, so
        ' its rows always get a Nothing parent.
        If ParentTable IsNot Nothing Then

            If String.IsNullOrEmpty(parentRowGuid) Then
                Throw New ArgumentException("The parent row GUID must be specified because this table has a parent table.").AsQdvException(ErrorIDs.MngDatabase_ParentRowGuidMustBeSpecified)
            End If

        Else

            parentRowGuid = Nothing

        End If

        Try

            Dim dRow As New Database_Management_API.DatabaseRow(Database.Path)
            dRow.BelongsToID = ID
            ' This fresh GUID serves as both the row identity and the cache key.
            dRow.GUID = Guid.NewGuid().ToString()
            dRow.GUIDParent = parentRowGuid

            workbookInfo.LstDRows(False).Add(dRow)

            Dim result As IManagementDatabaseTableRow = Nothing

            result = New ManagementDatabaseTableRow(Me, dRow, isDirty:=True)
            ' Set, not added: rows never read before are loaded here from the list that now holds the new row.
            allRows(result.Guid) = result

            Return result

        Catch ex As Exception

            Throw New QdvApiException("Couldn't insert the new row.", ErrorIDs.MngDatabase_InsertRowFailed, ex)

        End Try

    End Function

    ''' <summary>
    ''' Gets all the row GUIDs.
    ''' </summary>
    ''' <returns>The list of row GUIDs.</returns>
    Public Function GetAllRowGuids() As IEnumerable(Of String) Implements IManagementDatabaseCustomTable.GetAllRowGuids

        Return allRows.Keys

    End Function


    ''' <summary>
    ''' Gets a specified table row.
    ''' </summary>
    ''' <param name="rowGuid">The row GUID.</param>
    ''' <returns>The row.</returns>
    ''' <exception cref="System.ArgumentNullException"></exception>
    Public Function GetRow(rowGuid As String) As IManagementDatabaseTableRow Implements IManagementDatabaseCustomTable.GetRow

        Dim result As IManagementDatabaseTableRow = Nothing

        ' Returns Nothing for an unknown GUID. A Nothing GUID makes TryGetValue throw
        ' ArgumentNullException.
        allRows.TryGetValue(rowGuid, result)

        Return result

    End Function

    ''' <summary>
    ''' Gets the rows of a parent row in a loaded table.
    ''' </summary>
    ''' <param name="parentRowGuid">The parent row GUID.</param>
    ''' <returns>The rows in the child table.</returns>
    Public Function GetRowsForParentRow(parentRowGuid As String) As IEnumerable(Of IManagementDatabaseTableRow) Implements IManagementDatabaseCustomTable.GetRowsForParentRow

        ' The VB = operator treats Nothing and "" as equal. Passing either one matches rows
        ' whose ParentRowGuid is Nothing or empty.
        Return Rows.Where(Function(row) row.ParentRowGuid = parentRowGuid)

    End Function

    ''' <summary>
    ''' Saves the modified rows from the table.
    ''' </summary>
    Public Overrides Sub Save() Implements IManagementDatabaseCustomTable.Save

        Dim lastDeletedRow As Database_Management_API.DatabaseRow = Nothing

        Try

            ' The loop iterates over a copy because rows are removed from deletedRows inside
            ' it. A row leaves the queue only after its delete succeeds, so after a failure
            ' the failed row and the rest stay queued for the next Save.
            For Each deletedRow As Database_Management_API.DatabaseRow In deletedRows.ToList()

                lastDeletedRow = deletedRow

                UnderlyingDb.DeleteDatabaseRow(deletedRow, throwOnError:=True)
                deletedRows.Remove(deletedRow)

            Next

        Catch ex As Exception

            ' This stays empty when the failing row or its GUID is Nothing, which leaves a
            ' blank in the message.
            Dim deletedRowGuid As String = ""
            If lastDeletedRow IsNot Nothing AndAlso lastDeletedRow.GUID IsNot Nothing Then
                deletedRowGuid = lastDeletedRow.GUID
            End If

            Throw New QdvApiException(String.Format("Couldn't delete the row {0}.", deletedRowGuid), ErrorIDs.MngDatabase_DeleteRowFailed, ex)

        End Try

        ' Edited rows are saved only after every queued delete has succeeded. A delete failure
        ' throws above and leaves all edits unsaved.
        Dim changedRows As IEnumerable(Of IManagementDatabaseTableRow) = Rows.Where(Function(row2) row2.IsDirty)

        For Each row As IManagementDatabaseTableRow In changedRows

            row.Save()

        Next

    End Sub

#Region "Private Methods"

    Private Function GetInternalRow(rowGuid As String) As Database_Management_API.DatabaseRow

        Dim result As Database_Management_API.DatabaseRow = Nothing

        Try

            ' Any exception raised while scanning yields Nothing, the same result as finding
            ' no match.
            result = TryCast(workbookInfo.LstDRows(False).Where(Function(row) row.Guid = rowGuid).
                Select(Function(row) row).FirstOrDefault(), Database_Management_API.DatabaseRow)

        Catch ex As Exception

        End Try

        Return result

    End Function

#End Region

#End Region

End Class
