Imports System.IO
Imports System.CodeDom.Compiler

' Compiling and running the active macro through its owner, and the list of compiler errors.
Partial Friend Class Editor

    ''' <summary>
    ''' The code files of a macro, in the order the project tree lists them.
    ''' </summary>
    Private Shared Function MacroCodeFiles(mp As MacroProject) As String()
        Dim pattern As String = mp.MacroID & If(mp.MacroLanguage = "C#", ".*.cs", ".*.vb")
        If Not Directory.Exists(mp.MacroPath) Then Return New String() {}
        Return Directory.GetFiles(mp.MacroPath, pattern).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToArray()
    End Function

    ''' <summary>
    ''' Compiles the active macro (its files as edited) into its dll, and lists the errors.
    ''' </summary>
    Private Sub CompileActiveMacro()
        CompileOrRun(ActiveMacroProject, True)
    End Sub

    ''' <summary>
    ''' Saves the active macro into its owner, then compiles and runs it against the owner.
    ''' </summary>
    Private Sub RunActiveMacro()
        Dim mp As MacroProject = ActiveMacroProject
        If mp Is Nothing Then Return
        SaveMacroFiles(mp)
        SaveMacroToOwner(mp)
        CompileOrRun(mp, False)
    End Sub

    ''' <summary>
    ''' Compiles (and runs unless justCompile) a macro through its owner: the owner's compiler
    ''' checks the licence and the references, and runs the macro's EntryMethod with the owner's
    ''' calling context. Errors go to the error list, messages of the run to the output window.
    ''' </summary>
    Private Sub CompileOrRun(mp As MacroProject, justCompile As Boolean)
        If mp Is Nothing OrElse mp.MacroOwner Is Nothing Then Return
        SaveMacroFiles(mp)
        mp.WritePropertiesFile()
        lvErrors.Items.Clear()

        Dim files As String() = MacroCodeFiles(mp)
        Dim messageStack() As String = Nothing
        Dim compilerErrors As CompilerErrorCollection = Nothing
        Dim errorMetWhileCompiling As Boolean = False
        ' Not silent: what the compiler refuses before compiling (a forbidden call, no entry point) is told to the user.
        Dim compileOptions As Ixdaza.DynamicCompilation.CompileOptions = Ixdaza.DynamicCompilation.CompileOptions.Normal
        If mp.LinkedLibraries Is Nothing Then mp.LinkedLibraries = New Dictionary(Of String, String)

        SetStatus(String.Format(If(justCompile, My.Resources.Editor_Compiling, My.Resources.Editor_Running), mp.MacroName))
        Cursor = Cursors.WaitCursor
        Try
            mp.MacroOwner.CompileAndRunNormalMacro(mp.MacroName, mp.MacroPath, files, mp.MacroID, mp.MacroLanguage, messageStack, False,
                                                   mp.DllFullName, justCompile, mp.LinkedLibraries, compileOptions, compilerErrors,
                                                   errorMetWhileCompiling)
        Catch ex As Exception
            WriteOutput(ex.Message)
            ShowErrorsWindow(compilerErrors)
            SetStatus(String.Format(My.Resources.Editor_RunFailed, mp.MacroName))
            Return
        Finally
            Cursor = Cursors.Default
        End Try

        Dim errorCount As Integer = ShowErrorsWindow(compilerErrors)
        If messageStack IsNot Nothing Then
            For Each message As String In messageStack
                If Not String.IsNullOrEmpty(message) Then WriteOutput(message)
            Next
        End If
        If errorCount > 0 OrElse errorMetWhileCompiling Then
            SetStatus(String.Format(My.Resources.Editor_BuildFailed, mp.MacroName, errorCount))
        ElseIf justCompile Then
            SetStatus(String.Format(My.Resources.Editor_BuildSucceeded, mp.MacroName))
            WriteOutput(String.Format(My.Resources.Editor_BuildSucceeded, mp.MacroName))
        Else
            SetStatus(String.Format(My.Resources.Editor_RunEnded, mp.MacroName))
            WriteOutput(String.Format(My.Resources.Editor_RunEnded, mp.MacroName))
        End If
    End Sub

    ''' <summary>
    ''' Fills the error list with the compiler's errors and warnings (errors first) and shows it when
    ''' there is an error; returns the number of errors.
    ''' </summary>
    Private Function ShowErrorsWindow(compilerErrors As CompilerErrorCollection) As Integer
        lvErrors.Items.Clear()
        If compilerErrors Is Nothing Then Return 0
        Dim errorCount As Integer = 0
        For Each compilerError As CompilerError In compilerErrors.Cast(Of CompilerError)().OrderBy(Function(ce) If(ce.IsWarning, 1, 0))
            If Not compilerError.IsWarning Then errorCount += 1
            AddError(compilerError.FileName, compilerError.Line, compilerError.Column,
                     If(String.IsNullOrEmpty(compilerError.ErrorNumber), "", compilerError.ErrorNumber & ": ") & compilerError.ErrorText,
                     compilerError.IsWarning)
        Next
        If errorCount > 0 Then ActiveDebugWindow = DebugWindowKind.Errors
        Return errorCount
    End Function

    ''' <summary>
    ''' Lists the errors of a compilation for the debugger.
    ''' </summary>
    Private Sub ShowDebugCompilationErrors(result As Veldevik.Scripter.ScriptCompilationResult)
        lvErrors.Items.Clear()
        If result Is Nothing Then Return
        For Each diagnostic As Veldevik.Scripter.ScriptCompilationDiagnostic In result.Errors
            AddError(diagnostic.FileName, diagnostic.Line, diagnostic.Column,
                     If(String.IsNullOrEmpty(diagnostic.Code), "", diagnostic.Code & ": ") & diagnostic.Message, diagnostic.IsWarning)
        Next
        If Not result.IsSuccessful Then
            SetStatus(String.Format(My.Resources.Editor_BuildFailed, If(ActiveMacroProject IsNot Nothing, ActiveMacroProject.MacroName, ""),
                                    result.Errors.Count(Function(d) Not d.IsWarning)))
        End If
    End Sub

    ''' <summary>
    ''' One row of the error list: the file shown without the macro ID, line and column as the
    ''' compiler gives them (1-based); the Tag keeps the file and the 0-based position to go to.
    ''' </summary>
    Private Sub AddError(fileName As String, line As Integer, column As Integer, description As String, isWarning As Boolean)
        Dim shownFile As String = ""
        If Not String.IsNullOrEmpty(fileName) Then
            Dim mp As MacroProject = ActiveMacroProject
            shownFile = If(mp IsNot Nothing, FileTitleOf(mp, fileName), Path.GetFileName(NormalizePath(fileName)))
        End If
        Dim item As New ListViewItem(New String() {shownFile, If(line > 0, line.ToString(), ""), If(column > 0, column.ToString(), ""), description})
        If isWarning Then item.ForeColor = Color.DarkGoldenrod
        Dim position As New Point(Math.Max(0, column - 1), Math.Max(0, line - 1))
        item.Tag = New SyntaxErrorInFile With {.FileName = fileName, .Description = description, .Position = position,
                                               .Range = New Veldevik.Common.Range(position, position),
                                               .ErrorType = If(isWarning, Veldevik.Syntax.SyntaxErrorType.Warning, Veldevik.Syntax.SyntaxErrorType.Error)}
        lvErrors.Items.Add(item)
    End Sub

    Private Sub lvErrors_DoubleClick(sender As Object, e As EventArgs) Handles lvErrors.DoubleClick
        If lvErrors.SelectedItems.Count = 0 Then Return
        GoToLocation(TryCast(lvErrors.SelectedItems(0).Tag, ISyntaxErrorInFile))
    End Sub

    ''' <summary>
    ''' Opens the file of a location and puts the caret on it.
    ''' </summary>
    Private Sub GoToLocation(location As ISyntaxErrorInFile)
        If location Is Nothing OrElse String.IsNullOrEmpty(location.FileName) Then Return
        Dim edit As QdvEdit = TryCast(OpenOrShowFile(location.FileName), QdvEdit)
        If edit Is Nothing Then Return
        Dim line As Integer = Math.Min(location.Position.Y, Math.Max(0, edit.Lines.Count - 1))
        edit.MakeVisible(New Point(location.Position.X, line), True)
        edit.Focus()
    End Sub

    ''' <summary>
    ''' A line in the output window, which shows what is written to the console.
    ''' </summary>
    Private Sub WriteOutput(text As String)
        Console.WriteLine(text)
    End Sub

    Private Sub SetStatus(text As String)
        lblStatus.Text = text
    End Sub

#Region "Commands"

    ''' <summary>
    ''' Enables the file and build commands for the state of the editor.
    ''' </summary>
    Private Sub UpdateCommands()
        If menuMain Is Nothing Then Return
        Dim hasMacro As Boolean = ActiveMacroProject IsNot Nothing
        Dim hasTab As Boolean = tabEditors.SelectedTab IsNot Nothing
        Dim debugging As Boolean = macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.IsStarted
        Dim selectedNode As EditorTreeNode = TryCast(tvProject.SelectedNode, EditorTreeNode)
        Dim fileNode As Boolean = selectedNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(selectedNode.CodeFileFullName)

        mnuSave.Enabled = hasMacro AndAlso Not debugging
        btnSave.Enabled = mnuSave.Enabled
        mnuSaveAll.Enabled = macroProjects.Count > 0 AndAlso Not debugging
        mnuCloseFile.Enabled = hasTab
        mnuAddClass.Enabled = hasMacro AndAlso Not debugging
        mnuAddForm.Enabled = mnuAddClass.Enabled
        mnuAddModule.Enabled = mnuAddClass.Enabled
        mnuReferences.Enabled = mnuAddClass.Enabled
        cmAddClass.Enabled = mnuAddClass.Enabled
        cmAddForm.Enabled = mnuAddClass.Enabled
        cmAddModule.Enabled = mnuAddClass.Enabled
        cmReferences.Enabled = mnuAddClass.Enabled
        cmOpenFile.Enabled = fileNode
        cmRenameFile.Enabled = fileNode AndAlso Not debugging AndAlso Not IsStartupFile(selectedNode)
        cmDeleteFile.Enabled = cmRenameFile.Enabled
        cmCloseMacro.Enabled = hasMacro AndAlso Not debugging
        mnuCompile.Enabled = hasMacro AndAlso Not debugging
        btnCompile.Enabled = mnuCompile.Enabled
        mnuRun.Enabled = mnuCompile.Enabled
        btnRun.Enabled = mnuCompile.Enabled
        mnuFindReferences.Enabled = hasTab
        mnuRefreshExplorer.Enabled = hasTab
    End Sub

    Private Sub mnuNewMacro_Click(sender As Object, e As EventArgs) Handles mnuNewMacro.Click
        Dim mp As MacroProject = ActiveMacroProject
        If mp IsNot Nothing AndAlso mp.MacroOwner IsNot Nothing Then CreateNewMacro(mp.MacroOwner)
    End Sub

    Private Sub mnuSave_Click(sender As Object, e As EventArgs) Handles mnuSave.Click, btnSave.Click
        SaveActiveMacro()
    End Sub

    Private Sub mnuSaveAll_Click(sender As Object, e As EventArgs) Handles mnuSaveAll.Click
        SaveAllMacros()
    End Sub

    Private Sub mnuCloseFile_Click(sender As Object, e As EventArgs) Handles mnuCloseFile.Click
        If tabEditors.SelectedTab IsNot Nothing Then CloseTab(tabEditors.SelectedTab, True)
    End Sub

    Private Sub mnuCloseEditor_Click(sender As Object, e As EventArgs) Handles mnuCloseEditor.Click
        Close()
    End Sub

    Private Sub mnuCompile_Click(sender As Object, e As EventArgs) Handles mnuCompile.Click, btnCompile.Click
        CompileActiveMacro()
    End Sub

    Private Sub mnuRun_Click(sender As Object, e As EventArgs) Handles mnuRun.Click, btnRun.Click
        RunActiveMacro()
    End Sub

#End Region

End Class
