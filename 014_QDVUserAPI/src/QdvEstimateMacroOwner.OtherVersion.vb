Imports Ixdaza.Macro

''' <summary>
''' Macro owner of kind Estimate built around a QDVEstimate. The field and global variable
''' counters and the anomalies are read from that estimate.
''' </summary>
Friend Class QdvEstimateMacroOwner
    Inherits EstimateMacroOwner

    Public Overrides ReadOnly Property Kind() As MacroContainerKinds
        Get
            Return Ixdaza.Macro.MacroContainerKinds.Estimate
        End Get
    End Property

    Public Sub New(estimate As QDVEstimate, callingContextProvider As IExecutionContextProvider)
        MyBase.New(estimate.CurrentEstimate, callingContextProvider)
        es = estimate

    End Sub

    Public Overrides ReadOnly Property [Object] As Object
        Get
            Return es
        End Get
    End Property

    Public Overrides ReadOnly Property ChangedFieldsCount As Integer
        Get
            Return es.GetCounterFieldsWritten
        End Get
    End Property

    Public Overrides ReadOnly Property ChangedGlobalVariablesCount As Integer
        Get
            Return es.GetCounterGLVWritten
        End Get
    End Property

    Public Overrides ReadOnly Property Anomalies As Dictionary(Of String, String)
        Get
            Return es.GetAnomalyList
        End Get
    End Property

    ''' <summary>
    ''' Counts running calls of this owner, including macros started from inside a macro. The
    ''' before and after execution events fire only at level 1, so one outermost run raises each
    ''' of them once.
    ''' </summary>
    Dim executionNestingLevel As Integer = 0

    ''' <summary>
    ''' Returns Nothing when compilation fails or reports errors, when JustCompile is True, when
    ''' the macro sets a global error message, or when running throws. compilerErrors is set
    ''' whenever compilation was attempted, so the caller can show them even when Nothing comes
    ''' back.
    ''' </summary>
    Public Overrides Function CompileAndRunMacro(MacroName As String, macroFolder As String, FilesToCompile As String(), MacroID As String,
                                                 MacroLanguage As String, ByRef MessageStack As String(), CalledFromForeignEstimate As Boolean, PathToDLL As String,
                                                 JustCompile As Boolean, LinkedLibraries As Dictionary(Of String, String), compileOptions As Ixdaza.DynamicCompilation.CompileOptions, ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object

        Dim context As Ixdaza.UserApi.ICommonCallingContext

        If Not IsNothing(es) Then
            es.RefreshAll(False)
            If Not CalledFromForeignEstimate Then
                ' Counters are reset only for this estimate's own macros, so a call from
                ' another estimate does not wipe the counts of the run that called it.
                es.ResetCounterDataWritten()
            End If
        End If

        Dim expectedSignature As String
        Dim expectedSignatureVB As String

        ' Messages are cleared only when no macro is running, so the messages of an enclosing
        ' macro survive a nested call.
        If Not CalledFromForeignEstimate AndAlso ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            Call ErrorHandling.EmptySilentMessageStack()
            Call ErrorHandling.EmptyGlobalErrorMessage()
        End If

        Dim UserApiVersion As UserApiVersion = Ixdaza.Macro.MacroCodeAnalyser.GetUserApiVersionUsedInMacro(macroFolder, FilesToCompile, MacroLanguage)


        expectedSignatureVB = "Public Shared Sub EntryMethod(ByVal Es As Qdv.UserApi.IEstimate, ByVal Context As Qdv.UserApi.ICallingContext)"
        expectedSignature = "public static void EntryMethod(Qdv.UserApi.IEstimate es, Qdv.UserApi.ICallingContext context)"

        ' Macros written against the 2017 user API take the concrete estimate and calling
        ' context ByRef; all others take the interfaces by value. The compiler receives both
        ' the VB and the C# form of the expected signature.
        If UserApiVersion = Ixdaza.Macro.UserApiVersion.Qdv2017 Then 'We test if the user wrote the macro using version 2017 of the user API
            expectedSignatureVB = "Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)"
            expectedSignature = "public static void EntryMethod(ref QDVUserAPI.QDVEstimate es, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)"
        End If

        Dim DynComp As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)
        'compile the DLL
        Dim CompiledResult As CodeDom.Compiler.CompilerResults
        CompiledResult = DynComp.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage, PathToDLL, LinkedLibraries, expectedSignatureVB, expectedSignature, compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)

        compilerErrors = DynComp.CompilerErrors

        If CompiledResult Is Nothing OrElse CompiledResult.Errors.Count <> 0 Then
            'there are errors, or no result. We can not do anything
            Return Nothing
        End If

        'compilation went well so far. Run it
        Dim result As Object = Nothing

        If Not JustCompile Then
            Try
                executionNestingLevel += 1

                'Normally, the execution order for a macro to be executed begins with:
                'onbeforeexecute, then oneventfinished for the user_Plugin if the user plugin is under a folder of a zip file
                'followed by loadplugin event, and oneventfinished for all other plugins installed where there is also
                'a loadplugin event entry

                Dim MacroClassFullName As String = "QDV_Macro.Startup"
                Dim methodName = "EntryMethod"

                Dim myAssembly As System.Reflection.Assembly = CompiledResult.CompiledAssembly

                'the macro could have been launched from within a method of another macro. Then,
                'we must not null the messages
                If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then Call ErrorHandling.EmptySilentMessageStack()

                ' Held True while the macro runs.
                QDAPI.Common.DontDowngradeOfUpgrade = True        'prevent version downgrade while saving

                'put the parameters to pass to the method
                Dim Parameters() As Object
                ' Two slots, matching the two parameters of EntryMethod.
                ReDim Parameters(1)


                If Not CalledFromForeignEstimate Then
                    context = GetContextForUserMacros("Called_From_Compiler", False, False)
                    context.MustCancel = False
                    context.UserDefinedObject = Nothing
                    'Put the root parameter
                    Parameters(0) = es
                    Parameters(1) = context
                Else
                    ' A macro called from another estimate gets no estimate object (slot 0 is
                    ' Nothing) and a new context flagged as foreign, with no event name.
                    Dim con As New QDVAPIFunctions.CallingContext(ExecutionContextProvider.QdvProxy.QdvManager)
                    con.MustCancel = False
                    con.UserDefinedObject = Nothing
                    con.CallingEventName = ""
                    con.IsFromEventMacro = False
                    con.IsForeignMacro = True
                    'Put the root parameter
                    Parameters(0) = Nothing
                    Parameters(1) = con
                    context = con
                End If

                If executionNestingLevel = 1 Then ExecutionContextProvider.OnBeforeMacroExecute(context)

                'Launch execution of the macro
                Dim assemblies As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
                result = assemblies.RunCompiledMacro(myAssembly, MacroClassFullName, methodName, Parameters, DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)

                'this is preferred to doing a refresh, which may be time-consuming and could produced
                'side effects as handlers are not removed
                If Not CalledFromForeignEstimate Then
                    ' Locks are released only on this estimate; a call from another estimate
                    ' leaves them.
                    es.ReleaseLocksOnAllWorkbooks()
                End If

                QDAPI.Common.DontDowngradeOfUpgrade = False

                ' Messages are returned before the error check, so the caller gets them even
                ' when Nothing is returned.
                MessageStack = ErrorHandling.GetSilentMessageStack()

                Dim errMsg = ErrorHandling.GetGlobalErrorMessage

                If errMsg <> "" Then
                    'there was an error
                    Call QDAPI.Common.MsgBox(errMsg, vbExclamation)
                    Return Nothing
                End If
            Catch ex As Exception
                ' The inner exception's message is shown instead when it is not empty. The
                ' exception is not rethrown, and the result stays Nothing.
                Dim errormsg = ex.Message
                If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message <> "" Then
                    errormsg = ex.InnerException.Message
                End If
                Call QDAPI.Common.MsgBox(My.Resources.CannotCompileOrRun & vbCrLf & vbCrLf & errormsg, vbExclamation)
            Finally
                QDAPI.Common.DontDowngradeOfUpgrade = False

                ' Tested before the decrement so that only the outermost call raises the
                ' after-execution event.
                If executionNestingLevel = 1 Then ExecutionContextProvider.OnAfterMacroExecute(context)
                executionNestingLevel -= 1
            End Try

        End If

        'if WaitForLicense is true, then CompileMacro will have displayed the infamous message
        'that the license number is being depleted and that the macro can not run immediately. In that case,
        'result above will be nothing, and we don't want to display the regular 'could not run macro' message

        Return result

    End Function

    ''' <summary>
    ''' Both branches pass four parameters. For events they are the estimate, event name, a
    ''' False cancel flag and a context; otherwise the estimate, scope and two flags. The macro
    ''' runs only when DLLFullPath is empty and there are no compiler errors; otherwise it is
    ''' only compiled. Any exception is swallowed, and Nothing is returned with MessageStack
    ''' left as it was.
    ''' </summary>
    Public Overrides Function CompileAndRunMacroForMiniEditor(MacroName As String, SelectedScope As String, CodeText As String, MacroID As String, ByRef MessageStack() As String,
                                                              IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, DLLFullPath As String, ForEvents As Boolean, EventName As String, ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object

        If Not IsNothing(es) Then
            es.RefreshAll(False)
        End If

        Dim result As Object = Nothing

        Try

            'the macro could have been launched from within a method of another macro. Then,
            'we must not null the messages
            If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then Call ErrorHandling.EmptySilentMessageStack()

            Try
                Dim Parameters As Object()
                Dim CompiledResult As CodeDom.Compiler.CompilerResults = Nothing
                If Not ForEvents Then
                    ReDim Parameters(3)
                    Parameters(0) = es
                    Parameters(1) = SelectedScope
                    Parameters(2) = IncludeDbOfEstimate
                    Parameters(3) = IncludeOverheadMinute
                Else
                    Dim con As Ixdaza.UserApi.ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
                    con.MustCancel = False
                    con.UserDefinedObject = Nothing
                    ReDim Parameters(3)
                    Parameters(0) = es
                    Parameters(1) = EventName
                    Parameters(2) = False
                    Parameters(3) = con
                End If

                Dim DynComp As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)

                'compile the DLL
                CompiledResult = DynComp.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)

                compilerErrors = DynComp.CompilerErrors

                If DLLFullPath.Length = 0 AndAlso CompiledResult.Errors.Count = 0 Then

                    Dim assemblies As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
                    AddHandler assemblies.ExecutionProgressTick, AddressOf TickHandler

                    Try

                        result = assemblies.RunCompiledMiniMacro(CompiledResult.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", Parameters, ForEvents, False)

                    Finally
                        RemoveHandler assemblies.ExecutionProgressTick, AddressOf TickHandler
                    End Try
                End If

            Finally
                ' Runs even when compilation failed; event runs keep their locks.
                If Not ForEvents Then
                    es.ReleaseLocksOnAllWorkbooks()
                End If
            End Try

            MessageStack = ErrorHandling.GetSilentMessageStack()

            Return result

        Catch ex As Exception
            'nothing, we just exit

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Run the macro for events
    ''' </summary>
    ''' <param name="MacroIdentifier"></param>
    ''' <returns></returns>
    Public Overrides Function RunEventsMacro(MacroIdentifier As String, context As Ixdaza.UserApi.ICommonCallingContext) As Boolean

        Dim MacroFileName As String = "MACRORESERVEDNAMEFOREVENTS.QDVMACRO"
        'requires to use same string than in MacroSerializer.ReservedNameForEventsMacro
        Const dllName = "MACRORESERVEDNAMEFOREVENTS.dll"  'do not change. Requires to use same string than in MacroSerializer.ReservedNameForEventsMacro
        Const zipfileName = "MACRORESERVEDNAMEFOREVENTS.zip"  'do not change. Requires to use same string than in MacroSerializer.ReservedNameForEventsMacro
        Const macroFolder = "#EVENTS#"
        Dim WasCanceled As Boolean = False

        ' No events macro is stored in the estimate, so nothing runs and nothing counts as
        ' canceled.
        If Not Me.MacroExists(macroFolder & MacroSerializer.ReservedNameForEventsMacro) Then Return False

        ' Per-estimate temp folder. For example, temp path "C:\Temp\" and estimate "Job.qdv"
        ' give "C:\Temp\Job.qdv.blob\". It ends with a backslash, so file names are appended
        ' directly.
        Dim targetdir As String = System.IO.Path.GetTempPath & System.IO.Path.GetFileName(Me.es.CurrentEstimate.RealName).Trim & ".blob\"

        ' The shorter path needs both the extracted library in the temp folder and an earlier
        ' successful run in this owner.
        If System.IO.File.Exists(targetdir & dllName) And Me.NoNeedForLoadingEventsMacro Then
            'The dll exists already, and there is not need for loading the macro definition: it was already done
            If System.IO.File.Exists(targetdir & dllName) Then
                Dim Err() As String = Nothing
                Select Case RunCompiledMacro(targetdir & dllName, "", False, False, False, MacroIdentifier, WasCanceled, Err, context, False, False)
                    ' 9 means the library is obsolete. It is recompiled and run again with
                    ' PostMessageWhenNeedRecompilation set to True, so a second failure is
                    ' shown instead of returning 9 again. The rebuilt zip is then stored back
                    ' into the estimate. Codes 0 and 1 need nothing more here.
                    Case 9
                        'the dll is obsolete
                        If RecompileMacro(targetdir & MacroFileName, "Reserved Name for Events", MacroSerializer.ReservedNameForEventsMacro, targetdir & dllName, True, True, zipfileName, Ixdaza.DynamicCompilation.CompileOptions.SelectedMacro) = 0 Then
                            'compilation went well. Run it to force reexpansion of assembly, which is what we want
                            If RunCompiledMacro(targetdir & dllName, "", False, False, False, MacroIdentifier, WasCanceled, Err, context, False, True) = 0 Then
                                If System.IO.File.Exists(targetdir & "\" & zipfileName) Then
                                    If StoreRecompiledMacro(targetdir & "\" & zipfileName, macroFolder & MacroSerializer.ReservedNameForEventsMacro, "Reserved Name for Events") <> 0 Then
                                        ShowCannotRecompileMessage("", True, context)
                                    End If
                                Else
                                    ShowCannotRecompileMessage("", True, context)
                                End If
                            End If
                        Else
                            ShowCannotRecompileMessage("", True, context)
                        End If
                End Select

                ' Only the first message is shown. On this path an error makes the method
                ' return True; on the extraction path below it returns False.
                If Not IsNothing(Err) Then
                    Dim errorString As String = ""
                    errorString = Err(0)
                    QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, errorString), vbCritical)
                    Return True
                End If

                Return WasCanceled  'if macro was canceled, returns true. In this case, Es.CancelMacro must be set to true
            Else
                Return False
            End If
        End If

        ' Stale copies are removed before extraction, so the file checks below only see what
        ' GetMacro and ExpandFile write now. If one cannot be deleted, the events macro is not
        ' run.
        If System.IO.File.Exists(targetdir & MacroFileName) Then
            Try
                System.IO.File.Delete(targetdir & MacroFileName)
            Catch ex As Exception
                QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, targetdir & MacroFileName), vbExclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
                Return False
            End Try
        End If

        If System.IO.File.Exists(targetdir & dllName) Then
            Try
                System.IO.File.Delete(targetdir & dllName)
            Catch ex As Exception
                QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, targetdir & dllName), vbExclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
                Return False
            End Try
        End If


        Try
            GetMacro(macroFolder & MacroSerializer.ReservedNameForEventsMacro, targetdir & MacroFileName, True)
        Catch ex As Exception
            QDAPI.Common.MsgBox(String.Format(My.Resources.CannotExtractEventsMacro, targetdir & MacroFileName), vbExclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
            Return False
        End Try

        ' When extraction wrote no file, WasCanceled is still False and that is returned.
        If System.IO.File.Exists(targetdir & MacroFileName) Then  'exists is a macro for events, otherwise exit
            'first expand to directory as dll

            QdvApi.ExpandFile(targetdir & MacroFileName, targetdir & dllName, "*.dll", "", False, "", "", False, Nothing)

            If System.IO.File.Exists(targetdir & dllName) Then
                'dll exists already. Check if it is deprecated by running it
                If System.IO.File.Exists(targetdir & "\" & zipfileName) Then
                    ' Removing an older zip means the existence check after recompilation only
                    ' sees a zip written by RecompileMacro.
                    Try
                        System.IO.File.Delete(targetdir & "\" & zipfileName)
                    Catch ex As Exception
                        'do nothing
                    End Try
                End If
                Dim Err() As String = Nothing
                Select Case RunCompiledMacro(targetdir & dllName, "", False, False, False, MacroIdentifier, WasCanceled, Err, context, False, False)
                    Case 9
                        'the dll is obsolete
                        If RecompileMacro(targetdir & MacroFileName, "Reserved Name for Events", MacroSerializer.ReservedNameForEventsMacro, targetdir & dllName, True, True, zipfileName, Ixdaza.DynamicCompilation.CompileOptions.SelectedMacro) = 0 Then
                            'compilation went well. Run it
                            If RunCompiledMacro(targetdir & dllName, "", False, False, False, MacroIdentifier, WasCanceled, Err, context, False, True) = 0 Then
                                If System.IO.File.Exists(targetdir & "\" & zipfileName) Then
                                    If StoreRecompiledMacro(targetdir & "\" & zipfileName, macroFolder & MacroSerializer.ReservedNameForEventsMacro, "Reserved Name for Events") <> 0 Then
                                        ShowCannotRecompileMessage("", True, context)
                                    End If
                                Else
                                    ShowCannotRecompileMessage("", True, context)
                                End If
                            End If
                        Else
                            ShowCannotRecompileMessage("", True, context)
                        End If

                End Select

                If Not IsNothing(Err) Then
                    Dim errorString As String = ""
                    errorString = Err(0)
                    QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, errorString), vbCritical)
                    Return False
                Else
                    'the event macro was able to run
                    Me.NoNeedForLoadingEventsMacro = True   'so that we won't check it again
                End If


            Else
                Return False   'exit
            End If

        End If

        Return WasCanceled  'if macro was canceled, returns true. In this case, Es.CancelMacro must be set to true

    End Function

    ''' <summary>
    ''' Returns 0 on success, 1 after an error has been shown to the user, and 9 when the
    ''' compiled library is obsolete and must be recompiled. A runtime failure gives 9 only
    ''' while PostMessageWhenNeedRecompilation is False. With True, the same failure is shown
    ''' and gives 1, so a recompile-and-retry cannot loop.
    ''' </summary>
    Public Overrides Function RunCompiledMacro(FullPathToDLL As String, SelectedScope As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, ForMicroLanguage As Boolean, EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack As String(), context As Ixdaza.UserApi.ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As Integer


        es.ResetRestrictFieldsToSpeedUp()
        es.CurrentEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()  'each time data is manipulated, repaint will be necessary
        Try
            ' Exceptions from the refresh are ignored, so a failed refresh does not stop the
            ' macro. True is passed only for event macros with a non-blank identifier.
            es.RefreshAll(context.IsFromEventMacro AndAlso EventIdentifier.Trim <> "")
        Catch

        End Try

        Dim HasBeenCreated As Boolean = False
        ' HasBeenCreated is True only when the library was loaded by this call; a cached
        ' assembly skips the reference check.
        Dim TheAssembly As System.Reflection.Assembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, HasBeenCreated)


        ' A freshly loaded assembly whose references no longer resolve is reported as 9 here.
        ' This happens before the nesting level, the before-execute event or the downgrade
        ' guard is touched, so the caller can recompile and call again.
        If HasBeenCreated AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(TheAssembly) Then
            es.CurrentEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()  'each time data is manipulated, repaint will be necessary
            Return 9
        End If

        'if we come from macro expansion, and we are for example executing expensive qdvmacros
        'then, to save time at end of estimation formulas sheets to estimation hour sent by workers
        'on events QdvMacros will be executed during macro
        'formulas are not yet set back in field, and are automatically executed by SpreadsheetGear
        'on form events, like when user open any new window etc..., which results in refresh of estimate
        'data by BDD. Then, calculations are lost.
        'It is the reason why ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count tests if
        'a macro is in execution.
        If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            Call ErrorHandling.EmptyGlobalErrorMessage()
            Call ErrorHandling.EmptySilentMessageStack()
        End If

        QDAPI.Common.DontDowngradeOfUpgrade = True        'prevent version downgrade while saving

        Try

            executionNestingLevel += 1

            'Normally, the execution order for a macro to be executed begins with:
            'onbeforeexecute, then oneventfinished for the user_Plugin if the user plugin is under a folder of a zip file
            'followed by loadplugin event, and oneventfinished for all other plugins installed where there is also
            'a loadplugin event entry

            If executionNestingLevel = 1 Then ExecutionContextProvider.OnBeforeMacroExecute(context)


            Dim MacroClassFullName As String = "QDV_Macro.Startup"
            Dim methodName = "EntryMethod"
            Dim myAssembly As System.Reflection.Assembly = TheAssembly
            Dim MacroKind As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown
            Dim Parameters As Object()
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    'there is no event
                    ReDim Parameters(1)
                    'Put the root parameter

                    Parameters(0) = es
                    ' TryCast yields Nothing when the context does not implement
                    ' ICallingContext, and the macro then receives Nothing as its context.
                    Parameters(1) = TryCast(context, Ixdaza.UserApi.ICallingContext)

                    MacroKind = DynamicAssemblies.MacroKind.NormalMacro
                Else
                    'there is an event
                    ReDim Parameters(3)
                    'Put the root parameter

                    Parameters(0) = es
                    Parameters(1) = EventIdentifier
                    ' The event macro reports cancellation through this slot; it is read back
                    ' into WasCanceled after the run.
                    Parameters(2) = WasCanceled        'will be set to true if Canceled
                    Parameters(3) = TryCast(context, Ixdaza.UserApi.ICallingContext)

                    MacroKind = DynamicAssemblies.MacroKind.EventMacro

                End If

            Else
                ' Request macros take the scope and two flags but no context, so neither the
                ' context nor WasCanceled is read back for them.
                ReDim Parameters(3)
                Parameters(0) = es
                Parameters(1) = SelectedScope
                Parameters(2) = IncludeDbOfEstimate
                Parameters(3) = IncludeOverheadMinute
                MacroKind = DynamicAssemblies.MacroKind.Request
            End If

            'launch execution of the macro
            Dim assemblies As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
            AddHandler assemblies.ExecutionProgressTick, AddressOf TickHandler
            Try
                assemblies.RunCompiledMacro(myAssembly, MacroClassFullName, methodName, Parameters, MacroKind, True, FullPathToDLL)

            Finally
                RemoveHandler assemblies.ExecutionProgressTick, AddressOf TickHandler
            End Try


            ' The context is read back from the array, so the after-execution event in the
            ' Finally block receives what the slot holds after the run. On an exception, the
            ' context passed in is used instead.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    'there is no event
                    context = TryCast(Parameters(1), Ixdaza.UserApi.ICallingContext)

                Else
                    'there is an event
                    WasCanceled = CType(Parameters(2), Boolean)
                    context = TryCast(Parameters(3), Ixdaza.UserApi.ICallingContext)

                End If
            End If

            MessageStack = ErrorHandling.GetSilentMessageStack()

        Catch ex As Exception
            Dim info = DynamicAssemblies.AnalyzeExecutionError(ex)

            ' With PostMessageWhenNeedRecompilation False, a missing assembly or changed type
            ' is returned silently as 9 so the caller can recompile. Every other failure is
            ' shown and gives 1. The Finally block still runs after these returns.
            If Not PostMessageWhenNeedRecompilation Then

                If info.IsMissingAssembly Or info.TypeWasChanged Then
                    es.CurrentEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()  'each time data is manipulated, repaint will be necessary
                    Return 9
                Else
                    es.CurrentEstimate._InterfaceFrmEstimate.CheckRepaintReport()  'each time data is manipulated, repaint will be necessary
                    Call QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & info.ErrorMessage, vbExclamation)
                    Return 1
                End If
            Else
                es.CurrentEstimate._InterfaceFrmEstimate.CheckRepaintReport()  'each time data is manipulated, repaint will be necessary
                Call QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & info.ErrorMessage, vbExclamation)
                Return 1
            End If
        Finally
            'this is preferred to doing a refresh, which may be time-consuming and could produced
            'side effects as handlers are not removed, for estimate-wide macros
            If Not ForMicroLanguage And EventIdentifier = "" Then es.ReleaseLocksOnAllWorkbooks()

            QDAPI.Common.DontDowngradeOfUpgrade = False

            If executionNestingLevel = 1 Then ExecutionContextProvider.OnAfterMacroExecute(context)
            executionNestingLevel -= 1
        End Try

        ' A global error message takes precedence over the message stack. Any non-empty
        ' message stack makes the result 1, and only its first entry is shown.
        Dim errMsg = ErrorHandling.GetGlobalErrorMessage

        If errMsg <> "" Then
            'there was an error
            Call es.CurrentEstimate._InterfaceFrmEstimate.CheckRepaintReport()  'each time data is manipulated, repaint will be necessary
            Call QDAPI.Common.MsgBox(errMsg, vbExclamation, My.Resources.Resources.General_Information)
            Return 1
        Else
            If Not IsNothing(MessageStack) Then
                Call es.CurrentEstimate._InterfaceFrmEstimate.CheckRepaintReport()  'each time data is manipulated, repaint will be necessary
                Call QDAPI.Common.MsgBox(MessageStack(0), vbCritical, My.Resources.Resources.General_Error)
                Return 1
            Else
                Call es.CurrentEstimate._InterfaceFrmEstimate.CheckRepaintReport()  'each time data is manipulated, repaint will be necessary
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Collects the distinct field names used through Wbs.[name], Minutes.[name],
    ''' Set_Value_To_WBS_Column and Set_Value_To_Minute_Column. It then replaces the marker line
    ''' in declarationCode with two shared lists of those names. Matching is case-insensitive.
    ''' If the marker is missing, declarationCode is left unchanged.
    ''' </summary>
    Public Overrides Sub SpeedUpMiniMacroCode(macroCode As Text.StringBuilder, declarationCode As Text.StringBuilder, endCode As Text.StringBuilder)

        'In mini-macros, the tool checks if WBS fields are used at least once in the code source

        'Storing the field name in variable is already prepared for WBS fields. We need to transform Wbs.[uniquename] in wbs.uniquename.

        Dim lstWbs As New List(Of String)
        Dim lstMinute As New List(Of String)

        Dim macro As String = macroCode.ToString()

        Dim procmacro As String = macro.ToUpper & Space(8) 'add extra spaces to avoid exceeding the limit of Len(BVAL) 
        ' The search for a closing bracket stops at the end of the real text, not inside the
        ' padding.
        Dim BVAL = Len(macro)
        For i As Integer = 1 To Len(macro)
            If Mid(procmacro, i, 5) = "WBS.[" Then
                ' Example: "Wbs.[Cost]" at i = 1 has "]" at j = 10, which gives Mid(6, 4) =
                ' "Cost". A name whose "]" is more than 100 characters away is skipped.
                For j As Integer = i + 1 To i + 100 'Field name should be smaller than 100 chars. j will thus not overpass i+100
                    If j > BVAL Then Exit For
                    If Mid(procmacro, j, 1) = "]" Then
                        Dim strCrit As String = Mid(procmacro, i + 5, (j - (i + 5)))
                        If lstWbs.Exists(Function(s) String.Equals(s, strCrit, StringComparison.OrdinalIgnoreCase)) Then
                            Exit For
                        End If
                        ' WBS names taken from brackets keep the casing of the source. MINUTES
                        ' names and names taken from the setter calls are stored upper-cased.
                        lstWbs.Add(Mid(macro, i + 5, (j - (i + 5))))
                        Exit For
                    End If
                Next
            End If
            If Mid(procmacro, i, 9) = "MINUTES.[" Then
                For j As Integer = i + 1 To i + 100 'Field name should be smaller than 100 chars. j will thus not overpass i+100
                    If j > BVAL Then Exit For
                    If Mid(procmacro, j, 1) = "]" Then
                        Dim strCrit As String = Mid(procmacro, i + 9, (j - (i + 9)))
                        If lstMinute.Contains(strCrit) Then
                            Exit For
                        End If
                        lstMinute.Add(strCrit)
                        Exit For
                    End If
                Next
            End If

            If Mid(procmacro, i, Len("Set_Value_To_WBS_Column")) = "Set_Value_To_WBS_Column".ToUpper Then
                ' Skips one character after the name, which is assumed to be "(". Example:
                ' Set_Value_To_WBS_Column("Cost", x) leaves "COST", X)…; the comma is at 7,
                ' and Left 6 without quotes gives COST. A comma in first position adds
                ' nothing.
                Dim strCrit As String = Mid(procmacro, i + Len("Set_Value_To_WBS_Column") + 1, 200)
                Dim firstCommaPosition As Integer = InStr(strCrit, ",")
                If firstCommaPosition > 1 Then
                    strCrit = Left(strCrit, firstCommaPosition - 1).Replace("""", "")
                    If strCrit <> "" AndAlso Not lstWbs.Contains(strCrit) Then lstWbs.Add(strCrit)
                End If
            End If

            If Mid(procmacro, i, Len("Set_Value_To_Minute_Column")) = "Set_Value_To_Minute_Column".ToUpper Then
                Dim strCrit As String = Mid(procmacro, i + Len("Set_Value_To_Minute_Column") + 1, 200)
                Dim firstCommaPosition As Integer = InStr(strCrit, ",")
                If firstCommaPosition > 1 Then
                    strCrit = Left(strCrit, firstCommaPosition - 1).Replace("""", "")
                    If strCrit <> "" AndAlso Not lstMinute.Contains(strCrit) Then lstMinute.Add(strCrit)
                End If
            End If


        Next

        Dim [declare] As String = declarationCode.ToString()

        ' The text before the marker is kept, the two lists are inserted, and the text after
        ' the marker follows.
        If InStr([declare], "'TO BE REPLACED BY USED FIELDS") > 0 Then
            declarationCode.Clear()
            declarationCode.AppendLine(Left([declare], InStr([declare], "'TO BE REPLACED BY USED FIELDS") - 1))
            declarationCode.AppendLine()

            ' Example: names Cost and Qty give Private Shared WBSFields As New List(Of String)
            ' From {"Cost", "Qty"}; no names give From {}.
            Dim txt As String = "Private Shared WBSFields As New List(Of String) From {"
            For Each item In lstWbs
                ' The first item is detected by txt still equalling the opening text.
                If txt <> "Private Shared WBSFields As New List(Of String) From {" Then
                    txt += ", """ & item & """"
                Else
                    txt += """" & item & """"
                End If
            Next
            If txt <> "" Then
                txt += "}"
                declarationCode.Append(txt)
                declarationCode.AppendLine()
            End If

            txt = "Private Shared MinuteFields As New List(Of String) From {"
            For Each item In lstMinute
                If txt <> "Private Shared MinuteFields As New List(Of String) From {" Then
                    txt += ", """ & item & """"
                Else
                    txt += """" & item & """"
                End If
            Next
            If txt <> "" Then
                txt += "}"
                declarationCode.Append(txt)
                declarationCode.AppendLine()
            End If
            declarationCode.AppendLine(Mid([declare], InStr([declare], "'TO BE REPLACED BY USED FIELDS") + Len("'TO BE REPLACED BY USED FIELDS")))
            declarationCode.AppendLine()
        End If

    End Sub

End Class
