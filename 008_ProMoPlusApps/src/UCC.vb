' Manages the server side of a project's Excel workbooks: one consolidation (calculation) workbook
' and one input workbook per business unit (BU), all stored zipped in the eucc_projects and
' eucc_projects_bu tables. Each workbook has an editing lock made of a user name and a timestamp.
' A Lock call takes the lock only if the timestamp is more than six minutes old, the Refresh calls
' keep it current while editing, and the UnLock calls clear it. Load methods download a stored
' workbook only when its SHA-1 checksum differs from the local file, and Save uploads the local
' files in one transaction. LoadCurrentProject caches project state and the BU organisation, which
' IsCurrentProjectValid and the BU code properties later read.
Option Strict On

Imports ProMoPlus_API
Imports LorsaTro.Data
Imports LorsaTro.Common.Common4Server
Imports ProMoPlus.Common
Imports LorsaTro.Common
Imports System.Security.Cryptography
Imports System.IO
Imports SpreadsheetGear
Imports ProMoPlus.Common.PMConstants
Imports System.Reflection
Imports System.Data.Common

''' <summary>
''' Most members open their own connection from MasterConMgr and dispose it before returning. The
''' Public Shared helpers and the Load/Insert methods take a ConnectionManager that the caller has
''' already opened.
''' </summary>
Public Class UCC
    Implements IUCCManagement

    ''' <summary>
    ''' Supplies the current user, the application directory and the customize library path.
    ''' </summary>
    Private _PMapp As PMApplication
    ''' <summary>
    ''' Password for the workbook zip archives; the EEP property can replace it after construction.
    ''' </summary>
    Private _UCCpsw As String

    ''' <summary>
    ''' File name of the calculation workbook inside the project directory; Save uses it for the
    ''' empty BU code.
    ''' </summary>
    Public Const ConsolidationWorbookName As String = "Consolidation.xlsx"
    Public Const InputWorkbookNamePrefix As String = "BU"

    ''' <summary>
    ''' Shared by every instance and filled once by GetCurrencies, so changes in eucc_currencies are
    ''' not seen until the process restarts.
    ''' </summary>
    Private Shared _currencies As Dictionary(Of String, PMCurrency)
    Private _isProjectActive As Boolean
    Private _projectVerLetter As String
    Private _lastChgDate As Date

    Public Property Properties As Dictionary(Of String, Object) Implements IUCCManagement.Properties
    Public Property ProjectReturnFields As Dictionary(Of String, Object) Implements IUCCManagement.ProjectReturnFields

    ''' <summary>
    ''' Filled by LoadCurrentProject from the BU tree control; Nothing when the project has no such
    ''' control or it has no codes.
    ''' </summary>
    Private _organisationOfBUs() As BUOrganisation = Nothing
    Private _leadBUCode As String = ""
    Private _salesComBUCode As String = ""
    Private CusExcel As IExcelEditor

    ''' <summary>
    ''' No database work happens here; LoadCurrentProject must run before the cached project
    ''' properties hold values.
    ''' </summary>
    Public Sub New(PMapp As PMApplication, UCCpsw As String)
        _PMapp = PMapp
        _UCCpsw = UCCpsw
    End Sub

    ''' <summary>
    ''' The query returns IsLocked = 1 while editing_date_time is at most six minutes old. For
    ''' example, a lock stamped 10:00 reads as locked at 10:05 and as free at 10:07. When no row
    ''' exists, the ByRef outputs are reset to unlocked, empty and Date.MinValue.
    ''' </summary>
    Public Sub CheckEUCCProject(projectID As Integer, ByRef projectExists As Boolean, ByRef isLocked As Boolean, ByRef beingEditedBy As String, ByRef editingDate As Date) Implements IUCCManagement.CheckEUCCProject
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            ' The date-diff and current-date function names come from the connection manager, so
            ' the same SQL text adapts to the server's dialect.
            Using dbReader As DbDataReader = conMgr.GetDataReader(String.Format("SELECT being_edited_by, editing_date_time, case when {1}(minute,editing_date_time,{2}) > 6 then 0 else 1 end as IsLocked FROM eUCC_projects WHERE pid = {0}", projectID, conMgr.GetDateDiffFncName(), conMgr.GetDateFncName()))
                ' Only the first row is read; pid is treated as identifying one row.
                projectExists = dbReader.Read()
                If projectExists Then
                    isLocked = CBool(dbReader("IsLocked"))
                    beingEditedBy = CStr(dbReader("being_edited_by"))
                    editingDate = CDate(dbReader("editing_date_time"))
                Else
                    isLocked = False
                    beingEditedBy = ""
                    editingDate = Date.MinValue
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Same as CheckEUCCProject, but for the lock row of one BU input workbook in eucc_projects_bu.
    ''' </summary>
    Public Sub CheckEUCCProjectBU(projectID As Integer, BUid As Integer, ByRef projectExists As Boolean, ByRef isLocked As Boolean, ByRef beingEditedBy As String, ByRef editingDate As Date) Implements IUCCManagement.CheckEUCCProjectBU
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using dbReader As DbDataReader = conMgr.GetDataReader(String.Format("SELECT being_edited_by, editing_date_time, case when {1}(minute,editing_date_time,{2}) > 6 then 0 else 1 end as IsLocked FROM eUCC_projects_BU WHERE pid = {0} and bu_id = {3}", projectID, conMgr.GetDateDiffFncName(), conMgr.GetDateFncName(), BUid))
                projectExists = dbReader.Read()
                If projectExists Then
                    isLocked = CBool(dbReader("IsLocked"))
                    beingEditedBy = CStr(dbReader("being_edited_by"))
                    editingDate = CDate(dbReader("editing_date_time"))
                Else
                    isLocked = False
                    beingEditedBy = ""
                    editingDate = Date.MinValue
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Both loaders share the one connection opened here. Pass loadCalcWbk False to refresh only
    ''' the BU input workbooks.
    ''' </summary>
    Public Sub LoadAllWorkbooks(pid As Integer, projectDir As String, loadCalcWbk As Boolean) Implements IUCCManagement.LoadAllWorkbooks
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            If loadCalcWbk Then LoadCalculationWorkbook(conMgr, pid, projectDir)
            LoadInputWorkbooks(conMgr, pid, projectDir)
        End Using
    End Sub

    ''' <summary>
    ''' Returns False only when reloading a changed project throws; in that case none of the cached
    ''' properties below are touched. Otherwise it recaches the project state and rebuilds the BU
    ''' organisation from the workbook's defined names.
    ''' </summary>
    Public Function LoadCurrentProject() As Boolean Implements IUCCManagement.LoadCurrentProject
        Dim BUid, parentBUid As Integer
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            ' Reloads the project from its id only when it is flagged as changed, so the values
            ' read below are current.
            Try
                If PMDesc.CurrentProject.IsProjectChanged Then PMDesc.DisplayProject(PMDesc.CurrentProject.id)
            Catch ex As Exception
                Return False
            End Try
            Dim curProject As PMProject = PMDesc.CurrentProject
            ' These cached values back IsProjectActive, ProjectVerLetter and IsCurrentProjectValid
            ' until the next call.
            Properties = PMDesc.GetUCCProperties()
            IsProjectActive = curProject.isactive
            ProjectVerLetter = ProMoPlus.Common.CommonUtility.GetSpreadsheetLetters(PMDesc.CurrentProject.projectver)
            ProjectLastChange = curProject.lastchgdate
            LeadBUCode = curProject.LeadBUCode
            SalesComBUCode = ""
            ' Cleared first so that a project without a sales-commission BU or a BU tree does not
            ' keep the previous project's values.
            OrganisationOfBUs = Nothing
            ' The defined name holds the id of the sales-commission BU. A value of 0 or less means
            ' the project has none.
            Dim salesComBUid As Integer = CInt(ProMoPlus.Common.CommonUtility.GetWorkbookDefinedName(PMDesc.Workbook, "EUCC_PROJECT_SALESCOMBU", ""))
            If salesComBUid > 0 Then
                Dim salesComBU As BUOrganisation = Nothing
                FillBUOrganization(conMgr, salesComBU, salesComBUid, -1)
                ' FillBUOrganization leaves the structure untouched when no eucc_BU row matches,
                ' so a BUID still at 0 means the id was not found.
                If salesComBU.BUID > 0 Then SalesComBUCode = salesComBU.TerrangaCode
            End If
            ' The defined name EUCC_TREEVIEW_BU gives the name of the control whose codes are
            ' "BUid;parentBUid" pairs.
            Dim buControl As PMControl = PMDesc.GetPMControldByName(CStr(ProMoPlus.Common.CommonUtility.GetWorkbookDefinedName(PMDesc.Workbook, "EUCC_TREEVIEW_BU", "")))
            If buControl IsNot Nothing AndAlso buControl.Codes.Count > 0 Then
                ' Sized for every code, but only the non-internal tree items are filled. Slots
                ' past the last filled index keep their default value.
                Dim BUorgs(buControl.Codes.Count - 1) As BUOrganisation
                Dim index As Integer = 0
                For Each codeAndValue In buControl.CodesAndValues
                    TreeViewUtility.GetTreeIDandParentID(CStr(codeAndValue.Key), BUid, parentBUid)
                    ' Internal tree items are skipped without advancing index, so the filled
                    ' entries stay contiguous from slot 0.
                    If Not TreeViewUtility.IsInternalTreeItem(BUid) Then
                        FillBUOrganization(conMgr, BUorgs(index), BUid, parentBUid)
                        index += 1
                    End If
                Next
                ' Assigned only after the loop, so readers never see a partly filled array through
                ' the property.
                OrganisationOfBUs = BUorgs
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Tries to take the calculation-workbook lock in one conditional UPDATE. Returns True when
    ''' exactly one row changed. Otherwise it fills the ByRef outputs with the current holder
    ''' through CheckEUCCProject and returns False.
    ''' </summary>
    Public Function LockCalculationWorkbook(pid As Integer, ByRef projectExists As Boolean, ByRef isLocked As Boolean, ByRef beingEditedBy As String) As Boolean Implements IUCCManagement.LockCalculationWorkbook
        Dim rowsAffected As Integer
        Dim editingDate As Date
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            ' The WHERE clause does not compare being_edited_by, so a second attempt within six
            ' minutes fails even for the user who already holds the lock.
            ' RefreshCalculationWorkbookLock is what keeps a held lock alive.
            Using cmd As DbCommand = conMgr.CreateCommand(String.Format("UPDATE eUCC_projects SET being_edited_by = @being_edited_by, editing_date_time = {0} WHERE pid = @pid and {1}(minute,editing_date_time,{0}) > 6", conMgr.GetDateFncName(), conMgr.GetDateDiffFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@pid", DbType.Int32, pid)
                rowsAffected = cmd.ExecuteNonQuery()
                ' A row count of 0 means either that the project row is missing or that the lock
                ' is still fresh; the check below tells the two apart.
                If rowsAffected = 1 Then Return True
                ' editingDate is required by CheckEUCCProject but not returned to the caller.
                CheckEUCCProject(pid, projectExists, isLocked, beingEditedBy, editingDate)
                Return False
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same conditional-UPDATE locking as LockCalculationWorkbook, applied to a single (pid, bu_id)
    ''' row.
    ''' </summary>
    Public Function LockInputWorkbook(pid As Integer, BUid As Integer, ByRef projectExists As Boolean, ByRef isLocked As Boolean, ByRef beingEditedBy As String) As Boolean Implements IUCCManagement.LockInputWorkbook
        Dim rowsAffected As Integer
        Dim editingDate As Date
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using cmd As DbCommand = conMgr.CreateCommand(String.Format("UPDATE eUCC_projects_BU SET being_edited_by = @being_edited_by, editing_date_time = {0} WHERE pid = @pid and bu_id  = @bu_id and {1}(minute,editing_date_time,{0}) > 6", conMgr.GetDateFncName(), conMgr.GetDateDiffFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@pid", DbType.Int32, pid)
                cmd.AddParameter("@bu_id", DbType.Int32, BUid)
                rowsAffected = cmd.ExecuteNonQuery()
                ' On failure CheckEUCCProjectBU reports whether the BU row exists and who holds
                ' it.
                If rowsAffected = 1 Then Return True
                CheckEUCCProjectBU(pid, BUid, projectExists, isLocked, beingEditedBy, editingDate)
                Return False
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Restamps the lock with the current user and server time. The being_edited_by &lt;&gt; ''
    ''' condition leaves unlocked rows alone, so this cannot create a lock that was never taken.
    ''' </summary>
    Public Sub RefreshCalculationWorkbookLock(projectID As Integer) Implements IUCCManagement.RefreshCalculationWorkbookLock
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            ' Call this more often than every six minutes while editing, or another user's Lock
            ' call can take the workbook over.
            Using cmd As DbCommand = conMgr.CreateCommand(String.Format("UPDATE eucc_projects SET being_edited_by = @being_edited_by, editing_date_time = {0} WHERE pid = @pid and being_edited_by <> ''", conMgr.GetDateFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@pid", DbType.Int32, projectID)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Keeps a BU input-workbook lock alive in the same way as RefreshCalculationWorkbookLock.
    ''' </summary>
    Public Sub RefreshInputWorkbookLock(projectID As Integer, BUid As Integer) Implements IUCCManagement.RefreshInputWorkbookLock
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using cmd As DbCommand = conMgr.CreateCommand(String.Format("update eucc_projects_bu set being_edited_by = @being_edited_by, editing_date_time = {0} WHERE pid = @pid and bu_id = @bu_id and being_edited_by <> ''", conMgr.GetDateFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@pid", DbType.Int32, projectID)
                cmd.AddParameter("@bu_id", DbType.Int32, BUid)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' wbkStatusList maps a BU code to a status byte. The empty key stands for the calculation
    ''' workbook. Every upload runs in one transaction, so any exception leaves the using block
    ''' before Commit.
    ''' </summary>
    Public Sub Save(pid As Integer, projectDir As String, wbkStatusList As Dictionary(Of String, Integer)) Implements IUCCManagement.Save
        Dim wbkFn As String
        Dim rowsAffected As Integer
        Dim sql As String
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            ' A throw inside the loop disposes this transaction without Commit.
            Using trans As DbTransaction = conMgr.BeginTransaction()
                For Each BUcode As String In wbkStatusList.Keys
                    ' For example, key "" gives projectDir\Consolidation.xlsx and key "X1" gives
                    ' projectDir\BUX1.xlsx.
                    wbkFn = projectDir & "\" & If(String.IsNullOrEmpty(BUcode), ConsolidationWorbookName, InputWorkbookNamePrefix & BUcode & ".xlsx")
                    ' With isNew True, CanSaveCalculationWorkbook reduces to an authentication
                    ' check. If that check fails, the Else branch is taken, and its permission
                    ' check also requires authentication, so the entry is skipped.
                    If BUcode = "" AndAlso CanSaveCalculationWorkbook(pid, True) Then
                        Using cmd As DbCommand = conMgr.CreateCommand("update eucc_projects set calculationworkbook = @calculationworkbook, filechecksum = @filechecksum, status = @status where pid = @pid")
                            cmd.AddParameter("@pid", DbType.Int32, pid)
                            cmd.AddParameter("@calculationworkbook", DbType.Binary, ZipUtility.GetFileZipBytes(wbkFn, _UCCpsw))
                            cmd.AddParameter("@filechecksum", DbType.String, GetChecksum(wbkFn))
                            cmd.AddParameter("@status", DbType.Byte, wbkStatusList(BUcode))
                            rowsAffected = cmd.ExecuteNonQuery()
                            If Not rowsAffected = 1 Then Throw New ApplicationException("The project does not exist.")
                        End Using
                        ' After the workbook upload, copies the caller-set ProjectReturnFields
                        ' into the projects row. Entries whose value is Nothing are left out of
                        ' the SET list.
                        If ProjectReturnFields IsNot Nothing AndAlso ProjectReturnFields.Count > 0 Then
                            sql = ""
                            For Each field As KeyValuePair(Of String, Object) In ProjectReturnFields
                                If field.Value IsNot Nothing Then sql &= String.Format("{0} = @{0}, ", field.Key)
                            Next
                            If sql.Length > 0 Then
                                ' Drops the trailing ", ". For example, fields a=1.5, b=Nothing,
                                ' c="X" produce "update projects set a = @a, c = @c where id =
                                ' @pid".
                                sql = String.Format("update projects set {0} where id = @pid", sql.Substring(0, sql.Length - 2))
                                Using cmdFields As DbCommand = conMgr.CreateCommand(sql)
                                    cmdFields.AddParameter("@pid", DbType.Int32, pid)
                                    For Each field As KeyValuePair(Of String, Object) In ProjectReturnFields
                                        ' Numeric-looking values bind as Double and all others as
                                        ' String. Both passes skip Nothing, so every placeholder
                                        ' in the SQL has a parameter.
                                        If IsNumeric(field.Value) Then
                                            If field.Value IsNot Nothing Then cmdFields.AddParameter("@" & field.Key, DbType.Double, field.Value)
                                        Else
                                            If field.Value IsNot Nothing Then cmdFields.AddParameter("@" & field.Key, DbType.String, field.Value)
                                        End If
                                    Next
                                    cmdFields.ExecuteNonQuery()
                                End Using
                            End If
                        End If
                    Else
                        If CanSaveInputWorkbook(BUcode, True) Then
                            Dim BUid As Integer
                            ' Resolves the BU code to its id, but only among BUs related to this
                            ' project through list_relations.
                            Using cmdBU As DbCommand = conMgr.CreateCommand("select id from eucc_bu a join list_relations b on a.id = b.lid and b.pid = @pid where bu_code = @bu_code")
                                cmdBU.AddParameter("@pid", DbType.Int32, pid)
                                cmdBU.AddParameter("@bu_code", DbType.String, BUcode)
                                ' ExecuteScalar returns Nothing when no row matches, and
                                ' CInt(Nothing) is 0. The check below therefore skips codes that
                                ' are unknown for this project.
                                BUid = CInt(cmdBU.ExecuteScalar())
                            End Using
                            ' An unresolved code is skipped silently, while a resolved BU without
                            ' an eucc_projects_bu row throws below.
                            If BUid > 0 Then
                                Using cmd As DbCommand = conMgr.CreateCommand("update eucc_projects_bu set inputworkbook = @inputworkbook, filechecksum = @filechecksum, status = @status where bu_id = @bu_id and pid = @pid")
                                    cmd.AddParameter("@bu_id", DbType.Int32, BUid)
                                    cmd.AddParameter("@pid", DbType.Int32, pid)
                                    cmd.AddParameter("@inputworkbook", DbType.Binary, ZipUtility.GetFileZipBytes(wbkFn, _UCCpsw))
                                    cmd.AddParameter("@filechecksum", DbType.String, GetChecksum(wbkFn))
                                    cmd.AddParameter("@status", DbType.Byte, wbkStatusList(BUcode))
                                    Dim rowsAffectedBU As Integer = cmd.ExecuteNonQuery()
                                    ' The throw discards every upload done earlier in this Save
                                    ' call, because Commit is never reached.
                                    If Not rowsAffectedBU = 1 Then Throw New ApplicationException(String.Format("The BU {0} input workbook does not exist.", BUcode))
                                End Using
                            End If
                        End If
                    End If
                Next
                ' Reached only when no entry threw, so all of the workbook and field updates are
                ' applied together.
                trans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Resets the lock columns to their column defaults whoever holds the lock, with no check of
    ''' being_edited_by.
    ''' </summary>
    Public Sub UnLockCalculationWorkbook(rowID As Integer) Implements IUCCManagement.UnLockCalculationWorkbook
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using cmd As DbCommand = conMgr.CreateCommand("UPDATE eUCC_projects SET being_edited_by = default, editing_date_time = default WHERE pid = @pid")
                cmd.AddParameter("@pid", DbType.Int32, rowID)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Clears the lock of a single BU input workbook without checking who holds it.
    ''' </summary>
    Public Sub UnLockInputWorkbook(pid As Integer, BUid As Integer) Implements IUCCManagement.UnLockInputWorkbook
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using cmd As DbCommand = conMgr.CreateCommand("UPDATE eUCC_projects_BU SET being_edited_by = default, editing_date_time = default WHERE pid = @pid and bu_id = @bu_id")
                cmd.AddParameter("@pid", DbType.Int32, pid)
                cmd.AddParameter("@bu_id", DbType.Int32, BUid)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Set only by LoadCurrentProject; see the notes there on unfilled slots.
    ''' </summary>
    Public Property OrganisationOfBUs() As BUOrganisation() Implements IUCCManagement.OrganisationOfBUs
        Get
            Return _organisationOfBUs
        End Get
        Set(value() As BUOrganisation)
            _organisationOfBUs = value
        End Set
    End Property
    Public Property LeadBUCode As String Implements IUCCManagement.LeadBUCode
        Get
            Return _leadBUCode
        End Get
        Set(value As String)
            _leadBUCode = value
        End Set
    End Property
    Public Property SalesComBUCode As String Implements IUCCManagement.SalesComBUCode
        Get
            Return _salesComBUCode
        End Get
        Set(value As String)
            _salesComBUCode = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the customize library assembly on the first call that finds its file. The instance is
    ''' then reused. Returns Nothing while the file is absent and no instance has been created yet.
    ''' </summary>
    Public Function GetCustomizeLibrary() As IExcelEditor Implements IUCCManagement.GetCustomizeLibrary
        If CusExcel Is Nothing AndAlso File.Exists(_PMapp.CustomizeLibraryFileName) Then
            Dim MyAssembly As System.Reflection.Assembly = Nothing
            ' When a debugger is attached and one particular account is logged on, the assembly is
            ' loaded from a fixed build output path instead of the configured file.
            If System.Diagnostics.Debugger.IsAttached Then
                If Environment.UserName = "devuser" Then MyAssembly = System.Reflection.Assembly.LoadFile("C:\Pro\7.00 sources files\Shared\QDV\Customize_Excel_Editor\bin\Debug\Customize_Excel_Editor.dll") Else MyAssembly = System.Reflection.Assembly.LoadFile(_PMapp.CustomizeLibraryFileName)
            Else
                MyAssembly = System.Reflection.Assembly.LoadFile(_PMapp.CustomizeLibraryFileName)
            End If
            ' The type is created by its full name and cast to IExcelEditor. A type that does not
            ' implement the interface makes DirectCast throw.
            CusExcel = DirectCast(MyAssembly.CreateInstance("Customize_Excel_Editor.Customize_Excel_Editor"), IExcelEditor)
            Dim PMAInstallationPath As String = PMApplication.GetInstallationDirectory + "\"
            Dim PMAppDir As String = _PMapp.GetPMappDirectory() + "\bin\"
            ' For each listed dependency the library references, copies the file from the
            ' installation directory to the application bin directory. CopyNewerFile is called for
            ' each match, so the library resolves against the versions shipped with the
            ' installation.
            Dim allRefAssem() As AssemblyName = MyAssembly.GetReferencedAssemblies
            For Each RefAssem As AssemblyName In allRefAssem
                Select Case RefAssem.Name
                    Case "ProMoPlus_API", "SpreadsheetGear2017.Core", "SpreadsheetGear2017.Drawing", "SpreadsheetGear2017.Windows.Forms", "SpreadsheetGear2012.Core", "SpreadsheetGear2012.Drawing", "SpreadsheetGear2012.Windows.Forms", "MySql.Data"
                        LorsaTro.Common.CommonUtility.CopyNewerFile(PMAInstallationPath & RefAssem.Name & ".dll", PMAppDir & RefAssem.Name & ".dll")
                End Select
            Next
        End If
        ' Returns the cached instance on later calls even if the library file has since been
        ' removed.
        Return CusExcel
    End Function

    Public Property IsProjectActive As Boolean Implements IUCCManagement.IsProjectActive
        Get
            Return _isProjectActive
        End Get
        Set(ByVal value As Boolean)
            _isProjectActive = value
        End Set
    End Property

    Public Property ProjectVerLetter As String Implements IUCCManagement.ProjectVerLetter
        Get
            Return _projectVerLetter
        End Get
        Set(ByVal value As String)
            _projectVerLetter = value
        End Set
    End Property
    Public Property ProjectLastChange As Date Implements IUCCManagement.ProjectLastChange
        Get
            Return _lastChgDate
        End Get
        Set(ByVal value As Date)
            _lastChgDate = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the application. The same name is written into being_edited_by by every Lock
    ''' and Refresh call.
    ''' </summary>
    Public Function GetChangeUserName() As String Implements IUCCManagement.GetChangeUserName
        Return _PMapp.GetChangeUserName()
    End Function
    ''' <summary>
    ''' True only when the project is still active and its stored lastchgdate is not later than the
    ''' value cached by LoadCurrentProject. For example, cached 10:00 and stored 10:05 gives False.
    ''' A missing or inactive project also gives False.
    ''' </summary>
    Public ReadOnly Property IsCurrentProjectValid() As Boolean Implements IUCCManagement.IsCurrentProjectValid
        Get
            Dim lastChange As Object = MasterConMgr.ExecuteScalar("select lastchgdate from projects where isactive = 1 and id = " & PMDesc.CurrentProject.id.ToString())
            ' ExecuteScalar returns Nothing when no active row matches, and the AndAlso then
            ' avoids CDate on Nothing.
            Return lastChange IsNot Nothing AndAlso CDate(lastChange) <= _lastChgDate
        End Get
    End Property

    ''' <summary>
    ''' Each login gets its own folder under the application directory.
    ''' </summary>
    Public Function ProjectDirectory() As String Implements IUCCManagement.ProjectDirectory
        Return _PMapp.GetPMappDirectory() & "\" & _PMapp.CurrentUser.Login
    End Function
    ''' <summary>
    ''' Uses the database's current-date function, so the time matches the clock that the lock
    ''' timestamps use.
    ''' </summary>
    Public Function GetServerDate() As Date Implements IUCCManagement.GetServerDate
        Return CDate(MasterConMgr.ExecuteScalar(String.Format("select {0}", MasterConMgr.GetDateFncName())))
    End Function


    ''' <summary>
    ''' Downloads and unzips the calculation workbook into projectDir unless the local copy already
    ''' matches. A pid of -1 means there is no project, and nothing is done.
    ''' </summary>
    Public Sub LoadCalculationWorkbook(conMgr As ConnectionManager, pid As Integer, projectDir As String)
        ' A local file that is missing gives checksum "", which differs from any non-empty stored
        ' checksum and so forces a download.
        If pid = -1 Then Exit Sub
        Dim UCCbyteArray() As Byte = Nothing
        Dim wbkFn As String = projectDir + "\Consolidation.xlsx"
        Dim checksum As String = ""
        If File.Exists(wbkFn) Then
            checksum = GetChecksum(wbkFn)
        End If
        ' No row comes back when the checksums match or the stored blob is empty (0x), as it is
        ' after InsertUCCProject. In both cases the local file is left as it is.
        Using cmd As DbCommand = conMgr.CreateCommand("select CalculationWorkbook from eUCC_Projects where pid = @pid and filechecksum <> @filechecksum and CalculationWorkbook <> 0x")
            cmd.AddParameter("@pid", DbType.Int32, pid)
            cmd.AddParameter("@filechecksum", DbType.String, checksum)
            Using dbReader As DbDataReader = cmd.ExecuteReader
                If dbReader.Read Then
                    UCCbyteArray = CType(dbReader("CalculationWorkbook"), Byte())
                    Dim tempFileName As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName("zip", "QDVTempFiles", "QDVtemp_", False)
                    Try
                        IO.File.WriteAllBytes(tempFileName, UCCbyteArray)
                        ' The stored password is decrypted before unzipping. If extraction fails,
                        ' the raw archive is kept next to the workbook as Consolidation.xlsx.zip.
                        If Not ZipUtility.UnZip(tempFileName, projectDir, "", Crypto.DecryptData(_UCCpsw)) Then
                            IO.File.Copy(tempFileName, wbkFn & ".zip", True)
                        End If
                    Finally
                        ' The temporary zip is deleted in Finally, so it is removed even when the
                        ' write or the unzip throws.
                        ProMoPlus.Common.CommonUtility.SafeDeleteFile(tempFileName, False)
                    End Try
                End If
            End Using
        End Using
    End Sub

    Private Shared Function GetTreeIDandParentID(ByVal code As String, ByRef BUid As Integer, ByRef parentBUid As Integer) As Boolean
        Dim aryTemp() As String = code.Split(";"c)
        If aryTemp(0) = "0" Then Return False Else
        If aryTemp.Length = 2 Then
            BUid = CType(aryTemp(0), Integer)
            parentBUid = CType(aryTemp(1), Integer) ' Aussi id de la feuille 
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills BUorg from the eucc_BU row of BUid and looks up the parent's code in the same query.
    ''' When no row matches, BUorg is not changed. A parentBUid of -2 marks a non-participating BU,
    ''' which is then never contracting and is entitled to sales commission.
    ''' </summary>
    Public Shared Sub FillBUOrganization(UCCconMgr As ConnectionManager, ByRef BUorg As BUOrganisation, BUid As Integer, parentBUid As Integer)
        ' The parent code comes from a scalar subquery, so an unknown parent id (for example -1)
        ' yields DBNull rather than no row.
        Using ucc_reader As DbDataReader = UCCconMgr.GetDataReader("SELECT *,(SELECT bu_code FROM eUCC_BU WHERE id = " & CStr(parentBUid) & ") as parentcode FROM eUCC_BU WHERE id = " & CStr(BUid))
            If ucc_reader.Read Then
                BUorg.BUID = CInt(ucc_reader("id"))
                BUorg.TerrangaCode = CStr(ucc_reader("bu_code"))
                BUorg.BUName = CStr(ucc_reader("bu_name"))
                BUorg.IsTFCU = CBool(ucc_reader("tfcu"))
                ' ParentBUID receives the parent's bu_code, not its numeric id.
                Dim parentCode As String = If(IsDBNull(ucc_reader("parentcode")), "", CStr(ucc_reader("parentcode")))
                BUorg.ParentBUID = parentCode
                ' A BU with no parent code is the contracting BU, unless the non-participating
                ' rule below overrides it.
                If parentCode.Trim = "" Then BUorg.IsContracting = True Else BUorg.IsContracting = False
                BUorg.Currency = CStr(ucc_reader("cur_code"))
                BUorg.DefaultAFactor = CDbl(ucc_reader("a_factor"))
                BUorg.DefaultSFactor = CDbl(ucc_reader("s_factor"))
                ' For example, parentBUid -2 gives IsParticipating False, IsContracting False and
                ' IsentitledToSalesCommission True.
                BUorg.IsParticipating = IsParticipatingBU(parentBUid)
                If Not BUorg.IsParticipating Then
                    BUorg.IsContracting = False
                    BUorg.IsentitledToSalesCommission = True
                Else
                    BUorg.IsentitledToSalesCommission = False
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Creates the project's workbook row with an empty blob and status 0 only if none exists, so
    ''' repeated calls are harmless.
    ''' </summary>
    Public Sub InsertUCCProject(conMgr As ConnectionManager, pid As Integer)
        Using cmd As DbCommand = conMgr.CreateCommand("insert into eucc_projects (pid,calculationworkbook,status) select @pid, 0x, 0 where not exists(select * from eucc_projects where pid = @pid)")
            cmd.AddParameter("@pid", DbType.Int32, pid)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Creates the (bu_id, pid) input-workbook row with an empty blob only if it does not already
    ''' exist.
    ''' </summary>
    Public Sub InsertUCCProjectBU(conMgr As ConnectionManager, pid As Integer, bu_id As Integer)
        Using cmd As DbCommand = conMgr.CreateCommand("insert into eucc_projects_bu (bu_id, pid, inputworkbook) select @bu_id, @pid, 0x where not exists(select * from eucc_projects_bu where bu_id = @bu_id and pid = @pid)")
            cmd.AddParameter("@pid", DbType.Int32, pid)
            cmd.AddParameter("@bu_id", DbType.Int32, bu_id)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes the local BU input workbooks whose checksum differs from the stored one. This is
    ''' done in two passes, and a pid of -1 does nothing.
    ''' </summary>
    Public Sub LoadInputWorkbooks(conMgr As ConnectionManager, pid As Integer, projectDir As String)
        If pid = -1 Then Exit Sub
        Dim UCCbyteArray() As Byte = Nothing
        Dim bU_IDList As New List(Of Integer)
        Dim wbkFn As String
        Dim checksum As String
        ' find the list of BUs with invalidated input workbook
        Using cmd As DbCommand = conMgr.CreateCommand("select bu_id, filechecksum, b.bu_code from eucc_projects_bu a join eucc_bu b on a.bu_id = b.id where pid = @pid and InputWorkbook <> 0x")
            cmd.AddParameter("pid", DbType.Int32, pid)
            Using dbReader As DbDataReader = cmd.ExecuteReader
                While dbReader.Read()
                    wbkFn = projectDir & "\BU" & dbReader("bu_code").ToString() & ".xlsx"
                    checksum = ""
                    If File.Exists(wbkFn) Then
                        checksum = GetChecksum(wbkFn)
                    End If
                    ' Only the ids are collected here. This reader is closed before the second
                    ' command opens its own reader on the same connection.
                    If checksum <> dbReader("filechecksum").ToString() Then
                        bU_IDList.Add(CInt(dbReader("bu_id")))
                    End If
                End While
            End Using
        End Using
        ' Second pass: one command is reused, and only the @bu_id value changes for each BU.
        If bU_IDList.Count > 0 Then
            ' Fetches each blob separately, so only the workbooks that changed are transferred.
            Using cmd As DbCommand = conMgr.CreateCommand("select bu_id, InputWorkbook, b.bu_code from eucc_projects_bu a join eucc_bu b on a.bu_id = b.id where pid = @pid and bu_id = @bu_id")
                cmd.AddParameter("@pid", DbType.Int32, pid)
                cmd.AddParameter("@bu_id", DbType.Int32, 0)
                For Each bu_id In bU_IDList
                    ' Reassigns the existing parameter instead of adding a new one, which would
                    ' duplicate @bu_id.
                    cmd.Parameters("@bu_id").Value = bu_id
                    Using dbReader As DbDataReader = cmd.ExecuteReader
                        If dbReader.Read Then
                            UCCbyteArray = CType(dbReader("InputWorkbook"), Byte())
                            Dim tempFileName As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName("zip", "QDVTempFiles", "QDVtemp_", False)
                            Try
                                IO.File.WriteAllBytes(tempFileName, UCCbyteArray)
                                ' If extraction fails, the raw archive is kept as
                                ' BU<code>.xlsx.zip in projectDir, and the temporary file is
                                ' deleted in Finally.
                                If Not ZipUtility.UnZip(tempFileName, projectDir, "", Crypto.DecryptData(_UCCpsw)) Then
                                    IO.File.Copy(tempFileName, projectDir & "\BU" + dbReader("bu_code").ToString() & ".xlsx.zip", True)
                                End If
                            Finally
                                ProMoPlus.Common.CommonUtility.SafeDeleteFile(tempFileName, False)
                            End Try
                        End If
                    End Using
                Next bu_id
            End Using
        End If
    End Sub

    ''' <summary>
    ''' -2 is the only parent id that marks a BU as non-participating; every other value, including
    ''' -1, counts as participating.
    ''' </summary>
    Public Shared Function IsParticipatingBU(parentID As Integer) As Boolean
        Return Not (parentID = -2)
    End Function

    ''' <summary>
    ''' Returns the SHA-1 of the file as 40 upper-case hex characters. Load compares this text with
    ''' the stored filechecksum, and Save stores it.
    ''' </summary>
    Public Shared Function GetChecksum(FileName As String) As String
        Using stream As System.IO.FileStream = System.IO.File.OpenRead(FileName)
            Dim sha1Obj As New System.Security.Cryptography.SHA1Managed()
            Dim hash() As Byte = sha1Obj.ComputeHash(stream)
            ' BitConverter yields for example "0A-1B-…", and removing the hyphens gives "0A1B…".
            Return System.BitConverter.ToString(hash).Replace("-", String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Loads the currency table once into the shared cache, keyed by currency number in number
    ''' order. Later calls on any instance return the same dictionary.
    ''' </summary>
    Public Function GetCurrencies() As Dictionary(Of String, PMCurrency) Implements IUCCManagement.GetCurrencies
        ' The dictionary is built locally and assigned only when complete, so a failed load leaves
        ' the cache Nothing and a later call retries.
        If _currencies Is Nothing Then
            Dim curs As New Dictionary(Of String, PMCurrency)
            Using conMgr As ConnectionManager = MasterConMgr
                conMgr.OpenConnection()
                Using dbReader As DbDataReader = conMgr.GetDataReader("select * from eucc_currencies order by number")
                    While dbReader.Read()
                        ' Dictionary.Add throws on a repeated key, so every number in
                        ' eucc_currencies has to be unique.
                        curs.Add(CStr(dbReader("number")), New PMCurrency(CStr(dbReader("number")), CStr(dbReader("description")), CDbl(dbReader("rate_vs_euro")), CDbl(dbReader("positive_cash_flow")), CDbl(dbReader("negative_cash_flow"))))
                    End While
                End Using
            End Using
            _currencies = curs
        End If
        Return _currencies
    End Function

    ''' <summary>
    ''' True when the project's row holds a non-empty calculation workbook.
    ''' </summary>
    Public Function CalculationWorkbookExists(pid As Integer) As Boolean Implements IUCCManagement.CalculationWorkbookExists
        Return MasterConMgr.ExecuteScalar("select id from eucc_projects where calculationworkbook <> 0x and pid = " & pid.ToString()) IsNot Nothing
    End Function

    ''' <summary>
    ''' isNew lets an authenticated user without branch-wide or project-admin rights save the
    ''' calculation workbook. Save always passes True.
    ''' </summary>
    Public Function CanSaveCalculationWorkbook(pid As Integer, isNew As Boolean) As Boolean Implements IUCCManagement.CanSaveCalculationWorkbook
        Dim _pmu As PMUser = _PMapp.CurrentUser
        Return _pmu.IsAuthenticated AndAlso (_pmu.HasAllBranchAccess OrElse PMDesc.CurrentProject.CurrentUserIsProjectAdmin OrElse isNew)
    End Function
    ''' <summary>
    ''' Allowed for all-branch users and for users whose update list contains the code. Project
    ''' admins are allowed only when the caller passes projectAdminCanSaveThisBU True.
    ''' </summary>
    Public Function CanSaveInputWorkbook(BUcode As String, ByVal projectAdminCanSaveThisBU As Boolean) As Boolean Implements IUCCManagement.CanSaveInputWorkbook
        Dim _pmu As PMUser = _PMapp.CurrentUser
        Return _pmu.IsAuthenticated AndAlso (_pmu.HasAllBranchAccess OrElse _pmu.CanUpdateWorkbookBUCodeList.Contains(BUcode) OrElse (PMDesc.CurrentProject.CurrentUserIsProjectAdmin AndAlso projectAdminCanSaveThisBU))
    End Function

    ''' <summary>
    ''' Locks every BU input workbook of the project in turn. On the first failure it returns False,
    ''' with lockedBUcode naming that BU and the other ByRef outputs from LockInputWorkbook. Locks
    ''' taken earlier in the loop are not released here.
    ''' </summary>
    Public Function LockAllInputWorkbooks(pid As Integer, ByRef projectExists As Boolean, ByRef isLocked As Boolean, ByRef lockedBUcode As String, ByRef beingEditedBy As String) As Boolean Implements IUCCManagement.LockAllInputWorkbooks
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Dim dataTbl As DataTable = conMgr.GetDataTable("select a.bu_id, b.bu_code from eucc_projects_bu a join eucc_bu b on a.bu_id = b.id where a.pid = " & pid.ToString())
            Using trans = conMgr.BeginTransaction
                For Each dataRow As DataRow In dataTbl.Rows
                    ' LockInputWorkbook obtains its own connection from MasterConMgr rather than
                    ' using conMgr.
                    If Not LockInputWorkbook(pid, CInt(dataRow("bu_id")), projectExists, isLocked, beingEditedBy) Then
                        lockedBUcode = CStr(dataRow("bu_code"))
                        ' Returning here disposes the transaction without Commit.
                        Return False
                    End If
                Next
                trans.Commit()
                Return True
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Clears the lock of every BU input workbook of the project, whoever holds it.
    ''' </summary>
    Public Sub UnLockAllInputWorkbooks(pid As Integer) Implements IUCCManagement.UnLockAllInputWorkbooks
        Using conMgr As ConnectionManager = MasterConMgr
            conMgr.OpenConnection()
            Using cmd As DbCommand = conMgr.CreateCommand("update eucc_projects_bu set being_edited_by = default, editing_date_time = default WHERE pid = @pid")
                cmd.AddParameter("@pid", DbType.Int32, pid)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the zip password used from then on. Loading passes it through Crypto.DecryptData
    ''' before unzipping, while Save hands it to GetFileZipBytes as it is.
    ''' </summary>
    Public WriteOnly Property EEP As String Implements IUCCManagement.EEP
        Set(ByVal value As String)
            _UCCpsw = value
        End Set
    End Property
End Class
