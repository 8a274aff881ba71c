' Compiles and runs user macros against one estimate and reports how each run ended.
' CompileAndRunNormalMacro compiles a full macro project and may run it. CompileAndRunMiniMacro
' compiles editor code wrapped by the source from GetMiniMacroDeclarationAndEndCode.
' RunCompiledNormalOrMiniMacro loads an existing DLL and runs it as a normal macro, an event macro
' or a request. The first and third share executionNestingLevel, so OnBeforeMacroExecute and
' OnAfterMacroExecute fire only around the outermost run, and both hold
' PreventEstimatesDowngradeOrUpgrade True until their Finally blocks. All three clear the silent
' message stack only when ExecutingMacrosStack is empty, so nested runs add to the caller's
' messages.
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports QDAPI

Partial Friend Class QdvEstimateMacroOwner

#Region "Public functions"

    ''' <summary>
    ''' Returns Nothing when compilation fails, when JustCompile is True, or when the run leaves a
    ''' global error message. Otherwise it returns what RunCompiledMacro returned. compilerErrors is
    ''' set before any of these exits, so callers should check compilerErrors, not the return value,
    ''' to tell a successful compile-only call from a failure.
    ''' </summary>
    Public Overrides Function CompileAndRunNormalMacro(ByVal MacroName As String, macroFolder As String, ByVal FilesToCompile As String(),
                                               ByVal MacroID As String, ByVal MacroLanguage As String, ByRef MessageStack() As String,
                                               ByVal CalledFromForeignEstimate As Boolean, ByVal PathToDLL As String, ByVal JustCompile As Boolean,
                                               ByVal LinkedLibraries As Dictionary(Of String, String), ByVal compileOptions As Ixdaza.DynamicCompilation.CompileOptions,
                                               ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection,
                                               Optional ByRef ErrorMetWhileCompiling As Boolean = False,
                                               Optional ByVal AvoidLicenseMessage As Boolean = False) As Object

        'Transactional Estimate
        If Not IsNothing(apiEstimate) Then
            ' The refresh also runs for foreign-estimate calls. Only the counter reset below is
            ' limited to runs on this owner's own estimate.
            apiEstimate.RefreshAll(False)

            If Not CalledFromForeignEstimate Then
                apiEstimate.ResetCounterDataWritten()
            End If
        End If

        ' Only a top-level call for this estimate clears both the silent stack and the global
        ' error message. A macro started while another one runs keeps the messages already
        ' gathered.
        If Not CalledFromForeignEstimate AndAlso Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            ErrorHandling.EmptySilentMessageStack()
            ErrorHandling.EmptyGlobalErrorMessage()
        End If

        ' The API version found in the sources decides which EntryMethod signature the compiler
        ' must find. By default it is the interface-based IEstimate and ICallingContext pair; for
        ' Api1 it is the ByRef QDVEstimate and CallingContext pair.
        Dim apiVersion As UserApiVersion = MacroCodeAnalyser.GetUserApiVersionUsedInMacro(macroFolder, FilesToCompile, MacroLanguage)

        Dim resultObject = Nothing
        Dim methodSignatureVB = "Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)"
        Dim methodSignatureCsharp = "public static void EntryMethod(Ixdaza.UserApi.IEstimate es, Ixdaza.UserApi.ICallingContext context)"

        If apiVersion = UserApiVersion.Api1 Then
            methodSignatureVB = "Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)"
            methodSignatureCsharp = "public static void EntryMethod(ref QDVUserAPI.QDVEstimate es, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)"
        End If

        Dim compiler As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)
        Dim compilationResult = compiler.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage, PathToDLL, LinkedLibraries,
                                                      methodSignatureVB, methodSignatureCsharp, compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)
        ' Copied before the failure check, so the caller receives the compiler's errors even when
        ' Nothing is returned.
        compilerErrors = compiler.CompilerErrors

        ' A Nothing result or any compile error stops here without running. The nesting level and
        ' the downgrade flag have not been touched yet, so nothing needs undoing.
        If compilationResult Is Nothing OrElse compilationResult.Errors.Count <> 0 Then
            Return Nothing
        End If

        If Not JustCompile Then
            Dim callingContext As Ixdaza.UserApi.ICommonCallingContext = Nothing

            Try
                ' Incremented as the first step of the Try, so the Finally block always balances
                ' it. A value of 1 marks the outermost run.
                executionNestingLevel += 1

                Dim namespaceAndClassSignature = "QDV_Macro.Startup"
                Dim functionSignature = "EntryMethod"

                Dim args() As Object

                'That is to reset message stack
                If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
                    ErrorHandling.EmptySilentMessageStack()
                End If

                QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = True

                ' Two slots, matching the two parameters of either EntryMethod signature.
                ReDim args(1)

                ' For its own estimate, the macro gets apiEstimate and a context from the
                ' execution context provider. For a foreign call, no estimate is passed, and a
                ' fresh CallingContext is marked IsForeignMacro with an empty event name.
                If Not CalledFromForeignEstimate Then
                    Dim newCallingContext = GetContextForUserMacros("Called_From_Compiler", False, False)

                    newCallingContext.MustCancel = False
                    newCallingContext.UserDefinedObject = Nothing

                    args(0) = apiEstimate
                    args(1) = newCallingContext
                    callingContext = newCallingContext
                Else
                    Dim newCallingContext As New QDVAPIFunctions.CallingContext(Me.ExecutionContextProvider.QdvProxy.QdvManager)

                    newCallingContext.MustCancel = False
                    newCallingContext.UserDefinedObject = Nothing
                    newCallingContext.CallingEventName = ""
                    newCallingContext.IsFromEventMacro = False
                    newCallingContext.IsForeignMacro = True
                    args(0) = Nothing
                    args(1) = newCallingContext
                    callingContext = newCallingContext
                End If

                ' Only the outermost run notifies the provider. A macro started from inside
                ' another macro does not fire a second OnBeforeMacroExecute.
                If executionNestingLevel = 1 Then
                    Me.ExecutionContextProvider.OnBeforeMacroExecute(callingContext)
                End If

                'Proceed to execution
                Dim dynExec As New DynamicAssemblies(Me.ExecutionContextProvider)
                resultObject = dynExec.RunCompiledMacro(compilationResult.CompiledAssembly,
                                                        namespaceAndClassSignature, functionSignature, args,
                                                        DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)

                MessageStack = ErrorHandling.GetSilentMessageStack()
                Dim ErrMsg As String = ErrorHandling.GetGlobalErrorMessage

                ' A non-empty global error message after the run is shown, and the method returns
                ' Nothing. The Finally block still releases locks, resets the flag and decrements
                ' the nesting level.
                If ErrMsg <> "" Then
                    QDAPI.Common.MsgBox(ErrMsg, MsgBoxStyle.Exclamation)
                    Return Nothing
                End If
            Catch ex As Exception
                ' The inner exception's message replaces the outer one when it exists and is not
                ' empty.
                Dim errorMessage As String = ex.Message
                If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message <> "" Then
                    errorMessage = ex.InnerException.Message
                End If
                QDAPI.Common.MsgBox(My.Resources.Resources.CannotCompileOrRun & vbCrLf & vbCrLf & errorMessage, MsgBoxStyle.Exclamation)
            Finally
                ' Workbook locks are released only for runs on this owner's estimate, since a
                ' foreign call passed no estimate to the macro.
                If Not CalledFromForeignEstimate Then
                    Me.apiEstimate.ReleaseLocksOnAllWorkbooks()
                End If

                QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False

                ' Checked before the decrement, so the level matches the one that triggered
                ' OnBeforeMacroExecute for the same run.
                If executionNestingLevel = 1 Then
                    Me.ExecutionContextProvider.OnAfterMacroExecute(callingContext)
                End If

                executionNestingLevel -= 1
            End Try
        End If

        Return resultObject

    End Function

    ''' <summary>
    ''' Compiles mini-editor code and runs it at once only when DLLFullPath is empty; with a path it
    ''' only compiles and returns Nothing. The argument array matches the EntryMethod emitted by
    ''' GetMiniMacroDeclarationAndEndCode: estimate, scope and two include flags for ordinary
    ''' mini-macros, or estimate, event name, WasCanceled and a context for events macros.
    ''' Exceptions are not rethrown.
    ''' </summary>
    Public Overrides Function CompileAndRunMiniMacro(ByVal MacroName As String, ByVal SelectedScope As String, ByVal CodeText As String,
                                                    ByVal MacroID As String, ByRef MessageStack() As String,
                                                    ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean,
                                                    ByVal DLLFullPath As String, ByVal ForEvents As Boolean, ByVal EventName As String,
                                                    ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection,
                                                    Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object
        'Transactional Estimate
        If Not IsNothing(apiEstimate) Then
            apiEstimate.RefreshAll(False)
        End If

        Dim resultObject As Object = Nothing

        Try
            'That is to reset message stack
            If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
                ErrorHandling.EmptySilentMessageStack()
            End If

            Dim args() As Object

            Try
                If Not ForEvents Then
                    args = New Object() {apiEstimate, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute}
                Else
                    Dim newCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)

                    newCallingContext.MustCancel = False
                    newCallingContext.UserDefinedObject = Nothing

                    ' WasCanceled is passed as False, and the value is not read back from args
                    ' after an events run.
                    args = New Object() {apiEstimate, EventName, False, newCallingContext}
                End If

                Dim compiling As CodeDom.Compiler.CompilerResults = Nothing
                Dim compiler As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)
                compiling = compiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
                compilerErrors = compiler.CompilerErrors
                'OK
                If DLLFullPath.Length = 0 AndAlso compiling.Errors.Count = 0 Then
                    Dim dynExec As New DynamicAssemblies(Me.ExecutionContextProvider)
                    ' TickHandler receives the progress ticks raised by the generated code. It is
                    ' detached in Finally even when the macro throws.
                    AddHandler dynExec.ExecutionProgressTick, AddressOf TickHandler
                    Try
                        resultObject = dynExec.RunCompiledMiniMacro(compiling.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod",
                                                              args, ForEvents, False)
                    Finally
                        RemoveHandler dynExec.ExecutionProgressTick, AddressOf TickHandler
                    End Try

                End If

            Finally
                ' Locks are released here for ordinary mini-macros only, whether or not the
                ' compile or the run succeeded.
                If Not ForEvents Then
                    apiEstimate.ReleaseLocksOnAllWorkbooks()
                End If

            End Try

            MessageStack = ErrorHandling.GetSilentMessageStack()

        Catch ex As Exception
            ' On any exception the silent messages still reach the caller through MessageStack.
            ' The method then returns whatever result was set, normally Nothing.
            MessageStack = ErrorHandling.GetSilentMessageStack()
        End Try

        Return resultObject

    End Function

    ''' <summary>
    ''' Runs an already compiled DLL and maps the outcome to MacroExecutionResult.
    ''' NeedsRecompilation means a newly loaded assembly failed its reference check, or the run hit
    ''' a missing assembly or changed type while PostMessageWhenNeedRecompilation is False. Error
    ''' means a message was shown; OK means the run finished cleanly. ForMicroLanguage selects the
    ''' request form; otherwise a blank EventIdentifier means a normal macro and any other value an
    ''' event macro.
    ''' </summary>
    Public Overrides Function RunCompiledNormalOrMiniMacro(ByVal FullPathToDLL As String, ByVal SelectedScope As String,
                                                ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean,
                                                ByVal ForMicroLanguage As Boolean, ByVal EventIdentifier As String,
                                                ByRef WasCanceled As Boolean, ByRef MessageStack() As String,
                                                context As ICommonCallingContext,
                                                ByVal RefreshMacroOwnerFirst As Boolean,
                                                ByVal PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult

        ' Clears any field restriction left from a previous run; the generated mini-macro code
        ' sets one through RestrictFieldsToSpeedUp.
        apiEstimate.ResetRestrictFieldsToSpeedUp()

        ' Report repainting is held off for the run. Every exit except NeedsRecompilation calls
        ' CheckRepaintReport again.
        underlyingEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()

        Try
            ' Passes True only for an event macro with a non-blank identifier. A failing refresh
            ' is ignored, so the macro still runs.
            apiEstimate.RefreshAll((context.IsFromEventMacro AndAlso EventIdentifier.Trim <> ""))
        Catch ex As Exception

        End Try

        Dim IsNew As Boolean = False
        ' IsNew is set by GetOrCreateAssembly. Only an assembly loaded for the first time has its
        ' references checked; one already held is reused as is.
        Dim runningAssembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, IsNew)

        Dim needToCompile As Boolean = False

        If IsNew Then
            Dim referencesOK = DynamicAssemblies.ReferencedAssembliesAreOK(runningAssembly)

            If Not referencesOK Then
                needToCompile = True
            End If
        End If

        If needToCompile Then
            underlyingEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()

            ' Returned before the nesting level or the downgrade flag change, so there is nothing
            ' to restore.
            Return MacroExecutionResult.NeedsRecompilation
        End If

        'That is to reset message stack
        If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            ErrorHandling.EmptyGlobalErrorMessage()
            ErrorHandling.EmptySilentMessageStack()
        End If

        'Let's swith up to the QDVUSERAPI, so that macros developed through the QDVMacro interface
        'have no access to EstimatesDowngradeUpgrade.
        QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = True

        Try
            executionNestingLevel += 1

            If executionNestingLevel = 1 Then
                Me.ExecutionContextProvider.OnBeforeMacroExecute(context)
            End If

            Dim namespaceAndClassSignature = "QDV_Macro.Startup"
            Dim functionSignature = "EntryMethod"

            Dim args() As Object
            Dim macroKind As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown

            ' A normal macro gets the estimate and the context. An event macro gets the estimate,
            ' event identifier, WasCanceled and context. A request gets the estimate, scope and
            ' two include flags, the same shape as the generated mini-macro EntryMethod.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    args = New Object() {apiEstimate, TryCast(context, ICallingContext)}
                    macroKind = DynamicAssemblies.MacroKind.NormalMacro
                Else
                    args = New Object() {apiEstimate, EventIdentifier, WasCanceled, TryCast(context, ICallingContext)}
                    macroKind = DynamicAssemblies.MacroKind.EventMacro
                End If
            Else
                ' Each include flag is dropped when the estimate lacks what it asks for:
                ' DatabaseOfEstimate for the first, Hat for the second.
                If IncludeDbOfEstimate AndAlso Not underlyingEstimate.DatabaseOfEstimate Then
                    IncludeDbOfEstimate = False
                End If
                If IncludeOverheadMinute AndAlso Not underlyingEstimate.Hat Then
                    IncludeOverheadMinute = False
                End If
                args = New Object() {apiEstimate, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute}
                macroKind = DynamicAssemblies.MacroKind.Request
            End If

            'Proceed to execution
            Dim da As New DynamicAssemblies(Me.ExecutionContextProvider)
            AddHandler da.ExecutionProgressTick, AddressOf TickHandler
            Try
                da.RunCompiledMacro(runningAssembly, namespaceAndClassSignature, functionSignature, args, macroKind, True, FullPathToDLL)
            Finally
                RemoveHandler da.ExecutionProgressTick, AddressOf TickHandler
            End Try

            ' WasCanceled and the context are taken back from args after the run. This way, values
            ' left there reach the caller through the ByRef parameters.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    context = TryCast(args(1), ICallingContext)
                Else
                    WasCanceled = CBool(args(2))
                    context = TryCast(args(3), ICallingContext)
                End If
            End If

            MessageStack = ErrorHandling.GetSilentMessageStack()

        Catch ex As Exception

            Dim errorInfo = DynamicAssemblies.AnalyzeExecutionError(ex)

            ' A missing assembly or changed type returns NeedsRecompilation without a message,
            ' unless PostMessageWhenNeedRecompilation is set; then it is reported as an ordinary
            ' error.
            If Not PostMessageWhenNeedRecompilation AndAlso (errorInfo.IsMissingAssembly Or errorInfo.TypeWasChanged) Then
                underlyingEstimate._InterfaceFrmEstimate.CancelCheckRepaintReport()

                Return MacroExecutionResult.NeedsRecompilation
            Else
                underlyingEstimate._InterfaceFrmEstimate.CheckRepaintReport()

                QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf &
                    errorInfo.ErrorMessage, MsgBoxStyle.Exclamation)

                Return MacroExecutionResult.[Error]
            End If
        Finally
            ' Locks are released only for normal macros; event macros and requests leave them in
            ' place.
            If Not ForMicroLanguage And (EventIdentifier = "") Then
                apiEstimate.ReleaseLocksOnAllWorkbooks()
            End If

            QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False

            If executionNestingLevel = 1 Then
                ' When the run succeeded, this passes the context read back from args, not the one
                ' received.
                Me.ExecutionContextProvider.OnAfterMacroExecute(context)
            End If

            executionNestingLevel -= 1
        End Try

        ' Reached only when no exception occurred. A global error message takes priority over the
        ' silent stack. Any non-Nothing silent stack also counts as an error, and only its first
        ' entry is shown.
        Dim ErrMsg As String = ErrorHandling.GetGlobalErrorMessage

        If ErrMsg <> "" Then
            underlyingEstimate._InterfaceFrmEstimate.CheckRepaintReport()

            QDAPI.Common.MsgBox(ErrMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
            Return MacroExecutionResult.[Error]
        ElseIf Not IsNothing(MessageStack) Then
            underlyingEstimate._InterfaceFrmEstimate.CheckRepaintReport()

            QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Return MacroExecutionResult.[Error]
        Else
            underlyingEstimate._InterfaceFrmEstimate.CheckRepaintReport()

            Return MacroExecutionResult.OK
        End If

    End Function

    ''' <summary>
    ''' Two owners of this class are equal only when they wrap the same Estimate instance; any other
    ''' container is compared by FullName.
    ''' </summary>
    Public Overrides Function Equals(obj As IMacroContainer) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Dim other = TryCast(obj, QdvEstimateMacroOwner)
        If other IsNot Nothing Then
            Return Me.underlyingEstimate Is other.underlyingEstimate
        End If
        Return Me.FullName = obj.FullName
    End Function

#End Region

End Class
