' Defines the contract every macro owner (an estimate, a database or another container) must meet,
' plus enums for container kind, user API version and macro language. Macros are addressed by ID:
' callers list, check, fetch to a path, save from a path, rename and remove them. Compilation
' returns an Object and reports problems through a ByRef CompilerErrorCollection and an optional
' ByRef flag. Recompiling defaults to FixReferences combined with SilentOnCompilerErrors.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports QDAPI
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.UserApi

Public Enum MacroContainerKinds
    Estimate
    QdvEstimate
    SetsDb
    ArticlesDb
    ManagementDb
    Other
    ' Names the macro owners use for the same kinds.
    SetDatabase = SetsDb
    ArticleDatabase = ArticlesDb
    ManagementDatabase = ManagementDb
    ''' <summary>
    ''' A second alias of ManagementDb, so three names share value 4.
    ''' </summary>
    MacroIsInManagementDB = ManagementDb
End Enum

Public Interface IMacroContainer
    Inherits IMacroContainerMinimal

    ReadOnly Property QdvApi As QDAPI.Common
    ReadOnly Property [Object] As Object
    ReadOnly Property Kind As MacroContainerKinds
    Property IsDirty As Boolean
    ReadOnly Property Name As String
    ReadOnly Property FullName As String
    ReadOnly Property DefaultStartupCodeVb As String 'VB.Net
    ReadOnly Property DefaultStartupCodeCsharp As String 'C#
    Function GetAllMacros() As Dictionary(Of String, String) 'MacroID, MacroName
    Function MacroExists(macroID As String) As Boolean
    Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True)
    Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "")
    Sub RenameMacro(macroID As String, newMacroName As String)
    Sub RemoveMacro(macroID As String)
    Function IsMacroEditableInQdv(macroName As String, macroID As String) As Boolean
    ''' <summary>
    ''' The language arrives as a String, not the MacroLanguage enum. Callers must pass variables to
    ''' see ErrorMetWhileCompiling.
    ''' </summary>
    Function CompileMacro(MacroName As String, macroFolder As String, FilesToCompile As String(),
                          MacroID As String, MacroLanguage As String, PathToDLL As String,
                          LinkedLibraries As Dictionary(Of String, String),
                          compileOptions As CompileOptions,
                          ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object
    ''' <summary>
    ''' Takes source text directly instead of files in a folder. ForEvents separates the events
    ''' macro from ordinary ones.
    ''' </summary>
    Function CompileMacroForMiniEditor(MacroName As String, CodeText As String, MacroID As String, DLLFullPath As String, ForEvents As Boolean, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object
    ''' <param name="MacroName">Null if macro button</param>
    ''' <param name="IsTheEventsMacro">True when macro is called with RunMacro(-1) (does only exist for button macros)</param>
    Function RecompileMacro(FullPathToZipFile As String, MacroName As String, MacroID As String, FullPathToDLL As String, IsAMiniMacro As Boolean, IsTheEventsMacro As Boolean, TempZipFileName As String, Optional compileOptions As CompileOptions = CompileOptions.FixReferences Or CompileOptions.SilentOnCompilerErrors) As Integer
    Function StoreRecompiledMacro(ZipFileToStore As String, CompleteMacroID As String, MacroName As String) As Integer
    ''' <summary>
    ''' Displays a message telling that this macro cannot be recompiled
    ''' </summary>
    Sub ShowCannotRecompileMessage(name As String, ForMiniLanguage As Boolean, context As ICommonCallingContext)
    ''' <summary>
    ''' This overload is chosen over Object.Equals only when the argument's static type is
    ''' IMacroContainer.
    ''' </summary>
    Function Equals(obj As IMacroContainer) As Boolean
    ''' <summary>
    ''' forEvents picks which verb list applies, matching the ForEvents split used when compiling.
    ''' </summary>
    Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String)
    Function GetAllowedEvents() As IList(Of String)

    ''' <summary>
    ''' Button macros: replace a macro button
    ''' </summary>
    Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros)
End Interface

Public Enum UserApiVersion
    Api1
    Api2
End Enum

''' <summary>
''' VbNet is 0 and Csharp is 1.
''' </summary>
Public Enum MacroLanguage
    VbNet
    Csharp
End Enum
