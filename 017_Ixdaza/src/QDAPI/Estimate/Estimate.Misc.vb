Imports System.Data
Imports System.IO

Namespace QDAPI

    Partial Public Class Estimate

#Region "The window of the estimate and its macros"

        ''' <summary>The window showing this estimate (set by the window; Nothing when the estimate is used without one).</summary>
        Public Property _InterfaceFrmEstimate As IMacrosFrmEstimate

        ''' <summary>The state of the 10 macro buttons of the estimate (slot 0 = button 1), changed by the event macros.</summary>
        Public ButtonStatusForMacro(9) As ButtonMacros

        ''' <summary>Set while a macro works on the overhead workbook: the events of the overhead are not handled.</summary>
        Public Property _BlockAllEventsFromMacro As Boolean

        ''' <summary>Set when the event macros of the estimate need not be loaded again.</summary>
        Public Property NoNeedForLoadingEventsMacro As Boolean

        ''' <summary>Raised while the estimate does long work.</summary>
        Public Event Progress(ProgressId As ProgressEvents, Text As String)

        Friend Sub RaiseProgress(progressId As ProgressEvents, text As String)
            RaiseEvent Progress(progressId, text)
        End Sub

#End Region

#Region "State of the estimate in this session"

        ''' <summary>Timings of long operations (when a caller asks for them).</summary>
        Public Property PerformanceList As List(Of String)
        Public Property stopWatch As Stopwatch

        ''' <summary>Set when the WBS must be indexed again before it is shown.</summary>
        Public Property MustReindex As Boolean
        ''' <summary>Set when the tree of the database of the estimate must be built again.</summary>
        Public Property MustAdaptDbaseTree As Boolean
        ''' <summary>Set while settings are loaded from another estimate: the calculation does not check for mismatches.</summary>
        Public Property doNotCheckForMismatch As Boolean
        ''' <summary>True when the print preview is built only when the user asks for it.</summary>
        Public Property PrintPreviewOnDemand As Boolean
        ''' <summary>Set when a child estimate was just made by sharing: the window initializes it once.</summary>
        Public Property MustInitAfterSharing As Boolean
        ''' <summary>Set when the blobs of the estimate must not be written (a calculation without saving).</summary>
        Public Property DoNotStoreBlobs As Boolean
        ''' <summary>In a consolidated file made for a parent, the currency the child used.</summary>
        Public Property CurrencyUsedByTheChildToCreateThisFile As String = ""

        Private _EditEnabled As Boolean = True

        ''' <summary>
        ''' True when the column definitions may be edited (the window showing the estimate is in edit
        ''' mode, the estimate is not frozen and not a protected child). The window sets its edit mode.
        ''' </summary>
        Public Property EditEnabled As Boolean
            Get
                Return _EditEnabled AndAlso Not VersionFrozen AndAlso Not (UserPath <> "" AndAlso GetInformationValue("ChildEstimateIsProtected") <> 0)
            End Get
            Set(value As Boolean)
                _EditEnabled = value
            End Set
        End Property

        ''' <summary>True when the items of the WBS are numbered automatically.</summary>
        Public Property AutoNumbering As Boolean
            Get
                Return GetInformationValue("AutoNumbering") <> 0
            End Get
            Set(value As Boolean)
                SetInformation("AutoNumbering", If(value, -1, 0), "")
            End Set
        End Property

        Private Shared ReadOnly _Random As New Random()

        ''' <summary>A random number from Minimum to Maximum (both included).</summary>
        Public Function GetRandom(Minimum As Integer, Maximum As Integer) As Integer
            SyncLock _Random
                Return _Random.Next(Minimum, Maximum + 1)
            End SyncLock
        End Function

        ''' <summary>Prepares the estimate for the user API: everything kept in memory is read again.</summary>
        Public Sub InitForProxy()
            Initialize(False)
        End Sub

        ''' <summary>The spreadsheet components need no licence key in this build: nothing to do.</summary>
        Public Sub InitializeGemBoxLicenses()
        End Sub

        ''' <summary>The name of the scenario now applied ("" when none), kept in SYS_Active_Scenario_Name.</summary>
        Public Function GetCurrentScenarioName() As String
            Dim row = GlobalVars.Rows.Find("SYS_Active_Scenario_Name")
            If row Is Nothing Then Return ""
            Return CStr(row("StringValue"))
        End Function

        ''' <summary>Records the scenario now applied (its name is shown as the comment of the quantities).</summary>
        Public Sub setScenarioCommentToQuantityColumn(ScenarioName As String)
            WriteGlobalVariable("SYS_Active_Scenario_Name", EGlobalVarType.String, If(ScenarioName, ""), EGlobalVarAccess.ReadOnly, True)
        End Sub

        ''' <summary>
        ''' Writes the texts of a new estimate in the language of the user interface: the name of the
        ''' root task and the system variables telling the languages.
        ''' </summary>
        Public Sub LocalizeEstimate()
            Dim culture = Globalization.CultureInfo.CurrentUICulture.Name
            WriteGlobalVariable("SYS_Lang_UI", EGlobalVarType.String, culture, EGlobalVarAccess.ReadOnly, True)
            WriteGlobalVariable("SYS_Lang_Settings", EGlobalVarType.String, culture, EGlobalVarAccess.ReadOnly, True)
            WriteGlobalVariable("SYS_LANG_REPORT", EGlobalVarType.String, culture, EGlobalVarAccess.ReadOnly, True)
            WriteGlobalVariable("SYS_UserName", EGlobalVarType.String, Environment.UserName, EGlobalVarAccess.ReadOnly, True)
            If Not InformationExists("CreationDate") Then SetInformation("CreationDate", Date.Now.ToOADate(), "", False, True)
        End Sub

        ''' <summary>Attaches the copy/undo buffer file of the program as UndoRedoBuffer (an attached buffer is replaced).</summary>
        Public Sub AssignBuffer(BufferFile As String)
            AttachEstimate("", "UndoRedoBuffer", False)
            If Not String.IsNullOrEmpty(BufferFile) AndAlso File.Exists(BufferFile) Then AttachEstimate(BufferFile, "UndoRedoBuffer", True)
        End Sub

        ''' <summary>
        ''' Writes what the estimate keeps only in memory into its file (the settings of the options).
        ''' Returns True when everything was written.
        ''' </summary>
        Public Function StoreBlobs(Optional forceOdhWriting As Boolean = False, Optional WriteGanttAsXml As Boolean = False, Optional AlsoOptions As Boolean = True) As Boolean
            If DoNotStoreBlobs Then Return True
            StoreOptions()
            StoreWbsWorkbooks()
            StoreSlaveLists()
            StoreOverheadAndGantt()
            Return True
        End Function

#End Region

#Region "Files and macros kept in the estimate (table Environ)"

        Private Const MacroPrefix As String = "#MACRO#_"
        Private Const FilePrefix As String = "#FILETO#_"

        Private Sub SaveFileToEnviron(id As String, sourceFile As String, fileName As String)
            SaveBlobToEnviron(id, File.ReadAllBytes(sourceFile), 0, False, If(fileName, ""))
        End Sub

        Private Sub GetFileFromEnviron(id As String, savingLocation As String, replace As Boolean)
            Dim data = GetBlobFromEnviron(id, 0, False)
            If data Is Nothing Then Throw New FileNotFoundException("The estimate holds no " & id & ".")
            If File.Exists(savingLocation) Then
                If Not replace Then Return
                File.Delete(savingLocation)
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(savingLocation)))
            File.WriteAllBytes(savingLocation, data)
        End Sub

        Private Function ListEnviron(prefix As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            Using dt = GetDataTable("SELECT ID, FileName FROM Environ WHERE ProgressStatementItBelongs = 0 AND ID LIKE @Prefix ORDER BY RowID", P("@Prefix", prefix & "%"))
                For Each row As DataRow In dt.Rows
                    result(CStr(row("ID")).Substring(prefix.Length)) = CStr(row("FileName"))
                Next
            End Using
            Return result
        End Function

        ''' <summary>Keeps a macro (its zip file) in the estimate under its ID, with the name shown to the user.</summary>
        Public Sub SaveMacroToEstimate(MacroID As String, SourceLocation As String, Optional DisplayName As String = "")
            SaveFileToEnviron(MacroPrefix & MacroID.ToUpperInvariant(), SourceLocation, DisplayName)
            mustrecord = True
        End Sub

        ''' <summary>Writes a macro kept in the estimate to a file (an existing file is kept unless Replace).</summary>
        Public Sub GetMacroFromEstimate(MacroID As String, SavingLocation As String, Optional Replace As Boolean = True)
            GetFileFromEnviron(MacroPrefix & MacroID.ToUpperInvariant(), SavingLocation, Replace)
        End Sub

        ''' <summary>The macros kept in the estimate: ID (key) and the name shown to the user.</summary>
        Public Function GetAllMacrosFromEstimate() As Dictionary(Of String, String)
            Return ListEnviron(MacroPrefix)
        End Function

        Public Sub RemoveMacroFromEstimate(MacroID As String)
            SaveBlobToEnviron(MacroPrefix & MacroID.ToUpperInvariant(), Nothing, 0, False)
            mustrecord = True
        End Sub

        Public Sub RenameMacroInEstimate(MacroID As String, NewMacroName As String)
            ExecSql("UPDATE Environ SET FileName = @Name WHERE ProgressStatementItBelongs = 0 AND UPPER(ID) = @ID",
                    P("@Name", If(NewMacroName, "")), P("@ID", (MacroPrefix & MacroID).ToUpperInvariant()))
            mustrecord = True
        End Sub

        Public Function CheckIfMacroExists(MacroID As String) As Boolean
            Return CLng(Scalar("SELECT COUNT(*) FROM Environ WHERE ProgressStatementItBelongs = 0 AND UPPER(ID) = @ID",
                               P("@ID", (MacroPrefix & MacroID).ToUpperInvariant()))) > 0
        End Function

        ''' <summary>Keeps a file in the estimate under a key; ShownContent is the text listed for it (for example "name|checksum").</summary>
        Public Sub SaveFileAddedToEstimate(Key As String, FullPathToFile As String, ShownContent As String)
            SaveFileToEnviron(FilePrefix & Key, FullPathToFile, ShownContent)
            mustrecord = True
        End Sub

        ''' <summary>Writes a file kept in the estimate to disk (an existing file is kept unless Replace).</summary>
        Public Sub GetFileAddedFromEstimate(Key As String, FullPathToFile As String, Optional Replace As Boolean = True)
            GetFileFromEnviron(FilePrefix & Key, FullPathToFile, Replace)
        End Sub

        Public Sub RemoveFileAddedFromEstimate(Key As String)
            SaveBlobToEnviron(FilePrefix & Key, Nothing, 0, False)
            mustrecord = True
        End Sub

        ''' <summary>The files kept in the estimate: key and the text listed for it.</summary>
        Public Function GetAllFilesAddedFromEstimate() As Dictionary(Of String, String)
            Return ListEnviron(FilePrefix)
        End Function

#End Region

    End Class

End Namespace
