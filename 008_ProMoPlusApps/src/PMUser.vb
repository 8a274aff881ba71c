' Loads a user record from the users table, authenticates it, works out its level, access level
' and branch access, and holds its user-wide and per-list permission flags. Each LoadUserBy method
' adds a WHERE clause to baseSQL and hands the command to LoadUser. LoadUser fills the fields,
' decides authentication by user type, resolves level labels, and can reload list permissions.
' BranchAccessList is built on first read and then cached, and the branch-based members read
' through it. Save writes the fields back inside a transaction, using LastChgDate as a concurrency
' check, and then rewrites the list permissions.
Imports System.Security.Principal
Imports System.DirectoryServices.AccountManagement
Imports System.Data.Common
Imports ProMoPlus.Common
Imports LorsaTro.Common
Imports LorsaTro.Data

Public Class PMUser

    ''' <summary>
    ''' A negative ID marks a user not yet stored, so Save inserts instead of updating.
    ''' </summary>
    Public ID As Integer = -999
    Public UserName As String
    Public Login As String
    Public Password As String = ""
    Public Email As String = ""
    Public Telephone As String = ""
    Public Comment As String = ""
    Public UserLevelID As String
    Public UserLevel As String
    ''' <summary>
    ''' IsAdmin is true only for the exact text "TRUE"; PromoteToAdmin writes "TRUE" or an empty
    ''' string.
    ''' </summary>
    Public Administrator As String = "FALSE"
    ''' <summary>
    ''' In LoadUser, 0 makes the access level equal the user level, 1 leaves it unrestricted, and n
    ''' above 1 drops n-1 four-character segments from UserLevelID.
    ''' </summary>
    Public AuthLevel As Integer
    Public AccessLevelID As String
    Public AccessLevel As String
    Public LastChgUser As String
    ''' <summary>
    ''' Save uses this as a concurrency token: the UPDATE matches only while the stored lastchgdate
    ''' still equals this value.
    ''' </summary>
    Public LastChgDate As Date
    Public UserType As PMUserType
    Public SID As String = ""
    Public UserGroupPath As String = ""

    Private _userPermissions As PMUserPermission
    ''' <summary>
    ''' Keyed by list source name; each value is a set of permission bit flags.
    ''' </summary>
    Private _listPermissions As New Dictionary(Of String, PMListPermission)
    Private _isAuthenticated As Boolean

    ''' <summary>
    ''' LoadUser reads the first columns by position (0 id, 1 whoown, 2 username, 3 password, 4
    ''' administrator, 5 settings, 6 authLevel, 7 login, 8 user_type, 9 lastchgdate) and the rest by
    ''' name, so the column order must stay as it is.
    ''' </summary>
    Private Const baseSQL = "SELECT id,whoown,username,password,administrator,settings,authLevel,login,user_type,lastchgdate,sid, dbo.GetUserGroupPath(whoown) as usergrouppath,email,telephone,comment FROM users"

    ''' <summary>
    ''' Copies only the permissions, user type and admin flag. The list-permission dictionary is a
    ''' new instance, so changing the copy leaves the base user alone. ID keeps -999, so a Save on
    ''' the copy inserts a row.
    ''' </summary>
    Public Sub New(ByVal baseUser As PMUser)
        _userPermissions = baseUser.UserPermissions
        _listPermissions = New Dictionary(Of String, PMListPermission)(baseUser._listPermissions)
        UserType = baseUser.UserType
        Administrator = baseUser.Administrator
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(ByVal id As Integer)
        ' Passes Nothing as the password, so for Application users the authentication result
        ' depends on how the stored password compares with Nothing.
        LoadUserByID(id, Nothing)
    End Sub

    Public ReadOnly Property ParentLevelID() As String
        Get
            ' Level IDs are built from four-character segments, so the parent is the ID without
            ' its last segment: "00010002" gives "0001".
            If UserLevelID.Length = 0 Then
                Return ""
            Else
                Return UserLevelID.Substring(0, UserLevelID.Length - 4)
            End If
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean
        Get
            Return _isAuthenticated
        End Get
    End Property

    Public Function IsSameOrBelowLevel(ByVal levelID As String) As Boolean
        ' Prefix match: with UserLevelID "0001", both "0001" and "00010003" match but "0002" does
        ' not. An empty UserLevelID matches every level.
        Return levelID Like UserLevelID & "*"
    End Function

    Public ReadOnly Property IsAdmin() As Boolean
        Get
            Return Administrator = "TRUE"
        End Get
    End Property

    Private _hasAllBranchAccess As Boolean
    Public ReadOnly Property HasAllBranchAccess() As Boolean
        Get
            Return _hasAllBranchAccess
        End Get
    End Property

    Private _branchAccessList As List(Of PMBranch)
    Public ReadOnly Property BranchAccessList() As List(Of PMBranch)     ' list of BUs this user has access to 200422
        Get
            ' Built once per instance. Users with all-branch access get an empty list, so
            ' IsMemberOfBU and CanUpdateWorkbookBUCodeList find no branches for them.
            If _branchAccessList Is Nothing Then
                If HasAllBranchAccess Then
                    _branchAccessList = New List(Of PMBranch)
                Else
                    _branchAccessList = GetBranchAccessList(ID, UserLevelID)
                End If
            End If

            Return _branchAccessList
        End Get
    End Property

    Public Function IsMemberOfBU(ByVal buid As Integer) As Boolean
        Return BranchAccessList.Exists(Function(bp As PMBranch) bp.BUID = buid)
    End Function

    Public ReadOnly Property BUCode() As String
        Get
            If UserLevelID = "" Then
                Return ""
            Else
                ' Drops the first two characters of the level label, so "BU1234" gives "1234".
                ' This matches the 'BU' + bu_code join in GetBranchAccessList.
                Return UserLevel.Substring(2)
            End If
        End Get
    End Property

    Private _BUid As Integer
    Public ReadOnly Property BUid() As Integer
        Get
            Return _BUid
        End Get
    End Property

    Public ReadOnly Property CanUpdateWorkbookBUCodeList() As List(Of String)   ' 200410
        Get
            ' Keeps only branches linked to a row in eucc_bu on which the branch grants this user
            ' UpdateWorkbook. A new list is built on every read.
            Dim canUpdateIDList As New List(Of String)
            For Each branch As PMBranch In BranchAccessList
                If branch.BUExists AndAlso branch.HasListPermission(ID, PMWorkbookPermission.UpdateWorkbook) Then
                    canUpdateIDList.Add(branch.BUCode)
                End If
            Next

            Return canUpdateIDList
        End Get
    End Property



    Public Sub LoadUserByLogin(ByVal login As String, ByVal psw As String, ByVal userType As PMUserType, Optional ByVal loadListPerms As Boolean = True)
        If (login Is Nothing) Then Throw New ArgumentNullException("login")

        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using cmd As DbCommand = mcm.CreateCommand(baseSQL & " WHERE login = @login AND user_type = @user_type")
                CommandAddParameter(cmd, "login", login)
                CommandAddParameter(cmd, "user_type", userType)
                ' Passing loadListPerms as False skips reading list_permissions.
                LoadUser(cmd, psw, loadListPerms)
            End Using
        End Using
    End Sub

    Public Sub LoadUserByLogin(ByVal oidcLoginResult As LorsaTro.Oidc.OidcLoginResult, ByVal login As String, Optional ByVal loadListPerms As Boolean = True)
        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using cmd As DbCommand = mcm.CreateCommand(baseSQL & " WHERE login = @login AND user_type = @user_type")
                CommandAddParameter(cmd, "login", login)
                CommandAddParameter(cmd, "user_type", PMUserType.Application)
                ' User type is always Application. LoadUser first resets _isAuthenticated, so the
                ' OIDC result must be assigned after it returns.
                LoadUser(cmd, Nothing, loadListPerms)
                _isAuthenticated = oidcLoginResult.IsAuthenticated
            End Using
        End Using
    End Sub

    Private Sub LoadUserByID(ByVal id As Integer, ByVal psw As String)
        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using cmd As DbCommand = mcm.CreateCommand(baseSQL & " WHERE id = @id")
                CommandAddParameter(cmd, "id", id)
                LoadUser(cmd, psw)
            End Using
        End Using
    End Sub

    Public Sub LoadUserBySID(ByVal SID As String, ByVal userType As PMUserType)
        If (SID Is Nothing) Then Throw New ArgumentNullException("SID")

        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using cmd As DbCommand = mcm.CreateCommand(baseSQL & " WHERE sid = @sid AND user_type = @user_type")
                CommandAddParameter(cmd, "sid", SID)
                CommandAddParameter(cmd, "user_type", userType)
                ' Passes an empty password; NTGroup and WindowsAuthentication users are
                ' authenticated from their SID instead.
                LoadUser(cmd, "")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads only the first matching row and throws PMUserNotExistsException when there is none.
    ''' Before any check, the user counts as not authenticated.
    ''' </summary>
    Private Sub LoadUser(ByVal cmd As DbCommand, ByVal psw As String, Optional ByVal loadListPerms As Boolean = True)
        _isAuthenticated = False

        Dim mcm As ConnectionManager = PMGlobal.MasterConMgr
        ' On databases without the GetUserGroupPath function, the call is replaced by an empty
        ' string literal so the same query still runs, and UserGroupPath becomes empty.
        If Not mcm.FunctionExists("GetUserGroupPath") Then cmd.CommandText = cmd.CommandText.Replace("dbo.GetUserGroupPath(whoown)", "''")

        Using dr As DbDataReader = cmd.ExecuteReader
            If dr.Read Then
                ID = dr.GetInt32(0)
                Login = dr.GetString(7)
                UserLevelID = dr.GetString(1)
                UserName = dr.GetString(2)
                Administrator = dr.GetString(4)
                ' Admins get every user permission, whatever the stored settings value holds.
                _userPermissions = If(IsAdmin, PMUserPermission.All, dr.GetInt32(5))
                AuthLevel = dr.GetInt32(6)
                UserType = dr.GetByte(8)
                ' A password is kept only for Application users; Save writes an empty one for
                ' every other type.
                Password = If(UserType = PMUserType.Application, dr.GetString(3), "")
                Email = dr("email").ToString
                Telephone = dr("telephone").ToString
                Comment = dr("comment").ToString
                SID = CStr(dr("sid"))
                LastChgDate = dr.GetDateTime(9)
                UserGroupPath = CStr(dr("usergrouppath"))
                ' The reader is closed here, before the following lookups run through mcm.
                dr.Close()

                ' Forcing AuthLevel 1 for admins makes the Select below leave their access level
                ' unrestricted.
                If IsAdmin Then AuthLevel = 1

                ' Application users must supply the stored password. NTGroup users pass when the
                ' current user is in the group with this SID. WindowsAuthentication users pass
                ' when this SID equals the current Windows identity. Any other type fails.
                Select Case UserType
                    Case PMUserType.Application
                        _isAuthenticated = (Password = psw)
                    Case PMUserType.NTGroup
                        _isAuthenticated = PMApplication.IsCurrentUserInGroup(SID)
                    Case PMUserType.WindowsAuthentication
                        _isAuthenticated = (SID = ActiveDirectory.CurrentWindowsIdentity.User.Value)
                    Case Else : _isAuthenticated = False
                End Select

                UserLevel = ""
                If UserLevelID.Length > 0 Then
                    UserLevel = CStr(mcm.ExecuteScalar(String.Format("SELECT label FROM list_tree WHERE source = 'users' AND id = {0}", SQLString(UserLevelID))))
                End If

                ' All-branch access is granted when the user has no level, is an admin, or has a
                ' users_branch_access row with an empty bid.
                _hasAllBranchAccess = (UserLevelID = "" OrElse IsAdmin) OrElse mcm.ExecuteScalar("select uid from users_branch_access where bid = '' and uid = " & ID.ToString) IsNot Nothing
                _BUid = mcm.ExecuteScalar("select id from eucc_bu where bu_code = " & SQLString(BUCode))

                Select Case AuthLevel
                    Case 0 'i.e. The default from the previous version
                        AccessLevelID = UserLevelID
                        AccessLevel = UserLevel
                    Case 1
                        AccessLevelID = ""
                        AccessLevel = ""
                    Case Else
                        ' With UserLevelID "000100020003" (12 characters), AuthLevel 2 keeps 12 -
                        ' 4 = 8 characters, "00010002". AuthLevel 3 keeps "0001". AuthLevel 5
                        ' gives Max(12 - 16, 0) = 0 characters, an empty ID, and so an empty
                        ' AccessLevel.
                        AccessLevelID = UserLevelID.Substring(0, Math.Max(UserLevelID.Length - (AuthLevel - 1) * 4, 0))
                        If AccessLevelID.Length > 0 Then
                            AccessLevel = CStr(mcm.GetScalarValue(String.Format("SELECT label FROM list_tree WHERE source = 'users' AND id = {0}", SQLString(AccessLevelID))))
                        Else
                            AccessLevel = ""
                        End If
                End Select

                ' Empty labels, such as those for users with no level, are shown as the Tous
                ' resource text.
                If String.IsNullOrEmpty(UserLevel) Then
                    UserLevel = My.Resources.Tous
                End If

                If String.IsNullOrEmpty(AccessLevel) Then
                    AccessLevel = My.Resources.Tous
                End If

                If loadListPerms Then
                    LoadListPermissions()
                End If
            Else
                Throw New PMUserNotExistsException
            End If
        End Using
    End Sub

    Private Sub LoadListPermissions()
        ' Cleared first so a reload replaces the entries. Two rows with the same source would make
        ' Add throw.
        _listPermissions.Clear()

        Using dr As DbDataReader = MasterConMgr.ExecuteReader(String.Format("SELECT source, settings FROM list_permissions WHERE uid = {0}", ID))
            While dr.Read
                _listPermissions.Add(dr.GetString(0), dr.GetInt32(1))
            End While
        End Using
    End Sub

    Public Function HasUserPermission(ByVal userPerm As PMUserPermission) As Boolean
        ' Every requested bit must be set: asking for two flags when only one is held returns
        ' False. Admins always pass.
        Return IsAdmin OrElse ((_userPermissions And userPerm) = userPerm)
    End Function


    Public Function HasListPermission(ByVal source As String, ByVal listPerm As PMListPermission) As Boolean
        ' AndAlso binds tighter than OrElse, so admins pass outright. Other users need the
        ' requested bits on the source and the Projects user permission.
        Return IsAdmin OrElse (_listPermissions.ContainsKey(source) AndAlso (_listPermissions(source) And listPerm) = listPerm) _
                    AndAlso HasUserPermission(PMUserPermission.Projects)
    End Function

    Public Sub SetUserPermission(ByVal userPerm As PMUserPermission, ByVal hasPermission As Boolean)
        If hasPermission Then
            _userPermissions = _userPermissions Or userPerm
        Else
            ' Clears only the given bits and leaves the others as they are.
            _userPermissions = _userPermissions And Not userPerm
        End If
    End Sub

    Public Sub SetListPermission(ByVal source As String, ByVal listPerm As PMListPermission, ByVal hasPermission As Boolean)
        If hasPermission Then
            If Not _listPermissions.ContainsKey(source) Then
                _listPermissions.Add(source, listPerm)
            Else
                _listPermissions(source) = _listPermissions(source) Or listPerm
            End If
        Else
            If _listPermissions.ContainsKey(source) Then
                ' Clearing a source that has no entry does nothing. An entry whose bits are all
                ' cleared stays in the dictionary and is saved with 0.
                _listPermissions(source) = _listPermissions(source) And Not listPerm
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the whole flag set for the source instead of merging bits as SetListPermission
    ''' does.
    ''' </summary>
    Public Sub SetListPermissions(ByVal source As String, ByVal listPerms As PMListPermission)
        If Not _listPermissions.ContainsKey(source) Then
            _listPermissions.Add(source, listPerms)
        Else
            _listPermissions(source) = listPerms
        End If
    End Sub

    Public ReadOnly Property UserPermissions() As PMUserPermission
        Get
            Return _userPermissions
        End Get
    End Property

    Private Sub SaveListPermissions()
        ' Deletes every stored row for the user, then inserts one row per dictionary entry. Save
        ' calls this inside its transaction scope.
        Using cmd As DbCommand = MasterConMgr.CreateCommand(String.Format("DELETE FROM list_permissions WHERE uid = {0}", ID))
            cmd.ExecuteNonQuery()

            cmd.CommandText = "INSERT INTO list_permissions (source, uid, settings) VALUES (?source, ?uid, ?settings)"

            For Each perm As KeyValuePair(Of String, PMListPermission) In _listPermissions
                ' The command is reused, so the previous entry's parameters are cleared first.
                cmd.Parameters.Clear()
                CommandAddParameter(cmd, "uid", ID)
                CommandAddParameter(cmd, "source", perm.Key)
                CommandAddParameter(cmd, "settings", perm.Value)
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    Public Sub Save(Optional ByVal saveListPerms As Boolean = True)
        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()

            Using tr As Transactions.TransactionScope = mcm.BeginTranScope
                Using cmd As DbCommand = mcm.CreateCommand("")
                    ' Insert path: whoown and sid are written only here, so an update never
                    ' changes the user's level or SID.
                    If ID < 0 Then
                        cmd.CommandText = "INSERT INTO users (username, password, administrator, location, settings, login, whoown, authLevel, lastchguser, user_type, sid, email, telephone, comment) VALUES (?name, ?password, ?administrator, ?location, ?settings,?login,?whoown,?authLevel,?lastchguser,?user_type,?sid,?email,?telephone,?comment);SELECT @@IDENTITY as ID"
                        CommandAddParameter(cmd, "whoown", UserLevelID)
                        CommandAddParameter(cmd, "sid", SID)
                    Else
                        ' lastchgdate is set by the database date function named by
                        ' GetDateFncName. The WHERE clause on the old lastchgdate makes the update
                        ' miss when the row has been changed since it was loaded.
                        cmd.CommandText = String.Format("UPDATE users SET username = ?name, login = ?login, password = ?password, settings = ?settings, administrator = ?administrator, location=?location, authLevel=?authLevel, lastchguser=?lastchguser, lastchgdate={0}, user_type=?user_type, email = ?email, telephone = ?telephone, comment = ?comment WHERE id = @id AND lastchgdate = @oldLastChgdate", mcm.GetDateFncName)
                        CommandAddParameter(cmd, "id", ID)
                        CommandAddParameter(cmd, "oldLastChgdate", LastChgDate)
                    End If

                    CommandAddParameter(cmd, "name", UserName)
                    CommandAddParameter(cmd, "password", If(UserType = PMUserType.Application, Password, ""))
                    CommandAddParameter(cmd, "email", Email)
                    CommandAddParameter(cmd, "telephone", Telephone)
                    CommandAddParameter(cmd, "comment", Comment)
                    CommandAddParameter(cmd, "administrator", Administrator)
                    CommandAddParameter(cmd, "location", "")
                    CommandAddParameter(cmd, "settings", UserPermissions)
                    CommandAddParameter(cmd, "login", Login)
                    CommandAddParameter(cmd, "authLevel", AuthLevel)
                    CommandAddParameter(cmd, "user_type", UserType)
                    CommandAddParameter(cmd, "lastchguser", LastChgUser)

                    If ID < 0 Then
                        ' The INSERT text ends with SELECT @@IDENTITY, so ExecuteScalar returns
                        ' the new user ID.
                        ID = cmd.ExecuteScalar
                    Else
                        Dim num As Integer = cmd.ExecuteNonQuery
                        ' Zero rows means the row was changed or deleted since loading;
                        ' UserChangedException then ends the scope before Complete, so nothing is
                        ' committed.
                        If num <> 1 Then Throw New UserChangedException
                    End If

                    cmd.CommandText = "SELECT lastchgdate FROM users WHERE id = @id"
                    cmd.Parameters.Clear()
                    CommandAddParameter(cmd, "id", ID)
                    ' The new lastchgdate is read back so that the next Save passes the
                    ' concurrency check.
                    LastChgDate = CDate(cmd.ExecuteScalar)

                    If saveListPerms Then SaveListPermissions()
                    ' Complete runs only after the user row and list permissions are written;
                    ' leaving the scope without it rolls back both.
                    tr.Complete()
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub Delete(ByVal userID As Integer)
        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using tr As DbTransaction = mcm.BeginTransaction
                ' Rows in the access and permission tables are removed before the users row, all
                ' in one transaction.
                Using cmd As DbCommand = mcm.CreateCommand(String.Format("DELETE FROM users_branch_access WHERE uid = {0}; DELETE FROM eucc_projects_bu_access WHERE uid = {0}; DELETE FROM list_permissions WHERE uid = {0}; DELETE FROM users WHERE id = {0}", userID))
                    cmd.ExecuteNonQuery()
                    tr.Commit()
                End Using
            End Using
        End Using
    End Sub

    Public Function HasReadAccessToLevel(ByVal level As Integer) As Boolean
        ' Examples: AuthLevel 0 reads only level 0. AuthLevel 3 reads levels 0, 2 and 3, but not 1
        ' or 4. Admins and AuthLevel 1 read any level.
        Return (IsAdmin OrElse AuthLevel = 1 OrElse level = 0) OrElse (AuthLevel <> 0 AndAlso level <> 1 AndAlso AuthLevel >= level)
    End Function

    ''' <summary>
    ''' Returns the 'users' tree nodes that are granted explicitly in users_branch_access or lie in
    ''' the user's own subtree (id LIKE level + '%'). Nodes in the own subtree take the user's
    ''' 'projects' list settings, others take the branch-specific settings, and a missing value
    ''' becomes 0. An empty userLevelID gives the pattern '%', which matches every node.
    ''' </summary>
    Public Shared Function GetBranchAccessList(ByVal uid As Integer, ByVal userLevelID As String) As List(Of PMBranch)
        Dim branchAccessList As New List(Of PMBranch)

        Dim sqlText As String
        ' The multi-line SQL is held in a CDATA XML literal; {0} is the user ID and {1} is the
        ' quoted LIKE pattern.
        Dim x As XElement = <a><![CDATA[
select a.id, a.label, b.id as bu_id, b.bu_name, b.bu_code, isnull(case when a.id like {1} then (select settings from list_permissions where uid = {0} and source='projects') else uba.settings end,0) as settings 
from list_tree a left join eucc_bu b on a.label = 'BU' + b.bu_code 
left join users_branch_access uba on uba.bid = a.id and uba.uid = {0} 
where a.source = 'users' and 
a.id in (select uba.bid from users_branch_access uba 
            where uba.uid = {0} 
         union 
         select lt.id from list_tree lt 
            where lt.source = 'users' and lt.id like {1})
]]></a>
        sqlText = x.Value

        Using mcm As ConnectionManager = MasterConMgr()
            mcm.OpenConnection()
            Using dr As DbDataReader = mcm.GetDataReader(String.Format(sqlText, uid, SQLString(userLevelID & "%")))
                While dr.Read
                    If IsDBNull(dr("bu_id")) Then
                        ' Nodes with no matching eucc_bu row get BUID -1 and no BU name or code.
                        branchAccessList.Add(New PMBranch(dr.GetString(0), dr.GetString(1), -1, Nothing, Nothing, CShort(dr("settings"))))
                    Else
                        branchAccessList.Add(New PMBranch(dr.GetString(0), dr.GetString(1), dr.GetInt32(2), dr.GetString(3), dr.GetString(4), CShort(dr("settings"))))
                    End If
                End While
            End Using
        End Using

        Return branchAccessList
    End Function

    Private _BUAccessStringList As String
    Public ReadOnly Property BUAccessStringList() As String
        Get
            ' Gives a comma-separated list of BU IDs from BranchAccessList, such as "3,7" for IDs
            ' 3 and 7. The leading comma is stripped, and the result is empty when there are none.
            If _BUAccessStringList Is Nothing Then
                Dim buIDList As String = ""
                For Each branch As PMBranch In BranchAccessList
                    If branch.BUExists Then buIDList &= "," & branch.BUID
                Next
                If buIDList <> "" Then
                    Return buIDList.Substring(1)
                Else
                    Return ""
                End If
            Else
                Return _BUAccessStringList
            End If
        End Get
    End Property

    Public Sub PromoteToAdmin(ByVal isAdmin As Boolean)
        ' Only an admin current user may change this flag. The change stays in memory until Save.
        If Not PMGlobal.PMDesc.PMApplication.CurrentUser.IsAdmin Then Throw New ApplicationException("Only Admin can promote other users as Admins.")
        Me.Administrator = If(isAdmin, "TRUE", "")
    End Sub

End Class
