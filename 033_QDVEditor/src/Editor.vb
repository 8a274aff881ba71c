Imports System.IO
Imports Veldevik.Scripter.Debugger.UI
Imports Ixdaza.EditorConnector

''' <summary>
''' The macro editor: the window holding the project tree of the opened macros (one root per macro
''' owner, one node per macro and code file), a tab per opened code file, the code explorer and
''' navigation bar of the active file, and the build and debugging tool windows (errors, output,
''' locals, watches, call stack, breakpoints, threads, references found).
''' </summary>
Friend Class Editor
    Inherits Form
    Implements IDebugEditor

    ''' <summary>
    ''' What a tab of OpenedEditors holds: the editor of the file, the file and the macro it belongs
    ''' to. Kept in the tab page's Tag.
    ''' </summary>
    Public Class EditedFileInfo
        ''' <summary>
        ''' The code editor of the tab.
        ''' </summary>
        Public Property Edit As QdvEdit

        ''' <summary>
        ''' The full path of the edited file.
        ''' </summary>
        Public Property FileName As String

        Public Property MacroProject As MacroProject

        ''' <summary>
        ''' The node of the file in the project tree, when the file was opened from it.
        ''' </summary>
        Public Property Node As EditorTreeNode
    End Class

    Private ReadOnly _QdvEnvironment As IQdvEnvironment

    ''' <summary>
    ''' The macros opened in this editor.
    ''' </summary>
    Private ReadOnly macroProjects As New List(Of MacroProject)

    ''' <summary>
    ''' The debugger of the active macro; made with the first macro opened and moved to the macro of
    ''' the active tab while no debugging session runs.
    ''' </summary>
    Private macroDebugger As MacroDebugger = Nothing
    Private debuggerMacroProject As MacroProject = Nothing

    Private _ActiveDebugWindow As DebugWindowKind = DebugWindowKind.None

    Public Event ActiveDebugWindowChanged As EventHandler Implements IDebugEditor.ActiveDebugWindowChanged

    ''' <summary>
    ''' The editor works with the macros of the owners it is given, in the environment of the
    ''' program (temporary folder, process, interface language).
    ''' </summary>
    Public Sub New(ByVal qdvEnvironment As IQdvEnvironment)
        MyBase.New()
        _QdvEnvironment = qdvEnvironment
        InitializeComponent()
        FormFontAndScaleFixer.FixFont(Me)
        UpdateDebugButtons()
        UpdateCommands()
    End Sub

#Region "IDebugEditor"

    Public ReadOnly Property QdvEnvironment As IQdvEnvironment Implements IDebugEditor.QdvEnvironment
        Get
            Return _QdvEnvironment
        End Get
    End Property

    Public ReadOnly Property OpenedEditors As TabControl Implements IDebugEditor.OpenedEditors
        Get
            Return tabEditors
        End Get
    End Property

    Public ReadOnly Property Form As Form Implements IDebugEditor.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The macro of the active tab; without a tab, the macro of the node selected in the project
    ''' tree; else the last macro opened.
    ''' </summary>
    Public ReadOnly Property ActiveMacroProject As MacroProject Implements IDebugEditor.ActiveMacroProject
        Get
            Dim info As EditedFileInfo = GetEditedFileInfo(tabEditors.SelectedTab)
            If info IsNot Nothing AndAlso info.MacroProject IsNot Nothing Then Return info.MacroProject
            Dim node As EditorTreeNode = TryCast(tvProject.SelectedNode, EditorTreeNode)
            If node IsNot Nothing AndAlso node.NodeMacroProject IsNot Nothing AndAlso macroProjects.Contains(node.NodeMacroProject) Then
                Return node.NodeMacroProject
            End If
            If macroProjects.Count > 0 Then Return macroProjects(macroProjects.Count - 1)
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ActiveSyntaxEdit As IDebugEdit Implements IDebugEditor.ActiveSyntaxEdit
        Get
            Return ActiveEdit
        End Get
    End Property

    ''' <summary>
    ''' The code editor of the active tab, or Nothing.
    ''' </summary>
    Private ReadOnly Property ActiveEdit As QdvEdit
        Get
            Dim info As EditedFileInfo = GetEditedFileInfo(tabEditors.SelectedTab)
            If info Is Nothing Then Return Nothing
            Return info.Edit
        End Get
    End Property

    ''' <summary>
    ''' The tool window shown at the bottom; setting it brings that window to the front.
    ''' </summary>
    Public Property ActiveDebugWindow As DebugWindowKind Implements IDebugEditor.ActiveDebugWindow
        Get
            Return _ActiveDebugWindow
        End Get
        Set(value As DebugWindowKind)
            Dim page As TabPage = GetDebugWindowPage(value)
            If page IsNot Nothing AndAlso tabDebug.SelectedTab IsNot page Then
                ' Selecting the page raises SelectedIndexChanged, which records the window.
                tabDebug.SelectedTab = page
            ElseIf _ActiveDebugWindow <> value Then
                _ActiveDebugWindow = value
                RaiseEvent ActiveDebugWindowChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property CallstackWindow As CallStack Implements IDebugEditor.CallstackWindow
        Get
            Return callstackPane
        End Get
    End Property

    Public ReadOnly Property WatchesWindow As Watches Implements IDebugEditor.WatchesWindow
        Get
            Return watchesPane
        End Get
    End Property

    Public ReadOnly Property BreakpointsWindow As Breakpoints Implements IDebugEditor.BreakpointsWindow
        Get
            Return breakpointsPane
        End Get
    End Property

    Public ReadOnly Property LocalsWindow As Locals Implements IDebugEditor.LocalsWindow
        Get
            Return localsPane
        End Get
    End Property

    Public ReadOnly Property ThreadsWindow As Threads Implements IDebugEditor.ThreadsWindow
        Get
            Return threadsPane
        End Get
    End Property

    Public ReadOnly Property OutputWindow As Output Implements IDebugEditor.OutputWindow
        Get
            Return outputPane
        End Get
    End Property

    Public Function GetEditedFileInfo(tabPage As TabPage) As EditedFileInfo Implements IDebugEditor.GetEditedFileInfo
        If tabPage Is Nothing Then Return Nothing
        Return TryCast(tabPage.Tag, EditedFileInfo)
    End Function

    ''' <summary>
    ''' The full path of the file edited in a tab of an editor; Nothing for another tab.
    ''' </summary>
    Public Shared Function GetEditedFileName(tabPage As TabPage) As String
        If tabPage Is Nothing Then Return Nothing
        Dim info As EditedFileInfo = TryCast(tabPage.Tag, EditedFileInfo)
        If info Is Nothing Then Return Nothing
        Return info.FileName
    End Function

    ''' <summary>
    ''' The editor of a file: its tab when open, else the file is opened from the macro that holds
    ''' it (the active macro first). filename is a full path or a file name alone.
    ''' </summary>
    Public Function OpenOrShowFile(filename As String) As IDebugEdit Implements IDebugEditor.OpenOrShowFile
        If String.IsNullOrEmpty(filename) Then Return Nothing
        Dim page As TabPage = FindFileTab(filename)
        If page IsNot Nothing Then
            tabEditors.SelectedTab = page
            Return GetEditedFileInfo(page).Edit
        End If

        Dim candidates As New List(Of MacroProject)
        If ActiveMacroProject IsNot Nothing Then candidates.Add(ActiveMacroProject)
        candidates.AddRange(macroProjects.Where(Function(mp) Not candidates.Contains(mp)))
        For Each mp As MacroProject In candidates
            Dim fullName As String = If(Path.IsPathRooted(filename), filename, Path.Combine(mp.MacroPath, Path.GetFileName(filename)))
            If File.Exists(fullName) AndAlso SameFile(Path.GetDirectoryName(fullName), mp.MacroPath) Then
                Dim node As EditorTreeNode = FindFileNode(mp, fullName)
                Dim title As String = If(node IsNot Nothing, node.Text, FileTitleOf(mp, fullName))
                Return OpenFile(mp, fullName, title, node IsNot Nothing AndAlso node.IsForReadOnly, node)
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Debug windows"

    Private Function GetDebugWindowPage(kind As DebugWindowKind) As TabPage
        For Each page As TabPage In tabDebug.TabPages
            If TypeOf page.Tag Is DebugWindowKind AndAlso CType(page.Tag, DebugWindowKind) = kind Then Return page
        Next
        Return Nothing
    End Function

    Private Sub tabDebug_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabDebug.SelectedIndexChanged
        Dim kind As DebugWindowKind = DebugWindowKind.None
        If tabDebug.SelectedTab IsNot Nothing AndAlso TypeOf tabDebug.SelectedTab.Tag Is DebugWindowKind Then
            kind = CType(tabDebug.SelectedTab.Tag, DebugWindowKind)
        End If
        If kind <> _ActiveDebugWindow Then
            _ActiveDebugWindow = kind
            RaiseEvent ActiveDebugWindowChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub localsPane_AddToWatchClick(sender As Object, e As AddToWatchClickEventArgs) Handles localsPane.AddToWatchClick
        watchesPane.AddWatch(e.Expression)
        ActiveDebugWindow = DebugWindowKind.Watches
    End Sub

#End Region

#Region "Files and tabs"

    Private Shared Function SameFile(path1 As String, path2 As String) As Boolean
        If String.IsNullOrEmpty(path1) OrElse String.IsNullOrEmpty(path2) Then Return False
        Return String.Equals(NormalizePath(path1), NormalizePath(path2), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A full path without trailing separator, with the separators of this system (the macro
    ''' folders are written with back slashes).
    ''' </summary>
    Private Shared Function NormalizePath(fileName As String) As String
        Dim result As String = fileName.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        Try
            result = Path.GetFullPath(result)
        Catch ex As Exception
        End Try
        Return result.TrimEnd(Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' The tab of a file, by full path, or by file name when only a name is given.
    ''' </summary>
    Private Function FindFileTab(filename As String) As TabPage
        Dim byName As Boolean = Not (filename.Contains("/") OrElse filename.Contains("\"))
        For Each page As TabPage In tabEditors.TabPages
            Dim info As EditedFileInfo = GetEditedFileInfo(page)
            If info Is Nothing Then Continue For
            If byName Then
                If String.Equals(Path.GetFileName(NormalizePath(info.FileName)), filename, StringComparison.OrdinalIgnoreCase) Then Return page
            ElseIf SameFile(info.FileName, filename) Then
                Return page
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The node of a code file of a macro in the project tree.
    ''' </summary>
    Private Function FindFileNode(mp As MacroProject, fileName As String) As EditorTreeNode
        For Each node As EditorTreeNode In AllNodes(tvProject.Nodes)
            If node.NodeMacroProject Is mp AndAlso Not String.IsNullOrEmpty(node.CodeFileFullName) AndAlso SameFile(node.CodeFileFullName, fileName) Then
                Return node
            End If
        Next
        Return Nothing
    End Function

    Private Iterator Function AllNodes(nodes As TreeNodeCollection) As IEnumerable(Of EditorTreeNode)
        For Each node As TreeNode In nodes
            Dim editorNode As EditorTreeNode = TryCast(node, EditorTreeNode)
            If editorNode IsNot Nothing Then Yield editorNode
            For Each child As EditorTreeNode In AllNodes(node.Nodes)
                Yield child
            Next
        Next
    End Function

    ''' <summary>
    ''' "Startup.vb" for "…\MACRO1234.Startup.vb": the file name without the macro ID.
    ''' </summary>
    Private Shared Function FileTitleOf(mp As MacroProject, fileName As String) As String
        Dim name As String = Path.GetFileName(NormalizePath(fileName))
        If Not String.IsNullOrEmpty(mp.MacroID) AndAlso name.StartsWith(mp.MacroID & ".", StringComparison.OrdinalIgnoreCase) Then
            name = name.Substring(mp.MacroID.Length + 1)
        End If
        Return name.Replace(".FORM", "").Replace(".MODULE", "")
    End Function

    ''' <summary>
    ''' Opens a code file of a macro in a new tab: the file's text in a code editor with the parser
    ''' of the macro's language, sharing the macro's Roslyn project with the macro's other files.
    ''' </summary>
    Private Function OpenFile(mp As MacroProject, fileName As String, title As String, isReadOnly As Boolean, node As EditorTreeNode) As QdvEdit
        Dim existing As TabPage = FindFileTab(fileName)
        If existing IsNot Nothing Then
            tabEditors.SelectedTab = existing
            Return GetEditedFileInfo(existing).Edit
        End If

        Dim edit As New QdvEdit()
        edit.Dock = DockStyle.Fill
        edit.MacroProject = mp
        edit.FileTitle = mp.MacroName & "\" & title
        FontsHelper.SetMonospaceFont(edit)
        edit.LoadFile(fileName)
        edit.Source.FileName = fileName
        edit.Parser = CreateParser(mp, fileName)
        edit.ReadOnly = isReadOnly
        edit.Modified = False
        edit.TabIsDirty = False

        Dim page As New TabPage(title)
        page.ToolTipText = edit.FileTitle
        page.Tag = New EditedFileInfo With {.Edit = edit, .FileName = fileName, .MacroProject = mp, .Node = node}
        page.Controls.Add(edit)
        edit.EditTabPage = page
        If node IsNot Nothing Then node.MatchingTabPage = page

        AddHandler edit.ModifiedChanged, AddressOf Edit_ModifiedChanged
        AddHandler edit.BreakpointToggled, AddressOf Edit_BreakpointToggled
        AddHandler edit.SetNextStatementRequested, AddressOf Edit_SetNextStatementRequested
        AddHandler edit.SourceStateChanged, AddressOf Edit_SourceStateChanged
        AddHandler edit.F1HelpRequested, AddressOf Edit_F1HelpRequested
        AddHandler edit.MouseUp, AddressOf Edit_CaretMoved
        AddHandler edit.KeyUp, AddressOf Edit_CaretMoved

        tabEditors.TabPages.Add(page)
        tabEditors.SelectedTab = page
        EnsureDebugger(mp)
        edit.MacroDebugger = macroDebugger
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.IsStarted Then edit.ReadOnly = True
        UpdateCodeViews()
        UpdateCommands()
        Return edit
    End Function

    ''' <summary>
    ''' The parser of a code file: the Roslyn parser of the macro's language in the macro's Roslyn
    ''' project, made with the first file opened, referring to the macro's libraries.
    ''' </summary>
    Private Function CreateParser(mp As MacroProject, fileName As String) As Veldevik.Syntax.Parsers.Roslyn.RoslynParser
        Dim isCsharp As Boolean = mp.MacroLanguage = "C#"
        If mp.RoslynSolution Is Nothing Then
            Dim solution As New Veldevik.Syntax.Parsers.Roslyn.RoslynSolution(If(isCsharp, Microsoft.CodeAnalysis.LanguageNames.CSharp, Microsoft.CodeAnalysis.LanguageNames.VisualBasic))
            For Each library As String In ReferencedLibraryFiles(mp)
                Try
                    solution.AddReference(library)
                Catch ex As Exception
                End Try
            Next
            mp.RoslynSolution = solution
        End If
        Dim parser As Veldevik.Syntax.Parsers.Roslyn.RoslynParser
        If isCsharp Then
            parser = New CodeAnalysis.EditorCsParser(mp.RoslynSolution)
        Else
            parser = New CodeAnalysis.EditorVbParser(mp.RoslynSolution)
        End If
        parser.FileName = fileName
        Return parser
    End Function

    ''' <summary>
    ''' The files of the macro's libraries, found beside the program or in the framework's folder.
    ''' </summary>
    Private Function ReferencedLibraryFiles(mp As MacroProject) As List(Of String)
        Dim result As New List(Of String)
        If mp.LinkedLibraries Is Nothing Then Return result
        Dim folders As New List(Of String)
        Try
            folders.Add(Path.GetDirectoryName(QdvEnvironment.MainApplicationExecutablePath))
        Catch ex As Exception
        End Try
        folders.Add(AppDomain.CurrentDomain.BaseDirectory)
        folders.Add(System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory())
        For Each library As String In mp.LinkedLibraries.Keys
            Dim fileName As String = If(library.EndsWith(".dll", StringComparison.OrdinalIgnoreCase), library, library & ".dll")
            For Each folder As String In folders
                If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Continue For
                ' Library names are kept in lower case: the file is looked up without regard to case.
                Dim found As String = Directory.GetFiles(folder, "*.dll").FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), fileName, StringComparison.OrdinalIgnoreCase))
                If found IsNot Nothing Then
                    If Not result.Contains(found) Then result.Add(found)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

    Private Sub Edit_ModifiedChanged(sender As Object, e As EventArgs)
        Dim edit As QdvEdit = TryCast(sender, QdvEdit)
        If edit Is Nothing OrElse edit.EditTabPage Is Nothing Then Return
        If edit.Modified AndAlso Not edit.TabIsDirty Then
            edit.TabIsDirty = True
            UpdateTabTitle(edit.EditTabPage)
            UpdateCommands()
        End If
    End Sub

    ''' <summary>
    ''' A tab's title: the file's title, with a star while the file has unsaved changes.
    ''' </summary>
    Private Sub UpdateTabTitle(page As TabPage)
        Dim info As EditedFileInfo = GetEditedFileInfo(page)
        If info Is Nothing Then Return
        Dim title As String = If(info.Node IsNot Nothing, info.Node.Text, FileTitleOf(info.MacroProject, info.FileName))
        page.Text = If(info.Edit.TabIsDirty, title & " *", title)
    End Sub

    Private Sub tabEditors_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabEditors.SelectedIndexChanged
        Dim mp As MacroProject = ActiveMacroProject
        If mp IsNot Nothing Then EnsureDebugger(mp)
        UpdateCodeViews()
        UpdateCommands()
        UpdateDebugButtons()
    End Sub

    ''' <summary>
    ''' Closes a tab; with unsaved changes the user is asked first. False when the user cancelled.
    ''' </summary>
    Private Function CloseTab(page As TabPage, askToSave As Boolean) As Boolean
        Dim info As EditedFileInfo = GetEditedFileInfo(page)
        If info IsNot Nothing AndAlso askToSave AndAlso info.Edit.TabIsDirty Then
            Select Case MessageBox.Show(Me, String.Format(My.Resources.Editor_SaveChangesOfFile, info.Edit.FileTitle), Text,
                                        MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case DialogResult.Cancel
                    Return False
                Case DialogResult.Yes
                    SaveTab(page)
                    SaveMacroToOwner(info.MacroProject)
            End Select
        End If
        tabEditors.TabPages.Remove(page)
        If info IsNot Nothing Then
            If info.Node IsNot Nothing Then info.Node.MatchingTabPage = Nothing
            info.Edit.Dispose()
        End If
        page.Dispose()
        UpdateCodeViews()
        UpdateCommands()
        Return True
    End Function

    ''' <summary>
    ''' Writes a tab's text to its file.
    ''' </summary>
    Private Sub SaveTab(page As TabPage)
        Dim info As EditedFileInfo = GetEditedFileInfo(page)
        If info Is Nothing Then Return
        info.Edit.SaveFile(info.FileName)
        info.Edit.Modified = False
        info.Edit.TabIsDirty = False
        UpdateTabTitle(page)
    End Sub

#End Region

#Region "Closing"

    ''' <summary>
    ''' On closing, the files with unsaved changes are offered for saving (SaveFiles); the ticked
    ''' ones are saved and their macros stored in their owners. A running debugging session is
    ''' stopped.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If e.Cancel Then Return

        Dim dirtyPages As New Dictionary(Of String, TabPage)
        For Each page As TabPage In tabEditors.TabPages
            Dim info As EditedFileInfo = GetEditedFileInfo(page)
            If info IsNot Nothing AndAlso info.Edit.TabIsDirty AndAlso Not dirtyPages.ContainsKey(info.Edit.FileTitle) Then
                dirtyPages.Add(info.Edit.FileTitle, page)
            End If
        Next
        If dirtyPages.Count > 0 AndAlso e.CloseReason = CloseReason.UserClosing Then
            Using dialog As New SaveFiles(dirtyPages.Keys.ToList())
                If dialog.ShowDialog(Me) <> DialogResult.OK Then
                    ' Cancel keeps the editor open; Save with the ticked files goes on.
                    e.Cancel = True
                    Return
                End If
                Dim savedProjects As New List(Of MacroProject)
                For Each title As String In dialog.TickedFiles
                    Dim page As TabPage = dirtyPages(title)
                    SaveTab(page)
                    Dim mp As MacroProject = GetEditedFileInfo(page).MacroProject
                    If Not savedProjects.Contains(mp) Then savedProjects.Add(mp)
                Next
                For Each mp As MacroProject In savedProjects
                    SaveMacroToOwner(mp)
                Next
            End Using
        End If

        If macroDebugger IsNot Nothing Then
            Try
                If macroDebugger.Debugger.IsStarted Then macroDebugger.StopDebug()
            Catch ex As Exception
            End Try
            macroDebugger.Dispose()
            macroDebugger = Nothing
        End If
    End Sub

#End Region

End Class
