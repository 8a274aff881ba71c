' Holds one business unit paired with its user-tree branch, plus the per-user list permissions
' that unit has within a project. LoadListPermissions reads the all-users flag and, when that flag
' is off, the per-user rows into _listPermissions. HasListPermission and SetListPermission then
' work on that map in memory, and SaveListPermissions writes the map back. Load and save both end
' with ApplyChanges, which snapshots the map and flag so that RevertChanges can return to them.
' GetBUBranch builds instances from a unit row joined to its tree node, and GetBranchUsers lists
' the users linked to the branch.
Imports LorsaTro.Data
Imports LorsaTro.Data.DataFunctions

Public Class PMBranch
  Public TreeID As String
  Public TreeLabel As String
  Public UserBranchExists As Boolean
  Public BUID As Integer
  Public BUCode As String
  Public BUName As String
  Public BUExists As Boolean
  ''' <summary>
  ''' While True, HasListPermission grants every permission to every uid, and SaveListPermissions
  ''' removes the per-user rows.
  ''' </summary>
  Public AllUsersAccess As Boolean = True

  ''' <summary>
  ''' Snapshot written by ApplyChanges and read back by RevertChanges.
  ''' </summary>
  Private _originalListPermissions As Dictionary(Of Integer, PMWorkbookPermission) = New Dictionary(Of Integer, PMWorkbookPermission)
  Private _listPermissions As Dictionary(Of Integer, PMWorkbookPermission) = New Dictionary(Of Integer, PMWorkbookPermission)
  Private _originalAllUsersAccess As Boolean = True
  Private _listPermissionsLoaded As Boolean
  Private _isChanged As Boolean
  Private _settings As Short

  Public Sub New(newTreeId As String, newTreeLabel As String, newBuId As Integer, newBuName As String, newBuCode As String, newSettings As Short)
    TreeID = newTreeId
    TreeLabel = newTreeLabel
    BUID = newBuId
    BUName = newBuName
    BUCode = newBuCode
    ' An empty or Nothing tree id marks the branch as absent, and GetBranchUsers then returns an
    ' empty list.
    UserBranchExists = Not String.IsNullOrEmpty(newTreeId)
    ' -1 is the "no unit" marker, so an id of 0 still counts as existing.
    BUExists = newBuId > -1
    _settings = newSettings
  End Sub

  Public ReadOnly Property IsPermissionChanged() As Boolean
    Get
      Return _isChanged
    End Get
  End Property

  Public ReadOnly Property IsPermissionLoaded() As Boolean
    Get
      Return _listPermissionsLoaded
    End Get
  End Property


  Public Property Settings As Short
    Get
      Return _settings
    End Get
    Set(value As Short)
      _settings = value
    End Set
  End Property

  Public Sub LoadListPermissions(pid As Integer, uid As Integer)
    Dim sqlQuery As String

    _listPermissions.Clear()
    Using cmd = MasterConMgr.CreateCommand($"select all_bu_users_access from eucc_projects_bu where bu_id = {BUID} and pid = {pid}")
      ' When no row matches, ExecuteScalar returns Nothing and the flag falls back to True.
      AllUsersAccess = CBool(If(cmd.ExecuteScalar, True))
      If Not AllUsersAccess Then
        ' A uid above -1 narrows the load to that one user; the single-argument overload passes -1
        ' to load every user.
        sqlQuery = $"SELECT uid, settings FROM eucc_projects_bu_access WHERE  bu_id = {BUID} and pid = {pid}{If(uid > -1, " and uid = " & uid.ToString, "")}"
        cmd.CommandText = sqlQuery
        Using dr = cmd.ExecuteReader()
          While dr.Read
            ' Each uid may appear at most once, since Dictionary.Add rejects a repeated key.
            _listPermissions.Add(dr.GetInt32(0), dr.GetInt32(1))
          End While
        End Using
      End If
    End Using
    ' The freshly loaded state becomes the baseline for RevertChanges.
    ApplyChanges()
    _listPermissionsLoaded = True
    _isChanged = False
  End Sub

  Public Sub LoadListPermissions(pid As Integer)
    LoadListPermissions(pid, -1)
  End Sub

  Public Function HasListPermission(source As Integer, listPerm As PMWorkbookPermission) As Boolean
    ' Every bit of listPerm must be present: a stored value of 3 tested against 2 gives 3 And 2 =
    ' 2, so True; tested against 4 it gives 0, so False.
    Return AllUsersAccess OrElse (_listPermissions.ContainsKey(source) AndAlso (_listPermissions(source) And listPerm) = listPerm)
  End Function

  ''' <summary>
  ''' Granting ORs the bits into an existing entry or adds a new one. Revoking clears bits but keeps
  ''' the entry even at zero, and does nothing for an unknown uid. The changed flag is set even when
  ''' nothing changes.
  ''' </summary>
  Public Sub SetListPermission(source As Integer, listPerm As PMWorkbookPermission, hasPermission As Boolean)
    _isChanged = True
    If hasPermission Then
      If Not _listPermissions.ContainsKey(source) Then
        _listPermissions.Add(source, listPerm)
      Else
        _listPermissions(source) = _listPermissions(source) Or listPerm
      End If
    Else
      If _listPermissions.ContainsKey(source) Then
        _listPermissions(source) = _listPermissions(source) And Not listPerm
      End If
    End If
  End Sub

  Public Sub SaveListPermissions(conMgr As ConnectionManager, pid As Integer)
    Dim updated As Integer

    If AllUsersAccess Then
      Using cmd = conMgr.CreateCommand($"DELETE FROM eucc_projects_bu_access WHERE bu_id = {BUID} and pid = {pid}")
        cmd.ExecuteNonQuery()
        cmd.CommandText = $"update eucc_projects_bu set all_bu_users_access = 1 where bu_id = {BUID} and pid = {pid}"
        cmd.ExecuteNonQuery()
      End Using
    Else
      Using cmd = conMgr.CreateCommand($"update eucc_projects_bu set all_bu_users_access = 0 where bu_id = {BUID} and pid = {pid}")
        updated = cmd.ExecuteNonQuery()
        ' If no eucc_projects_bu row matched, nothing per-user is written.
        If updated > 0 Then
          Dim updateSql As String = "update eucc_projects_bu_access set settings = @settings where pid = @pid and bu_id = @bu_id and uid = @uid"
          cmd.CommandText = updateSql
          cmd.AddParameter("@bu_id", System.Data.DbType.Int32, BUID)
          cmd.AddParameter("@pid", System.Data.DbType.Int32, pid)
          ' Placeholder values; each loop pass overwrites @uid and @settings.
          cmd.AddParameter("@uid", System.Data.DbType.Int32, -1)
          cmd.AddParameter("@settings", System.Data.DbType.Int32, -1)
          For Each kvp In _listPermissions
            cmd.Parameters("@uid").Value = kvp.Key
            cmd.Parameters("@settings").Value = kvp.Value
            ' Upsert: the update runs first, an insert follows when no row was touched, and the
            ' update text is restored for the next entry.
            If cmd.ExecuteNonQuery = 0 Then
              cmd.CommandText = "INSERT INTO eucc_projects_bu_access (bu_id, pid, uid, settings) values (@bu_id, @pid, @uid, @settings)"
              cmd.ExecuteNonQuery()
              cmd.CommandText = updateSql
            End If
          Next
        End If
      End Using
    End If
    ApplyChanges()
    _isChanged = False
  End Sub


  Public Function GetBranchUsers(accessibleBy As Boolean) As List(Of PMUser)
    Dim userlist As New List(Of PMUser)
    If UserBranchExists Then
      Dim sql, branch, listBranches As String
      branch = TreeID
      listBranches = "''"
      ' Walks up the tree id in four-character steps. For example "000100020003" adds itself, then
      ' "00010002", then "0001". The leading '' keeps the IN list from ever being empty.
      While branch.Length >= 4
        listBranches &= ", " & SQLString(branch)
        branch = branch.Substring(0, branch.Length - 4)
      End While
      Using conMgr = MasterConMgr
        conMgr.OpenConnection()
        ' With accessibleBy, the query selects non-administrator users owned by this branch or any
        ' ancestor, or granted access to this branch or to ''. Otherwise it selects only users
        ' owned by exactly this branch.
        sql = If(accessibleBy, $"select p.id from users p where (p.whoown in ({listBranches}) or p.id in (select uid from users_branch_access uba where uba.bid = {SQLString(TreeID)} or uba.bid = '')) and p.administrator<>'TRUE' order by p.username",
                               $"select p.id from users p join list_tree tr on tr.id = p.whoown and tr.source = 'users' where tr.id = {SQLString(TreeID)} order by login")
        Using dt = conMgr.GetDataTable(sql)
          For Each dr As DataRow In dt.Rows
            userlist.Add(New PMUser(CInt(dr("id"))))
          Next
        End Using
      End Using
    End If
    Return userlist
  End Function

  Public Sub ApplyChanges()
    ' A copy, so later SetListPermission calls cannot alter the snapshot.
    _originalListPermissions = New Dictionary(Of Integer, PMWorkbookPermission)(_listPermissions)
    _originalAllUsersAccess = AllUsersAccess
  End Sub

  Public Sub RevertChanges()
    ' The following ApplyChanges copies the restored map again, so the live map and the snapshot
    ' stay separate objects.
    _listPermissions = _originalListPermissions
    AllUsersAccess = _originalAllUsersAccess
    ApplyChanges()
  End Sub

  Public Overrides Function ToString() As String
    Return TreeLabel & " (" & BUCode & ")"
  End Function

  ''' <returns>Null if BU was not found</returns>
  Public Shared Function GetBUBranch(conMgr As ConnectionManager, buid As Integer) As PMBranch
    ' The left join keeps a unit that has no tree node labelled 'BU' plus its code; such a row
    ' yields a null lt.id.
    Using reader = conMgr.GetDataReader($"select lt.id, lt.label, b.id as bu_id, b.bu_name, b.bu_code from eucc_bu b left join list_tree lt on lt.source = 'users' and lt.label = 'BU' + b.bu_code where b.id = {buid}")
      If reader.Read Then
        Return GetBUBranch(reader)
      End If
    End Using
    Return Nothing
  End Function

  Public Shared Function GetBUBranch(dr As IDataReader) As PMBranch
    ' A null tree id builds a branch whose UserBranchExists is False. Both paths start with
    ' settings 0.
    If IsDBNull(dr("id")) Then
      Return New PMBranch(Nothing, Nothing, dr.GetInt32(2), dr.GetString(3), dr.GetString(4), 0)
    End If
    Return New PMBranch(dr.GetString(0), dr.GetString(1), dr.GetInt32(2), dr.GetString(3), dr.GetString(4), 0)
  End Function
End Class
