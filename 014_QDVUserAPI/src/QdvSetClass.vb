' Each instance stands for one stored set: the row's identity and descriptive fields are captured
' once by the constructor, and the set's contents are always fetched from or written to the parent
' database using Id. GetWorkbook is the one exception. When the calling context reports this same
' set Id, it hands back the workbook held by that context, not a copy rebuilt from storage. The
' same object serves both the newer ISet interface and the legacy QdvSet interface.
Imports QDAPI
Imports SpreadsheetGear
Imports System.ComponentModel
Imports Ixdaza.UserApi

Friend Class QdvSetClass
    Implements QdvSet
    Implements ISet

    ''' <summary>
    ''' Nothing in this class changes these fields after construction, so a SetFieldValue call
    ''' writes to the database but does not refresh the cached properties.
    ''' </summary>
    Private _ParentDatabase As QdvSetDatabaseClass
    Private _Id As Long
    Private _Reference As String
    Private _Description As String
    Private _Family As String
    Private _Manufacturer As String
    Private _UserDefinedField As String
    Private _KeepDepths As Boolean

    ReadOnly Property Description As String Implements ISet.Description
        Get
            Return _Description
        End Get
    End Property

    ReadOnly Property Family As String Implements ISet.Family
        Get
            Return _Family
        End Get
    End Property

    ReadOnly Property Id As Long Implements ISet.Id
        Get
            Return _Id
        End Get
    End Property

    ReadOnly Property KeepDepths As Boolean Implements ISet.KeepDepths
        Get
            Return _KeepDepths
        End Get
    End Property

    ReadOnly Property Manufacturer As String Implements ISet.Manufacturer
        Get
            Return _Manufacturer
        End Get
    End Property

    ReadOnly Property ParentDatabase As ISetDatabase Implements ISet.ParentDatabase
        Get
            Return _ParentDatabase
        End Get
    End Property

    ReadOnly Property Reference As String Implements ISet.Reference
        Get
            Return _Reference
        End Get
    End Property

    ReadOnly Property UserDefinedField As String Implements ISet.UserDefinedField
        Get
            Return _UserDefinedField
        End Get
    End Property

    ''' <summary>
    ''' Obtained by callers with TryCast, so it can be Nothing; GetWorkbook then fails on the Id
    ''' comparison and returns Nothing through its Catch.
    ''' </summary>
    Private context As ICallingContext

Friend Sub New(ByVal parentDb As QdvSetDatabaseClass, ByVal id As Long, ByVal reference As String, ByVal description As String, ByVal family As String, _
               ByVal manufacturer As String, ByVal userDefinedField As String, ByVal keepDepths As Boolean, ByVal context As ICallingContext)
  _ParentDatabase = parentDb
  _Id = id
  _Reference = reference
  _Description = description
  _Family = family
  _Manufacturer = manufacturer
  _UserDefinedField = userDefinedField
  _KeepDepths = keepDepths
  Me.context = context
End Sub

    Function GetWorkbook() As IWorkbook Implements QdvSet.GetWorkbook, ISet.GetWorkbook
        Dim wbook As IWorkbook = Nothing
        Try
            ' A match means this set is the one the calling context is working on.
            If Id = context.CallingContextSetInfo.ID Then
                ' Must take the internal workbook otherwise we will receive stale info next time
                wbook = context.CallingContextSetInfo.Workbook
                Return wbook
            End If

            'read set
            wbook = _ParentDatabase.ReadWorkbookForSet(Id)
        Catch ex As Exception
            'do nothing as the receiver checks for nothing
        End Try
        ' Nothing signals failure: a missing context, an unreadable image or any other exception
        ' all end here without a workbook.
        Return wbook
    End Function

    ''' <summary>
    ''' Exceptions from saving or storing propagate to the caller. The calling context's in-memory
    ''' workbook is not touched here.
    ''' </summary>
    Sub WriteWorkbook(ByVal wbook As IWorkbook) Implements QdvSet.WriteWorkbook, ISet.WriteWorkbook
        'update set
        _ParentDatabase.WriteWorkbookForSet(Id, wbook)
    End Sub

    ''' <summary>
    ''' The parent wraps any read failure in a QdvApiException.
    ''' </summary>
    Public Function GetFieldValue(mnemonic As String) As Object Implements ISet.GetFieldValue
        Return _ParentDatabase.GetFieldValueForSet(Id, mnemonic)
    End Function

    Public Sub SetFieldValue(mnemonic As String, value As Object) Implements ISet.SetFieldValue
        _ParentDatabase.SetFieldValueForSet(Id, mnemonic, value)
    End Sub


    ''' <summary>
    ''' Explicit legacy implementation that returns the same parent object, typed for the QdvSet
    ''' interface.
    ''' </summary>
    Private ReadOnly Property ParentDatabaseLegacy As QdvSetDatabase Implements QdvSet.ParentDatabase
        Get
            Return _ParentDatabase
        End Get
    End Property

End Class
