Imports System.IO
Imports QDV_Editor.CodeGeneration

' The macros of the editor: opening, creating and closing them, their files in the project tree,
' their references, and storing them back into their macro owners.
Partial Friend Class Editor

    ''' <summary>
    ''' The class a normal macro starts from (QDV_Macro.Startup.EntryMethod), and the file holding it.
    ''' </summary>
    Private Const StartupClassName As String = "Startup"

    ''' <summary>
    ''' The folder the macros are extracted into: the program's temporary folder.
    ''' </summary>
    Private ReadOnly Property TempDirectory As String
        Get
            Dim folder As String = Nothing
            Try
                folder = QdvEnvironment.QdvTemDirectory
            Catch ex As Exception
            End Try
            If String.IsNullOrEmpty(folder) Then folder = Path.GetTempPath()
            Return folder
        End Get
    End Property

    ''' <summary>
    ''' Opens a macro of a macro owner (its files in the project tree, its startup file in a tab).
    ''' An empty name and ID ask for a new macro: its name and language, then it is created in the
    ''' owner and opened.
    ''' </summary>
    Public Sub OpenMacroFromMacroOwner(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String)
        If macroOwner Is Nothing Then Return
        ShowEditor()
        If String.IsNullOrEmpty(macroName) AndAlso String.IsNullOrEmpty(macroID) Then
            CreateNewMacro(macroOwner)
            Return
        End If

        macroID = RemoveIdPrefix(macroID)
        Dim opened As MacroProject = FindMacroProject(macroOwner, macroID)
        If opened IsNot Nothing Then
            ShowStartupFile(opened)
            Return
        End If

        Dim mp As MacroProject = NewMacroProject(macroOwner)
        Dim language As String = "VB.NET"
        Cursor = Cursors.WaitCursor
        Try
            If Not mp.OpenMacro(macroName, macroID, True, language) Then
                Return
            End If
        Finally
            Cursor = Cursors.Default
        End Try
        mp.MacroLanguage = language
        macroProjects.Add(mp)
        ShowStartupFile(mp)
        SetStatus(String.Format(My.Resources.Editor_MacroOpened, mp.MacroName))
    End Sub

    ''' <summary>
    ''' Closes the tabs and the tree node of a macro of an owner (all its macros for an empty ID),
    ''' without saving.
    ''' </summary>
    Public Sub CloseMacroBelongingToMacroOwner(macroOwner As QDVUserAPI.IMacroOwner, macroID As String)
        macroID = RemoveIdPrefix(If(macroID, ""))
        For Each mp As MacroProject In macroProjects.ToList()
            If Not SameOwner(mp.MacroOwner, macroOwner) Then Continue For
            If macroID <> "" AndAlso Not String.Equals(mp.MacroID, macroID, StringComparison.OrdinalIgnoreCase) Then Continue For
            CloseMacro(mp, False)
        Next
    End Sub

    Private Sub ShowEditor()
        If Not Visible Then Show()
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        Activate()
    End Sub

    ''' <summary>
    ''' "MACRO1234" for "#NORMAL#MACRO1234".
    ''' </summary>
    Private Shared Function RemoveIdPrefix(macroID As String) As String
        If String.IsNullOrEmpty(macroID) Then Return ""
        Dim i As Integer = macroID.IndexOf("#MACRO", StringComparison.Ordinal)
        If i >= 0 Then Return macroID.Substring(i + 1)
        Return macroID
    End Function

    Private Shared Function SameOwner(owner1 As QDVUserAPI.IMacroOwner, owner2 As QDVUserAPI.IMacroOwner) As Boolean
        If owner1 Is Nothing OrElse owner2 Is Nothing Then Return False
        If owner1 Is owner2 Then Return True
        Return String.Equals(owner1.FullName, owner2.FullName, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function FindMacroProject(macroOwner As QDVUserAPI.IMacroOwner, macroID As String) As MacroProject
        Return macroProjects.FirstOrDefault(Function(mp) SameOwner(mp.MacroOwner, macroOwner) AndAlso
                                                String.Equals(mp.MacroID, macroID, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' A normal macro project of an owner, shown in the project tree.
    ''' </summary>
    Private Function NewMacroProject(macroOwner As QDVUserAPI.IMacroOwner) As MacroProject
        Dim mp As New MacroProject(QDVUserAPI.ProxyVersion.ProxyVersionNumber, TempDirectory)
        mp.MacroType = MacroProject.MacroTypeEnum.NORMAL
        mp.MacroTreeView = tvProject
        mp.MacroOwner = macroOwner
        Return mp
    End Function

    ''' <summary>
    ''' Asks the name and language of a new macro of the owner, creates it with the owner's startup
    ''' code, stores it into the owner and opens its startup file.
    ''' </summary>
    Private Sub CreateNewMacro(macroOwner As QDVUserAPI.IMacroOwner)
        Dim macroName As String
        Dim language As String
        Do
            Using dialog As New CreateMacro(True)
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                macroName = dialog.txtMacroName.Text.Trim()
                language = If(dialog.RadioButton2.Checked, "C#", "VB.NET")
            End Using
            Dim exists As Boolean = False
            Dim existingMacros As Dictionary(Of String, String) = macroOwner.GetAllMacros()
            If existingMacros IsNot Nothing Then
                exists = existingMacros.Values.Any(Function(name) String.Equals(name, macroName, StringComparison.OrdinalIgnoreCase))
            End If
            If Not exists Then Exit Do
            MessageBox.Show(Me, String.Format(My.Resources.Editor_MacroNameExists, macroName), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Loop

        Dim mp As MacroProject = NewMacroProject(macroOwner)
        mp.MacroLanguage = language
        Dim ownerNode As EditorTreeNode = mp.AddMacroOwnerNode()
        Dim macroID As String = MacroProject.CreateRandomMacroID()
        Dim macroNode As EditorTreeNode = mp.NewMacro(ownerNode, macroName, macroID)
        macroNode.FilePrefix = macroID & "."
        mp.StartupClass = StartupClassName
        mp.SetDefaultValuesOnCreateMacro()
        mp.WritePropertiesFile()

        Dim extension As String = If(language = "C#", ".cs", ".vb")
        Dim startupCode As String = If(language = "C#", macroOwner.DefaultStartupCodeCsharp, macroOwner.DefaultStartupCodeVb)
        Dim startupFile As String = mp.MacroPath & macroID & "." & StartupClassName & extension
        File.WriteAllText(startupFile, String.Format(startupCode, StartupClassName))
        mp.AddMacroFileNode(macroNode, startupFile, StartupClassName & extension, EditorTreeNode.NodeTypeEnum.NODE_CLASS, False)

        macroProjects.Add(mp)
        SaveMacroToOwner(mp)
        ShowStartupFile(mp)
        SetStatus(String.Format(My.Resources.Editor_MacroCreated, macroName))
    End Sub

    ''' <summary>
    ''' Opens the startup file of a macro (its StartupClass, else its first code file).
    ''' </summary>
    Private Sub ShowStartupFile(mp As MacroProject)
        Dim fileNodes As List(Of EditorTreeNode) = AllNodes(tvProject.Nodes).Where(
            Function(n) n.NodeMacroProject Is mp AndAlso Not String.IsNullOrEmpty(n.CodeFileFullName)).ToList()
        If fileNodes.Count = 0 Then Return
        Dim startupName As String = If(String.IsNullOrEmpty(mp.StartupClass), StartupClassName, mp.StartupClass)
        Dim startup As EditorTreeNode = fileNodes.FirstOrDefault(
            Function(n) Path.GetFileNameWithoutExtension(NormalizePath(n.CodeFileFullName)).EndsWith("." & startupName, StringComparison.OrdinalIgnoreCase))
        If startup Is Nothing Then startup = fileNodes(0)
        tvProject.SelectedNode = startup
        OpenFile(mp, startup.CodeFileFullName, startup.Text, startup.IsForReadOnly, startup)
    End Sub

    ''' <summary>
    ''' Closes a macro: its tabs (asking for unsaved changes when askToSave) and its tree node; the
    ''' owner's node goes when it has no macro left. False when the user cancelled.
    ''' </summary>
    Private Function CloseMacro(mp As MacroProject, askToSave As Boolean) As Boolean
        For Each page As TabPage In tabEditors.TabPages.Cast(Of TabPage)().ToList()
            Dim info As EditedFileInfo = GetEditedFileInfo(page)
            If info IsNot Nothing AndAlso info.MacroProject Is mp Then
                If Not CloseTab(page, askToSave) Then Return False
            End If
        Next
        Dim ownerNode As TreeNode = tvProject.Nodes(mp.QDVName)
        If ownerNode IsNot Nothing Then
            Dim macroNode As TreeNode = ownerNode.Nodes(mp.MacroName)
            If macroNode IsNot Nothing Then ownerNode.Nodes.Remove(macroNode)
            If ownerNode.Nodes.Count = 0 Then tvProject.Nodes.Remove(ownerNode)
        End If
        macroProjects.Remove(mp)
        If debuggerMacroProject Is mp Then debuggerMacroProject = Nothing
        UpdateCommands()
        Return True
    End Function

    ''' <summary>
    ''' Writes the tabs of a macro with unsaved changes to their files.
    ''' </summary>
    Private Sub SaveMacroFiles(mp As MacroProject)
        For Each page As TabPage In tabEditors.TabPages
            Dim info As EditedFileInfo = GetEditedFileInfo(page)
            If info IsNot Nothing AndAlso info.MacroProject Is mp AndAlso info.Edit.TabIsDirty Then
                SaveTab(page)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Packs the macro's files and stores the package into the macro owner, which is then marked
    ''' as changed.
    ''' </summary>
    Private Sub SaveMacroToOwner(mp As MacroProject)
        If mp Is Nothing Then Return
        mp.WritePropertiesFile()
        mp.SaveMacro(False)
        If mp.MacroOwner IsNot Nothing AndAlso mp.PathToExternalFile = "" Then
            mp.MacroOwner.IsDirty = True
        End If
        SetStatus(String.Format(My.Resources.Editor_MacroSaved, mp.MacroName))
    End Sub

    ''' <summary>
    ''' Saves the active macro: its files, then the macro into its owner.
    ''' </summary>
    Private Sub SaveActiveMacro()
        Dim mp As MacroProject = ActiveMacroProject
        If mp Is Nothing Then Return
        SaveMacroFiles(mp)
        SaveMacroToOwner(mp)
        UpdateCommands()
    End Sub

    Private Sub SaveAllMacros()
        For Each mp As MacroProject In macroProjects.ToList()
            SaveMacroFiles(mp)
            SaveMacroToOwner(mp)
        Next
        UpdateCommands()
    End Sub

#Region "Project tree"

    Private Sub tvProject_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvProject.NodeMouseDoubleClick
        OpenNodeFile(TryCast(e.Node, EditorTreeNode))
    End Sub

    Private Sub tvProject_KeyDown(sender As Object, e As KeyEventArgs) Handles tvProject.KeyDown
        If e.KeyCode = Keys.Enter Then
            OpenNodeFile(TryCast(tvProject.SelectedNode, EditorTreeNode))
            e.Handled = True
        End If
    End Sub

    Private Sub tvProject_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvProject.NodeMouseClick
        ' The context menu works on the node clicked.
        If e.Button = MouseButtons.Right Then tvProject.SelectedNode = e.Node
    End Sub

    Private Sub tvProject_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvProject.AfterSelect
        UpdateCommands()
    End Sub

    Private Sub OpenNodeFile(node As EditorTreeNode)
        If node Is Nothing OrElse String.IsNullOrEmpty(node.CodeFileFullName) OrElse node.NodeMacroProject Is Nothing Then Return
        If node.MatchingTabPage IsNot Nothing Then
            tabEditors.SelectedTab = node.MatchingTabPage
            Return
        End If
        OpenFile(node.NodeMacroProject, node.CodeFileFullName, node.Text, node.IsForReadOnly, node)
    End Sub

    Private Sub cmOpenFile_Click(sender As Object, e As EventArgs) Handles cmOpenFile.Click
        OpenNodeFile(TryCast(tvProject.SelectedNode, EditorTreeNode))
    End Sub

    ''' <summary>
    ''' The node of the macro holding the selected node (the macro node itself or one of its files).
    ''' </summary>
    Private Function SelectedMacroNode() As EditorTreeNode
        Dim node As TreeNode = tvProject.SelectedNode
        While node IsNot Nothing
            Dim editorNode As EditorTreeNode = TryCast(node, EditorTreeNode)
            If editorNode IsNot Nothing AndAlso editorNode.NodeType = EditorTreeNode.NodeTypeEnum.NODE_MACRO Then Return editorNode
            node = node.Parent
        End While
        ' Without a selection in the tree, the macro of the active tab.
        Dim mp As MacroProject = ActiveMacroProject
        If mp Is Nothing Then Return Nothing
        Dim ownerNode As TreeNode = tvProject.Nodes(mp.QDVName)
        If ownerNode Is Nothing Then Return Nothing
        Return TryCast(ownerNode.Nodes(mp.MacroName), EditorTreeNode)
    End Function

    Private Sub mnuAddClass_Click(sender As Object, e As EventArgs) Handles mnuAddClass.Click, cmAddClass.Click
        AddCodeFile(EditorTreeNode.NodeTypeEnum.NODE_CLASS)
    End Sub

    Private Sub mnuAddForm_Click(sender As Object, e As EventArgs) Handles mnuAddForm.Click, cmAddForm.Click
        AddCodeFile(EditorTreeNode.NodeTypeEnum.NODE_FORM)
    End Sub

    Private Sub mnuAddModule_Click(sender As Object, e As EventArgs) Handles mnuAddModule.Click, cmAddModule.Click
        AddCodeFile(EditorTreeNode.NodeTypeEnum.NODE_MODULE)
    End Sub

    ''' <summary>
    ''' Adds a class, a form (with its designer file) or a module to the selected macro: the name is
    ''' asked (CreateFile), the file written from the language's template, shown in the tree and
    ''' opened.
    ''' </summary>
    Private Sub AddCodeFile(kind As EditorTreeNode.NodeTypeEnum)
        Dim macroNode As EditorTreeNode = SelectedMacroNode()
        If macroNode Is Nothing Then Return
        Dim mp As MacroProject = macroNode.NodeMacroProject
        Dim name As String
        Using dialog As New CreateFile()
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            name = dialog.txtModuleName.Text.Trim()
        End Using

        Dim template As CodeTemplate = CodeTemplateFactory.GetCodeTemplate(mp.MacroLanguage, mp.GetUserApiVersion())
        Dim extension As String = If(mp.MacroLanguage = "C#", ".cs", ".vb")
        Dim prefix As String = mp.MacroPath & mp.MacroID & "."
        Dim fileName As String
        Select Case kind
            Case EditorTreeNode.NodeTypeEnum.NODE_FORM
                fileName = prefix & name & ".FORM" & extension
            Case EditorTreeNode.NodeTypeEnum.NODE_MODULE
                fileName = prefix & name & ".MODULE" & extension
            Case Else
                fileName = prefix & name & extension
        End Select
        If File.Exists(fileName) Then
            MessageBox.Show(Me, String.Format(My.Resources.Editor_FileExists, name), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim node As EditorTreeNode
        Select Case kind
            Case EditorTreeNode.NodeTypeEnum.NODE_FORM
                Dim designerFile As String = prefix & name & ".FORM.Designer" & extension
                File.WriteAllText(fileName, template.GetFormCode(name))
                File.WriteAllText(designerFile, template.GetDesignerCode(name))
                node = mp.AddMacroFileNode(macroNode, fileName, name & extension, kind, False)
                mp.AddMacroFileNode(node, designerFile, name & ".Designer" & extension, kind, False)
                tvProject.SelectedNode = node
            Case EditorTreeNode.NodeTypeEnum.NODE_MODULE
                File.WriteAllText(fileName, template.GetModuleCode(name))
                node = mp.AddMacroFileNode(macroNode, fileName, name & extension, kind, False)
            Case Else
                File.WriteAllText(fileName, template.GetClassCode(name))
                node = mp.AddMacroFileNode(macroNode, fileName, name & extension, kind, False)
        End Select
        OpenFile(mp, fileName, node.Text, False, node)
        SetStatus(String.Format(My.Resources.Editor_FileAdded, node.Text))
    End Sub

    ''' <summary>
    ''' Renames the selected code file (not the startup file): the file, its designer file for a
    ''' form, its node and its tab.
    ''' </summary>
    Private Sub cmRenameFile_Click(sender As Object, e As EventArgs) Handles cmRenameFile.Click
        Dim node As EditorTreeNode = TryCast(tvProject.SelectedNode, EditorTreeNode)
        If node Is Nothing OrElse String.IsNullOrEmpty(node.CodeFileFullName) OrElse IsStartupFile(node) Then Return
        Dim mp As MacroProject = node.NodeMacroProject
        Dim extension As String = Path.GetExtension(node.CodeFileFullName)
        Dim oldName As String = Path.GetFileNameWithoutExtension(node.Text)
        Dim newName As String
        Using dialog As New CreateFile() With {.IsRenaming = True}
            dialog.txtModuleName.Text = oldName
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            newName = dialog.txtModuleName.Text.Trim()
        End Using
        If newName = oldName Then Return

        Dim oldFile As String = node.CodeFileFullName
        Dim newFile As String = oldFile.Substring(0, oldFile.Length - Path.GetFileName(NormalizePath(oldFile)).Length) &
                                Path.GetFileName(NormalizePath(oldFile)).Replace("." & oldName & ".", "." & newName & ".")
        If File.Exists(newFile) Then
            MessageBox.Show(Me, String.Format(My.Resources.Editor_FileExists, newName), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If node.MatchingTabPage IsNot Nothing Then
            SaveTab(node.MatchingTabPage)
            CloseTab(node.MatchingTabPage, False)
        End If
        File.Move(oldFile, newFile)
        node.CodeFileFullName = newFile
        node.Text = newName & extension
        node.Name = node.Text
        For Each child As EditorTreeNode In node.Nodes.OfType(Of EditorTreeNode)()
            Dim oldChild As String = child.CodeFileFullName
            Dim newChild As String = oldChild.Replace("." & oldName & ".", "." & newName & ".")
            If File.Exists(oldChild) Then File.Move(oldChild, newChild)
            child.CodeFileFullName = newChild
            child.Text = child.Text.Replace(oldName & ".", newName & ".")
            child.Name = child.Text
        Next
        SaveMacroToOwner(mp)
    End Sub

    ''' <summary>
    ''' Deletes the selected code file from its macro (not the startup file), after confirmation.
    ''' </summary>
    Private Sub cmDeleteFile_Click(sender As Object, e As EventArgs) Handles cmDeleteFile.Click
        Dim node As EditorTreeNode = TryCast(tvProject.SelectedNode, EditorTreeNode)
        If node Is Nothing OrElse String.IsNullOrEmpty(node.CodeFileFullName) OrElse IsStartupFile(node) Then Return
        If MessageBox.Show(Me, String.Format(My.Resources.Editor_DeleteFileQuestion, node.Text), Text,
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Dim mp As MacroProject = node.NodeMacroProject
        For Each fileNode As EditorTreeNode In New EditorTreeNode() {node}.Concat(node.Nodes.OfType(Of EditorTreeNode)())
            If fileNode.MatchingTabPage IsNot Nothing Then CloseTab(fileNode.MatchingTabPage, False)
            If File.Exists(fileNode.CodeFileFullName) Then File.Delete(fileNode.CodeFileFullName)
        Next
        node.Remove()
        SaveMacroToOwner(mp)
    End Sub

    Private Function IsStartupFile(node As EditorTreeNode) As Boolean
        Dim startupName As String = If(String.IsNullOrEmpty(node.NodeMacroProject.StartupClass), StartupClassName, node.NodeMacroProject.StartupClass)
        Return Path.GetFileNameWithoutExtension(NormalizePath(node.CodeFileFullName)).EndsWith("." & startupName, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The references of the selected macro (frmReferences); a change is written to the macro's
    ''' properties and given to its Roslyn project.
    ''' </summary>
    Private Sub mnuReferences_Click(sender As Object, e As EventArgs) Handles mnuReferences.Click, cmReferences.Click
        Dim macroNode As EditorTreeNode = SelectedMacroNode()
        Dim mp As MacroProject = If(macroNode IsNot Nothing, macroNode.NodeMacroProject, ActiveMacroProject)
        If mp Is Nothing Then Return
        If mp.LinkedLibraries Is Nothing Then mp.LinkedLibraries = New Dictionary(Of String, String)
        Using dialog As New frmReferences()
            dialog.ListOfReferences = mp.LinkedLibraries
            For Each reference In mp.ComReferences
                dialog.ComReferences.Add(reference.Key, reference.Value)
            Next
            dialog.ShowDialog(Me)
            If dialog._WasChanged Then
                mp.ComReferences.Clear()
                For Each reference In dialog.ComReferences
                    mp.ComReferences.Add(reference.Key, reference.Value)
                Next
                mp.WritePropertiesFile()
                If TypeOf mp.RoslynSolution Is Veldevik.Syntax.Parsers.Roslyn.RoslynSolution Then
                    For Each library As String In ReferencedLibraryFiles(mp)
                        Try
                            DirectCast(mp.RoslynSolution, Veldevik.Syntax.Parsers.Roslyn.RoslynSolution).AddReference(library)
                        Catch ex As Exception
                        End Try
                    Next
                End If
                SaveMacroToOwner(mp)
            End If
        End Using
    End Sub

    Private Sub cmCloseMacro_Click(sender As Object, e As EventArgs) Handles cmCloseMacro.Click
        Dim macroNode As EditorTreeNode = SelectedMacroNode()
        If macroNode IsNot Nothing AndAlso macroNode.NodeMacroProject IsNot Nothing Then
            CloseMacro(macroNode.NodeMacroProject, True)
        End If
    End Sub

#End Region

End Class
