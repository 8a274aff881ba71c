' Declares a per-column record (ColTemp) whose Field property picks a storage field from UseWhat
' unless one is set explicitly. It also declares exception types for project, column, series and
' access failures. MgmtUtility builds lowercase "table.column" IDs and launches the external
' estimate executable with backslash-prefixed switches to create or link an estimate. It also
' registers column definers in a dictionary or list. PMEstimate is an estimate record whose
' equality and hash code depend only on Id.
Imports System.Environment
Imports DBManagement = LorsaTro.Data.DBManagement
Imports System.Data.SQLite
Imports Ixdaza.CommonApi
Imports System.IO

''' <summary>
''' Carries one column's names, IDs and value; Field resolves which storage field the value belongs
''' to.
''' </summary>
Class ColTemp
  Inherits System.Object

  Public Property Name As String = ""

  Public Property XtendedFieldName As String = ""

  Public Property ProjectName As String = ""

  Public Property IsFree() As Boolean = False

  Public Property IDToShow() As Integer = 0

  Public Property RowId() As Integer = 0

  Public Property UseWhat As Integer = -1

  ''' <summary>
  ''' Untyped and initialised to ""; an empty value means Field is derived from UseWhat instead of
  ''' returned as stored.
  ''' </summary>
  Private fieldVal = ""
  Public Property Field As String
    Get
      ' UseWhat of -1, 0 or 6 gives NumericValue; 1 gives TextValue; 2 to 5 and 7 upward give
      ' AnyDocument.
      If fieldVal = "" Then
        Dim FieldName As String = "NumericValue"
        If UseWhat = 1 Then
          FieldName = "TextValue"
        ElseIf UseWhat > 1 And UseWhat <> 6 Then
          FieldName = "AnyDocument"
        End If
        Return FieldName
      Else
        Return CStr(fieldVal)
      End If
    End Get
    Set(value As String)
      ' Assigning "" switches Field back to the value derived from UseWhat.
      fieldVal = value
    End Set
  End Property

  Public Property GUID As String = ""

  Public Property Value As Object = Nothing

End Class

Public Class ProjectVersionNotExistException
  Inherits ApplicationException

  Sub New(ByVal projectID As Guid, ByVal projectVer As Integer)
    MyBase.New(String.Format("Project {0}, version {1} does not exist.", projectID, projectVer))
  End Sub

End Class

Public Class DatabaseManagementNotExistsException
  Inherits System.ApplicationException

  Sub New(ByVal databaseManagement As String)
    MyBase.New(databaseManagement)
  End Sub
End Class

Public Class ProjectColumnNotExistException
  Inherits System.ApplicationException

  Sub New(ByVal colName As String)
    MyBase.New(colName)
  End Sub
End Class

Public Class ProjectUpdateFailedException
  Inherits System.ApplicationException

  Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class InvalidSeriesCodeException
  Inherits System.ApplicationException
  ''' <summary>
  ''' Code and column are kept as fields so handlers can read them without parsing the message.
  ''' </summary>
  Public InvalidCode As String
  Public SeriesColumn As String
  Sub New(ByVal seriesColumn As String, invalidCode As String)
    MyBase.New(String.Format("Invalid code: {0} for series column {1}.", invalidCode, seriesColumn))
    Me.SeriesColumn = seriesColumn
    Me.InvalidCode = invalidCode
  End Sub
End Class

Public Class UserNotAuthenticatedException
  Inherits System.ApplicationException

  Sub New()
    MyBase.New()
  End Sub
End Class

Public Class ProjectAccessDeniedException
  Inherits System.ApplicationException

  Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class ProjectSubDataUpdateNotSupportedException
  Inherits System.ApplicationException

  Sub New()
    MyBase.New("Update of project sub data is not supported.")
  End Sub
End Class

Public Class ProjectColumnWriteDeniedException
  Inherits ApplicationException

  Sub New(ByVal columnID As String)
    MyBase.New("Update of '" & columnID & "' denied.")
  End Sub
End Class

Public Class ProjectColumnReadDeniedException
  Inherits ApplicationException

  Sub New(ByVal columnID As String)
    MyBase.New("Reading of '" & columnID & "' denied.")
  End Sub
End Class

Public Class MgmtUtility
  ''' <summary>
  ''' Trims and lowercases both parts, so (" Proj ", "Name ") gives "proj.name" and a Nothing table
  ''' gives ".name"; columnName must not be Nothing.
  ''' </summary>
  Public Shared Function GetColumnId(ByVal tableName As String, ByVal columnName As String) As String
    Return String.Format("{0}.{1}", If(tableName, "").Trim.ToLower, columnName.Trim.ToLower)
  End Function

  ''' <summary>
  ''' Returns everything after the first dot, so "proj.name.x" gives "name.x"; an ID without a dot
  ''' comes back unchanged.
  ''' </summary>
  Public Shared Function GetColumnNameFromColumnId(ByVal columnId As String) As String
    If Not columnId.Contains(".") Then Return columnId
    Return columnId.Substring(columnId.IndexOf(".") + 1, columnId.Length - columnId.IndexOf(".") - 1)
  End Function

  ''' <summary>
  ''' Checks the target folder, then starts the executable without waiting for it, passing every
  ''' value as a switch.
  ''' </summary>
  Public Shared Sub CreateEstimate(ByVal projectSource As Integer, ByVal mgmtDb As String, ByVal projectID As System.Guid, ByVal BridgeFullPathToTemplate As String, ByVal BridgePathToEstimate As String, ByVal BridgeFileNameOfEstimate As String, Optional ByVal importContentFrom As String = "", Optional ByVal autoCreateFolder As Boolean = False)
    Dim QdvExePath As String = QDAPI.Common.GetQdvApplicationExecutablePath()
    ' Trailing backslashes are removed because a quoted argument ending in \" would escape its
    ' closing quote under Windows command-line parsing.
    BridgePathToEstimate = BridgePathToEstimate.TrimEnd("\"c)
    ' An empty folder path skips the check. A missing folder is created only when autoCreateFolder
    ' is set; otherwise the method throws before anything is launched.
    If Not String.IsNullOrEmpty(BridgePathToEstimate) AndAlso Not Directory.Exists(BridgePathToEstimate) Then
      If autoCreateFolder Then
        Directory.CreateDirectory(BridgePathToEstimate)
      Else
        Throw New ApplicationException(String.Format(My.Resources.DirectoryNotExists, BridgePathToEstimate))
      End If
    End If
    Process.Start(QdvExePath, String.Format("\ProjectSource={0} \MgmtDatabase=""{1}"" \ProjectID={2} \BridgeFullPathToTemplate=""{3}"" \BridgePathToEstimate=""{4}"" \BridgeFileNameOfEstimate=""{5}"" \ImportContentFrom=""{6}""", projectSource, mgmtDb, projectID, BridgeFullPathToTemplate, BridgePathToEstimate, BridgeFileNameOfEstimate, importContentFrom))
  End Sub

  ''' <summary>
  ''' Uses the same switches as CreateEstimate plus LinkToEstimate and OldEstimate; no folder check
  ''' or creation happens here.
  ''' </summary>
  Public Shared Sub LinkToEstimate(ByVal projectSource As Integer, ByVal mgmtDb As String, ByVal projectID As System.Guid, ByVal estimateFullPath As String, ByVal oldEstimate As String, ByVal BridgeFullPathToTemplate As String, ByVal BridgePathToEstimate As String, ByVal BridgeFileNameOfEstimate As String, Optional ByVal importContentFrom As String = "")
    Dim QdvExePath As String = QDAPI.Common.GetQdvApplicationExecutablePath()
    BridgePathToEstimate = BridgePathToEstimate.TrimEnd("\"c)
    Process.Start(QdvExePath, String.Format("\ProjectSource={0} \MgmtDatabase=""{1}"" \ProjectID={2} \LinkToEstimate=""{3}"" \OldEstimate=""{4}"" \BridgeFullPathToTemplate=""{5}"" \BridgePathToEstimate=""{6}"" \BridgeFileNameOfEstimate=""{7}"" \ImportContentFrom=""{8}""", projectSource, mgmtDb, projectID, estimateFullPath, oldEstimate, BridgeFullPathToTemplate, BridgePathToEstimate, BridgeFileNameOfEstimate, importContentFrom))
  End Sub

  Public Shared Sub OpenEstimate(ByVal estimateFullPath As String)
    QDAPI.Common.OpenEstimate(estimateFullPath)
  End Sub

  Public Shared Function SelectEstimate() As String
    Dim fb As New OpenFileDialog With {.Title = My.Resources.FileDialog_SelectEstimate_Title, .Filter = My.Resources.FileDialog_SelectEstimate_Filter, .CheckFileExists = True}
    If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
      Return fb.FileName
    End If
    ' Cancelling the dialog yields "" rather than Nothing.
    Return ""
  End Function

  ''' <summary>
  ''' Keys the definer by the caller's columnID, which need not match GetColumnId; Dictionary.Add
  ''' throws if that ID is already present.
  ''' </summary>
  Friend Shared Sub AddMgmtColumn(ByVal MyAPI As QDAPI.Common, ByVal projectData As Dictionary(Of String, QDAPI.ColumnDefiner), ByVal columnID As String, ByVal tableName As String, ByVal colName As String, ByVal fieldFormat As FieldFormat, ByVal fieldSize As Integer, series As Dictionary(Of String, String), ByVal colPerm As QDAPI.Common.AllowEntryE, Optional ByVal rowid As Integer = 0)
    ' The source table is None, and the display name and internal name are both colName.
    Dim col As New QDAPI.ColumnDefiner(colName, columnID, QDAPI.FromWhichTableEnum.None, colName, fieldFormat, fieldSize, Nothing, colPerm, MyAPI) With {.RowId = rowid}
    col.Series = series
    col.TableName = tableName
    projectData.Add(columnID, col)
  End Sub

  Friend Shared Sub AddInternalColumn(ByVal MyAPI As QDAPI.Common, ByVal columns As List(Of QDAPI.ColumnDefiner), ByVal tableName As String, ByVal colName As String, ByVal fieldFormat As FieldFormat, ByVal fieldSize As Integer, ByVal colPerm As QDAPI.Common.AllowEntryE)
    ' Unlike AddMgmtColumn, the ID is built with GetColumnId, and the list accepts duplicates.
    Dim colId As String = MgmtUtility.GetColumnId(tableName, colName)
    Dim col As New QDAPI.ColumnDefiner(colName, colId, QDAPI.FromWhichTableEnum.None, colName, fieldFormat, fieldSize, Nothing, colPerm, MyAPI)
    col.TableName = tableName
    columns.Add(col)
  End Sub

  Public Shared Function IsQDVInstalled() As Boolean
    Try
      ' An empty or Nothing executable path counts as not installed.
      Return Not String.IsNullOrEmpty(QDAPI.Common.GetQdvApplicationExecutablePath())
    Catch ex As Exception
      ' Any failure is reported through the shared handler and treated as not installed rather
      ' than rethrown.
      Common.CommonUtility.HandleGeneralError(ex, True, "")
      Return False
    End Try
  End Function
End Class

''' <summary>
''' Class to handle PM table estimates
''' </summary>
Public Class PMEstimate
  Implements IEquatable(Of PMEstimate)
  ''' <summary>
  ''' Id alone drives Equals and GetHashCode, so two estimates still at the default -1 compare equal
  ''' whatever their other fields hold.
  ''' </summary>
  Public Id As Integer = -1
  Public Number As String
  Public EstimatePath As String
  Public ProjectID As Guid
  Public IsLocked As Boolean
  Public IsOpenedOnce As Boolean
  Public MergeDate As Date
  Public OwnerGroupName As String
  Public ParentID As Guid
  Public IssuedFor As String
  Public IssuedForGroup As Boolean

  Public Overrides Function ToString() As String
    Return Id.ToString + " - " + ProjectID.ToString
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Nothing Then Return False
    Dim objAsPart = TryCast(obj, PMEstimate)
    If objAsPart Is Nothing Then Return False
    ' Delegates to the typed overload, so both Equals forms agree.
    Return Equals(objAsPart)
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return Id
  End Function

  Public Overloads Function Equals(ByVal other As PMEstimate) As Boolean Implements IEquatable(Of PMEstimate).Equals
    If other Is Nothing Then Return False
    Return (Me.Id.Equals(other.Id))
  End Function
End Class
