' Lets macros stored in a management database be listed, saved, renamed, removed, compiled and
' run, by adapting MacroOwnerBase to that database. Storage calls go straight to the underlying
' DB_API object captured in the constructor. Compilation goes through DynamicCompiler and
' execution through DynamicAssemblies. The three run paths (compile-and-run of a full macro,
' compile-and-run of a mini macro, and running an already compiled DLL) share the silent message
' stack, the global error message and the PreventEstimatesDowngradeOrUpgrade flag.
' CompileAndRunNormalMacro and RunCompiledNormalOrMiniMacro also share executionNestingLevel, so
' the before/after execution hooks fire once, around the outermost run only. Template and
' generated code must keep the QDV_Macro.Startup type and an EntryMethod whose parameters match
' the argument arrays built here.
Imports System.CodeDom.Compiler
Imports System.DirectoryServices.AccountManagement
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro
Imports Ixdaza.UserApi

Friend Class ManagementDatabaseMacroOwner

    Inherits MacroOwnerBase

    ''' <summary>
    ''' The database object passed as the first macro argument and exposed by Object; its
    ''' UnderlyingManagementDB is cached in the next field because every storage call goes to that.
    ''' </summary>
    Private managementDb As ManagementDatabase
    Private underlyingManagementDB As Database_Management_API.DB_API
    ''' <summary>
    ''' Depth of nested macro runs through this owner, shared by CompileAndRunNormalMacro and
    ''' RunCompiledNormalOrMiniMacro; each raises it inside a Try and lowers it in the matching
    ''' Finally, so a macro that starts another macro through this same owner sees 2 and the
    ''' before/after hooks do not fire again.
    ''' </summary>
    Private executionNestingLevel As Integer = 0

    ''' <summary>
    ''' One preprocessor per owner, created with the instance and handed out unchanged by
    ''' MiniMacroProcessor.
    ''' </summary>
    Private _MiniMacroProcessor As New ManagementDatabaseMiniMacroPreprocessor
    Public Overrides ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor
        Get
            Return _MiniMacroProcessor
        End Get
    End Property

    ''' <summary>
    ''' VB template for new macros; {0} in the class line is the slot for the class name, and its
    ''' EntryMethod declaration must stay in step with vbMinimumSignature, the signature the
    ''' compiler is told to require. Context.MustCancel in the catch block reaches the context
    ''' parameter because VB identifiers are case-insensitive.
    ''' </summary>
    Private _DefaultStartupCodeVb As String = "Imports Ixdaza.UserApi" & vbCrLf &
        "Imports Ixdaza.UserApi.ManagementDatabase" & vbCrLf &
        "Imports System" & vbCrLf &
        "Imports System.IO" & vbCrLf &
        "Imports System.Windows.Forms" & vbCrLf &
        "Imports Microsoft.VisualBasic" & vbCrLf &
        "Imports System.Collections.Generic" & vbCrLf &
        "Imports SpreadsheetGear" & vbCrLf &
        "Imports SpreadsheetGear.Advanced.Cells" & vbCrLf &
        vbCrLf &
        "'YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
        "Namespace QDV_Macro" & vbCrLf & vbCrLf &
        vbTab & "'DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
        vbTab & "'YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & vbCrLf &
        vbTab & "Public Class {0}" & vbCrLf & vbCrLf &
        vbTab & vbTab & "' DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
        vbTab & vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & vbCrLf &
        vbTab & vbTab & "''' <param name=""managementDb"">The calling management database. When the macro is not attached to a" & vbCrLf &
        vbTab & vbTab & "''' management database, this parameter is set to <see langword=""null""/></param>" & vbCrLf &
        vbTab & vbTab & "''' <param name=""context"">The calling context containing additional information.</param>" & vbCrLf &
        vbTab & vbTab & "Public Shared Sub EntryMethod(ByVal managementDb As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase, ByVal context as Ixdaza.UserApi.IManagementDbCallingContext)" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "Try 'This is recommended to catch all errors to deliver proper error messages" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "'This is the entry point of your macro" & vbCrLf &
        vbTab & vbTab & vbTab & "'You can add your code here below..." & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"")" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "Catch GeneralError As Exception 'Catches all error to get proper message" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error)" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "Context.MustCancel = True 'Cancel the event if it is called through an event" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "End Try" & vbCrLf & vbCrLf &
        vbTab & vbTab & "End Sub" & vbCrLf & vbCrLf &
        vbTab & "End Class" & vbCrLf & vbCrLf &
        "End Namespace" & vbCrLf

    ''' <summary>
    ''' C# counterpart of the VB template; besides the {0} slot it holds literal braces for the
    ''' namespace, class and blocks, and its EntryMethod declaration mirrors csMinimumSignature.
    ''' </summary>
    Private _DefaultStartupCodeCsharp As String = "using System;" & vbCrLf &
        "using System.Collections.Generic;" & vbCrLf &
        "using System.Text;" & vbCrLf &
        "using Ixdaza.UserApi;" & vbCrLf &
        "using Ixdaza.UserApi.ManagementDatabase;" & vbCrLf &
        "using System.Windows.Forms;" & vbCrLf & vbCrLf &
        "// YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
        "namespace QDV_Macro" & vbCrLf &
        vbTab & "{" & vbCrLf &
        vbTab & "// DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
        vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & "public class {0} {" & vbCrLf & vbCrLf &
        vbTab & vbTab & "// DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
        vbTab & vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & vbCrLf &
        vbTab & vbTab & "/// <param name=""managementDb"">The calling management database. When the macro is not attached to a" & vbCrLf &
        vbTab & vbTab & "/// management database, this parameter is set to <see langword=""null""/></param>" & vbCrLf &
        vbTab & vbTab & "/// <param name=""context"">The calling context containing additional information.</param>" & vbCrLf &
        vbTab & vbTab & "[STAThread]" & vbCrLf &
        vbTab & vbTab & "public static void EntryMethod(Ixdaza.UserApi.ManagementDatabase.IManagementDatabase managementDb, Ixdaza.UserApi.IManagementDbCallingContext context)" & vbCrLf &
        vbTab & vbTab & "{" & vbCrLf &
        vbTab & vbTab & vbTab & "try {" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "//Above Try statement is recommended to catch all errors to deliver proper error messages" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "// This is the entry point of your macro" & vbCrLf &
        vbTab & vbTab & vbTab & "// You can add your code here below..." & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"");" & vbCrLf & vbCrLf &
        vbTab & vbTab & vbTab & "}" & vbCrLf &
        vbTab & vbTab & vbTab & "catch (Exception GeneralError) {" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "// Catches all error to get proper message" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error);" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "context.MustCancel = true;" & vbCrLf &
        vbTab & vbTab & vbTab & "}" & vbCrLf &
        vbTab & vbTab & "}" & vbCrLf &
        vbTab & "}" & vbCrLf & "}" & vbCrLf

    ''' <summary>
    ''' Returns the startup code for the macro language associated with this instance.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultStartupCodeVb As String
        Get
            ' The raw field is never returned directly, only the result of
            ' EscapeStartupCodeStringForFormat, and the same holds for the C# property below.
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeVb)
        End Get
    End Property

    ''' <summary>
    ''' Returns the startup code for the macro language associated with this instance.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultStartupCodeCsharp As String
        Get
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeCsharp)
        End Get
    End Property

    ''' <summary>
    ''' Constructor, it takes as parameter the management database from which the macros are kept
    ''' </summary>
    ''' <param name="managementDb">Management database from which the macros are attached</param>
    ''' <param name="callingContextProvider">The additional calling information.</param>
    Public Sub New(ByVal managementDb As ManagementDatabase, ByVal qdvApi As QDAPI.Common, ByVal callingContextProvider As IExecutionContextProvider)
        MyBase.New(qdvApi, callingContextProvider)
        Me.managementDb = managementDb
        ' managementDb must not be Nothing, because its UnderlyingManagementDB is read at once;
        ' both names are fixed here, so later connection changes do not show up in Name or
        ' FullName.
        underlyingManagementDB = managementDb.UnderlyingManagementDB
        ' FullName comes from the connection's database and Name from the connection manager;
        ' Equals falls back on FullName when compared with other container kinds.
        _FullName = underlyingManagementDB.Connection.Database
        _Name = underlyingManagementDB.ConnectionManager.DatabaseName
    End Sub


#Region "MacroOwnerBase functions/routines"

    Private _FullName As String
    Public Overrides ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property

    ''' <summary>
    ''' Dirty state is not kept here; reads and writes go straight to the underlying database
    ''' object.
    ''' </summary>
    Public Overrides Property IsDirty As Boolean
        Get
            Return underlyingManagementDB.IsDirty
        End Get
        Set(value As Boolean)
            underlyingManagementDB.IsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the stored macro with this ID to savingLocation, with replace (True by default)
    ''' passed through unchanged.
    ''' </summary>
    Public Overrides Sub GetMacroZipFile(macroID As String, savingLocation As String, Optional replace As Boolean = True)
        underlyingManagementDB.GetMacro(macroID, savingLocation, replace)
    End Sub

    Public Overrides ReadOnly Property Kind As MacroContainerKinds
        Get
            Return MacroContainerKinds.ManagementDatabase
        End Get
    End Property

    Public Overrides Sub RemoveMacro(macroID As String)
        underlyingManagementDB.RemoveMacro(macroID)
    End Sub

    Public Overrides Sub RenameMacro(macroID As String, newMacroName As String)
        underlyingManagementDB.RenameMacro(macroID, newMacroName)
    End Sub

    Private _Name As String
    Public Overrides ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Gives out the same database object that macros receive as their first argument.
    ''' </summary>
    Public Overrides ReadOnly Property [Object] As Object
        Get
            Return managementDb
        End Get
    End Property

    ''' <summary>
    ''' No user is tied to this owner, so callers always get Nothing here.
    ''' </summary>
    Public Overrides ReadOnly Property UserID As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Stores the zip at sourceLocation under macroID; an empty displayName is passed on as is.
    ''' </summary>
    Public Overrides Sub SaveMacroFromZipFile(macroID As String, sourceLocation As String, Optional displayName As String = "")
        underlyingManagementDB.SaveMacro(macroID, sourceLocation, displayName)
    End Sub

    Public Overrides Function CompileAndRunNormalMacro(MacroName As String, macroFolder As String, FilesToCompile() As String, MacroID As String, MacroLanguage As String,
        ByRef MessageStack() As String, CalledFromForeignMacroOwner As Boolean, PathToDLL As String, JustCompile As Boolean,
        LinkedLibraries As Dictionary(Of String, String), compileOptions As CompileOptions, ByRef compilerErrors As CompilerErrorCollection,
        Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object

        ' Only a top-level run clears the shared silent message stack and global error message; a
        ' call from another owner's macro, or one made while a macro is already on the executing
        ' stack, keeps the messages gathered so far.
        If Not CalledFromForeignMacroOwner AndAlso ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            ErrorHandling.EmptySilentMessageStack()
            ErrorHandling.EmptyGlobalErrorMessage()
        End If

        Dim contextOfTheMacro As ICommonCallingContext
        ' These signatures are handed to the compiler as the entry method a macro must declare;
        ' they match EntryMethod in both startup templates and the two-element argument array
        ' built below.
        Dim vbMinimumSignature As String =
            "Public Shared Sub EntryMethod(ByVal managementDb As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase, ByVal context as Ixdaza.UserApi.IManagementDbCallingContext)"
        Dim csMinimumSignature As String =
            "public static void EntryMethod(Ixdaza.UserApi.ManagementDatabase.IManagementDatabase managementDb, Ixdaza.UserApi.IManagementDbCallingContext context)"

        Dim macroCompiler As New DynamicCompiler(QdvApi)
        Dim cr = macroCompiler.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage, PathToDLL, LinkedLibraries,
            vbMinimumSignature, csMinimumSignature, compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)
        ' compilerErrors is filled even when compilation fails, so callers can show the errors
        ' after a Nothing result.
        compilerErrors = macroCompiler.CompilerErrors

        ' A missing result or any compile error ends here with Nothing; with JustCompile set the
        ' method also returns Nothing, since nothing is executed.
        If Not cr Is Nothing AndAlso cr.Errors.Count = 0 Then
            Dim returnedOrAssignedObject As Object = Nothing
            If Not JustCompile Then
                Try
                    ' Raised inside the Try so the Finally lowers it again whether the run
                    ' succeeds, returns early or throws.
                    executionNestingLevel += 1

                    ' The compiled assembly must expose this type and method, so the run fails
                    ' unless the generated class in QDV_Macro is named Startup.
                    Dim macroType As String = "QDV_Macro.Startup"
                    Dim macroEntryMethod As String = "EntryMethod"

                    Dim macroAssembly As Reflection.Assembly = cr.CompiledAssembly
                    If (ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0) Then
                        ErrorHandling.EmptySilentMessageStack()
                    End If
                    ' Held True only while the macro runs; it is cleared right after the run and
                    ' again in Finally, so an exception cannot leave it set.
                    QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = True

                    ' Two slots, matching EntryMethod(managementDb, context).
                    Dim macroCallingParameters() As Object = New Object(1) {}
                    If Not CalledFromForeignMacroOwner Then
                        ' Calling directly from QDV
                        Dim contextForNormalMacroExecution = GetContextForUserMacros("Called_From_Compiler", False, False)
                        contextForNormalMacroExecution.MustCancel = False
                        contextForNormalMacroExecution.UserDefinedObject = Nothing
                        macroCallingParameters(0) = managementDb
                        macroCallingParameters(1) = contextForNormalMacroExecution
                        contextOfTheMacro = contextForNormalMacroExecution
                    Else

                        ' Calling from foreign macro language macro
                        Dim context = New QDVAPIFunctions.CallingContext(ExecutionContextProvider.QdvProxy.QdvManager)
                        context.MustCancel = False
                        context.UserDefinedObject = Nothing
                        context.CallingEventName = ""
                        context.IsFromEventMacro = False
                        context.IsForeignMacro = True
                        macroCallingParameters(0) = Nothing
                        macroCallingParameters(1) = context
                        contextOfTheMacro = context
                    End If

                    ' Only the outermost run notifies the provider; for example, a nested call
                    ' made while this owner is already running a macro sees 2 here and skips the
                    ' hook.
                    If executionNestingLevel = 1 Then
                        ExecutionContextProvider.OnBeforeMacroExecute(contextOfTheMacro)
                    End If

                    Dim macroRunner = New DynamicAssemblies(ExecutionContextProvider)
                    ' Whatever RunCompiledMacro returns becomes the method's result unless a
                    ' global error message is found afterwards.
                    returnedOrAssignedObject =
                        macroRunner.RunCompiledMacro(macroAssembly, macroType, macroEntryMethod, macroCallingParameters, DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)
                    QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False

                    ' Silent messages from the run are copied out before the global error check,
                    ' so the caller gets them even when Nothing is returned.
                    MessageStack = ErrorHandling.GetSilentMessageStack()
                    Dim errMessage As String = ErrorHandling.GetGlobalErrorMessage
                    ' A non-empty global error message is shown and turns the result into Nothing;
                    ' the Finally below still runs before the return.
                    If Not errMessage = "" Then
                        QDAPI.Common.MsgBox(errMessage, MsgBoxStyle.Exclamation)
                        Return Nothing
                    End If
                Catch ex As Exception
                    Dim errorMessage = ex.Message
                    ' The inner exception's message is used when it is non-empty, so a wrapped
                    ' error reports its cause; after this block the method returns Nothing unless
                    ' the run had already produced a result.
                    If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message <> "" Then errorMessage = ex.InnerException.Message
                    QDAPI.Common.MsgBox(My.Resources.CannotCompileOrRun & vbCrLf & vbCrLf & errorMessage, MsgBoxStyle.Exclamation)
                Finally
                    QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False
                    ' Mirrors the check before the run, so the after-hook fires once for the
                    ' outermost run; it has to come before the counter is lowered.
                    If executionNestingLevel = 1 Then
                        ExecutionContextProvider.OnAfterMacroExecute(contextOfTheMacro)
                    End If
                    executionNestingLevel -= 1
                End Try
            End If
            Return returnedOrAssignedObject
        End If
        Return Nothing
    End Function

    Public Overrides Function CompileAndRunMiniMacro(MacroName As String, SelectedScope As String, CodeText As String, MacroID As String,
        ByRef MessageStack() As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, DLLFullPath As String, ForEvents As Boolean,
        EventName As String, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object

        Dim executionResult As Object = Nothing
        Try
            ' As in the other run paths, the silent message stack is cleared only when no macro is
            ' currently executing.
            If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
                ErrorHandling.EmptySilentMessageStack()
            End If

            Dim macroParameters As Object()
            ' A plain mini macro receives just the database; an event mini macro receives the
            ' database, the event name, a False canceled flag and a context, the four parameters
            ' of the EntryMethod built by GetMiniMacroDeclarationAndEndCode.
            If Not ForEvents Then
                macroParameters = New Object() {managementDb}
            Else
                Dim contextForEventMacro As ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
                contextForEventMacro.MustCancel = False
                contextForEventMacro.UserDefinedObject = Nothing
                macroParameters = New Object() {managementDb, EventName, False, contextForEventMacro}
            End If

            Dim cr As CompilerResults = Nothing
            Dim macroCompiler As New DynamicCompiler(QdvApi)
            cr = macroCompiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
            compilerErrors = macroCompiler.CompilerErrors

            ' Execution happens only when no DLL path was given and compilation produced no
            ' errors; with a DLL path the call only compiles, and the result stays Nothing.
            If DLLFullPath.Length = 0 AndAlso cr.Errors.Count = 0 Then 'There is no compiled DLL file yet...
                Dim macroRunner As New DynamicAssemblies(ExecutionContextProvider)

                ' The progress handler is attached only for this run and removed in Finally, so
                ' the runner keeps no reference to this owner afterwards.
                AddHandler macroRunner.ExecutionProgressTick, AddressOf TickHandler
                Try
                    executionResult = macroRunner.RunCompiledMiniMacro(cr.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", macroParameters, ForEvents, False)
                Finally
                    RemoveHandler macroRunner.ExecutionProgressTick, AddressOf TickHandler
                End Try
            End If
            MessageStack = ErrorHandling.GetSilentMessageStack()

            Return executionResult
        Catch ex As Exception
            MessageStack = ErrorHandling.GetSilentMessageStack()
        End Try
        Return executionResult
    End Function

    Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
        Return underlyingManagementDB.GetAllMacros
    End Function

    Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean,
        isForeignMacro As Boolean) As ICommonCallingContext
        Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
    End Function

    Public Overrides Function MacroExists(macroID As String) As Boolean
        Return underlyingManagementDB.MacroExists(macroID)
    End Function

    Public Overrides Function RunCompiledNormalOrMiniMacro(FullPathToDLL As String, SelectedScope As String, IncludeDbOfEstimate As Boolean,
        IncludeOverheadMinute As Boolean, ForMicroLanguage As Boolean, EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String,
        context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult

        Dim missingReferenceToAssemblyName = False
        ' Loading may report a missing reference to an assembly name; NeedsRecompilation is
        ' returned before anything runs only when the referenced assemblies also fail the check.
        Dim macroAssembly As Reflection.Assembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, missingReferenceToAssemblyName)
        If missingReferenceToAssemblyName AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(macroAssembly) Then
            Return MacroExecutionResult.NeedsRecompilation
        End If

        If (ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0) Then
            ErrorHandling.EmptySilentMessageStack()
        End If

        ' Set before the Try, but the Try's Finally resets it, so every path after this point
        ' clears it again.
        QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = True
        Try
            executionNestingLevel += 1
            ' The before-hook runs only at the outermost level, using the counter shared with
            ' CompileAndRunNormalMacro.
            If executionNestingLevel = 1 Then
                ExecutionContextProvider.OnBeforeMacroExecute(context)
            End If
            Dim macroType As String = "QDV_Macro.Startup"
            Dim macroEntryMethod As String = "EntryMethod"

            Dim macroCallingParameters() As Object
            Dim macroKind = DynamicAssemblies.MacroKind.Unknown
            ' Three argument shapes: a normal macro gets the database and context; an event macro
            ' gets the database, the event identifier, the current WasCanceled value and context;
            ' a micro-language request gets the database, scope and the two include flags. TryCast
            ' yields Nothing when context does not implement IManagementDbCallingContext.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    macroCallingParameters = New Object() {managementDb, TryCast(context, IManagementDbCallingContext)}
                    macroKind = DynamicAssemblies.MacroKind.NormalMacro
                Else
                    macroCallingParameters = New Object() {managementDb, EventIdentifier, WasCanceled, TryCast(context, IManagementDbCallingContext)}
                    macroKind = DynamicAssemblies.MacroKind.EventMacro
                End If
            Else
                macroCallingParameters = New Object() {managementDb, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute}
                macroKind = DynamicAssemblies.MacroKind.Request
            End If

            Dim macroRunner = New DynamicAssemblies(ExecutionContextProvider)
            AddHandler macroRunner.ExecutionProgressTick, AddressOf TickHandler
            Try
                macroRunner.RunCompiledMacro(macroAssembly, macroType, macroEntryMethod, macroCallingParameters, macroKind, True, FullPathToDLL)
            Finally
                RemoveHandler macroRunner.ExecutionProgressTick, AddressOf TickHandler
            End Try
            ' For event macros the cancel flag is read back from slot 2 of the argument array,
            ' where the invocation writes the final value of a ByRef canceled parameter.
            If Not ForMicroLanguage AndAlso Not EventIdentifier = "" Then
                WasCanceled = CBool(macroCallingParameters(2))
            End If
            MessageStack = ErrorHandling.GetSilentMessageStack()
        Catch eex As Exception

            ' With PostMessageWhenNeedRecompilation False, a missing assembly or a changed type
            ' returns NeedsRecompilation without a message. Every other error, and every error
            ' when the flag is True, is shown and returns Error. These returns still pass through
            ' Finally.
            Dim executionErrorInfo = DynamicAssemblies.AnalyzeExecutionError(eex)
            If Not PostMessageWhenNeedRecompilation Then
                If executionErrorInfo.IsMissingAssembly Or executionErrorInfo.TypeWasChanged Then
                    Return MacroExecutionResult.NeedsRecompilation
                Else
                    QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionErrorInfo.ErrorMessage, MsgBoxStyle.Exclamation)
                    Return MacroExecutionResult.Error
                End If
            Else
                QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionErrorInfo.ErrorMessage, MsgBoxStyle.Exclamation)
                Return MacroExecutionResult.Error
            End If
        Finally
            QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False
            If executionNestingLevel = 1 Then
                ExecutionContextProvider.OnAfterMacroExecute(context)
            End If
            executionNestingLevel -= 1
        End Try

        ' After a clean run, a global error message takes precedence; otherwise a non-Nothing
        ' silent message stack also yields Error, showing only its first entry. OK comes only with
        ' no global message and MessageStack being Nothing.
        Dim errMessage As String = ErrorHandling.GetGlobalErrorMessage
        If Not errMessage = "" Then
            QDAPI.Common.MsgBox(errMessage, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
            Return MacroExecutionResult.Error
        ElseIf Not IsNothing(MessageStack) Then
            QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Return MacroExecutionResult.Error
        End If
        Return MacroExecutionResult.OK
    End Function

    ''' <summary>
    ''' Two management-database owners are equal only when they wrap the same underlying DB_API
    ''' instance; any other container kind is compared by FullName string equality.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As IMacroContainer) As Boolean
        If obj Is Nothing Then Return False
        Dim mdbObj = TryCast(obj, ManagementDatabaseMacroOwner)
        If Not mdbObj Is Nothing Then
            Return underlyingManagementDB Is mdbObj.underlyingManagementDB
        Else
            Return FullName = obj.FullName
        End If
    End Function

    Public Overrides Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean)
    End Sub

    ''' <summary>
    ''' Builds the code placed before and after the user's lines in a mini macro. DeclarationCode
    ''' ends inside ProceedWithEvents just after the start marker, and EndCode begins with the end
    ''' marker, closes that Sub and adds helpers, so the user's lines become the body of
    ''' ProceedWithEvents.
    ''' </summary>
    Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean,
        FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), GlobalVariables As Dictionary(Of String, GlobalVariableInfo))

        Dim sb1 As New System.Text.StringBuilder
        sb1.AppendLine("Imports Microsoft.VisualBasic")
        sb1.AppendLine("Imports Ixdaza.UserApi.ManagementDatabase")
        sb1.AppendLine("Imports Ixdaza.UserApi")
        sb1.AppendLine("Imports QDVUserAPI")
        sb1.AppendLine("Imports System.Windows.Forms")
        sb1.AppendLine("Imports System")
        sb1.AppendLine("Imports System.Collections.Generic")
        sb1.AppendLine()
        sb1.AppendLine("NameSpace QDV_Macro")
        sb1.AppendLine()
        sb1.AppendLine("Public Class Startup")
        sb1.AppendLine("Private Shared _RequestForExit as Boolean = False")
        sb1.AppendLine("Private Shared _ReturnedError As Ixdaza.UserApi.MacroExecutionError")

        ' EntryMethod resets the canceled flag, the global error message and both shared fields
        ' before each call, so state from a previous run does not carry over; its four parameters
        ' line up with the event argument arrays built in CompileAndRunMiniMacro and
        ' RunCompiledNormalOrMiniMacro.
        sb1.AppendLine(
            "Public Shared Sub EntryMethod(managementDB As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase, eventName as String, ByRef canceled as boolean, context as  Ixdaza.UserApi.IManagementDbCallingContext)")
        sb1.AppendLine("  canceled = False")
        sb1.AppendLine("  ErrorHandling.EmptyGlobalErrorMessage()")
        sb1.AppendLine("  _RequestForExit = False")
        sb1.AppendLine("  _ReturnedError = Nothing")
        sb1.AppendLine("  ProceedWithEvents(managementDB, eventName, canceled, context)")
        sb1.AppendLine("End Sub")
        sb1.AppendLine()
        sb1.AppendLine(
            "Private Shared Sub ProceedWithEvents(managementDB As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase, eventName as String, ByRef canceled as boolean, context as  Ixdaza.UserApi.IManagementDbCallingContext)")
        ' The error fields are cleared at the top of ProceedWithEvents, before any user line runs.
        sb1.AppendLine("  _ReturnedError.ErrorMessage = """"")
        sb1.AppendLine("  _ReturnedError.ErrorNumber = 0")
        sb1.AppendLine("'Custom lines start here")

        Dim sb2 As New System.Text.StringBuilder
        sb2.AppendLine("'Custom lines end here")
        sb2.AppendLine("End Sub")
        sb2.AppendLine()
        ' Generated helpers that read back the message and number held in _ReturnedError.
        sb2.AppendLine("Private Shared Function ReturnGlobalErrorMessage() As String")
        sb2.AppendLine("  Return _ReturnedError.ErrorMessage")
        sb2.AppendLine("End function")
        sb2.AppendLine()
        sb2.AppendLine("Private Shared Function ReturnGlobalErrorNumber() As Integer")
        sb2.AppendLine("  Return _ReturnedError.ErrorNumber")
        sb2.AppendLine("End function")
        sb2.AppendLine()
        sb2.AppendLine("Public Enum IconType")
        sb2.AppendLine("    Information = 0")
        sb2.AppendLine("    Exclamation = 1")
        sb2.AppendLine("    Critical = 2")
        sb2.AppendLine("    Question = 3")
        sb2.AppendLine("End Enum")
        sb2.AppendLine("")
        ' Maps IconType to the matching MsgBoxStyle with an empty title; any other value shows a
        ' plain MsgBox.
        sb2.AppendLine("Public Shared Sub PostMessageWithIcon(ByVal MessageToBePosted As String, Icon As IconType)")
        sb2.AppendLine("    Select Case Icon")
        sb2.AppendLine("        Case IconType.Critical")
        sb2.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Critical, """")")
        sb2.AppendLine("        Case IconType.Information")
        sb2.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Information, """")")
        sb2.AppendLine("        Case IconType.Question")
        sb2.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Question, """")")
        sb2.AppendLine("        Case IconType.Exclamation")
        sb2.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Exclamation, """")")
        sb2.AppendLine("        Case Else")
        sb2.AppendLine("            MsgBox(MessageToBePosted)")
        sb2.AppendLine("    End Select")
        sb2.AppendLine("End Sub")
        sb2.AppendLine()
        sb2.AppendLine("End Class")
        sb2.AppendLine("End Namespace")
        DeclarationCode = sb1.ToString()
        EndCode = sb2.ToString()
    End Sub

    ''' <summary>
    ''' Event mini macros get four verbs (run macro, set macro button, cancel operation, show
    ''' message), while plain ones get only the show-message verb; a new list is built on each call,
    ''' so callers may change it.
    ''' </summary>
    Public Overrides Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String)
        Dim allowedVerbs As New List(Of String)
        If forEvents Then
            allowedVerbs.Add("Mini_Verb_pRUNMACRO")
            allowedVerbs.Add("Mini_Verb_pSETMACROBUTTON")
            allowedVerbs.Add("Mini_Verb_pCANCELOPERATION")
        End If
        allowedVerbs.Add("Mini_Verb_pSHOWMESSAGE")
        Return allowedVerbs
    End Function

    Public Overrides Function GetAllowedEvents() As IList(Of String)
        ' Sixteen event names: before and after edit for estimates and rows, database open and
        ' close, and ten macro buttons. They are listed in ordinal string order, so Button_10 sits
        ' between Button_1 and Button_2. A new list is returned on each call.
        Dim events As New List(Of String) From {
            "event_On_After_Edit_Estimate",
            "event_On_After_Edit_Row",
            "event_On_Before_Edit_Estimate",
            "event_On_Before_Edit_Row",
            "event_On_Close_Database",
            "event_On_Macro_Button_1",
            "event_On_Macro_Button_10",
            "event_On_Macro_Button_2",
            "event_On_Macro_Button_3",
            "event_On_Macro_Button_4",
            "event_On_Macro_Button_5",
            "event_On_Macro_Button_6",
            "event_On_Macro_Button_7",
            "event_On_Macro_Button_8",
            "event_On_Macro_Button_9",
            "event_On_Open_Database"
        }
        Return events
    End Function

#End Region

End Class
