' Runs a macro project under a script debugger from inside the macro editor. It compiles the
' active macro's source files into a debug library on disk, attaches the debugger to the main
' application's process, and asks the macro owner to run the compiled module. The lazily created
' Debugger property links debugger events to the editor's breakpoints, call stack, output, locals,
' watches and threads windows, and marshals those events onto the editor form's thread. Handlers
' keep the last execution position and the selected stack frame so their highlighting can later be
' removed from open tabs. Open editors are locked while debugging runs and unlocked when it stops,
' and Initialize must have created the ScriptRun before the debugger is first built.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

Imports Veldevik.Common
Imports Veldevik.Editor
Imports Veldevik.Editor.SyntaxEditor
Imports Veldevik.Scripter
Imports Veldevik.Scripter.Debugger
Imports Veldevik.Scripter.Debugger.UI

Imports Ixdaza.DynamicCompilation

''' <summary>
''' Derives from MarshalByRefObject so instances can be reached through a proxy across application
''' domain boundaries; InitializeLifetimeService keeps that proxy from expiring.
''' </summary>
Class MacroDebugger
    Inherits MarshalByRefObject
    Implements IDisposable

    Private ReadOnly editor As IDebugEditor

    ''' <summary>
    ''' Stays Nothing when there is no active project or its owner does not implement the debuggable
    ''' interface. StartDebug calls it after a successful compile, so debugging requires such an
    ''' owner.
    ''' </summary>
    Private macroOwner As Ixdaza.EditorConnector.IDebuggableMacroOwner

    ''' <summary>
    ''' Replaced by each Initialize call; a debugger is bound to the ScriptRun that exists at the
    ''' moment the Debugger property first builds it.
    ''' </summary>
    Private scriptRun As IScriptRun

    ''' <summary>
    ''' Where execution last stopped. It is kept so ClearExecutionPosition can remove its highlight,
    ''' and it is passed along when a stack frame is shown.
    ''' </summary>
    Private executionPosition As ExecutionPosition

    ''' <summary>
    ''' Stack frame currently highlighted in an editor, cleared on resume, on stop and before
    ''' another frame is shown.
    ''' </summary>
    Private stackFrame As StackFrame

    ''' <summary>
    ''' Set by Debugger_ActiveThreadChanged and consumed once by Callstack_StackFramesRetrieved, so
    ''' only a frame list loaded after a thread change jumps to the top user frame.
    ''' </summary>
    Private switchToTopUserStackFrameNeeded As Boolean

#Region "_Debugger"

    ''' <summary>
    ''' Reset to Nothing by Initialize, so the next access to Debugger builds a fresh instance bound
    ''' to the new scriptRun.
    ''' </summary>
    Private _Debugger As ScriptDebuggerEx = Nothing

#End Region

#Region "Debugger"

    ''' <summary>
    ''' The first access creates the debugger, subscribes this object to its events, gives it to
    ''' every debug window and subscribes to the call stack and breakpoint window events. Any call
    ''' site, including the breakpoint copy in Initialize, may trigger this creation.
    ''' </summary>
    Public ReadOnly Property Debugger As IScriptDebugger
        Get
            If _Debugger Is Nothing Then
                _Debugger = New ScriptDebuggerEx With {.ScriptRun = scriptRun}

                AddHandler _Debugger.DebuggingStarted, AddressOf Debugger_DebuggingStarted
                AddHandler _Debugger.DebuggingStopped, AddressOf Debugger_DebuggingStopped
                AddHandler _Debugger.DebuggerErrorOccured, AddressOf Debugger_DebuggerErrorOccured
                AddHandler _Debugger.ExecutionResumed, AddressOf Debugger_ExecutionResumed
                AddHandler _Debugger.ExecutionStopped, AddressOf Debugger_ExecutionStopped
                AddHandler _Debugger.StackFrameSwitched, AddressOf Debugger_StackFrameSwitched
                AddHandler _Debugger.ActiveThreadChanged, AddressOf Debugger_ActiveThreadChanged

                editor.BreakpointsWindow.Debugger = _Debugger
                editor.CallstackWindow.Debugger = _Debugger
                editor.OutputWindow.Debugger = _Debugger
                editor.LocalsWindow.Debugger = _Debugger
                editor.WatchesWindow.Debugger = _Debugger
                editor.ThreadsWindow.Debugger = _Debugger

                AddHandler editor.CallstackWindow.FramesChanged, AddressOf Callstack_StackFramesRetrieved

                AddHandler editor.BreakpointsWindow.BreakpointClick, AddressOf Breakpoints_BreakpointClick
                AddHandler editor.BreakpointsWindow.BreakpointDeleted, AddressOf Breakpoints_BreakpointDeleted
                AddHandler editor.BreakpointsWindow.BreakpointStateChanged, AddressOf Breakpoints_BreakpointStateChanged

                ' Debugger events are queued to the form with BeginInvoke, so the handlers below
                ' run on the UI thread and after the raising code has moved on, not inline.
                _Debugger.EventsSyncAction =
                    Sub(action)
                        editor.Form.BeginInvoke(action)
                    End Sub
            End If
            Return _Debugger
        End Get
    End Property

#End Region

#Region "ExecutionStopped"

    ''' <summary>
    ''' Set by Debugger_ExecutionStopped, cleared on resume and at the start of StartDebug;
    ''' StopDebugAndExitScriptAsync uses it to decide whether to break first.
    ''' </summary>
    Private _ExecutionStopped As Boolean

    Public ReadOnly Property ExecutionStopped As Boolean
        Get
            Return _ExecutionStopped
        End Get
    End Property

#End Region

#Region "ExecutionExceptionOccurred"

    ''' <summary>
    ''' Recomputed at each stop from the stop reason, so it only describes the latest stop.
    ''' </summary>
    Private _ExecutionExceptionOccurred As Boolean

    Public ReadOnly Property ExecutionExceptionOccurred As Boolean
        Get
            Return _ExecutionExceptionOccurred
        End Get
    End Property

#End Region

#Region "MasterAppProcessId"

    Private _MasterAppProcessId As Integer

    ''' <summary>
    ''' Read from the environment in Initialize; AttachToMasterProcess attaches the debugger to this
    ''' process id.
    ''' </summary>
    Private Property MasterAppProcessId As Integer
        Get
            Return _MasterAppProcessId
        End Get
        Set(value As Integer)
            _MasterAppProcessId = value
        End Set
    End Property

#End Region

#Region "MyCodeModules"

    Private _MyCodeModules As String()

    ''' <summary>
    ''' Set by StartDebug to a one-element array holding the compiled module path and handed to the
    ''' debugger in StartDebuggingOptions when attaching.
    ''' </summary>
    Public Property MyCodeModules As String()
        Get
            Return _MyCodeModules
        End Get
        Set(value As String())
            _MyCodeModules = value
        End Set
    End Property

#End Region

#Region "New"

    ''' <summary>
    ''' A null editor throws ArgumentNullException before any state is set; otherwise Initialize
    ''' runs at once, so a new instance already listens to the editor.
    ''' </summary>
    Sub New(editor As IDebugEditor)
        If editor Is Nothing Then
            Throw New ArgumentNullException(NameOf(editor))
        End If
        Me.editor = editor
        Initialize()
    End Sub

#End Region

#Region "Initialize"

    ''' <summary>
    ''' Can run again to rebind to the current project: it builds a new ScriptRun, detaches the old
    ''' debugger and carries its breakpoints over to a new one.
    ''' </summary>
    Sub Initialize()
        If editor.ActiveMacroProject IsNot Nothing Then
            macroOwner = TryCast(editor.ActiveMacroProject.MacroOwner, Ixdaza.EditorConnector.IDebuggableMacroOwner)
        End If

        scriptRun = New ScriptRun With
        {
            .ScriptLanguage = GetLanguage(),
            .Platform = ScriptPlatform.AnyCPU
        }

        ' The old debugger is kept in a local before the field is cleared so its breakpoints can
        ' still be copied.
        Dim registeredDebugger As IScriptDebugger = _Debugger

        ' Removes exactly the handlers the Debugger getter added, so the old debugger and the
        ' shared windows no longer call into this object.
        If _Debugger IsNot Nothing Then
            RemoveHandler _Debugger.DebuggingStarted, AddressOf Debugger_DebuggingStarted
            RemoveHandler _Debugger.DebuggingStopped, AddressOf Debugger_DebuggingStopped
            RemoveHandler _Debugger.DebuggerErrorOccured, AddressOf Debugger_DebuggerErrorOccured
            RemoveHandler _Debugger.ExecutionResumed, AddressOf Debugger_ExecutionResumed
            RemoveHandler _Debugger.ExecutionStopped, AddressOf Debugger_ExecutionStopped
            RemoveHandler _Debugger.StackFrameSwitched, AddressOf Debugger_StackFrameSwitched
            RemoveHandler _Debugger.ActiveThreadChanged, AddressOf Debugger_ActiveThreadChanged
            RemoveHandler editor.CallstackWindow.FramesChanged, AddressOf Callstack_StackFramesRetrieved
            RemoveHandler editor.BreakpointsWindow.BreakpointClick, AddressOf Breakpoints_BreakpointClick
            RemoveHandler editor.BreakpointsWindow.BreakpointDeleted, AddressOf Breakpoints_BreakpointDeleted
            RemoveHandler editor.BreakpointsWindow.BreakpointStateChanged, AddressOf Breakpoints_BreakpointStateChanged
        End If

        _Debugger = Nothing

        ' Reading Debugger here builds the new debugger, bound to the new scriptRun. Only file
        ' path and line number of each breakpoint are passed to AddBreakpoint.
        If registeredDebugger IsNot Nothing Then
            For Each breakpoint As Breakpoint In registeredDebugger.Breakpoints.Breakpoints
                Debugger.Breakpoints.AddBreakpoint(breakpoint.FilePath, breakpoint.LineNumber)
            Next
            registeredDebugger = Nothing
        End If

        MasterAppProcessId = editor.QdvEnvironment.MainApplicationProcessId

        ' Removing before adding leaves a single subscription however many times Initialize runs;
        ' removing a handler that is not attached has no effect.
        RemoveHandler editor.ActiveDebugWindowChanged, AddressOf Editor_ActiveDebugWindowChanged
        AddHandler editor.ActiveDebugWindowChanged, AddressOf Editor_ActiveDebugWindowChanged
    End Sub

#End Region

#Region "GetLanguage"

    ''' <summary>
    ''' Only the exact string "C#" selects C#; any other value, including Nothing when no project is
    ''' active, selects Visual Basic.
    ''' </summary>
    Private Function GetLanguage() As ScriptLanguage
        Dim result As ScriptLanguage
        Dim macroLang As String = editor.ActiveMacroProject?.MacroLanguage
        If macroLang = "C#" Then
            result = ScriptLanguage.CSharp
        Else
            result = ScriptLanguage.VisualBasic
        End If

        Return result
    End Function

#End Region

#Region "StartDebug"

    ''' <summary>
    ''' Three cases: an already started debugger is just continued, a running one is left alone, and
    ''' otherwise the macro is compiled, the debugger attached and the macro started.
    ''' afterCompileAction sees the result whether or not the compile succeeded.
    ''' </summary>
    Sub StartDebug(afterCompileAction As System.Action(Of ScriptCompilationResult))

        If Debugger.IsStarted Then
            Debugger.Continue()
            Exit Sub
        End If

        If Debugger.State = DebuggerState.Running Then
            Exit Sub
        End If

        If Debugger.ScriptRun.Compiled Then
        End If

        _ExecutionStopped = False

        Dim cr As ScriptCompilationResult = CompileMacroForDebug()

        If afterCompileAction IsNot Nothing Then
            afterCompileAction(cr)
        End If

        ' MyCodeModules must be set before attaching because AttachToMasterProcess passes it on.
        ' The attach is waited for, so the debugger is attached before the owner is asked to run
        ' the module. StopDebug is handed over as the callback for the owner.
        If cr.IsSuccessful Then
            MyCodeModules = {cr.TargetAssemblyName}
            AttachToMasterProcess()
            macroOwner.StartCompiledMacro(scriptRun.ScriptHost.ExecutableModulePath, AddressOf StopDebug)
        End If

        If cr.Errors.Length > 0 Then
        End If

        ' After a failed compile the errors window is brought to the front.
        If scriptRun.ScriptHost.CompileFailed Then
            editor.ActiveDebugWindow = DebugWindowKind.Errors
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Empties the macro folder of files and subfolders, then calls OpenMacro on the project before
    ''' collecting source files from that folder. When SetScriptSource fails, the result has
    ''' IsSuccessful False and no Errors set.
    ''' </summary>
    Private Function CompileMacroForDebug() As ScriptCompilationResult
        Dim res As ScriptCompilationResult

        res = New ScriptCompilationResult
        res.IsSuccessful = False

        Dim mp As MacroProject = editor.ActiveMacroProject

        ' Each deletion failure is ignored separately so one locked file does not stop the rest;
        ' the outer Try covers failures of the listing itself.
        Dim di As New IO.DirectoryInfo(mp.MacroPath)

        Try
            Dim gfs = di.GetFiles()
            Dim f As System.IO.FileInfo
            For Each f In gfs
                Try
                    f.Delete()
                Catch
                End Try
            Next

            Dim dirs = di.GetDirectories
            For Each subFolder In dirs
                Try
                    subFolder.Delete(True)
                Catch
                End Try
            Next
        Catch ex As Exception
        End Try

        ' "C#" is passed on as is; any other language is passed as "VB.NET".
        Dim lang As String = If(mp.MacroLanguage = "C#", "C#", "VB.NET")

        mp.OpenMacro(mp.MacroName, mp.MacroID, False, lang, mp.PathToExternalFile)

        If Not SetScriptSource(mp) Then
            Return res
        End If

        scriptRun.AssemblyKind = ScriptAssemblyKind.DynamicLibrary
        scriptRun.ScriptMode = ScriptMode.Debug

        ' A new name in GUID "N" form (32 hex digits) for each compile, so a new build never has
        ' to overwrite an earlier module of the same name.
        scriptRun.ScriptHost.AssemblyFileName =
            Guid.NewGuid.ToString("N") & ".dll"

        ' Modules are written under a fixed subfolder of the environment's temp directory;
        ' ClearTempDirectory later deletes the files there.
        scriptRun.ScriptHost.GenerateModulesOnDisk = True
        scriptRun.ScriptHost.ModulesDirectoryPath = Path.Combine(
            editor.QdvEnvironment.QdvTemDirectory,
            "QDV_macros_bin_debug")

        Dim isCompiled As Boolean = scriptRun.Compile
        res.Errors = scriptRun.ScriptHost.CompilerErrors
        res.IsSuccessful = isCompiled
        ' The executable module path is returned as the target name, which StartDebug puts into
        ' MyCodeModules.
        res.TargetAssemblyName = scriptRun.ScriptHost.ExecutableModulePath
        Return res
    End Function

    ''' <summary>
    ''' Returns False on any exception, after showing it. The compile is then skipped and the
    ''' caller gets an unsuccessful result with no errors set.
    ''' </summary>
    Private Function SetScriptSource(mp As MacroProject) As Boolean

        Try
            Dim mainModules() As IO.FileInfo = Nothing

            Dim di As New IO.DirectoryInfo(mp.MacroPath)

            ' Main modules are those named MacroID, a dot, anything, then the language extension;
            ' with MacroID "M1" a file "M1.Main.vb" is picked for Visual Basic.
            Select Case mp.MacroLanguage
                Case "C#"
                    mainModules = di.GetFiles(mp.MacroID & ".*.cs")
                Case Else
                    mainModules = di.GetFiles(mp.MacroID & ".*.vb")
            End Select

            ' Files and references are cleared first so a repeated compile does not keep the
            ' previous lists.
            scriptRun.ScriptSource.Files.Clear()

            For Each f In mainModules
                scriptRun.ScriptSource.Files.Add(f.FullName)
            Next

            scriptRun.ScriptSource.References.Clear()

            ' The keys of LinkedLibraries are the reference names.
            For Each [lib] As String In mp.LinkedLibraries.Keys
                scriptRun.ScriptSource.References.Add([lib])
            Next

            ' The main application's folder is added so references can be resolved from there.
            scriptRun.ScriptSource.SearchPaths.Add(
                Path.GetDirectoryName(editor.QdvEnvironment.MainApplicationExecutablePath))

            ' Interop assemblies are referenced only when a COM interop processor exists and
            ' generation is on.
            If mp.ComInteropProcessor IsNot Nothing AndAlso mp.ComInteropProcessor.GenerateInteropAssemblies Then
                For Each interopAssemblyInfo In mp.ComInteropProcessor.ResolvedInteropAssemblies
                    scriptRun.ScriptSource.References.Add(interopAssemblyInfo.InteropAssemblyFile)
                Next
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(editor.Form, ex.ToString(), "Debugger Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes only the files directly in the modules folder, not subfolders, and ignores every
    ''' failure. It is called from Dispose.
    ''' </summary>
    Private Sub ClearTempDirectory()
        Try
            Dim modulesTempDirectory = scriptRun.ScriptHost.ModulesDirectoryPath
            If Directory.Exists(modulesTempDirectory) Then
                Dim di As New DirectoryInfo(modulesTempDirectory)
                Dim files = di.GetFiles()
                For Each fi In files
                    Try
                        fi.Delete()
                    Catch
                    End Try
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Invoke blocks the caller until StopScriptDebug has finished on the form's thread. This is
    ''' the callback given to the macro owner and is also used after a debugger error.
    ''' </summary>
    Public Sub StopDebug()
        editor.Form.Invoke(New System.Threading.ThreadStart(AddressOf StopScriptDebug))
    End Sub

    Sub BreakDebug()
        Debugger.Break()
    End Sub

    ''' <summary>
    ''' Every tab with an edit control becomes read-only and shows the lock image; MakeEditable
    ''' reverses both, clearing the image through ImageIndex. Tabs without file info are skipped.
    ''' </summary>
    Private Sub MakeReadOnly()
        For Each tp As TabPage In editor.OpenedEditors.TabPages
            Dim fileInfo As Editor.EditedFileInfo = editor.GetEditedFileInfo(tp)
            If fileInfo IsNot Nothing Then
                If fileInfo.Edit IsNot Nothing Then
                    fileInfo.Edit.ReadOnly = True
                    tp.ImageKey = "lock.png"
                End If
            End If
        Next
    End Sub

    Private Sub MakeEditable()
        For Each tp As TabPage In editor.OpenedEditors.TabPages
            Dim fileInfo As Editor.EditedFileInfo = editor.GetEditedFileInfo(tp)
            If fileInfo IsNot Nothing Then
                If fileInfo.Edit IsNot Nothing Then
                    fileInfo.Edit.ReadOnly = False
                    tp.ImageIndex = -1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The attach runs on the thread pool while the caller blocks on Wait, so continuations inside
    ''' the async call do not need the blocked UI thread.
    ''' </summary>
    Private Sub AttachToMasterProcess()
        Task.Run(
            Function()
                Return Debugger.AttachToProcessAsync(
                    MasterAppProcessId,
                            New StartDebuggingOptions() With {.MyCodeModules = MyCodeModules, .Arguments = Nothing})
            End Function).Wait()
    End Sub

#Region "StopScriptDebug"

    ''' <summary>
    ''' Stopping is requested only when the debugger is not already Off; the script source is reset
    ''' in either case.
    ''' </summary>
    Private Sub StopScriptDebug()

        If Debugger.State <> DebuggerState.Off Then
            Task.Run(Function() Debugger.StopDebuggingAsync()).Wait()
        End If
        scriptRun.ScriptSource.Reset()
    End Sub

#End Region

#Region "ClearExecutionPosition"

    ''' <summary>
    ''' The highlight is removed only if the file is still open in a tab, but the field is cleared
    ''' either way.
    ''' </summary>
    Private Sub ClearExecutionPosition()
        If executionPosition IsNot Nothing Then
            Dim edit As IDebugEdit = GetOpenedFileEdit(executionPosition.File)
            If edit IsNot Nothing Then
                edit.ClearDebugStyles(executionPosition)
            End If
            executionPosition = Nothing
        End If
    End Sub

#End Region

#Region "ClearStackFrame"

    ''' <summary>
    ''' Same pattern as ClearExecutionPosition, for the highlighted stack frame.
    ''' </summary>
    Private Sub ClearStackFrame()
        If stackFrame IsNot Nothing Then
            Dim edit As IDebugEdit = GetOpenedFileEdit(stackFrame.File)
            If edit IsNot Nothing Then
                edit.UpdateAfterClearStackFrame(stackFrame)
            End If
            stackFrame = Nothing
        End If
    End Sub

#End Region

#Region "EvaluateExpression"

    ''' <summary>
    ''' The dialog is prefilled with the symbol at the cursor, or empty when no editor is active.
    ''' With exception True it evaluates the current exception, as Debugger_ExecutionStopped
    ''' requests. Each added watch is put in the watches window, which is then activated.
    ''' </summary>
    Sub EvaluateExpression(Optional exception As Boolean = False)

        Dim edit As IDebugEdit = editor.ActiveSyntaxEdit

        Dim expression As String
        If edit IsNot Nothing Then
            expression = edit.GetSymbolAtCursor()
        Else
            expression = String.Empty
        End If

        Using dlg As New EvaluateDialog(Nothing) With {.Debugger = Debugger, .EvaluateCurrentException = exception, .Expression = expression}
            AddHandler dlg.WatchAdded, Sub(o, e) editor.WatchesWindow.AddWatch(e.Expression)
            AddHandler dlg.WatchAdded, AddressOf ActivateWatchesWindow
            dlg.ShowDialog()
        End Using

    End Sub

#End Region

#Region "ActivateWatchesWindow"

    Private Sub ActivateWatchesWindow(sender As Object, e As WatchAddedEventArgs)
        editor.ActiveDebugWindow = DebugWindowKind.Watches
    End Sub

#End Region

    Private Function GetOpenedFileEdit(filename As String) As IDebugEdit

        Dim thisFileName As String = (New Uri(filename)).LocalPath

        For Each tp As TabPage In editor.OpenedEditors.TabPages
            Dim fileInfo As Editor.EditedFileInfo = editor.GetEditedFileInfo(tp)
            If fileInfo IsNot Nothing AndAlso fileInfo.Edit IsNot Nothing AndAlso
                    thisFileName.Equals(
                    editor.GetEditedFileInfo(tp).FileName,
                    StringComparison.OrdinalIgnoreCase) Then
                Return fileInfo.Edit
            End If
        Next
        Return Nothing

    End Function

#Region "OpenOrShowFileSafely"

    ''' <summary>
    ''' Only the bare file name is passed to the editor, e.g. "C:\m\a.vb" becomes "a.vb". While
    ''' debugging, all tabs are locked again so a newly opened one is read-only too.
    ''' </summary>
    Private Function OpenOrShowFileSafely(filename As String) As IDebugEdit

        filename = Path.GetFileName(filename)

        Dim edit As IDebugEdit = editor.OpenOrShowFile(filename)
        If Debugger.IsStarted AndAlso edit IsNot Nothing Then
            MakeReadOnly()
        End If
        Return edit
    End Function

#End Region

#Region "UpdateBreakpointsWindow"

    Public Sub UpdateBreakpointsWindow()
        editor.BreakpointsWindow.UpdateList()
    End Sub

#End Region

#Region "Editor.ActiveDebugWindowChanged"

    ''' <summary>
    ''' Switching the visible debug window refreshes its content.
    ''' </summary>
    Private Sub Editor_ActiveDebugWindowChanged(sender As Object, e As EventArgs)
        UpdateDebugWindows()
    End Sub

#End Region

#Region "Breakpoints_BreakpointClick"

    Private Sub Breakpoints_BreakpointClick(sender As Object, e As BreakpointClickEventArgs)
        Dim breakpoint As Breakpoint = e.Breakpoint
        If breakpoint IsNot Nothing Then
            Dim edit As IDebugEdit = OpenOrShowFileSafely(breakpoint.FilePath)
            If edit IsNot Nothing Then
                CType(edit, ISyntaxEdit).MakeVisible(New Point(0, e.Breakpoint.LineNumber - 1), True)
                CType(edit, Control).Focus()
            End If
        End If
    End Sub

#End Region

#Region "Breakpoints_BreakpointDeleted"

    ''' <summary>
    ''' Markers are updated only when the breakpoint's file is open; otherwise nothing happens.
    ''' </summary>
    Private Sub Breakpoints_BreakpointDeleted(sender As Object, e As BreakpointChangedEventArgs)
        Dim breakpoint As Breakpoint = e.Breakpoint
        If breakpoint IsNot Nothing Then
            Dim edit As IDebugEdit = GetOpenedFileEdit(breakpoint.FilePath)
            If edit IsNot Nothing Then
                edit.UpdateAfterBreakpointDeleted(breakpoint)
            End If
        End If
    End Sub

#End Region

#Region "Breakpoints_BreakpointStateChanged"

    ''' <summary>
    ''' Same lookup as for deletion; a breakpoint in an unopened file is ignored.
    ''' </summary>
    Private Sub Breakpoints_BreakpointStateChanged(sender As Object, e As BreakpointChangedEventArgs)
        Dim breakpoint As Breakpoint = e.Breakpoint
        If breakpoint IsNot Nothing Then
            Dim edit As IDebugEdit = GetOpenedFileEdit(breakpoint.FilePath)
            If edit IsNot Nothing Then
                edit.UpdateAfterBreakpointStateChanged(breakpoint)
            End If
        End If
    End Sub

#End Region

#Region "Callstack_StackFramesRetrieved"

    ''' <summary>
    ''' Fires on every frame list change, but switches only when a thread change asked for it, and
    ''' then resets the flag.
    ''' </summary>
    Private Sub Callstack_StackFramesRetrieved(sender As Object, e As EventArgs)
        If switchToTopUserStackFrameNeeded Then
            switchToTopUserStackFrameNeeded = False
            editor.CallstackWindow.TrySwitchToTopUserStackFrame()
        End If
    End Sub

#End Region

#Region "Debugger_DebuggingStarted"

    ''' <summary>
    ''' A new session starts with no stop position, updated buttons and locked editors.
    ''' </summary>
    Private Sub Debugger_DebuggingStarted(sender As Object, e As DebuggingStartedEventArgs)
        executionPosition = Nothing

        editor.UpdateDebugButtons()

        MakeReadOnly()
    End Sub

#End Region

#Region "Debugger_DebuggerErrorOccured"

    ''' <summary>
    ''' After showing the error, debugging is stopped through StopDebug.
    ''' </summary>
    Private Sub Debugger_DebuggerErrorOccured(sender As Object, e As DebuggerErrorOccuredEventArgs)
        MessageBox.Show(editor.Form, e.Exception.ToString(), "Debugger Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        StopDebug()
    End Sub

#End Region

#Region "Debugger_DebuggingStopped"

    ''' <summary>
    ''' The session's highlights are removed and editors are unlocked.
    ''' </summary>
    Private Sub Debugger_DebuggingStopped(sender As Object, e As DebuggingStoppedEventArgs)
        editor.UpdateDebugButtons()

        ClearExecutionPosition()

        ClearStackFrame()

        MakeEditable()
    End Sub

#End Region

#Region "Debugger_ExecutionStopped"

    ''' <summary>
    ''' Order matters: flags first so UpdateDebugButtons sees them, then the visible window is
    ''' refreshed, then the old highlight is replaced by the new position.
    ''' </summary>
    Private Sub Debugger_ExecutionStopped(sender As Object, e As ExecutionStoppedEventArgs)
        _ExecutionStopped = True
        _ExecutionExceptionOccurred = e.StopReason = ExecutionStopReason.Exception
        editor.UpdateDebugButtons()
        editor.Form.Activate()
        UpdateDebugWindows()
        ' Must come before the assignment, since ClearExecutionPosition works on the field's
        ' previous value.
        ClearExecutionPosition()
        executionPosition = e.Position
        If e.Position IsNot Nothing Then
            Dim edit As IDebugEdit = OpenOrShowFileSafely(e.Position.File)
            If edit IsNot Nothing Then
                edit.UpdateAfterExecutionStopped(e.Position)
            End If
        End If

        ' The exception's type and message fill the resource format; answering Yes opens the
        ' evaluate dialog in exception mode.
        If ExecutionExceptionOccurred Then
            Dim msg = String.Format(My.Resources.DebugExceptionOccured, e.Exception.ExceptionType, e.Exception.Message)
            Dim dlgResult = MessageBox.Show(editor.Form, msg, My.Resources.DebugExceptionTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If dlgResult = DialogResult.Yes Then
                EvaluateExpression(True)
            End If
        End If

    End Sub

#End Region

#Region "Debugger_StackFrameSwitched"

    ''' <summary>
    ''' Frames without a line are ignored, and an error message is shown instead of switching. The
    ''' old frame highlight is cleared before the new frame is stored, and executionPosition is
    ''' passed along with the frame.
    ''' </summary>
    Private Sub Debugger_StackFrameSwitched(sender As Object, e As StackFrameSwitchedEventArgs)

        If Not e.Frame.Line Is Nothing Then
            If String.IsNullOrEmpty(e.ErrorMessage) Then
                ClearStackFrame()
                stackFrame = e.Frame
                Dim edit As IDebugEdit = OpenOrShowFileSafely(e.Frame.File)

                If edit IsNot Nothing Then
                    edit.UpdateAfterSwitchStackFrame(e.Frame, executionPosition)
                    CType(edit, Control).Focus()
                End If
            Else
                MessageBox.Show(e.ErrorMessage)
            End If
        End If

    End Sub

#End Region

#Region "Debugger_ExecutionResumed"

    ''' <summary>
    ''' On resume both highlights are removed and the stopped flag is cleared.
    ''' </summary>
    Private Sub Debugger_ExecutionResumed(sender As Object, e As ExecutionResumedEventArgs)
        _ExecutionStopped = False
        editor.UpdateDebugButtons()
        ClearExecutionPosition()
        ClearStackFrame()
    End Sub

#End Region

    ''' <summary>
    ''' Returning Nothing gives the remoting lease no expiry, so a proxy to this object stays valid.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

#Region "Dispose"

    Private disposedValue As Boolean

    ''' <summary>
    ''' Temp modules are deleted on the first call only; the disposing argument is not consulted.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            ClearTempDirectory()
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "StopDebugAndExitScriptAsync"

    ''' <summary>
    ''' Returns True only when the debugger was started and ExitMyCodeAsync succeeded. Running code
    ''' is broken into first. On failure a message is shown and execution is broken again; when not
    ''' started it returns False.
    ''' </summary>
    Public Async Function StopDebugAndExitScriptAsync() As Task(Of Boolean)
        Dim result As Boolean = False
        If Debugger.IsStarted Then
            If Not ExecutionStopped Then
                BreakDebug()
            End If
            Dim res = Await _Debugger.ExitMyCodeAsync
            If res.IsFailure Then
                MsgBox(String.Format(My.Resources.UnableExitDebuggedMacro, res.ErrorMessage), MsgBoxStyle.Critical)
                BreakDebug()
            Else
                result = True
            End If
        End If
        Return result
    End Function

#End Region

#Region "GetExecutionPosition"

    ''' <summary>
    ''' Blocks the caller until the position is fetched; Task.Run keeps the async work off the
    ''' caller's context.
    ''' </summary>
    Function GetExecutionPosition() As ExecutionPosition

        Return Task.Run(Async Function() Await Debugger.GetExecutionPositionAsync()).Result
    End Function

#End Region

#Region "SetNextStatementAsync"

    ''' <summary>
    ''' A failure is reported in a message box rather than thrown.
    ''' </summary>
    Public Async Function SetNextStatementAsync(line As Integer) As Task
        Dim r = Await Debugger.TrySetNextStatementAsync(line)
        If r.IsFailure Then
            MsgBox(String.Format(My.Resources.UnableToSetNextStatement, r.ErrorMessage), MsgBoxStyle.Critical)
        End If
    End Function

#End Region

#Region "UpdateDebugWindows"

    ''' <summary>
    ''' Refreshes only the visible window. Watches are evaluated even without a session, while call
    ''' stack, locals and threads need a started debugger. Errors are caught here because an Async
    ''' Sub cannot pass them to its caller.
    ''' </summary>
    Private Async Sub UpdateDebugWindows()
        Try
            Select Case editor.ActiveDebugWindow
                Case DebugWindowKind.Watches
                    editor.WatchesWindow.EvaluateWatchExpressions()
                Case DebugWindowKind.Callstack
                    If Debugger.IsStarted Then
                        Dim callstack = editor.CallstackWindow()
                        Dim frames = Await Debugger.GetStackFramesAsync
                        callstack.SetFrames(frames.Frames)
                    End If
                Case DebugWindowKind.Locals
                    If Debugger.IsStarted Then
                        Dim locals = editor.LocalsWindow
                        Dim variables = Await Debugger.GetVariablesInScopeAsync()
                        locals.EvaluateVariables(variables.VariableNames)
                    End If
                Case DebugWindowKind.Threads
                    If Debugger.IsStarted Then
                        Dim threads = editor.ThreadsWindow
                        Dim threadsRetrieved = Await Debugger.GetThreadsAsync()
                        threads.SetThreads(threadsRetrieved.Threads)
                    End If
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.ErrorUpdatingDebuggerWindows, ex.ToString()))
        End Try
    End Sub

#End Region

#Region "Debugger_ActiveThreadChanged"

    ''' <summary>
    ''' A null thread is ignored and an error message is shown instead of switching. Otherwise the
    ''' call stack window is shown and reloaded, and the flag makes the next FramesChanged move to
    ''' the top user frame.
    ''' </summary>
    Private Async Sub Debugger_ActiveThreadChanged(sender As Object, e As ActiveThreadChangedEventArgs)
        If e.ActivatedThread Is Nothing Then
            Exit Sub
        End If
        If Not String.IsNullOrEmpty(e.ErrorMessage) Then
            MessageBox.Show(e.ErrorMessage)
            Exit Sub
        End If
        switchToTopUserStackFrameNeeded = True
        editor.ActiveDebugWindow = DebugWindowKind.Callstack
        Try
            Dim callstack = editor.CallstackWindow()
            Dim frames = Await Debugger.GetStackFramesAsync
            callstack.SetFrames(frames.Frames)
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.ErrorWhileRetrievingStackFrames, ex.ToString()))
        End Try
    End Sub

#End Region


End Class
