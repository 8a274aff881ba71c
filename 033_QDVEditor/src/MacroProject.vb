' Manages one macro stored as a zip archive, either inside an owner's blob or in an external file.
' It unpacks the archive into a per-owner folder under the system temp path and renames the
' entries to the current macro ID. It reads and writes a properties XML through a DataSet,
' upgrades macros whose stored version is below the proxy version, and builds tree or list nodes
' for the editor. On save it re-zips the ID-prefixed files and writes them back. Callers must set
' MacroOwner or call SetFilesForInfileMacros first, because that sets _MacroPath. Every file name
' that NewMacro, OpenMacro and OpenMacroMini derive from _MacroID is built on that folder.
Imports QDAPI.Common
Imports MacroCodeAnalyser = Ixdaza.Macro.MacroCodeAnalyser
Imports System.IO

''' <summary>
''' Represents a macro project, that is a macro file from the internal database (zipped file containing source code and project file)
''' </summary>
Public Class MacroProject
    Implements IMacroProject
    ''' <summary>
    ''' Name of the single DataTable that CreateDataset builds and that WritePropertiesFile and
    ''' ReadPropertiesFile look up. Renaming it changes the XML layout on disk.
    ''' </summary>
    Private Const _TableName As String = "MacroData"
    ''' <summary>
    ''' Temp directory given at construction. It is passed to the zip component, to CompressFiles2
    ''' and to the COM interop processor factory.
    ''' </summary>
    Private ReadOnly qdvTempDirectory As String
    ''' <summary>
    ''' Internal access to ComReferences
    ''' </summary>
    Friend Property ComReferences() As Dictionary(Of String, Ixdaza.DynamicCompilation.TypeLibInfo) = New Dictionary(Of String, Ixdaza.DynamicCompilation.TypeLibInfo)()
    ''' <summary>
    ''' Creates a folder for copying linked references and all referenced COM libraries
    ''' </summary>
    Friend ReadOnly Property ComInteropProcessor As Ixdaza.DynamicCompilation.ComInteropProcessor
        Get
            ' The processor is created lazily on first access from the temp directory, MacroID and
            ' MacroPath current at that moment.
            If _ComInteropProcessor Is Nothing Then
                _ComInteropProcessor = Ixdaza.DynamicCompilation.ComInteropProcessor.CreateForMacro(qdvTempDirectory, MacroID, MacroPath)
            Else
                ' CheckCount becomes True when the processor's reference set no longer matches
                ' ComReferences, so a stale processor is rebuilt. Example: ComReferences keys {A,
                ' B} and processor references {a, c}. The counts are equal, and "a" matches "A"
                ' ignoring case, but "B" is not found, so the processor is recreated.
                Dim CheckCount As Boolean = False
                If _ComInteropProcessor.ComReferences.Count <> ComReferences.Count Then
                    CheckCount = True
                Else
                    For Each Reference As String In ComReferences.Keys
                        If _ComInteropProcessor.ComReferences.FirstOrDefault(
                                Function(item) item.Equals(Reference, StringComparison.OrdinalIgnoreCase)) Is Nothing Then
                            CheckCount = True
                            Exit For
                        End If
                    Next
                End If
                If CheckCount Then
                    ' The old processor is disposed before it is replaced, so its resources are
                    ' released and not just dropped.
                    _ComInteropProcessor.Dispose()
                    _ComInteropProcessor = Ixdaza.DynamicCompilation.ComInteropProcessor.CreateForMacro(qdvTempDirectory, MacroID, MacroPath)
                End If
            End If
            Return _ComInteropProcessor
        End Get
    End Property
    ''' <summary>
    ''' Backing field for ComInteropProcessor. It stays Nothing until the property is first read.
    ''' </summary>
    Private _ComInteropProcessor As Ixdaza.DynamicCompilation.ComInteropProcessor = Nothing
    ''' <summary>
    ''' The linked libraries of this macro
    ''' </summary>
    Public Property LinkedLibraries As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Path to the external file from where the macro is taken instead of from the blob inside the QDV node
    ''' </summary>
    ''' <remarks>This is valid for the External files</remarks>
    Public Property PathToExternalFile As String = ""
    ''' <summary>
    ''' Macro must be saved anyway when saving (Roslyn)
    ''' </summary>
    Public Property MustSaveAnyWay As Boolean = False
    ''' <summary>
    ''' The Roslyn solution used
    ''' </summary>
    Friend Property RoslynSolution As Veldevik.Syntax.Parsers.Roslyn.IRoslynSolution
    ''' <summary>
    ''' The version number of the macro proxy (this is not read from the zip file)
    ''' </summary>
    Private ReadOnly Property ProxyVersionNumber() As Integer Implements IMacroProject.ProxyVersionNumber
        Get
            Return _ProxyVersionNumber
        End Get
    End Property
    ''' <summary>
    ''' Set only by the constructor. OpenMacro and OpenMacroMini compare the macro's stored version
    ''' against it to choose between upgrade, refusal or no action.
    ''' </summary>
    Private _ProxyVersionNumber As Integer = 0
    ''' <summary>
    ''' The version number of the macro (this is read from the zip file)
    ''' </summary>
    Private ReadOnly Property MacroVersionNumber() As Integer Implements IMacroProject.MacroVersionNumber
        Get
            Return _MacroVersionNumber
        End Get
    End Property
    ''' <summary>
    ''' Filled from row 0 of the properties file, or set to the proxy version by NewMacro and by the
    ''' upgrade path of the open methods.
    ''' </summary>
    Private _MacroVersionNumber As Integer = 0
    ''' <summary>
    ''' Macro property data from the macro.xml file
    ''' </summary>
    Private _ProjDataSet As DataSet = Nothing
    ''' <summary>
    ''' A XML file containing macro properties
    ''' </summary>
    Private _ProjXMLFileFullName As String = ""
    ''' <summary>
    ''' The name of the complete file for a file or form
    ''' </summary>
    ReadOnly Property QDVName As String Implements IMacroProject.QDVName
        Get
            Return _QDVName
        End Get
    End Property
    ''' <summary>
    ''' File name of the owner, or "&lt;name&gt;.qdvmacro" for infile macros. It is used as the key
    ''' of the root tree node and as the temp folder name.
    ''' </summary>
    Private _QDVName As String = ""
    ''' <summary>
    ''' The path to the temporary folder where an unzipped macro is located
    ''' </summary>
    ReadOnly Property MacroPath() As String Implements IMacroProject.MacroPath
        Get
            Return _MacroPath
        End Get
    End Property
    ''' <summary>
    ''' Always ends with a backslash, so file names are concatenated directly onto it without a
    ''' separator.
    ''' </summary>
    Private _MacroPath As String = ""
    ''' <summary>
    ''' Full path to the QDV node or file if a macro is inside a QDV node or Full path to the macro if not
    ''' </summary>
    Private ReadOnly Property QDVFullPath As String Implements IMacroProject.QDVFullPath
        Get
            Return _QDVFullPath
        End Get
    End Property
    ''' <summary>
    ''' Empty for infile macros; otherwise the owner's FullName.
    ''' </summary>
    Private _QDVFullPath As String = ""
    ''' <summary>
    ''' Full path to the QDV node folder
    ''' </summary>
    Private ReadOnly Property QDVFolderPath As String Implements IMacroProject.QDVFolderPath
        Get
            Return _QDVFolderPath
        End Get
    End Property
    ''' <summary>
    ''' Directory part of _QDVFullPath, or empty for infile macros.
    ''' </summary>
    Private _QDVFolderPath As String = ""
    ''' <summary>
    ''' Set up to files properties for infile macros
    ''' </summary>
    ''' <param name="TargetMacroFullPath">Full path to macro file</param>
    Public Sub SetFilesForInfileMacros(TargetMacroFullPath As String)
        ' Infile macros have no owner node, so the owner-derived paths are cleared and only the
        ' name and temp folder are built from the target file.
        _QDVFullPath = ""
        _QDVFolderPath = ""
        ' Example: "C:\x\Calc.zip" gives _QDVName "Calc.qdvmacro" and _MacroPath
        ' "<temp>Calc.qdvmacro.blob\". GetTempPath already ends with a separator.
        _QDVName = IO.Path.GetFileNameWithoutExtension(TargetMacroFullPath) & ".qdvmacro"
        _MacroPath = IO.Path.GetTempPath() & _QDVName & ".blob\"
        ' A non-empty external path makes SaveMacro copy the zip to that file instead of writing
        ' it into the owner's blob.
        _PathToExternalFile = TargetMacroFullPath
        CreateMacroBlobFolder()
    End Sub
    ''' <summary>
    ''' The macro Owner
    ''' </summary>
    Public Property MacroOwner() As QDVUserAPI.IMacroOwner Implements IMacroProject.MacroOwner
        Get
            Return _MacroOwner
        End Get
        Set(ByVal Value As QDVUserAPI.IMacroOwner)
            ' Setting the owner derives every path from its FullName, so the value is dereferenced
            ' and must not be Nothing. Example: "D:\Est\Job.qdv" gives folder "D:\Est", name
            ' "Job.qdv" and _MacroPath "<temp>Job.qdv.blob\".
            _MacroOwner = Value
            _QDVFullPath = MacroOwner.FullName
            _QDVFolderPath = IO.Path.GetDirectoryName(_QDVFullPath)
            _QDVName = IO.Path.GetFileName(_QDVFullPath)
            _MacroPath = IO.Path.GetTempPath() & _QDVName & ".blob\"
            ' The folder is created up front so that later copies, extractions and properties
            ' writes have a target.
            CreateMacroBlobFolder()
        End Set
    End Property
    Private _MacroOwner As QDVUserAPI.IMacroOwner = Nothing
    ''' <summary>
    ''' Full name of the zipped macro file
    ''' </summary>
    Private ReadOnly Property ZipFileFullName As String Implements IMacroProject.ZipFileFullName
        Get
            Return _ZipFileFullName
        End Get
    End Property
    Private _ZipFileFullName As String = ""
    ''' <summary>
    ''' The language used in the macro
    ''' </summary>
    Public Property MacroLanguage As String = "VB.NET"
    ''' <summary>
    ''' Macro name
    ''' </summary>
    ReadOnly Property MacroName() As String Implements IMacroProject.MacroName
        Get
            Return _MacroName
        End Get
    End Property
    Private _MacroName As String = ""
    ''' <summary>
    ''' Macro ID
    ''' </summary>
    ReadOnly Property MacroID() As String Implements IMacroProject.MacroID
        Get
            Return _MacroID
        End Get
    End Property
    Private _MacroID As String = ""
    ''' <summary>
    ''' Dll full name
    ''' </summary>
    ReadOnly Property DllFullName As String Implements IMacroProject.DllFullName
        Get
            Return _DllFullName
        End Get
    End Property
    Private _DllFullName As String = ""
    ''' <summary>
    ''' The startup class of the macro
    ''' </summary>
    Public Property StartupClass As String = "" Implements IMacroProject.StartupClass
    ''' <summary>
    ''' The tree view showing the macro
    ''' </summary>
    Public Property MacroTreeView As TreeView Implements IMacroProject.MacroTreeView
    ''' <summary>
    ''' The list view showing the macro
    ''' </summary>
    Public Property MacroListView As ListView Implements IMacroProject.MacroListView
    ''' <summary>
    ''' Comments of the macro
    ''' </summary>
    Public Property MacroComments As String = "" Implements IMacroProject.MacroComments
    ''' <summary>
    ''' The kind of macro
    ''' </summary>
    Public Property MacroType As MacroTypeEnum = MacroTypeEnum.NORMAL Implements IMacroProject.MacroType
    ''' <summary>
    ''' Add default references to macro project
    ''' </summary>
    Private Sub AddDefaultReferences()
        ' Starts from an empty list, which the analyser fills with the libraries required for the
        ' detected user API version. Each name is stored lowercased and trimmed with an empty
        ' comment.
        If IsNothing(_LinkedLibraries) Then
            _LinkedLibraries = New Dictionary(Of String, String)()
        End If
        Dim libs As New List(Of String)
        MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(libs, GetUserApiVersion)
        For Each Refe As String In libs
            _LinkedLibraries.Add(Refe.ToLower().Trim(), "")
        Next
    End Sub

    ''' <summary>
    ''' Passes the current library names through the analyser and then rebuilds the dictionary from
    ''' its result. Any comments previously stored with the names are replaced by empty strings.
    ''' </summary>
    Private Sub FixLinkedLibrariesIfNeeded()
        If _LinkedLibraries Is Nothing Then
            _LinkedLibraries = New Dictionary(Of String, String)()
        End If
        Dim libs As New List(Of String)(_LinkedLibraries.Keys)
        ' MINI and EVENTS macros are treated as "for macro" by the analyser; NORMAL macros are
        ' not.
        Dim IsForMacro = (MacroType = MacroTypeEnum.MINI) Or (MacroType = MacroTypeEnum.EVENTS)
        MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(libs, GetUserApiVersion, IsForMacro)
        _LinkedLibraries.Clear()
        For Each Refe As String In libs
            _LinkedLibraries.Add(Refe.ToLower().Trim(), "")
        Next

    End Sub

    ''' <summary>
    ''' Defaults to Api2 and returns that unchanged when the folder is missing, holds no code files,
    ''' or any exception is raised, because exceptions are swallowed.
    ''' </summary>
    Public Function GetUserApiVersion() As Ixdaza.Macro.UserApiVersion
        Dim VersionToUse As Ixdaza.Macro.UserApiVersion = Ixdaza.Macro.UserApiVersion.Api2
        Try
            If Not String.IsNullOrEmpty(_MacroPath) AndAlso Directory.Exists(_MacroPath) Then
                Dim MacroDirectoryInfo = New DirectoryInfo(_MacroPath)
                ' Takes every .vb file in the folder, not only those prefixed by the current macro
                ' ID. It falls back to .cs only when no .vb file exists, and the language string
                ' passed on follows that choice.
                Dim MacroCodeFileInfos = MacroDirectoryInfo.GetFiles("*.vb")
                Dim Language As String = "VB.NET"
                If MacroCodeFileInfos.Count = 0 Then
                    MacroCodeFileInfos = MacroDirectoryInfo.GetFiles("*.cs")
                    Language = "C#"
                End If
                If MacroCodeFileInfos.Count > 0 Then
                    Dim MacroFiles As New List(Of String)
                    For Each MacroFileInfo In MacroCodeFileInfos
                        MacroFiles.Add(MacroFileInfo.FullName)
                    Next
                    VersionToUse = MacroCodeAnalyser.GetUserApiVersionUsedInMacro(_MacroPath, MacroFiles, Language)
                End If
            End If
        Catch ex As Exception

        End Try
        Return VersionToUse
    End Function
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal ProxyVersionNumber As Integer, ByVal qdvTempDirectory As String)
        ' The constructor only records the proxy version and temp directory; paths stay empty
        ' until an owner or infile target is assigned.
        _ProxyVersionNumber = ProxyVersionNumber
        Me.qdvTempDirectory = qdvTempDirectory
    End Sub
    ''' <summary>
    ''' Assigns new macro name
    ''' </summary>
    ''' <param name="NewMacroNAme">The new macro name value</param>
    Public Sub AssignMacroName(ByVal NewMacroNAme As String)
        ' Changes only the in-memory name; the properties file keeps the old name until
        ' WritePropertiesFile runs.
        _MacroName = NewMacroNAme
    End Sub

    ''' <summary>
    ''' Create a new macro inside a QDV
    ''' </summary>
    ''' <param name="QDVNode">Node where to add the new macro name node</param>
    ''' <param name="MacroName">The macro name</param>
    ''' <returns>The macro name node added</returns>
    Public Function NewMacro(QDVNode As EditorTreeNode, MacroName As String, MacroID As String) As EditorTreeNode Implements IMacroProject.NewMacro
        ' A new macro is stamped with the proxy version, so opening it later takes the "same
        ' version" path.
        _MacroVersionNumber = ProxyVersionNumber

        _MacroName = MacroName
        _MacroID = MacroID
        ' All working files share the pattern _MacroPath & ID & suffix. Example: ID "MACROAB12"
        ' gives "<blob>\MACROAB12.QDVMACRO", "MACROAB12.properties.xml" and "MACROAB12.dll".
        _ZipFileFullName = _MacroPath & _MacroID & ".QDVMACRO"
        _ProjXMLFileFullName = _MacroPath & _MacroID & ".properties.xml"
        _DllFullName = _MacroPath & _MacroID & ".dll"

        ' The properties file is written before the node is added, so it exists on disk even if
        ' adding the node fails.
        WritePropertiesFile()
        Return AddMacroNameNode(QDVNode, _MacroName)
    End Function
    ''' <summary>
    ''' Create a new macro inside a QDV
    ''' </summary>
    ''' <param name="QDVItem">Node where to add the new macro name item</param>
    ''' <param name="MacroName">The macro name</param>
    ''' <returns>The macro name item added</returns>
    Public Function NewMacro(QDVItem As EditorListViewItem, MacroName As String, MacroID As String, SmallName As String) As EditorListViewItem Implements IMacroProject.NewMacro
        ' Same setup as the tree overload, but the caller's list item is renamed and returned
        ' instead of a new node being created.
        _MacroVersionNumber = ProxyVersionNumber

        _MacroName = MacroName
        _MacroID = MacroID
        _ZipFileFullName = _MacroPath & _MacroID & ".QDVMACRO"
        _ProjXMLFileFullName = _MacroPath & _MacroID & ".properties.xml"
        _DllFullName = _MacroPath & _MacroID & ".dll"

        WritePropertiesFile()
        AddMacroNameItem(QDVItem, _MacroName, SmallName)
        Return QDVItem
    End Function
    ''' <summary>
    ''' Add a Macro Owner Node to the treeView
    ''' </summary>
    Public Function AddMacroOwnerNode() As EditorTreeNode
        ' Reuses the root node keyed by _QDVName when one exists, so repeated calls do not
        ' duplicate the owner in the tree.
        Dim retNode As EditorTreeNode = Nothing
        If Not MacroTreeView.Nodes(_QDVName) Is Nothing Then
            retNode = MacroTreeView.Nodes(_QDVName)
        Else
            retNode = New EditorTreeNode
            retNode.NodeMacroProject() = Me
            retNode.Text = _QDVName
            retNode.Name = _QDVName
            Dim theType As EditorTreeNode.NodeTypeEnum
            ' The owner's container kind selects the node type. A missing owner or any other kind
            ' falls back to NODE_QDV.
            If Not Me.MacroOwner Is Nothing Then
                Select Case Me.MacroOwner.Kind
                    Case Ixdaza.Macro.MacroContainerKinds.Estimate, Ixdaza.Macro.MacroContainerKinds.QdvEstimate
                        theType = EditorTreeNode.NodeTypeEnum.NODE_ESTIMATE
                    Case Ixdaza.Macro.MacroContainerKinds.SetDatabase
                        theType = EditorTreeNode.NodeTypeEnum.NODE_SET_DB
                    Case Ixdaza.Macro.MacroContainerKinds.ArticleDatabase
                        theType = EditorTreeNode.NodeTypeEnum.NODE_ARTICLE_DB
                    Case Else
                        theType = EditorTreeNode.NodeTypeEnum.NODE_QDV
                End Select
            Else
                theType = EditorTreeNode.NodeTypeEnum.NODE_QDV
            End If
            retNode.NodeType() = theType
            ' The enum value doubles as the image index, so the image list order must follow
            ' NodeTypeEnum.
            retNode.ImageIndex = theType
            retNode.SelectedImageIndex = theType
            MacroTreeView.Nodes.Add(retNode)
        End If
        Return retNode
    End Function
    ''' <summary>
    ''' Add a Macro Owner Item to the listView
    ''' </summary>
    Public Function AddQDVNameItem() As EditorListViewItem
        ' Unlike AddMacroOwnerNode, this always creates and adds a new item without checking for
        ' an existing one.
        Dim retNode As New EditorListViewItem
        retNode.NodeMacroProject() = Me
        retNode.Text = _QDVName
        retNode.Name = _QDVName
        retNode.NodeType() = EditorListViewItem.NodeTypeEnum.NODE_QDV
        retNode.ImageIndex = EditorListViewItem.NodeTypeEnum.NODE_QDV
        MacroListView.Items.Add(retNode)
        Return retNode
    End Function
    ''' <summary>
    ''' Sets default macro values on create macro
    ''' </summary>
    Public Sub SetDefaultValuesOnCreateMacro()
        ' Runs the library fix so a freshly created macro gets the references the analyser
        ' requires for its type.
        FixLinkedLibrariesIfNeeded()
    End Sub
    ''' <summary>
    ''' Each value maps to a blob key prefix ("#NORMAL#", "#MINI#", "#EVENTS#"), which
    ''' GetMacroFromBlob, SaveZipToBlob and OpenMacroMini use.
    ''' </summary>
    Public Enum MacroTypeEnum
        NORMAL = 1
        MINI = 2
        EVENTS = 3
    End Enum
    ''' <summary>
    ''' Opens a macro for editing
    ''' </summary>
    ''' <param name="MacroName"></param>
    ''' <param name="ForEditing">True if for editing, False if just extract</param>
    ''' <returns>True if OK</returns>
    Public Function OpenMacro(MacroName As String, MacroID As String, ForEditing As Boolean, ByRef MacroLanguage As String, Optional MacroFileName As String = "") As Boolean Implements IMacroProject.OpenMacro
        ' The ByRef MacroLanguage parameter shadows the MacroLanguage property, so the language
        ' assignments in this method reach the caller's variable, not the property.
        If IsNothing(_LinkedLibraries) Then
            _LinkedLibraries = New Dictionary(Of String, String)()
        End If


        Dim retVal As Boolean
        Dim Locking As Boolean
        Locking = False
        retVal = False
        _MacroName = MacroName
        _MacroID = MacroID
        ' The file names are re-derived from the new ID before any file work, because cleanup,
        ' extraction and the properties read all depend on them.
        _ProjXMLFileFullName = _MacroPath & _MacroID & ".properties.xml"
        _ZipFileFullName = _MacroPath & _MacroID & ".QDVMACRO"
        _DllFullName = _MacroPath & _MacroID & ".dll"

        ' Removes previously extracted files for this ID but keeps the .QDVMACRO archive, so stale
        ' code files never mix with the new extraction.
        CleanUpMacroFiles()

        ' Zip file to use: _ZipFileFullName
        If MacroFileName = "" Then
            ' The archive comes from the owner's blob unless an explicit file is given, which is
            ' copied over the working zip.
            GetMacroFromBlob()
        Else
            File.Copy(MacroFileName, _ZipFileFullName, True)
        End If
        ' Extraction renames entries to the current ID. If it fails, the method returns False
        ' before the properties are read.
        If Not ExtractMacroGettingNewIDs() Then Return retVal
        ReadPropertiesFile()
        FixLinkedLibrariesIfNeeded()

        Dim MacroDirectoryInfo = New System.IO.DirectoryInfo(_MacroPath)
        ' Language detection only considers files prefixed with the macro ID. VB is preferred when
        ' both kinds are present.
        Dim MacroCodeFileInfos = MacroDirectoryInfo.GetFiles(_MacroID & ".*.vb")
        MacroLanguage = "VB.NET"
        If MacroCodeFileInfos.Count = 0 Then
            MacroCodeFileInfos = MacroDirectoryInfo.GetFiles(_MacroID & ".*.cs")
            If MacroCodeFileInfos.Count > 0 Then
                MacroLanguage = "C#"
            Else
                ' When no code file is found a critical message is shown, but processing continues
                ' with "VB.NET".
                MsgBox(My.Resources.Resources.CannotDetermineLanguage, MsgBoxStyle.Critical)
            End If
        End If

        ' Three cases. An older macro is upgraded and re-saved. A newer macro is refused with a
        ' message and retVal stays False. An equal version passes untouched.
        If MacroVersionNumber < ProxyVersionNumber Then
            Locking = True
            ' File must be updated (new properties)
            _MacroVersionNumber = ProxyVersionNumber
            ' The upgrade writes the new version first, then runs the analyser fix over every
            ' ID-prefixed code file in all subfolders, then saves with the mode matching
            ' MacroType.
            WritePropertiesFile()
            Dim FilesToProcess() As String
            If MacroLanguage = "C#" Then
                FilesToProcess = Directory.GetFiles(MacroPath, String.Format("{0}.*.cs", _MacroID), SearchOption.AllDirectories)
            Else
                FilesToProcess = Directory.GetFiles(MacroPath, String.Format("{0}.*.vb", _MacroID), SearchOption.AllDirectories)
            End If
            MacroCodeAnalyser.FixQdvManagerStaticPropertiesInMacro(MacroPath, FilesToProcess, MacroLanguage)
            SaveMacro(False, If(MacroType = MacroTypeEnum.MINI, SaveMode.SaveAsMicroLanguage, If(MacroType = MacroTypeEnum.EVENTS, SaveMode.SaveAsEvents, SaveMode.SaveNormal)))
            ' The owner is marked dirty only when the macro came from its blob; macros copied from
            ' an external file do not touch the owner.
            If MacroFileName = "" Then
                If Not MacroOwner Is Nothing Then
                    MacroOwner.IsDirty() = True
                End If
            End If

            retVal = True
        ElseIf MacroVersionNumber > ProxyVersionNumber Then
            'Macro was not used because the version is bigger than the proxy version
            MessageBox.Show(My.Resources.Resources.MacroTooNew & vbCrLf & vbCrLf & My.Resources.Resources.CannotLoadMacro)
        Else
            ' Same version, Do Nothing
            retVal = True
        End If

        ' Only NORMAL macros opened for editing get a project tree; MINI and EVENTS macros are
        ' shown through list items instead.
        If MacroType = MacroTypeEnum.NORMAL Then
            If ForEditing Then BuildProjectTree()
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' With ForCreation the current ID-prefixed files are zipped and stored at once, and nothing is
    ''' extracted or read.
    ''' </summary>
    Public Function OpenMacroMini(MacroID As String, MacroName As String, ForEditing As Boolean, Item As EditorListViewItem, ForCreation As Boolean, Optional ForEvents As Boolean = False) As Boolean Implements IMacroProject.OpenMacroMini
        Dim retVal As Boolean
        Dim Locking As Boolean
        Locking = False
        retVal = False
        _MacroID = MacroID
        _MacroName = MacroName
        _ProjXMLFileFullName = _MacroPath & _MacroID & ".properties.xml"
        _ZipFileFullName = _MacroPath & _MacroID & ".QDVMACRO"
        _DllFullName = _MacroPath & _MacroID & ".dll"

        If ForCreation Then
            If Not ForEvents Then SaveMacro(False, SaveMode.SaveAsMicroLanguage) Else SaveMacro(False, SaveMode.SaveAsEvents)
            Return True
        End If

        ' From here the flow mirrors OpenMacro, but the source is always the owner's blob.
        CleanUpMacroFiles()

        GetMacroFromBlob()

        If Not ExtractMacroGettingNewIDs() Then Return retVal
        ReadPropertiesFile()
        FixLinkedLibrariesIfNeeded()

        ' The upgrade here only rewrites the properties file; no code fix or save is run, unlike
        ' OpenMacro.
        If MacroVersionNumber < ProxyVersionNumber Then
            Locking = True
            ' File must be updated (new properties)
            _MacroVersionNumber = ProxyVersionNumber
            WritePropertiesFile()

            retVal = True
        ElseIf MacroVersionNumber > ProxyVersionNumber Then
            'Macro was not used because the version is bigger than the proxy version
            MessageBox.Show(My.Resources.Resources.MacroTooNew & vbCrLf & vbCrLf & My.Resources.Resources.CannotLoadMacro)
        Else
            ' Same version, Do Nothing
            retVal = True
        End If


        Dim macroFolder As New DirectoryInfo(_MacroPath)
        ' Only VB files are examined, and the item's language is set to VB.NET accordingly.
        Dim vbFiles = macroFolder.GetFiles(_MacroID & ".*.vb")
        If ForEditing Then
            For Each CodeFile In vbFiles
                ' A file containing ".CLASS.vb" (case-insensitive) binds the list item to this
                ' project and its code file.
                If InStr(CodeFile.Name, ".CLASS.vb", CompareMethod.Text) > 0 Then
                    Item.NodeMacroProject() = Me
                    Item.IsForReadOnly() = False
                    ' The Tag is set only when empty and uses the same prefix-plus-ID form as the
                    ' blob key.
                    If IsNothing(Item.Tag) Then
                        Select Case MacroType
                            Case MacroTypeEnum.NORMAL
                                Item.Tag = "#NORMAL#" & _MacroID
                            Case MacroTypeEnum.MINI
                                Item.Tag = "#MINI#" & _MacroID
                            Case MacroTypeEnum.EVENTS
                                Item.Tag = "#EVENTS#" & _MacroID
                        End Select
                    End If
                    Item.NodeType = EditorListViewItem.NodeTypeEnum.NODE_CLASS
                    Item.CodeFileFullName = CodeFile.FullName
                    Item.FilePrefix() = ""
                    Item.MacroLanguage = "VB.NET"
                End If
            Next
        End If


        Return retVal
    End Function


    ''' <summary>
    ''' Row 0 holds the macro's own fields. Each linked library follows as a "&lt;REFERENCE&gt;"
    ''' row, with its name in _MacroName and its comment in MacroComments. Each COM reference
    ''' follows as a "&lt;COM_REFERENCE&gt;" row, with its UniqueKey and Name. Reference rows carry
    ''' version 0.
    ''' </summary>
    Friend Sub WritePropertiesFile()
        If IsNothing(_LinkedLibraries) Then
            _LinkedLibraries = New Dictionary(Of String, String)()
        End If

        If _ProjDataSet Is Nothing Then CreateDataset()
        Dim Table As DataTable = _ProjDataSet.Tables(_TableName)
        ' The table is cleared so the file is rewritten in full rather than appended to.
        Table.Rows.Clear()

        Dim row = Table.NewRow
        row("StartupClass") = StartupClass
        row("_MacroName") = _MacroName
        row("MacroVersionNumber") = MacroVersionNumber
        row("MacroComments") = MacroComments
        Table.Rows.Add(row)
        For Each Reference In _LinkedLibraries
            row = Table.NewRow
            row("StartupClass") = "<REFERENCE>"
            row("_MacroName") = Reference.Key.Trim()
            row("MacroVersionNumber") = 0
            row("MacroComments") = Reference.Value.ToString.Trim()
            Table.Rows.Add(row)
        Next

        'Added for COMreference links to be saved
        For Each ComReference In ComReferences
            row = Table.NewRow
            row("StartupClass") = "<COM_REFERENCE>"
            row("_MacroName") = ComReference.Value.UniqueKey
            row("MacroVersionNumber") = 0
            row("MacroComments") = ComReference.Value.Name
            Table.Rows.Add(row)
        Next

        Table = Nothing

        ' Before NewMacro or an open method has set the file name it is empty, so a warning is
        ' shown and nothing is written.
        If _ProjXMLFileFullName <> "" Then
            _ProjDataSet.WriteXml(_ProjXMLFileFullName)
        Else
            MessageBox.Show(My.Resources.Resources.CannotSaveMacroData, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    ''' <summary>
    ''' Reads row 0 into StartupClass, version and comments, then classifies the later rows by their
    ''' StartupClass marker. ComReferences is never cleared here, so COM keys accumulate across
    ''' reads.
    ''' </summary>
    Private Sub ReadPropertiesFile()
        If IsNothing(_LinkedLibraries) Then
            _LinkedLibraries = New Dictionary(Of String, String)()
        End If
        If _ProjDataSet Is Nothing Then CreateDataset()
        If _ProjXMLFileFullName <> "" Then
            If System.IO.File.Exists(_ProjXMLFileFullName) Then
                ' The DataSet is cleared first because ReadXml would otherwise add the file's rows
                ' to those already loaded.
                _ProjDataSet.Clear()
                _ProjDataSet.ReadXml(_ProjXMLFileFullName)

                Dim Table As DataTable = _ProjDataSet.Tables(_TableName)

                Dim row As DataRow = Table.Rows(0)
                If row IsNot Nothing Then
                    StartupClass = row("StartupClass").ToString
                    ' The column is typed Int32 by CreateDataset, and the cell value is converted
                    ' implicitly into the field.
                    _MacroVersionNumber = row("MacroVersionNumber")
                    MacroComments = row("MacroComments").ToString
                End If
                _LinkedLibraries.Clear()
                If Table.Rows.Count > 1 Then
                    Dim i As Integer
                    For i = 1 To Table.Rows.Count - 1
                        row = Table.Rows(i)
                        If row("StartupClass").ToString() = "<REFERENCE>" Then
                            Dim busName As String = row("_MacroName").ToString()
                            Dim busComment As String = row("MacroComments").ToString()
                            busName = busName.ToLower().Trim()
                            ' Library names are normalised to lowercase and trimmed, and the first
                            ' occurrence wins. Example: " Foo.DLL " and "foo.dll" become one entry
                            ' "foo.dll".
                            If Not _LinkedLibraries.ContainsKey(busName) Then _LinkedLibraries.Add(busName, busComment)
                        ElseIf row("StartupClass").ToString() = "<COM_REFERENCE>" Then
                            Dim busName As String = row("_MacroName").ToString()
                            If Not ComReferences.ContainsKey(busName) Then
                                ' The key is the UniqueKey written by WritePropertiesFile. An
                                ' entry is added only when CreateInfo returns an object for it.
                                Dim ComRef As Ixdaza.DynamicCompilation.TypeLibInfo = Ixdaza.DynamicCompilation.TypeLibInfo.CreateInfo(busName)
                                If ComRef IsNot Nothing Then ComReferences.Add(busName, ComRef)
                            End If
                        End If
                    Next
                End If

                Table = Nothing
            Else
                MessageBox.Show(My.Resources.Resources.CannotFindMacroFile, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show(My.Resources.Resources.CannotSaveMacroData, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    ''' <summary>
    ''' Creates a new dataset for the macro properties
    ''' </summary>
    Private Sub CreateDataset()
        ' Four columns, with the version as Int32. Reference rows reuse the same columns with the
        ' meanings set in WritePropertiesFile.
        Dim Table As New DataTable
        Table.TableName = _TableName
        Dim columnStartupClass As New DataColumn("StartupClass", System.Type.GetType("System.String"))
        Dim column_MacroName As New DataColumn("_MacroName", System.Type.GetType("System.String"))
        Dim columnMacroVersionNumber As New DataColumn("MacroVersionNumber", System.Type.GetType("System.Int32"))
        Dim columnMacroComments As New DataColumn("MacroComments", System.Type.GetType("System.String"))
        Table.Columns.Add(columnStartupClass)
        Table.Columns.Add(column_MacroName)
        Table.Columns.Add(columnMacroVersionNumber)
        Table.Columns.Add(columnMacroComments)
        _ProjDataSet = New DataSet
        _ProjDataSet.Tables.Add(Table)
    End Sub
    ''' <summary>
    ''' Create the macro blob folder
    ''' </summary>
    Private Sub CreateMacroBlobFolder()
        ' Creating the folder is skipped when it already exists, so repeated owner assignments are
        ' harmless.
        If Not System.IO.Directory.Exists(_MacroPath) Then
            System.IO.Directory.CreateDirectory(_MacroPath)
        End If
    End Sub
    ''' <summary>
    ''' Converts a macro name into a system compatible name
    ''' </summary>
    ''' <param name="MacroName">The macro name</param>
    ''' <returns>The converted systemCompatible name</returns>
    Private Function MakeNameSystemCompatible(ByVal MacroName As String) As String Implements IMacroProject.MakeNameSystemCompatible
        ' Invalid file-name characters are replaced with an underscore by the sanitizer.
        Return LorsaTro.Common.PathSanitizer.SanitizeFilename(MacroName, "_"c)
    End Function
    ''' <summary>
    ''' Create a random ID for a macro
    ''' </summary>
    ''' <returns>The new ID</returns>
    Public Shared Function CreateRandomMacroID() As String
        ' A GUID with hyphens removed and uppercased gives 32 hex characters; with "MACRO" in
        ' front the ID is 37 characters. ExtractMacroGettingNewIDs relies on this prefix and on
        ' there being no dot in the ID.
        Dim NewMacroID As String
        NewMacroID = System.Guid.NewGuid().ToString()
        NewMacroID = NewMacroID.Replace("-", "").Trim().ToUpper()
        Return "MACRO" & NewMacroID
    End Function
    ''' <summary>
    ''' Searches case-sensitively for "#MACRO" and keeps the text after the '#'. Example:
    ''' "#MINI#MACRO1A" finds the match at position 6, and Mid from 7 gives "MACRO1A". Input without
    ''' the marker is returned unchanged.
    ''' </summary>
    Public Function RemoveMacroIdPrefix(MacroID As String) As String Implements IMacroProject.RemoveMacroIdPrefix
        Dim i As Integer
        Dim RetVal As String

        i = InStr(MacroID, "#MACRO", CompareMethod.Binary)
        If i > 0 Then
            RetVal = Mid(MacroID, i + 1)
        Else
            RetVal = MacroID
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Fills the project tree with YET NOT OPENED macros
    ''' </summary>
    Private Sub BuildProjectTree()
        ' Ensures the owner root node exists, replaces any node for this macro name, and fills it
        ' with one node per ID-prefixed code file. It then selects the last code node added.
        Dim projTV As TreeView = MacroTreeView
        Dim ParentNode As EditorTreeNode = Nothing
        Dim ChildNodeMacro As EditorTreeNode = Nothing
        Dim ChildNodeMacroName As EditorTreeNode = Nothing

        ' ParentNode is set only when the root is newly created here; otherwise it stays Nothing
        ' until a code file node is added.
        If Not MacroTreeView.Nodes(QDVName) Is Nothing Then
            ChildNodeMacro = projTV.Nodes(QDVName)
        Else
            ChildNodeMacro = New EditorTreeNode

            Dim theType As EditorTreeNode.NodeTypeEnum
            If Not Me.MacroOwner Is Nothing Then
                Select Case Me.MacroOwner.Kind
                    Case Ixdaza.Macro.MacroContainerKinds.Estimate, Ixdaza.Macro.MacroContainerKinds.QdvEstimate
                        theType = EditorTreeNode.NodeTypeEnum.NODE_ESTIMATE
                    Case Ixdaza.Macro.MacroContainerKinds.SetDatabase
                        theType = EditorTreeNode.NodeTypeEnum.NODE_SET_DB
                    Case Ixdaza.Macro.MacroContainerKinds.ArticleDatabase
                        theType = EditorTreeNode.NodeTypeEnum.NODE_ARTICLE_DB
                    Case Else
                        theType = EditorTreeNode.NodeTypeEnum.NODE_QDV
                End Select
            Else
                theType = EditorTreeNode.NodeTypeEnum.NODE_QDV
            End If

            ChildNodeMacro.NodeType() = theType
            ChildNodeMacro.ImageIndex = theType
            ChildNodeMacro.SelectedImageIndex = theType
            ChildNodeMacro.Text = QDVName
            ChildNodeMacro.Name = QDVName
            ChildNodeMacro.NodeMacroProject() = Me
            ChildNodeMacro.FilePrefix() = ""

            ParentNode = ChildNodeMacro  'The immediate parent node for the open file 
            projTV.Nodes.Add(ChildNodeMacro)

        End If
        ' Now add the macro name, if any, on the parent node QDV name node
        If Not String.IsNullOrEmpty(_MacroName) Then
            ' An existing node with the same macro name is removed, so reopening a macro replaces
            ' its subtree instead of duplicating it.
            If ChildNodeMacro.Nodes.Item(_MacroName) IsNot Nothing Then
                Dim NodeToRemove As EditorTreeNode
                NodeToRemove = CType(ChildNodeMacro.Nodes.Item(_MacroName), EditorTreeNode)
                ChildNodeMacro.Nodes.Remove(NodeToRemove)
            End If
            ChildNodeMacroName = New EditorTreeNode
            ChildNodeMacroName.NodeType = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            ChildNodeMacroName.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            ChildNodeMacroName.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            ChildNodeMacroName.Text = _MacroName
            ChildNodeMacroName.Name = _MacroName
            ChildNodeMacroName.NodeMacroProject() = Me
            ' The "ID." prefix marks this node as the macro level. Code file nodes get an empty
            ' prefix.
            ChildNodeMacroName.FilePrefix() = _MacroID & "."

            ' Now add the macro code file to the child macro name node
            If System.IO.Directory.Exists(MacroPath) Then
                Dim MacroCodeFileLis As List(Of FileInfo)
                Dim MacroDirectoryInfo = New DirectoryInfo(MacroPath)
                Dim MacroCodeFileInfos As FileInfo() = Nothing
                Dim languageInFileName As String = ""
                MacroCodeFileInfos = MacroDirectoryInfo.GetFiles(_MacroID & ".*.vb")
                languageInFileName = "VB.NET"
                If MacroCodeFileInfos.Count = 0 Then
                    MacroCodeFileInfos = MacroDirectoryInfo.GetFiles(_MacroID & ".*.cs")
                    languageInFileName = "C#"
                End If
                ' NodeMacroProject is Me, so this sets this project's MacroLanguage property,
                ' which CreateCodeFileNode reads to pick class file images.
                ChildNodeMacroName.NodeMacroProject.MacroLanguage = languageInFileName

                'We must now sort the list alphabetically and displaying files according to that listing
                Dim sorted = From macroFile As FileInfo In MacroCodeFileInfos Order By macroFile.Name
                MacroCodeFileLis = sorted.ToList


                If languageInFileName = "VB.NET" Then
                    ' VB designer files arrive before their form, so the designer node is held
                    ' here and attached under the next form node.
                    Dim FormDesignerNode As EditorTreeNode = Nothing
                    For Each CodeFile In MacroCodeFileLis
                        Dim CodeFileNode As New EditorTreeNode
                        ' The specific suffixes are tested before the generic ".vb", because ".vb"
                        ' also matches forms and modules. Example: "ID.Main.FORM.Designer.vb"
                        ' gives the text "Main.Designer.vb", and "ID.Main.FORM.vb" gives
                        ' "Main.vb".
                        If InStr(CodeFile.Name, ".FORM.Designer.vb", CompareMethod.Text) > 0 Then
                            Dim formName As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            formName = Replace(formName, ".FORM", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, formName, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            ' The designer node gets the plain VB file image, not the form image.
                            CodeFileNode.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE    'NOT UD : because we don't want to see the designer files
                            CodeFileNode.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE
                            FormDesignerNode = CodeFileNode
                        ElseIf InStr(CodeFile.Name, ".FORM.vb", CompareMethod.Text) > 0 Then
                            Dim formName As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            formName = Replace(formName, ".FORM", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, formName, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            If Not IsNothing(FormDesignerNode) Then
                                CodeFileNode.Nodes.Add(FormDesignerNode)
                                FormDesignerNode = Nothing
                            End If
                            ParentNode = CodeFileNode
                        ElseIf InStr(CodeFile.Name, ".MODULE.vb", CompareMethod.Text) > 0 Then
                            Dim moduleName As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            moduleName = Replace(moduleName, ".MODULE", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, moduleName, EditorTreeNode.NodeTypeEnum.NODE_MODULE, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            ParentNode = CodeFileNode
                        ElseIf InStr(CodeFile.Name, ".vb", CompareMethod.Text) > 0 Then
                            ' Class files keep the rest of the name, including the extension.
                            ' Example: "ID.Helper.vb" gives "Helper.vb".
                            Dim classname As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, classname, EditorTreeNode.NodeTypeEnum.NODE_CLASS, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            ParentNode = CodeFileNode
                        End If
                    Next
                Else
                    For Each CodeFile In MacroCodeFileLis
                        Dim CodeFileNode As New EditorTreeNode
                        If InStr(CodeFile.Name, ".FORM.Designer.cs", CompareMethod.Text) > 0 Then
                            ' Example: "ID.Main.FORM.Designer.cs" gives the lookup name "Main.cs",
                            ' which matches the form node built earlier from "ID.Main.FORM.cs".
                            ' The node text itself is "Main.Designer.cs".
                            Dim formNam As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            Dim formName As String = Replace(formNam, ".FORM.Designer", "", Compare:=CompareMethod.Text)
                            Dim FormListNode = ChildNodeMacroName.Nodes.Find(formName, False).FirstOrDefault()
                            formNam = Replace(formNam, ".FORM", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, formNam, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            CodeFileNode.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE    'UD: because we want to see the designer files
                            CodeFileNode.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
                            FormListNode.Nodes.Add(CodeFileNode)
                        ElseIf InStr(CodeFile.Name, ".FORM.cs", CompareMethod.Text) > 0 Then
                            Dim formName As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            formName = Replace(formName, ".FORM", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, formName, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            ParentNode = CodeFileNode
                        ElseIf InStr(CodeFile.Name, ".cs", CompareMethod.Text) > 0 AndAlso InStr(CodeFile.Name, ".MODULE.cs", CompareMethod.Text) = 0 Then
                            Dim classname As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, classname, EditorTreeNode.NodeTypeEnum.NODE_CLASS, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            ParentNode = CodeFileNode
                        ElseIf InStr(CodeFile.Name, ".MODULE.cs", CompareMethod.Text) > 0 Then
                            Dim moduleName As String = Replace(CodeFile.Name, _MacroID & ".", "", Compare:=CompareMethod.Text)
                            moduleName = Replace(moduleName, ".MODULE", "", Compare:=CompareMethod.Text)
                            CodeFileNode = CreateCodeFileNode(CodeFile.FullName, moduleName, EditorTreeNode.NodeTypeEnum.NODE_MODULE, False)
                            ChildNodeMacroName.Nodes.Add(CodeFileNode)
                            ParentNode = CodeFileNode
                        End If
                    Next
                End If
            End If
            ChildNodeMacro.Nodes.Add(ChildNodeMacroName)
            ' When code files were added, the last one becomes the selected, visible node;
            ' otherwise ParentNode falls back to the macro name node.
            If ParentNode Is Nothing Then
                ParentNode = ChildNodeMacroName
            Else
                ParentNode.EnsureVisible()
                projTV.SelectedNode = ParentNode
            End If

            If Not ChildNodeMacroName Is Nothing Then
                ChildNodeMacroName.EnsureVisible()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Add a Macro name Node to the treeView
    ''' </summary>
    ''' <param name="QDVNode"></param>
    ''' <param name="MacroName"></param>
    Private Function AddMacroNameNode(QDVNode As EditorTreeNode, MacroName As String) As EditorTreeNode
        ' Adds the new macro node under the given owner node and selects it so it scrolls into
        ' view.
        Dim retNode As New EditorTreeNode
        retNode.NodeMacroProject() = Me
        retNode.Text = MacroName
        retNode.Name = MacroName
        retNode.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        retNode.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        retNode.NodeType() = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        QDVNode.Nodes.Add(retNode)
        MacroTreeView.SelectedNode = retNode
        MacroTreeView.SelectedNode.EnsureVisible()
        Return retNode
    End Function
    ''' <summary>
    ''' Add a Macro name Item to the listView
    ''' </summary>
    ''' <param name="QDVItem"></param>
    ''' <param name="MacroName"></param>
    Private Sub AddMacroNameItem(QDVItem As EditorListViewItem, MacroName As String, SmallName As String)
        ' Reuses the caller's item, adding a subitem that holds SmallName.
        QDVItem.Text = MacroName
        QDVItem.Name = MacroName
        QDVItem.SubItems.Add(SmallName)
    End Sub
    ''' <summary>
    ''' Add a Macro file Node to the treeView
    ''' </summary>
    ''' <param name="ParentNode"></param>
    Public Function AddMacroFileNode(ParentNode As EditorTreeNode, CodeFullFileName As String, NodeText As String, NodeType As EditorTreeNode.NodeTypeEnum, IsReadOnly As Boolean) As EditorTreeNode Implements IMacroProject.AddMacroFileNode
        ' The created node is added, selected and returned through SelectedNode, which is the same
        ' node just added.
        Dim retNode As EditorTreeNode
        retNode = CreateCodeFileNode(CodeFullFileName, NodeText, NodeType, IsReadOnly)
        ParentNode.Nodes.Add(retNode)
        MacroTreeView.SelectedNode = retNode
        MacroTreeView.SelectedNode.EnsureVisible()
        Return MacroTreeView.SelectedNode
    End Function
    ''' <summary>
    ''' NODE_CLASS gets a VB or C# file image chosen from the MacroLanguage property; other node
    ''' types use their own enum value as the image.
    ''' </summary>
    Private Function CreateCodeFileNode(CodeFullFileName As String, NodeText As String, NodeType As EditorTreeNode.NodeTypeEnum, IsReadOnly As Boolean) As EditorTreeNode
        Dim retNode As New EditorTreeNode With {.NodeMacroProject = Me, .IsForReadOnly = IsReadOnly, .NodeType = NodeType}
        Dim RealNodeType As EditorTreeNode.NodeTypeEnum = NodeType
        If NodeType = EditorTreeNode.NodeTypeEnum.NODE_CLASS Then
            If MacroLanguage = "VB.NET" Then RealNodeType = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE Else RealNodeType = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
        End If

        retNode.ImageIndex = RealNodeType
        retNode.SelectedImageIndex = RealNodeType
        retNode.Text = NodeText
        retNode.Name = NodeText
        retNode.CodeFileFullName = CodeFullFileName
        retNode.FilePrefix() = ""
        Return retNode
    End Function

    ''' <summary>
    ''' The existing archive is deleted first, then the files matching "ID.*.*" are compressed into
    ''' it. A return of 0 from CompressFiles2 counts as success.
    ''' </summary>
    Private Function SaveMacroToZip() As Boolean
        For Each FileToDelete As String In My.Computer.FileSystem.GetFiles(
                        _MacroPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, _MacroID & ".QDVMACRO")
            IO.File.Delete(FileToDelete)
        Next
        Debug.Print(_ZipFileFullName)
        Return CompressFiles2(_MacroPath & _MacroID & ".*.*", _ZipFileFullName, qdvTempDirectory) = 0
    End Function

    ''' <summary>
    ''' Save a macro to blob 
    ''' </summary>
    Private Sub SaveZipToBlob(Optional SavingMode As SaveMode = SaveMode.SaveNormal)
        ' The prefix must match the one GetMacroFromBlob uses for the same MacroType, or a saved
        ' macro would not be found on reopen.
        Dim MacroPfx As String = ""
        Select Case SavingMode
            Case SaveMode.SaveAsMicroLanguage
                MacroPfx = "#MINI#"
            Case SaveMode.SaveAsEvents
                MacroPfx = "#EVENTS#"
            Case Else
                MacroPfx = "#NORMAL#"
        End Select

        MacroOwner.SaveMacro(MacroPfx & _MacroID, _ZipFileFullName, _MacroName)
    End Sub
    ''' <summary>
    ''' Remove a macro from the blob
    ''' </summary>
    Private Sub RemoveZipFromBlob(TheMacroName As String)
        ' The name is passed straight to the owner, whose blob entry it removes.
        MacroOwner.RemoveMacro(TheMacroName)
    End Sub

    ''' <summary>
    ''' Extracts each entry whose name starts with "macro" (case-insensitive), skipping nested
    ''' .qdvmacro files. Everything before the first dot is replaced by the current ID. Example:
    ''' "MACROOLD.Main.FORM.vb" with ID "MACRONEW" has its first dot at 9, which is over 6, and
    ''' becomes "MACRONEW.Main.FORM.vb".
    ''' </summary>
    Private Function ExtractMacroGettingNewIDs() As Boolean
        Dim Zip As Chilkat.Zip = Nothing
        Try
            Zip = New Chilkat.Zip()
            Zip.TempDir = qdvTempDirectory
            Dim success As Boolean
            ' When the component cannot be unlocked the method returns False with only a debug
            ' trace and no message to the user.
            success = Zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
            If (success <> True) Then
                Debug.Print(Zip.LastErrorText)
                Zip.Dispose()
                Zip = Nothing
                Return False
            End If
            success = Zip.OpenZip(_ZipFileFullName)
            If (success <> True) Then
                MsgBox(My.Resources.Resources.UnableToExpandMacroFile & vbCrLf & vbCrLf &
                       Zip.LastErrorText, MsgBoxStyle.Critical)
                Zip.Dispose()
                Zip = Nothing
                Return False
            End If
            Dim rootPath As String = MacroPath
            Dim e As Integer
            For e = 0 To Zip.NumEntries - 1 Step 1
                Dim entry As Chilkat.ZipEntry = Zip.GetEntryByIndex(e)
                If Not entry.FileName.ToLower.EndsWith(".QDVMACRO".ToLower) Then
                    If entry.FileName.ToLower.StartsWith("MACRO".ToLower) Then
                        'MacroGUID.Designer.vb
                        Dim index = InStr(entry.FileName, ".", CompareMethod.Binary)
                        ' A first dot at position 6 or earlier means nothing follows "MACRO"
                        ' before the dot, so the entry is skipped.
                        If index > 6 Then
                            Dim Suffix As String = Mid(entry.FileName, index)
                            entry.FileName = _MacroID & Suffix
                            ' Renamed entries that would resolve outside the macro folder are
                            ' skipped rather than extracted.
                            If Not IsPathInsideFolder(rootPath, entry.FileName) Then Continue For
                            ' The first entry that fails to extract aborts the whole extraction
                            ' with a message and a False result.
                            Select Case entry.Extract(rootPath)
                                Case True
                                    'Success, do nothing
                                Case Else
                                    MsgBox(String.Format(My.Resources.Resources.UnableToExpandMacroFile, _ZipFileFullName), MsgBoxStyle.Critical)
                                    Return False
                            End Select
                        End If
                    End If
                End If

            Next

            Return True
        Catch ex As Exception
            MsgBox(String.Format(My.Resources.Resources.UnableToExpandMacroFile, _ZipFileFullName), MsgBoxStyle.Critical)
            Return False
        Finally
            If Not IsNothing(Zip) Then
                Zip.CloseZip()
                Zip.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Both paths are made absolute, and the base gets a trailing separator, so a sibling folder
    ''' cannot pass as a prefix. Example: base "C:\t\a.blob\" accepts "C:\t\a.blob\x.vb" but rejects
    ''' "C:\t\a.blob2\x.vb" and "..\y.vb".
    ''' </summary>
    Private Shared Function IsPathInsideFolder(BaseFolder As String, RelativeName As String) As Boolean
        Dim BaseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(BaseFolder), ".", BaseFolder))
        If Not BaseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then BaseFull &= Path.DirectorySeparatorChar.ToString()
        Dim TargetFull As String = Path.GetFullPath(Path.Combine(BaseFull, RelativeName))
        Return TargetFull.StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' remove any temp macro files, always keep the *.QDVMACRO temp file
    ''' </summary>
    Private Sub CleanUpMacroFiles()
        ' Only files starting with the current ID are deleted, and the archive is kept so it can
        ' be extracted again or reused.
        If Directory.Exists(_MacroPath) Then
            For Each MacroFile In Directory.GetFiles(_MacroPath, _MacroID & ".*")
                If Not MacroFile.ToUpper.EndsWith(".QDVMACRO".ToUpper()) Then
                    IO.File.Delete(MacroFile)
                End If
            Next
        End If
    End Sub

    Sub CleanUpQDVBlob()
        If Directory.Exists(_MacroPath) Then
            ' Deletes every file in the temp folder whose name starts with the owner's name,
            ' whatever its macro ID.
            For Each BlobFile In Directory.GetFiles(_MacroPath, _QDVName & "*.*")
                IO.File.Delete(BlobFile)
            Next
        End If
    End Sub

    Private Sub GetMacroFromBlob()
        ' Selects the blob key prefix from MacroType. An unknown type fetches nothing, so the
        ' later extraction fails to open the archive.
        Select Case MacroType
            Case MacroTypeEnum.NORMAL
                MacroOwner.GetMacro("#NORMAL#" & _MacroID, _ZipFileFullName, True)
            Case MacroTypeEnum.MINI
                MacroOwner.GetMacro("#MINI#" & _MacroID, _ZipFileFullName, True)
            Case MacroTypeEnum.EVENTS
                MacroOwner.GetMacro("#EVENTS#" & _MacroID, _ZipFileFullName, True)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Passed to SaveMacro and SaveZipToBlob to choose the blob key prefix; SaveAsEvents also
    ''' resets the owner's events flag.
    ''' </summary>
    Public Enum SaveMode
        SaveNormal = 0
        SaveAsMicroLanguage = 1
        SaveAsEvents = 2
    End Enum

    ''' <summary>
    ''' Zips first and stops silently when zipping fails. The archive then goes to the external file
    ''' when one is set, otherwise into the owner's blob.
    ''' </summary>
    Public Sub SaveMacro(CleanUp As Boolean, Optional SavingMode As SaveMode = SaveMode.SaveNormal)
        Try
            If Not SaveMacroToZip() Then Exit Sub
            If PathToExternalFile <> "" Then
                'Save the macro to the external file
                File.Copy(_ZipFileFullName, PathToExternalFile, True)
            Else
                SaveZipToBlob(SavingMode)
            End If
            If CleanUp Then CleanUpMacroFiles()
            If SavingMode = SaveMode.SaveAsEvents Then
                ' After an events macro is saved, the owner is told to stop skipping the loading
                ' of the events macro.
                MacroOwner.AvoidLoadingEventsMacro = False
            End If
        Catch ex As Exception
            Dim Message As String = String.Empty
            ' Blob writes can raise SQL exceptions. For the one error number listed, a hint naming
            ' a fix script in the "Fixing tools" folder under the application path is added to the
            ' message.
            Dim sqlEx = TryCast(ex, SqlClient.SqlException)
            If sqlEx IsNot Nothing Then
                'Error number list is taken from here: 
                'https://www.codeproject.com/Reference/1011632/ERRORS-SQL-SERVER-MESSAGES
                'see add error list dialog
                Select Case sqlEx.Number
                    Case 8152 'compute field needed throughout the text length
                        Message = String.Format(My.Resources.Resources.
                            FixSqlDbForMacroSave, "ReCreate_Article_Set_MSSQL_Environ_table.sql",
                                                 """" & System.IO.Path.Combine(
                            LorsaTro.Common.CommonUtility.ApplicationStartupPath, "Fixing tools") & """")
                End Select
            End If
            ' Every failure ends in a critical message box and is not rethrown, so callers cannot
            ' detect a failed save.
            MsgBox(My.Resources.Resources.MacroNotSaved & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the macro
    ''' </summary>
    ''' <param name="CleanUp">Only clean up temporary files, never delete the macro file</param>
    Public Sub DeleteMacro(CleanUp As Boolean, Optional ByVal TheMacroName As String = "")
        ' The blob entry is removed in every case, using the given name or else the current macro
        ' name; CleanUp only controls whether the extracted temp files are also deleted.
        If TheMacroName <> "" Then
            RemoveZipFromBlob(TheMacroName)
        Else
            RemoveZipFromBlob(_MacroName)
        End If
        If CleanUp Then CleanUpMacroFiles()
    End Sub


End Class
