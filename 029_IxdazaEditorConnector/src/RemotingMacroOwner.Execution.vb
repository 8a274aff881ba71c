' Sends each compiling and running member of QDVUserAPI.IMacroOwner on to the wrapped macroOwner.
' Each method and property passes its call to OnOwnerThread as a lambda and hands back whatever
' OnOwnerThread returns. Some members take ByRef parameters, and a VB lambda cannot capture those.
' Such members copy each ByRef parameter into a local, let the lambda capture the local, and write
' the local back once OnOwnerThread returns. That write-back only carries the wrapped owner's
' output if OnOwnerThread has run the lambda before it returns. ExecutionProgressTick is the one
' member that bypasses OnOwnerThread, because its subscriptions go straight onto the wrapped
' owner's event.
Imports System.CodeDom.Compiler
Imports Ixdaza.UserApi

' The compiling and running members of the wrapped owner (QDVUserAPI.IMacroOwner).
Partial Public Class RemotingMacroOwner

    ''' <summary>
    ''' Handlers are added to and removed from the wrapped owner's event directly, not through
    ''' OnOwnerThread, so the wrapped owner raises the ticks to subscribers itself. RaiseEvent on
    ''' this class does nothing.
    ''' </summary>
    Public Custom Event ExecutionProgressTick As QDVUserAPI.IMacroOwner.ExecutionProgressTickEventHandler Implements QDVUserAPI.IMacroOwner.ExecutionProgressTick
        AddHandler(value As QDVUserAPI.IMacroOwner.ExecutionProgressTickEventHandler)
            AddHandler macroOwner.ExecutionProgressTick, value
        End AddHandler
        RemoveHandler(value As QDVUserAPI.IMacroOwner.ExecutionProgressTickEventHandler)
            RemoveHandler macroOwner.ExecutionProgressTick, value
        End RemoveHandler
        RaiseEvent(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
            ' Raised by the wrapped owner only.
        End RaiseEvent
    End Event

    Public Function CompileAndRunNormalMacro(MacroName As String, macroFolder As String, FilesToCompile() As String, MacroID As String, MacroLanguage As String,
                                             ByRef MessageStack() As String, CalledFromForeignMacroOwner As Boolean, PathToDLL As String, JustCompile As Boolean,
                                             LinkedLibraries As Dictionary(Of String, String), compileOptions As Ixdaza.DynamicCompilation.CompileOptions,
                                             ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False,
                                             Optional AvoidLicenseMessage As Boolean = False) As Object Implements QDVUserAPI.IMacroOwner.CompileAndRunNormalMacro
        ' Locals stand in for the three ByRef parameters so the lambda below can capture them.
        ' When ErrorMetWhileCompiling is omitted, errorMet starts as False.
        Dim messages As String() = MessageStack
        Dim errors As CompilerErrorCollection = compilerErrors
        Dim errorMet As Boolean = ErrorMetWhileCompiling
        ' The fourteen arguments keep this method's order, with the locals in place of the ByRef
        ' parameters. The Object result is returned unchanged.
        Dim result As Object = OnOwnerThread(Function() macroOwner.CompileAndRunNormalMacro(MacroName, macroFolder, FilesToCompile, MacroID, MacroLanguage, messages, CalledFromForeignMacroOwner, PathToDLL, JustCompile, LinkedLibraries, compileOptions, errors, errorMet, AvoidLicenseMessage))
        ' The write-back runs only after OnOwnerThread returns. For example, a caller passes
        ' ErrorMetWhileCompiling = False, and the wrapped owner sets errorMet to True; these lines
        ' then make the caller's variable True. Without them, the message array, the error
        ' collection and the flag from the wrapped owner would be lost.
        MessageStack = messages
        compilerErrors = errors
        ErrorMetWhileCompiling = errorMet
        Return result
    End Function

    Public Function CompileAndRunMiniMacro(MacroName As String, SelectedScope As String, CodeText As String, MacroID As String, ByRef MessageStack() As String,
                                           IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, DLLFullPath As String, ForEvents As Boolean, EventName As String,
                                           ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object Implements QDVUserAPI.IMacroOwner.CompileAndRunMiniMacro
        ' This is the same copy-in and write-back as in CompileAndRunNormalMacro, for
        ' MessageStack, compilerErrors and ErrorMetWhileCompiling. The other nine arguments go
        ' through as received.
        Dim messages As String() = MessageStack
        Dim errors As CompilerErrorCollection = compilerErrors
        Dim errorMet As Boolean = ErrorMetWhileCompiling
        Dim result As Object = OnOwnerThread(Function() macroOwner.CompileAndRunMiniMacro(MacroName, SelectedScope, CodeText, MacroID, messages, IncludeDbOfEstimate, IncludeOverheadMinute, DLLFullPath, ForEvents, EventName, errors, errorMet))
        MessageStack = messages
        compilerErrors = errors
        ErrorMetWhileCompiling = errorMet
        Return result
    End Function

    Public Function RunEventsMacro(eventName As String, context As ICommonCallingContext) As Boolean Implements QDVUserAPI.IMacroOwner.RunEventsMacro
        ' No ByRef parameters here, so the lambda captures eventName and context directly. The
        ' Boolean the wrapped owner returns comes back through OnOwnerThread.
        Return OnOwnerThread(Function() macroOwner.RunEventsMacro(eventName, context))
    End Function

    Public Function RunCompiledNormalOrMiniMacro(FullPathToDLL As String, SelectedScope As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean,
                                                 ForMicroLanguage As Boolean, EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String,
                                                 context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As QDVUserAPI.MacroExecutionResult Implements QDVUserAPI.IMacroOwner.RunCompiledNormalOrMiniMacro
        ' WasCanceled and MessageStack are the only ByRef parameters. context and the flags,
        ' including RefreshMacroOwnerFirst and PostMessageWhenNeedRecompilation, are captured as
        ' they are.
        Dim canceled As Boolean = WasCanceled
        Dim messages As String() = MessageStack
        Dim result As QDVUserAPI.MacroExecutionResult = OnOwnerThread(Function() macroOwner.RunCompiledNormalOrMiniMacro(FullPathToDLL, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute, ForMicroLanguage, EventIdentifier, canceled, messages, context, RefreshMacroOwnerFirst, PostMessageWhenNeedRecompilation))
        WasCanceled = canceled
        MessageStack = messages
        Return result
    End Function

    Public Sub RunCompiledNormalMacroOrRequestWithRecompile(macroNameOrPath As String, wbsScope As String, includeDbOfEstimate As Boolean, includeOverheadMinute As Boolean,
                                                            ByRef e As MacroExecutionError, forMiniRequest As Boolean, ByRef messageStack() As String,
                                                            context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean) Implements QDVUserAPI.IMacroOwner.RunCompiledNormalMacroOrRequestWithRecompile
        ' Whatever the wrapped owner leaves in executionError and messages replaces the caller's e
        ' and messageStack after the call.
        Dim executionError As MacroExecutionError = e
        Dim messages As String() = messageStack
        OnOwnerThread(Sub() macroOwner.RunCompiledNormalMacroOrRequestWithRecompile(macroNameOrPath, wbsScope, includeDbOfEstimate, includeOverheadMinute, executionError, forMiniRequest, messages, context, RefreshMacroOwnerFirst))
        e = executionError
        messageStack = messages
    End Sub

    ''' <summary>
    ''' MessageStack is ByVal here, so unlike RunCompiledNormalOrMiniMacro there is no local and no
    ''' write-back. The array is passed straight to the wrapped owner.
    ''' </summary>
    Public Function RunCompiledNormalMacro(FullPathToDLL As String, MessageStack() As String, context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As QDVUserAPI.MacroExecutionResult Implements QDVUserAPI.IMacroOwner.RunCompiledNormalMacro
        Return OnOwnerThread(Function() macroOwner.RunCompiledNormalMacro(FullPathToDLL, MessageStack, context, RefreshMacroOwnerFirst, PostMessageWhenNeedRecompilation))
    End Function

    ''' <summary>
    ''' e is the only ByRef parameter, and it follows the same copy-in and write-back as the other
    ''' members that report errors.
    ''' </summary>
    Public Sub RunCompiledNormalMacroWithRecompile(macroNameOrPath As String, ByRef e As MacroExecutionError, context As ICommonCallingContext) Implements QDVUserAPI.IMacroOwner.RunCompiledNormalMacroWithRecompile
        Dim executionError As MacroExecutionError = e
        OnOwnerThread(Sub() macroOwner.RunCompiledNormalMacroWithRecompile(macroNameOrPath, executionError, context))
        e = executionError
    End Sub

    Public Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext Implements QDVUserAPI.IMacroOwner.GetContextForUserMacros
        ' The context returned is the kind the Run members take as their context argument.
        Return OnOwnerThread(Function() macroOwner.GetContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro))
    End Function

    Public Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean) Implements QDVUserAPI.IMacroOwner.OnAfterMiniMacroExecute
        OnOwnerThread(Sub() macroOwner.OnAfterMiniMacroExecute(executionSucceeded, forEvents))
    End Sub

    Public Function GetMiniMacrosFieldsList() As Dictionary(Of String, QDVUserAPI.MiniMacroPreprocessor.FieldAssociatedType) Implements QDVUserAPI.IMacroOwner.GetMiniMacrosFieldsList
        Return OnOwnerThread(Function() macroOwner.GetMiniMacrosFieldsList())
    End Function

    Public Function GetGlobalVariablesList() As Dictionary(Of String, QDVUserAPI.GlobalVariableInfo) Implements QDVUserAPI.IMacroOwner.GetGlobalVariablesList
        Return OnOwnerThread(Function() macroOwner.GetGlobalVariablesList())
    End Function

    Public Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean,
                                                 FieldList As Dictionary(Of String, QDVUserAPI.MiniMacroPreprocessor.FieldAssociatedType),
                                                 GlobalVariables As Dictionary(Of String, QDVUserAPI.GlobalVariableInfo)) Implements QDVUserAPI.IMacroOwner.GetMiniMacroDeclarationAndEndCode
        ' DeclarationCode and EndCode are read as well as written. Their current text goes into
        ' the locals, and the text the wrapped owner leaves there replaces the caller's.
        Dim declaration As String = DeclarationCode
        Dim ending As String = EndCode
        OnOwnerThread(Sub() macroOwner.GetMiniMacroDeclarationAndEndCode(declaration, ending, ForEventsMacro, FieldList, GlobalVariables))
        DeclarationCode = declaration
        EndCode = ending
    End Sub

    Public Sub SpeedUpMiniMacroCode(macroCode As System.Text.StringBuilder, declarationCode As System.Text.StringBuilder, endCode As System.Text.StringBuilder) Implements QDVUserAPI.IMacroOwner.SpeedUpMiniMacroCode
        ' The builders are not ByRef, so no write-back is needed. They are handed to the wrapped
        ' owner exactly as received.
        OnOwnerThread(Sub() macroOwner.SpeedUpMiniMacroCode(macroCode, declarationCode, endCode))
    End Sub

    Public ReadOnly Property ExecutionContextProvider As QDVUserAPI.IExecutionContextProvider Implements QDVUserAPI.IMacroOwner.ExecutionContextProvider
        Get
            ' Property reads also go through OnOwnerThread. Each get asks the wrapped owner again
            ' rather than returning a stored value, so two reads can differ.
            Return OnOwnerThread(Function() macroOwner.ExecutionContextProvider)
        End Get
    End Property

    Public Property AvoidLoadingEventsMacro As Boolean Implements QDVUserAPI.IMacroOwner.AvoidLoadingEventsMacro
        Get
            Return OnOwnerThread(Function() macroOwner.AvoidLoadingEventsMacro)
        End Get
        Set(value As Boolean)
            ' Inside a Sub lambda, = is an assignment to the wrapped owner's property. In a
            ' Function lambda it would be a comparison, and the value would never be set.
            OnOwnerThread(Sub() macroOwner.AvoidLoadingEventsMacro = value)
        End Set
    End Property

    Public ReadOnly Property ChangedFieldsCount As Integer Implements QDVUserAPI.IMacroOwner.ChangedFieldsCount
        Get
            ' This is read afresh from the wrapped owner on each get, like
            ' ChangedGlobalVariablesCount below.
            Return OnOwnerThread(Function() macroOwner.ChangedFieldsCount)
        End Get
    End Property

    Public ReadOnly Property ChangedGlobalVariablesCount As Integer Implements QDVUserAPI.IMacroOwner.ChangedGlobalVariablesCount
        Get
            Return OnOwnerThread(Function() macroOwner.ChangedGlobalVariablesCount)
        End Get
    End Property

    Public ReadOnly Property Anomalies As Dictionary(Of String, String) Implements QDVUserAPI.IMacroOwner.Anomalies
        Get
            Return OnOwnerThread(Function() macroOwner.Anomalies)
        End Get
    End Property

    Public ReadOnly Property MiniMacroProcessor As QDVUserAPI.MiniMacroPreprocessor Implements QDVUserAPI.IMacroOwner.MiniMacroProcessor
        Get
            Return OnOwnerThread(Function() macroOwner.MiniMacroProcessor)
        End Get
    End Property

    Public Function CompileNormalMacro(macro As Ixdaza.Macro.QdvMacro, compileOptions As Ixdaza.DynamicCompilation.CompileOptions, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object Implements QDVUserAPI.IMacroOwner.CompileNormalMacro
        ' Only compilerErrors and ErrorMetWhileCompiling are ByRef here. macro and compileOptions
        ' go in unchanged, and AvoidLicenseMessage is False when omitted.
        Dim errors As CompilerErrorCollection = compilerErrors
        Dim errorMet As Boolean = ErrorMetWhileCompiling
        Dim result As Object = OnOwnerThread(Function() macroOwner.CompileNormalMacro(macro, compileOptions, errors, errorMet, AvoidLicenseMessage))
        compilerErrors = errors
        ErrorMetWhileCompiling = errorMet
        Return result
    End Function

    Public Sub ConvertAllMacrosToEstimateFileVersion(estimateFileVersion As Decimal) Implements QDVUserAPI.IMacroOwner.ConvertAllMacrosToEstimateFileVersion
        ' estimateFileVersion is captured by value, and the call returns nothing to copy back.
        OnOwnerThread(Sub() macroOwner.ConvertAllMacrosToEstimateFileVersion(estimateFileVersion))
    End Sub

End Class
