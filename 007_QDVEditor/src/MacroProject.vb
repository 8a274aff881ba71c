' Wraps one macro, created new or loaded either from its owner container or from an external zip
' file, and shows its code files in the editor's TreeView (normal macros) or on a ListView item
' (mini and events macros). NewMacro, NewMacroMini, OpenMacro or OpenMacroMini must run first
' because they set the wrapped macro, and most other members read from it or write to it.
' OpenMacro brings an older macro up to the proxy version and saves it straight away. SaveMacro
' writes to the zip when ExternalFilePath is set and to the owner otherwise. Dispose releases the
' wrapped macro.
Imports System.IO

Imports Veldevik.Syntax.Parsers.Roslyn
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro

Class MacroProject
    Implements IDisposable

    ''' <summary>
    ''' Temp directory that every QdvMacro factory call in this class receives; it is set only by
    ''' the constructors.
    ''' </summary>
    Private ReadOnly qdvTempDirectory As String

    ''' <summary>
    ''' Gives an empty string rather than Nothing while no macro has been created or opened.
    ''' </summary>
    Private ReadOnly Property ProjectPropertiesFile As String
        Get
            Return If(Macro Is Nothing, "", Macro.PropertiesFile)
        End Get
    End Property

    Private ReadOnly Property Macro As QdvMacro
        Get
            Return _Macro
        End Get
    End Property

    ''' <summary>
    ''' With no macro loaded, the getter returns Nothing and the setter changes nothing but still
    ''' sets IsDirtyForOtherReason.
    ''' </summary>
    Friend Property ComReferences As IEnumerable(Of TypeLibInfo)
        Get
            Return Macro?.ComReferences
        End Get
        Set(value As IEnumerable(Of TypeLibInfo))
            Macro?.SetComReferences(value)
            IsDirtyForOtherReason = True
        End Set
    End Property

    Friend ReadOnly Property ComInteropProcessor As ComInteropProcessor
        Get
            Return Macro?.ComInteropProcessor
        End Get
    End Property

    ''' <summary>
    ''' Library names are kept without extension on the way out and get ".dll" appended on the way
    ''' in, so "Tools.dll" reads as "Tools" and writes back as "Tools.dll". The value is evaluated
    ''' only when a macro is loaded, and it must not be Nothing then.
    ''' </summary>
    Public Property LinkedLibraries As IEnumerable(Of String)
        Get
            Return Macro?.References?.Select(Function(ref) Path.GetFileNameWithoutExtension(ref))
        End Get
        Set(value As IEnumerable(Of String))
            Macro?.SetReferences(value.Select(Function(ref) $"{ref}.dll"))
            IsDirtyForOtherReason = True
        End Set
    End Property

    ''' <summary>
    ''' Set by NewMacro, NewMacroMini, OpenMacro and OpenMacroMini, and cleared by Dispose; every
    ''' property that reads Macro depends on it.
    ''' </summary>
    Private _Macro As QdvMacro = Nothing
    Private _ComInteropProcessor As ComInteropProcessor = Nothing

    ''' <summary>
    ''' This file full path is not empty if this macro project is for an external macro
    ''' </summary>
    Private _ExternalFilePath As String = ""

    Friend ReadOnly Property ExternalFilePath As String
        Get
            Return _ExternalFilePath
        End Get
    End Property

    ''' <summary>
    ''' Set by the ComReferences and LinkedLibraries setters; nothing in this class clears it.
    ''' </summary>
    Friend Property IsDirtyForOtherReason As Boolean = False

    Friend Property RoslynSolution As IRoslynSolution

    ''' <summary>
    ''' Constructor for a macro stored in an owner: the MacroOwner setter takes the display name
    ''' from the owner's FullName, and the empty ExternalFilePath routes OpenMacro and SaveMacro to
    ''' the owner container.
    ''' </summary>
    Public Sub New(ProxyVersionNumber As Integer, qdvTempDirectory As String, treeView As TreeView, miniListView As ListView, owner As QDVUserAPI.IMacroOwner)
        _ProxyVersionNumber = ProxyVersionNumber
        Me.qdvTempDirectory = qdvTempDirectory
        _MacroTreeView = treeView
        _MiniMacroListView = miniListView
        MacroOwner = owner
        _ExternalFilePath = ""
    End Sub

    ''' <summary>
    ''' Constructor for a macro kept in an external file: there is no owner, and the display name is
    ''' the file name without extension plus ".qdvmacro", so "Tools.zip" shows as "Tools.qdvmacro".
    ''' </summary>
    Public Sub New(ProxyVersionNumber As Integer, qdvTempDirectory As String, treeView As TreeView, miniListView As ListView, filePath As String)
        _ProxyVersionNumber = ProxyVersionNumber
        Me.qdvTempDirectory = qdvTempDirectory
        _MacroTreeView = treeView
        _MiniMacroListView = miniListView
        MacroOwner = Nothing
        _ExternalFilePath = filePath
        _MacroOwnerName = IO.Path.GetFileNameWithoutExtension(filePath) & ".qdvmacro"
    End Sub

    Public ReadOnly Property MacroName As String
        Get
            Return Macro?.MacroName
        End Get
    End Property

    Public ReadOnly Property MacroID As String
        Get
            Return Macro?.MacroIdWithoutPrefix
        End Get
    End Property

    ''' <summary>
    ''' Needs a loaded macro, because Macro is dereferenced without a null check.
    ''' </summary>
    Friend Sub AssignMacroName(ByVal NewMacroNAme As String)
        Macro.MacroName = NewMacroNAme
    End Sub

    ''' <summary>
    ''' Builds the prefixed ID from the macro type, so MINI with ID "42" becomes "#MINI#42", and an
    ''' enum value outside the three cases leaves the prefix empty. Only the exact string "C#"
    ''' selects C#; any other language name gives VB.NET. The new macro replaces any previous one,
    ''' and its name node is added under QDVNode and selected.
    ''' </summary>
    Friend Function NewMacro(ByVal QDVNode As EditorTreeNode, ByVal MacroName As String, ByVal MacroID As String, ByVal typeOfMacro As MacroTypeEnum, languageName As String, password As String, startupClass As String) As EditorTreeNode
        Dim MacroTypeIDPrefix As String = ""
        Select Case typeOfMacro
            Case MacroProject.MacroTypeEnum.NORMAL
                MacroTypeIDPrefix = "#NORMAL#"
            Case MacroProject.MacroTypeEnum.MINI
                MacroTypeIDPrefix = "#MINI#"
            Case MacroProject.MacroTypeEnum.EVENTS
                MacroTypeIDPrefix = "#EVENTS#"
        End Select
        Dim proLanguage As Ixdaza.Macro.MacroLanguage = Ixdaza.Macro.MacroLanguage.VB_NET
        If languageName = "C#" Then
            proLanguage = Ixdaza.Macro.MacroLanguage.C_Sharp
        End If
        _Macro = QdvMacro.CreateNew(MacroName, MacroTypeIDPrefix & MacroID, proLanguage, startupClass, password, qdvTempDirectory, _ProxyVersionNumber)

        Return AddMacroNameNode(QDVNode, MacroName)
    End Function

    ''' <summary>
    ''' Mini-macro variant: always VB.NET with an empty password, and instead of a tree node it
    ''' writes the name and the prefixed ID into the caller's list item, returning that same item.
    ''' </summary>
    Friend Function NewMacroMini(ByVal QDVItem As EditorListViewItem, ByVal MacroName As String, ByVal MacroID As String, ByVal typeOfMacro As MacroTypeEnum, startupClass As String) As EditorListViewItem
        Dim MacroTypeIDPrefix As String = ""
        Select Case typeOfMacro
            Case MacroProject.MacroTypeEnum.NORMAL
                MacroTypeIDPrefix = "#NORMAL#"
            Case MacroProject.MacroTypeEnum.MINI
                MacroTypeIDPrefix = "#MINI#"
            Case MacroProject.MacroTypeEnum.EVENTS
                MacroTypeIDPrefix = "#EVENTS#"
        End Select
        _Macro = QdvMacro.CreateNew(MacroName, MacroTypeIDPrefix & MacroID, Ixdaza.Macro.MacroLanguage.VB_NET, startupClass, "", qdvTempDirectory, _ProxyVersionNumber)

        AddMacroNameItem(QDVItem, MacroName, MacroTypeIDPrefix & MacroID)

        Return QDVItem
    End Function

    Private _ProxyVersionNumber As Integer = 0
    Private ReadOnly Property ProxyVersionNumber As Integer
        Get
            Return _ProxyVersionNumber
        End Get
    End Property

    ''' <summary>
    ''' OpenMacro compares this against _ProxyVersionNumber to decide whether to upgrade or reject.
    ''' The setter needs a loaded macro.
    ''' </summary>
    Private Property MacroVersionNumber As Integer
        Get
            Return CInt(Macro?.MacroVersion)
        End Get
        Set(value As Integer)
            Macro.MacroVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Temp folder holding the macro's extracted code files; BuildProjectTree and OpenMacroMini
    ''' scan it by file-name pattern.
    ''' </summary>
    Public ReadOnly Property MacroPath As String
        Get
            Return If(Macro Is Nothing, "", Macro.MacroTmpFolder)
        End Get
    End Property

    Private _MacroOwnerName As String = ""
    Public ReadOnly Property MacroOwnerName As String
        Get
            Return _MacroOwnerName
        End Get
    End Property

    Private _MacroOwner As QDVUserAPI.IMacroOwner = Nothing
    ''' <summary>
    ''' Setting Nothing leaves _MacroOwnerName as it was, which keeps the external-file name that
    ''' the second constructor assigns.
    ''' </summary>
    Public Property MacroOwner As QDVUserAPI.IMacroOwner
        Get
            Return _MacroOwner
        End Get
        Private Set(value As QDVUserAPI.IMacroOwner)
            _MacroOwner = value
            If value Is Nothing Then Return
            _MacroOwnerName = IO.Path.GetFileName(value.FullName)
        End Set
    End Property

    Public ReadOnly Property MacroLanguage As String
        Get
            ' Any language other than C#, and the case with no macro at all (the null-propagated
            ' comparison is not True), reports "VB.NET".
            Return If(Macro?.Language = Ixdaza.Macro.MacroLanguage.C_Sharp, "C#", "VB.NET")
        End Get
    End Property
    Public ReadOnly Property DllFullName As String
        Get
            Return If(Macro Is Nothing, "", Macro.MacroDllPath)
        End Get
    End Property

    ''' <summary>
    ''' Refreshes from the macro before each read, so files added since the last read appear; a
    ''' loaded macro is required.
    ''' </summary>
    Public ReadOnly Property CodeFiles As IEnumerable(Of ProjectItemInfo)
        Get
            Macro.RefreshCodeFiles()
            Return Macro.CodeFiles
        End Get
    End Property


    Private _MacroTreeView As TreeView
    Public ReadOnly Property MacroTreeView As TreeView
        Get
            Return _MacroTreeView
        End Get
    End Property

    Private _MiniMacroListView As ListView
    Public ReadOnly Property MiniMacroListView As ListView
        Get
            Return _MiniMacroListView
        End Get
    End Property

    ''' <summary>
    ''' OpenMacro builds the project tree only when this is NORMAL, and OpenMacroMini uses it to
    ''' choose the prefix of an empty item Tag.
    ''' </summary>
    Private _MacroType As MacroTypeEnum = MacroTypeEnum.NORMAL
    Public ReadOnly Property MacroType As MacroTypeEnum
        Get
            Return _MacroType
        End Get
    End Property

    Public ReadOnly Property UserApiVersion As Ixdaza.Macro.UserApiVersion
        Get
            Return Macro.UserApiVersion
        End Get
    End Property

    ''' <summary>
    ''' The three prefixes "#NORMAL#", "#MINI#" and "#EVENTS#" used in macro IDs and tags map
    ''' one-to-one to these values.
    ''' </summary>
    Enum MacroTypeEnum
        NORMAL = 1
        MINI = 2
        EVENTS = 3
    End Enum

    ''' <summary>
    ''' Reuses the root node whose key equals the owner name, so repeated calls never add a second
    ''' root for the same owner. A new root takes its node type from the owner kind, or NODE_QDV
    ''' when there is no owner, and that type's numeric value doubles as the image index.
    ''' </summary>
    Friend Function AddMacroOwnerNode() As EditorTreeNode
        Dim ReturnedNode As EditorTreeNode = Nothing
        If Not (MacroTreeView.Nodes(_MacroOwnerName) Is Nothing) Then
            ReturnedNode = DirectCast(MacroTreeView.Nodes(_MacroOwnerName), EditorTreeNode)
        Else
            ReturnedNode = New EditorTreeNode
            ReturnedNode.NodeMacroProject = Me
            ReturnedNode.Text = _MacroOwnerName
            ReturnedNode.Name = _MacroOwnerName
            Dim nodeType As EditorTreeNode.NodeTypeEnum
            If MacroOwner Is Nothing Then
                nodeType = EditorTreeNode.NodeTypeEnum.NODE_QDV
            Else
                Select Case MacroOwner.Kind
                    Case MacroContainerKinds.ESTIMATE
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_ESTIMATE
                    Case MacroContainerKinds.ARTICLES_SET
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_SET_DB
                    Case MacroContainerKinds.ARTICLES_ARTICLES
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_ARTICLE_DB
                    Case Else
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_QDV
                End Select
            End If
            ReturnedNode.NodeType = nodeType
            ReturnedNode.ImageIndex = CInt(nodeType)
            ReturnedNode.SelectedImageIndex = CInt(nodeType)
            MacroTreeView.Nodes.Add(ReturnedNode)
        End If
        Return ReturnedNode
    End Function

    ''' <summary>
    ''' Unlike AddMacroOwnerNode, this adds a new list item on every call without looking for an
    ''' existing one.
    ''' </summary>
    Friend Function AddMiniMacroListItem() As EditorListViewItem
        Dim ReturnedItem As New EditorListViewItem
        ReturnedItem.NodeMacroProject = Me
        ReturnedItem.Text = _MacroOwnerName
        ReturnedItem.Name = _MacroOwnerName
        ReturnedItem.NodeType = EditorListViewItem.NodeTypeEnum.NODE_QDV
        ReturnedItem.ImageIndex = 0
        MiniMacroListView.Items.Add(ReturnedItem)
        Return ReturnedItem
    End Function

    ''' <summary>
    ''' Always opens with the "#NORMAL#" prefix, from the zip when ExternalFilePath is set and from
    ''' the owner otherwise. languageName is written only when the macro has code files, so callers
    ''' keep their prior value when none are found.
    ''' </summary>
    Public Function OpenMacro(ByVal MacroName As String, ByVal MacroID As String, ForEditing As Boolean, ByRef languageName As String) As Boolean 'Description : Extract a Macro from the current Quick Devis DB
        Dim MacroTypeIDPrefix As String = "#NORMAL#"
        If String.IsNullOrEmpty(ExternalFilePath) Then
            _Macro = QdvMacro.CreateFromMacroContainer(MacroName, MacroTypeIDPrefix & MacroID, MacroOwner, qdvTempDirectory, _ProxyVersionNumber)
        Else
            _Macro = QdvMacro.CreateFromMacroZipFile(MacroName, MacroTypeIDPrefix & MacroID, ExternalFilePath, qdvTempDirectory, _ProxyVersionNumber)
        End If
        Dim returnedResult As Boolean = False
        If Macro.CodeFiles.Count = 0 Then
            QDAPI.Common.MsgBox(My.Resources.CannotDetermineLanguage, MsgBoxStyle.Critical, "", Nothing)
        Else
            languageName = Me.MacroLanguage
        End If
        ' Older macro, for example version 3 against proxy 5: it is raised to 5 and saved right
        ' away, and an owner-based macro marks its owner dirty. A newer macro shows a message and
        ' returns False, and an equal version returns True.
        If (MacroVersionNumber < _ProxyVersionNumber) Then
            returnedResult = True
            MacroVersionNumber = _ProxyVersionNumber
            SaveMacro()
            If ExternalFilePath = "" AndAlso Not MacroOwner Is Nothing Then
                MacroOwner.IsDirty = True
            End If
            returnedResult = True
        ElseIf MacroVersionNumber > _ProxyVersionNumber Then
            MessageBox.Show(My.Resources.MacroTooNew & vbCrLf & vbCrLf & My.Resources.CannotLoadMacro)
        Else
            returnedResult = True
        End If

        ' Mini and events macros have no tree; only a NORMAL project opened for editing rebuilds
        ' its node.
        If MacroType = MacroTypeEnum.NORMAL Then
            If ForEditing Then Call BuildProjectTree()
        End If

        Return returnedResult
    End Function

    ''' <summary>
    ''' The argument order is MacroID then MacroName, the reverse of OpenMacro. It always loads from
    ''' the owner container, and an older version is accepted as is: unlike OpenMacro, it neither
    ''' upgrades nor saves.
    ''' </summary>
    Public Function OpenMacroMini(ByVal MacroID As String, ByVal MacroName As String, ByVal ForEditing As Boolean, ByVal editorListViewItem As EditorListViewItem, Optional ForEvents As Boolean = False) As Boolean 'Description : Extract a Macro from the current Quick Devis DB
        Dim returnedResult As Boolean = False
        Dim MacroTypeIDPrefix As String = "#MINI#"
        If ForEvents = True Then
            MacroTypeIDPrefix = "#EVENTS#"
        End If
        _Macro = QdvMacro.CreateFromMacroContainer(MacroName, MacroTypeIDPrefix & MacroID, MacroOwner, qdvTempDirectory, _ProxyVersionNumber)
        If (MacroVersionNumber < _ProxyVersionNumber) Then
            returnedResult = True
            returnedResult = True
        ElseIf MacroVersionNumber > _ProxyVersionNumber Then
            MessageBox.Show(My.Resources.MacroTooNew & vbCrLf & vbCrLf & My.Resources.CannotLoadMacro)
        Else
            returnedResult = True
        End If

        ' Binds the list item to the "<ID>.*.vb" file whose name contains ".CLASS.vb", compared
        ' case-insensitively. If several match, the last one enumerated wins. The Tag is filled
        ' only when it is still empty.
        If ForEditing Then
            Dim DirInfo = New DirectoryInfo(MacroPath)
            For Each fileInfo In DirInfo.GetFiles(Me.MacroID & ".*.vb")
                If InStr(fileInfo.Name, ".CLASS.vb", CompareMethod.Text) > 0 Then
                    editorListViewItem.NodeMacroProject = Me
                    editorListViewItem.IsForReadOnly = False
                    If IsNothing(editorListViewItem.Tag) Then
                        Select Case MacroType
                            Case MacroTypeEnum.NORMAL
                                editorListViewItem.Tag = "#NORMAL#" & Me.MacroID
                            Case MacroTypeEnum.MINI
                                editorListViewItem.Tag = "#MINI#" & Me.MacroID
                            Case MacroTypeEnum.EVENTS
                                editorListViewItem.Tag = "#EVENTS#" & Me.MacroID
                        End Select
                    End If
                    editorListViewItem.NodeType = EditorListViewItem.NodeTypeEnum.NODE_CLASS
                    editorListViewItem.CodeFileFullName = fileInfo.FullName
                    editorListViewItem.FilePrefix = ""
                    editorListViewItem.MacroLanguage = "VB.NET"
                End If
            Next fileInfo
        End If

        Return returnedResult
    End Function

    Private Function MakeNameSystemCompatible(ByVal MacroName As String) As String
        Return LorsaTro.Common.PathSanitizer.SanitizeFilename(MacroName, "_"c)
    End Function

    ''' <summary>
    ''' Finds or creates the owner root node, replaces this macro's node with a fresh one, and fills
    ''' it with nodes for the code files found in MacroPath, grouped as forms, modules and classes.
    ''' </summary>
    Private Sub BuildProjectTree()
        Dim currentTreeView As TreeView = Me.MacroTreeView
        Dim NewNode As EditorTreeNode = Nothing

        Dim ReturnedNode As EditorTreeNode = Nothing
        If Not (MacroTreeView.Nodes(MacroOwnerName) Is Nothing) Then
            ReturnedNode = DirectCast(currentTreeView.Nodes(MacroOwnerName), EditorTreeNode)
        Else
            ReturnedNode = New EditorTreeNode
            Dim nodeType As EditorTreeNode.NodeTypeEnum
            If MacroOwner Is Nothing Then
                nodeType = EditorTreeNode.NodeTypeEnum.NODE_QDV
            Else
                Select Case MacroOwner.Kind
                    Case MacroContainerKinds.ESTIMATE
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_ESTIMATE
                    Case MacroContainerKinds.ARTICLES_SET
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_SET_DB
                    Case MacroContainerKinds.ARTICLES_ARTICLES
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_ARTICLE_DB
                    Case Else
                        nodeType = EditorTreeNode.NodeTypeEnum.NODE_QDV
                End Select
            End If
            ReturnedNode.NodeType = nodeType
            ReturnedNode.ImageIndex = CInt(nodeType)
            ReturnedNode.SelectedImageIndex = CInt(nodeType)

            ReturnedNode.Text = MacroOwnerName
            ReturnedNode.Name = MacroOwnerName
            ReturnedNode.NodeMacroProject = Me
            ReturnedNode.FilePrefix = ""
            NewNode = ReturnedNode
            currentTreeView.Nodes.Add(ReturnedNode)
        End If

        Dim QDVNode As EditorTreeNode = ReturnedNode


        ' Nothing is added for an unnamed macro; the root node may still have been created above.
        If Not String.IsNullOrEmpty(MacroName) Then
            Dim mainMacroNode As EditorTreeNode
            ' Removing the previous macro node first lets a rebuild run again without leaving a
            ' duplicate entry under the root.
            If QDVNode.Nodes(MacroName) IsNot Nothing Then
                Dim existingMacroNode As EditorTreeNode = DirectCast(QDVNode.Nodes(MacroName), EditorTreeNode)
                QDVNode.Nodes.Remove(existingMacroNode)
            End If
            mainMacroNode = New EditorTreeNode
            mainMacroNode.NodeType = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            mainMacroNode.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            mainMacroNode.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
            mainMacroNode.Text = MacroName
            mainMacroNode.Name = MacroName
            mainMacroNode.NodeMacroProject = Me
            ' Children created below reset FilePrefix to empty; only the macro node carries the
            ' "<ID>." prefix.
            mainMacroNode.FilePrefix = MacroID & "."

            If Directory.Exists(Me.MacroPath) Then
                Dim DirInfo = New DirectoryInfo(Me.MacroPath)

                Dim filesLanguage As String = ""
                Dim codeFilesInfo As FileInfo() = Nothing
                ' The language comes from the files on disk: VB files are used if any exist,
                ' otherwise C# files, which may also be none.
                codeFilesInfo = DirInfo.GetFiles(Me.MacroID & ".*.vb")
                filesLanguage = "VB.NET"
                If codeFilesInfo.Count = 0 Then
                    codeFilesInfo = DirInfo.GetFiles(Me.MacroID & ".*.cs")
                    filesLanguage = "C#"
                End If

                ' Name order matters for forms. In the VB branch "42.Main.FORM.Designer.vb" sorts
                ' before "42.Main.FORM.vb", so the designer is held until its form node arrives.
                ' The C# branch looks up an already added form node for each designer.
                Dim filesInfoListByNAme = codeFilesInfo.OrderBy(Function(c) c.Name).ToList()

                If filesLanguage = "VB.NET" Then
                    Dim cachedFormNode As EditorTreeNode = Nothing
                    For Each fileInfo In filesInfoListByNAme
                        Dim NewNodeInTree = New EditorTreeNode

                        ' The designer node shows as "Main.Designer.vb" for
                        ' "42.Main.FORM.Designer.vb", with the VB file icon instead of the form
                        ' icon, and is not added to the tree until its form file is reached.
                        If InStr(fileInfo.Name, ".FORM.Designer.vb", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            nodeText = Replace(nodeText, ".FORM", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            NewNodeInTree.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE
                            NewNodeInTree.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE
                            cachedFormNode = NewNodeInTree

                        ElseIf InStr(fileInfo.Name, ".FORM.vb", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            nodeText = Replace(nodeText, ".FORM", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)

                            ' The held designer becomes a child of the form node whose file
                            ' follows it in name order.
                            If cachedFormNode IsNot Nothing Then
                                NewNodeInTree.Nodes.Add(cachedFormNode)
                                cachedFormNode = Nothing
                            End If
                            NewNode = NewNodeInTree

                        ElseIf InStr(fileInfo.Name, ".MODULE.vb", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            nodeText = Replace(nodeText, ".MODULE", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_MODULE, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)
                            NewNode = NewNodeInTree

                        ElseIf InStr(fileInfo.Name, ".vb", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_CLASS, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)
                            NewNode = NewNodeInTree
                        End If
                    Next
                Else
                    For Each fileInfo In filesInfoListByNAme
                        Dim NewNodeInTree = New EditorTreeNode
                        ' "42.Main.FORM.Designer.cs" gives the lookup key "Main.cs", which equals
                        ' the text of the form node made from "42.Main.FORM.cs"; that form node
                        ' must already be under the macro node.
                        If InStr(fileInfo.Name, ".FORM.Designer.cs", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            Dim parentFormTextDesigner As String = Replace(nodeText, ".FORM.Designer", "", 1, -1, CompareMethod.Text)
                            Dim parentFormNode = mainMacroNode.Nodes.Find(parentFormTextDesigner, False).FirstOrDefault()
                            nodeText = Replace(nodeText, ".FORM", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            NewNodeInTree.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
                            NewNodeInTree.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
                            parentFormNode.Nodes.Add(NewNodeInTree)

                        ElseIf InStr(fileInfo.Name, ".FORM.cs", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            nodeText = Replace(nodeText, ".FORM", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_FORM, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)
                            NewNode = NewNodeInTree

                        ElseIf InStr(fileInfo.Name, ".cs", CompareMethod.Text) > 0 AndAlso InStr(fileInfo.Name, ".MODULE.cs", CompareMethod.Text) = 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_CLASS, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)
                            NewNode = NewNodeInTree

                        ElseIf InStr(fileInfo.Name, ".MODULE.cs", CompareMethod.Text) > 0 Then
                            Dim nodeText As String = Replace(fileInfo.Name, Me.MacroID & ".", "", 1, -1, CompareMethod.Text)
                            nodeText = Replace(nodeText, ".MODULE", "", 1, -1, CompareMethod.Text)
                            NewNodeInTree = CreateCodeFileNode(fileInfo.FullName, nodeText, EditorTreeNode.NodeTypeEnum.NODE_MODULE, False)
                            mainMacroNode.Nodes.Add(NewNodeInTree)
                            NewNode = NewNodeInTree

                        End If
                    Next
                End If
            End If
            ' The macro node is attached only after all its children are built.
            ReturnedNode.Nodes.Add(mainMacroNode)

            ' The last file node added gets selected and scrolled into view. When there are no
            ' files and the root already existed, NewNode stays Nothing, so only the macro node is
            ' made visible.
            If NewNode Is Nothing Then
                NewNode = mainMacroNode
            Else
                NewNode.EnsureVisible()
                currentTreeView.SelectedNode = NewNode
            End If
            If Not (mainMacroNode Is Nothing) Then mainMacroNode.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Adds a macro node under the given owner node, then selects it and scrolls to it.
    ''' </summary>
    Private Function AddMacroNameNode(ByVal QDVNode As EditorTreeNode, ByVal MacroName As String) As EditorTreeNode
        Dim MacroNode As New EditorTreeNode
        MacroNode.NodeMacroProject = Me
        MacroNode.Text = MacroName
        MacroNode.Name = MacroName
        MacroNode.SelectedImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        MacroNode.ImageIndex = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        MacroNode.NodeType = EditorTreeNode.NodeTypeEnum.NODE_MACRO
        QDVNode.Nodes.Add(MacroNode)
        MacroTreeView.SelectedNode = MacroNode
        MacroTreeView.SelectedNode.EnsureVisible()
        Return MacroNode
    End Function

    ''' <summary>
    ''' The second column holds the prefixed ID, for example "#MINI#42", next to the macro name.
    ''' </summary>
    Private Sub AddMacroNameItem(ByVal QDVItem As EditorListViewItem, ByVal MacroName As String, ByVal macroIDWithPrefix As String)
        QDVItem.Text = MacroName
        QDVItem.Name = MacroName
        QDVItem.SubItems.Add(macroIDWithPrefix)
    End Sub

    ''' <summary>
    ''' Creates the file node, attaches it to ParentNode, selects it, and returns the selected node
    ''' cast back to EditorTreeNode.
    ''' </summary>
    Friend Function AddMacroFileNode(ByVal ParentNode As EditorTreeNode, ByVal CodeFullFileName As String, ByVal NodeText As String, ByVal NodeType As EditorTreeNode.NodeTypeEnum, ByVal IsReadOnly As Boolean) As EditorTreeNode
        Dim NewNode As EditorTreeNode = CreateCodeFileNode(CodeFullFileName, NodeText, NodeType, IsReadOnly)
        ParentNode.Nodes.Add(NewNode)
        MacroTreeView.SelectedNode = NewNode
        MacroTreeView.SelectedNode.EnsureVisible()
        Return DirectCast(MacroTreeView.SelectedNode, EditorTreeNode)
    End Function

    ''' <summary>
    ''' Class nodes get the VB or C# file icon based on the macro's declared language. Other node
    ''' types use their own enum value as the image index, and BuildProjectTree swaps the icon
    ''' afterwards for designer nodes.
    ''' </summary>
    Private Function CreateCodeFileNode(ByVal CodeFullFileName As String, ByVal NodeText As String, ByVal NodeType As EditorTreeNode.NodeTypeEnum, ByVal IsReadOnly As Boolean) As EditorTreeNode
        Dim Node As New EditorTreeNode
        Node.NodeMacroProject = Me
        Node.IsForReadOnly = IsReadOnly
        Node.NodeType = NodeType
        Dim ImageToAffect As EditorTreeNode.NodeTypeEnum = NodeType
        If NodeType = EditorTreeNode.NodeTypeEnum.NODE_CLASS Then
            If MacroLanguage = "VB.NET" Then
                ImageToAffect = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE
                ImageToAffect = EditorTreeNode.NodeTypeEnum.NODE_VB_FILE
            Else
                ImageToAffect = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
                ImageToAffect = EditorTreeNode.NodeTypeEnum.NODE_CS_FILE
            End If
        End If
        Node.ImageIndex = CInt(ImageToAffect)
        Node.SelectedImageIndex = CInt(ImageToAffect)
        Node.Text = NodeText
        Node.Name = NodeText
        Node.CodeFileFullName = CodeFullFileName
        Node.FilePrefix = ""
        Return Node
    End Function

    ''' <summary>
    '''  Try to remove dll compile file after save macro, that can be unused by other instance of QDV or corref if macro is used by other editor (QDV)
    ''' </summary>
    Public Sub CleanCompiledDll()
        Macro.CleanCompiledDll()
    End Sub

    ''' <summary>
    ''' Errors are caught and shown in a message box instead of being rethrown, so callers such as
    ''' OpenMacro continue as if the save succeeded.
    ''' </summary>
    Public Sub SaveMacro()
        Try
            If ExternalFilePath <> "" Then
                ' A missing password hash is passed as an empty string.
                Dim macroPassword = Macro.MacroPasswordHash
                If macroPassword Is Nothing Then
                    macroPassword = ""
                End If
                Macro.ExportToZipFile(ExternalFilePath, macroPassword, True)
            Else
                Macro.SaveToMacroContainer(MacroOwner, False)
            End If
            ' After an events macro is saved, the owner's AvoidLoadingEventsMacro flag is cleared;
            ' this step dereferences MacroOwner.
            If Macro.IsEventMacro Then
                MacroOwner.AvoidLoadingEventsMacro = False
            End If
        Catch ex As Exception
            Dim msgError As String = String.Empty
            Dim sqlEx = TryCast(ex, SqlClient.SqlException)
            If sqlEx IsNot Nothing Then
                ' For SQL error number 8152 the message adds a hint naming a fix script in the
                ' "Fixing tools" folder under the application startup path.
                If sqlEx.Number = 8152 Then
                    msgError = String.Format(My.Resources.FixSqlDbForMacroSave, "ReCreate_Article_Set_MSSQL_Environ_table.sql", """" & System.IO.Path.Combine(LorsaTro.Common.CommonUtility.ApplicationStartupPath(), "Fixing tools") & """")
                End If
            End If

            QDAPI.Common.MsgBox(My.Resources.MacroNotSaved & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & msgError, MsgBoxStyle.Critical, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the macro to any zip file without changing ExternalFilePath, so later SaveMacro calls
    ''' still go to the original target; its error handling matches SaveMacro.
    ''' </summary>
    Public Sub ExportMacroToExternalFile(ByVal fileName As String)
        Try
            Dim macroPassword = Macro.MacroPasswordHash
            If macroPassword Is Nothing Then
                macroPassword = ""
            End If
            Macro.ExportToZipFile(fileName, macroPassword, True)
        Catch ex As Exception
            Dim msgError As String = String.Empty
            Dim sqlEx = TryCast(ex, SqlClient.SqlException)
            If sqlEx IsNot Nothing Then
                If sqlEx.Number = 8152 Then
                    msgError = String.Format(My.Resources.FixSqlDbForMacroSave, "ReCreate_Article_Set_MSSQL_Environ_table.sql", """" & System.IO.Path.Combine(LorsaTro.Common.CommonUtility.ApplicationStartupPath(), "Fixing tools") & """")
                End If
            End If

            QDAPI.Common.MsgBox(My.Resources.MacroNotSaved & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & msgError, MsgBoxStyle.Critical, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Guards against running the cleanup twice when Dispose is called more than once.
    ''' </summary>
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ''' <summary>
    ''' Only a call with disposing True releases the wrapped macro and clears the field; a False
    ''' call just marks the instance disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Macro IsNot Nothing Then
                    Macro.Dispose()
                    _Macro = Nothing
                End If
            End If
            Me.disposedValue = True
        End If
    End Sub
    ''' <summary>
    ''' Runs the full cleanup once, then calls GC.SuppressFinalize.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
