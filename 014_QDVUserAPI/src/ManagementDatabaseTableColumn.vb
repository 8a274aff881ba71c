' Wraps one management-database column descriptor as a column mapping. The constructor copies the
' descriptor's header, mnemonic, position, identifier flag and category once, so later changes to
' the descriptor are not seen. Only the table to show is resolved later, from the database object
' kept for that purpose.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase

Friend Class ManagementDatabaseTableColumn
    Implements IManagementDatabaseColumnMapping

    Private mgmtDatabase As IManagementDatabase

#Region "IColumnMapping Implementation"

    Public Property IncludedForReading As Boolean Implements IColumnMapping.IncludedForReading
    Public ReadOnly Property DisplayName As String Implements IColumnMapping.DisplayName
    Public ReadOnly Property Mnemonic As String Implements IColumnMapping.Mnemonic
    Public ReadOnly Property FieldType As TypeOfField Implements IColumnMapping.FieldType
    Public ReadOnly Property PositionInExpanded As Integer Implements IColumnMapping.PositionInExpanded
    Public ReadOnly Property Category As ColumnCategory Implements IColumnMapping.Category
    ''' <summary>
    ''' An ID of zero or less means the column shows no table.
    ''' </summary>
    Private TableToShowId As Integer = 0
    Private _TableToShow As IManagementDatabaseCustomTable = Nothing
    Public ReadOnly Property TableToShow As IManagementDatabaseCustomTable Implements IManagementDatabaseColumnMapping.TableToShow
        Get
            ' The lookup runs on first access. If no custom table has the ID, the result stays
            ' Nothing and the search is repeated on the next access.
            If _TableToShow Is Nothing AndAlso TableToShowId > 0 Then
                _TableToShow = mgmtDatabase.CustomTables.Where(Function(table) table.ID = TableToShowId).FirstOrDefault
            End If
            Return _TableToShow
        End Get
    End Property

#End Region

    Public ReadOnly Property IsIdentifier As Boolean Implements IManagementDatabaseColumnMapping.IsIdentifier

    Sub New(ByVal colmn As Database_Management_API.Column, mgmtDatabase As IManagementDatabase)
        Me.mgmtDatabase = mgmtDatabase
        _Category = ColumnHelper.GetColumnCategoryFromDescriptor(colmn)
        _DisplayName = colmn.FirstHeader
        ' Number and Formula map to their own field types; every other source setting is treated
        ' as text.
        Select Case colmn.UseWhatEnum
            Case Database_Management_API.UseWhat.Number
                _FieldType = TypeOfField.NumericValue
            Case Database_Management_API.UseWhat.Formula
                _FieldType = TypeOfField.Formula
            Case Else
                _FieldType = TypeOfField.Text
        End Select
        ' New mappings start included for reading, and callers may clear this flag.
        IncludedForReading = True
        _Mnemonic = colmn.Mnemonic
        _PositionInExpanded = colmn.Position
        TableToShowId = colmn.IDToShow
        _IsIdentifier = colmn.IsIdentifier
    End Sub
End Class
