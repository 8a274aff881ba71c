Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
''' <summary>
''' Inherits IMacroContainer, so implementers must also satisfy that contract.
''' </summary>
Public Interface IMacroOwner
    Inherits IMacroContainer

    ''' <summary>
    ''' Ticks to report the progress of an execution.
    ''' </summary>
    ''' <param name="currentTick">The current progress value.</param>
    ''' <param name="maxTick">The maximum value.</param>
    ''' <param name="exitRequested">Set to request that the execution be aborted.</param>
    Event ExecutionProgressTick(currentTick As [Decimal], maxTick As Integer, ByRef exitRequested As Boolean)

    ''' <summary>
    ''' MessageStack and compilerErrors are ByRef, so the implementation may replace the
    ''' caller's array and collection, not just fill them.
    ''' </summary>
    Function CompileAndRunNormalMacro(MacroName As String,
                                      macroFolder As String,
                                      FilesToCompile() As String,
                                      MacroID As String,
                                      MacroLanguage As String,
                                      ByRef MessageStack() As String,
                                      CalledFromForeignMacroOwner As Boolean,
                                      PathToDLL As String,
                                      JustCompile As Boolean,
                                      LinkedLibraries As Dictionary(Of String, String),
                                      compileOptions As Ixdaza.DynamicCompilation.CompileOptions,
                                      ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection,
                                      Optional ByRef ErrorMetWhileCompiling As Boolean = False,
                                      Optional AvoidLicenseMessage As Boolean = False) As Object

    ''' <summary>
    ''' Compiles from the CodeText string, not from files; scope and inclusion flags travel with
    ''' the code.
    ''' </summary>
    Function CompileAndRunMiniMacro(MacroName As String,
                                    SelectedScope As String,
                                    CodeText As String,
                                    MacroID As String,
                                    ByRef MessageStack() As String,
                                    IncludeDbOfEstimate As Boolean,
                                    IncludeOverheadMinute As Boolean,
                                    DLLFullPath As String,
                                    ForEvents As Boolean,
                                    EventName As String,
                                    ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection,
                                    Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object

    'this method must return false if the event could not be run. If the macro was properly run (even if it had errors), the method must return true
    Function RunEventsMacro(eventName As String, context As Ixdaza.UserApi.ICommonCallingContext) As Boolean

    ''' <summary>
    ''' WasCanceled is ByRef and separate from the returned MacroExecutionResult, so a cancel is
    ''' reported even when the result is OK.
    ''' </summary>
    Function RunCompiledNormalOrMiniMacro(
        FullPathToDLL As String,
        SelectedScope As String,
        IncludeDbOfEstimate As Boolean,
        IncludeOverheadMinute As Boolean,
        ForMicroLanguage As Boolean,
        EventIdentifier As String,
        ByRef WasCanceled As Boolean,
        ByRef MessageStack() As String,
        context As ICommonCallingContext,
        RefreshMacroOwnerFirst As Boolean,
        PostMessageWhenNeedRecompilation As Boolean
        ) As MacroExecutionResult

    ''' <summary>
    ''' Sub with no return value, so failures can only come back through the ByRef e.
    ''' </summary>
    Sub RunCompiledNormalMacroOrRequestWithRecompile(
        macroNameOrPath As String,
        wbsScope As String,
        includeDbOfEstimate As Boolean,
        includeOverheadMinute As Boolean,
        ByRef e As Ixdaza.UserApi.MacroExecutionError,
        forMiniRequest As Boolean,
        ByRef messageStack() As String,
        context As ICommonCallingContext,
        RefreshMacroOwnerFirst As Boolean
        )

    ''' <summary>
    ''' MessageStack is ByVal here, unlike the compile methods, so a replacement array never
    ''' reaches the caller.
    ''' </summary>
    Function RunCompiledNormalMacro(FullPathToDLL As String, MessageStack() As String, context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult
    Sub RunCompiledNormalMacroWithRecompile(macroNameOrPath As String, ByRef e As Ixdaza.UserApi.MacroExecutionError, context As ICommonCallingContext)

    Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext
    'This is essential to finalize minimacro
    Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean)

    ''' <summary>
    ''' Return a list of fields which will be used in mini macros, where the
    ''' keys will be the same fields but without any appendix.
    ''' </summary>
    Function GetMiniMacrosFieldsList() As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)

    Function GetGlobalVariablesList() As Dictionary(Of String, GlobalVariableInfo)

    ''' <summary>
    ''' Both code strings are ByRef outputs. The two dictionaries have the types returned by
    ''' GetMiniMacrosFieldsList and GetGlobalVariablesList.
    ''' </summary>
    Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean, FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), GlobalVariables As Dictionary(Of String, GlobalVariableInfo))

    ''' <summary>
    ''' Returns nothing, so any result must be written into the three StringBuilders passed in.
    ''' </summary>
    Sub SpeedUpMiniMacroCode(macroCode As System.Text.StringBuilder, declarationCode As System.Text.StringBuilder, endCode As System.Text.StringBuilder)

    ''' <summary>
    ''' What runs the macros: calling contexts, cancelling, the proxy of the user API.
    ''' </summary>
    ReadOnly Property ExecutionContextProvider As IExecutionContextProvider

    ''' <summary>
    ''' True once the events macro has been extracted and run in this edit session, so that later
    ''' events run its dll directly; set False to have it extracted again.
    ''' </summary>
    Property AvoidLoadingEventsMacro As Boolean

    ''' <summary>
    ''' Fields and global variables written by the last macro run, and the anomalies it reported.
    ''' </summary>
    ReadOnly Property ChangedFieldsCount As Integer
    ReadOnly Property ChangedGlobalVariablesCount As Integer
    ReadOnly Property Anomalies As Dictionary(Of String, String)

    ''' <summary>
    ''' Converts the mini-macro language of this owner into VB code.
    ''' </summary>
    ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor

    ''' <summary>
    ''' Compiles a normal macro extracted from its package into its dll without running it.
    ''' </summary>
    Function CompileNormalMacro(macro As QdvMacro, compileOptions As Ixdaza.DynamicCompilation.CompileOptions, ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object

    ''' <summary>
    ''' Rewrites every macro of the owner for an estimate file of an older version.
    ''' </summary>
    Sub ConvertAllMacrosToEstimateFileVersion(estimateFileVersion As Decimal)

End Interface

''' <summary>
''' Values are explicit, so NeedsRecompilation stays 9 and inserting a member will not shift it.
''' </summary>
Public Enum MacroExecutionResult As Integer
    OK = 0
    [Error] = 1
    NeedsRecompilation = 9
End Enum
