''' <summary>
''' Serves as the base of the management database table classes. The constructor takes the table's
''' name and ID from a WorkbookInfo, and the underlying database is reached through the parent
''' ManagementDatabase. Column mappings and a mnemonic-to-column dictionary are built lazily from
''' the database's column list, filtered by the table ID. It can also produce a copy of the table's
''' workbook, adjusted by the given parameters, while derived classes supply Save.
''' </summary>
Friend MustInherit Class ManagementDatabaseTable
    Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable

    Protected ReadOnly workbookInfo As Database_Management_API.WorkbookInfo

    Public Sub New(database As ManagementDatabase, workbookInfo As Database_Management_API.WorkbookInfo)
        _Database = database
        _Name = workbookInfo.BelongsTo
        _ID = workbookInfo.BelongsToID
        Me.workbookInfo = workbookInfo
    End Sub

    Public MustOverride Sub Save() Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.Save

    Public Function GetReadOnlyCopyOfWorkbook(wbParameters As Ixdaza.UserApi.WorkbookParameters) As SpreadsheetGear.IWorkbook Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.GetReadOnlyCopyOfWorkbook
        Dim newWb As SpreadsheetGear.IWorkbook = Nothing
        Try
            ' Book must hold a WorkbookView; any other object makes DirectCast throw, and the
            ' Catch wraps that error with the original message.
            newWb = WorksheetManager.CopyWorkbook((DirectCast(Me.workbookInfo.Book, SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorkbook), wbParameters.FileFormat)
        Catch ex As Exception
            Throw New Ixdaza.UserApi.IxdazaApiException(ex.Message, ApiErrorCode.CannotGetReadOnlyCopyOfWorkbook, ex)
        End Try

        ' Also fails with an exception when CopyWorkbook returns Nothing.
        If Not IsNothing(newWb) Then
            If Not wbParameters.KeepProtected Then
                ' Do so if a some kind of programm can auto convert the estimate in other formats
                WorksheetManager.UnprotectWorkbook(newWb)
            End If

            If Not wbParameters.KeepFormulas Then
                ' Pasting each sheet's values onto its own cells replaces formulas with their
                ' computed results.
                For Each sheet As SpreadsheetGear.IWorksheet In newWb.Worksheets
                    sheet.Cells.Copy(sheet.Cells, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                Next
            End If

            If wbParameters.ShowHeadingsAndGridlines Then
                Dim sheetManager As New WorksheetManager
                sheetManager.ShowHeadingsAndGridlines(newWb)
            End If
        Else
            Throw New Ixdaza.UserApi.IxdazaApiException("Cannot get management DB table workbook!", ApiErrorCode.CannotGetReadOnlyCopyOfWorkbook)
        End If

        Return newWb
    End Function

    Private _Name As String
    Public ReadOnly Property Name As String Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.Name
        Get
            Return _Name
        End Get
    End Property

    Private _Database As ManagementDatabase
    Public ReadOnly Property Database As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.Database
        Get
            Return _Database
        End Get
    End Property

    Private _ID As Integer
    Public ReadOnly Property ID As Integer Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.ID
        Get
            Return _ID
        End Get
    End Property

    Protected ReadOnly Property UnderlyingDb As Database_Management_API.DB_API
        Get
            Return _Database.UnderlyingManagementDB
        End Get
    End Property

    Public ReadOnly Property IsEstimateTable As Boolean Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.IsEstimateTable
        Get
            ' An ID of 0 marks the estimate table.
            Return ID = 0
        End Get
    End Property

    Private _Columns As IEnumerable(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseColumnMapping) = Nothing
    Public ReadOnly Property Columns As IEnumerable(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseColumnMapping) Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTable.Columns
        Get
            ' Built once; column changes made later in the database are not reflected.
            If _Columns Is Nothing Then _Columns = GetColumnDefinitions()
            Return _Columns
        End Get
    End Property

    Private Function GetColumnDefinitions() As IEnumerable(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseColumnMapping)
        ' The column list is filled before it is read, and only columns whose BelongsToID equals
        ' this table's ID are kept.
        UnderlyingDb.FillColumns()
        Dim lstColumns As New List(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseColumnMapping)
        For Each column In UnderlyingDb.LstColumns
            If column.BelongsToID = ID Then
                Dim columnInfo = New ManagementDatabaseTableColumn(column, Database)
                lstColumns.Add(columnInfo)
            End If
        Next
        Return lstColumns
    End Function

    ''' <summary>
    ''' Maps each Mnemonic to its column for this table and is built on the first lookup.
    ''' Dictionary.Add throws if two of the table's columns share a Mnemonic.
    ''' </summary>
    Private internalColumns As IDictionary(Of String, Database_Management_API.Column) = Nothing
    Public Function GetInternalColumn(columnName As String) As Database_Management_API.Column
        If internalColumns Is Nothing Then
            internalColumns = New Dictionary(Of String, Database_Management_API.Column)
            UnderlyingDb.FillColumns()
            For Each column In UnderlyingDb.LstColumns
                If column.BelongsToID = ID Then
                    internalColumns.Add(column.Mnemonic, column)
                End If
            Next
        End If
        Dim retColumn As Database_Management_API.Column = Nothing
        ' An unknown name returns Nothing rather than throwing.
        internalColumns.TryGetValue(columnName, retColumn)
        Return retColumn
    End Function

End Class
