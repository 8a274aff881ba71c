' Acts as the macro container for a set database: it wraps a QDVSetDatabaseClass and its
' underlying GroupDatabase, hands macro storage (save, fetch, rename, remove, list, dirty flag) to
' the underlying database, and compiles or runs user macros through DynamicCompiler and
' DynamicAssemblies. Every run calls QDV_Macro.Startup.EntryMethod with an argument array whose
' shape depends on the macro kind: normal, event, mini or request. The executionNestingLevel
' counter is shared by the two normal-run paths, so the provider's before and after hooks fire
' only around the outermost run. PreventEstimatesDowngradeOrUpgrade is raised for the length of a
' run and lowered in Finally. Errors come back through ErrorHandling's silent message stack and
' global error message, and the silent stack is cleared only when no macro is already executing,
' so a nested run keeps its caller's messages.
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.CompilerServices
Imports Qdv.Common
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports QDAPI

Class QdvSetDatabaseMacroOwner : Inherits MacroOwnerBase
    ''' <summary>
    ''' Depth of runs in progress on this owner through CompileAndRunNormalMacro and
    ''' RunCompiledNormalOrMiniMacro. Each run increments it on entry and decrements it in Finally,
    ''' and only a run that sees it at 1 calls OnBeforeMacroExecute and OnAfterMacroExecute.
    ''' Example: macro A runs (level 1) and starts macro B on the same owner (level 2), so the hooks
    ''' fire once, around A only.
    ''' </summary>
    Private executionNestingLevel As Integer = 0
    ''' <summary>
    ''' The wrapper that macros receive as their setDB argument and that [Object] exposes;
    ''' underlyingSetDB below is its UnderlyingSetDB and does all the storage work.
    ''' </summary>
    Dim setDB As QDVSetDatabaseClass
    Dim underlyingSetDB As QDAPI.GroupDatabase
    Dim _FullName As String
    Dim _Name As String
    ''' <summary>
    ''' Created with the owner and returned as-is by MiniMacroProcessor, so every caller shares this
    ''' one instance.
    ''' </summary>
    Dim _MiniMacroProcessor As New QdvSetDatabaseMiniMacroPreprocessor
    ''' <summary>
    ''' Starter VB code for a new macro. The runners look up the type "QDV_Macro.Startup" and the
    ''' method "EntryMethod", so the namespace and entry signature here must stay in step with those
    ''' strings and with the signature handed to the compiler in CompileAndRunNormalMacro; {0} sits
    ''' in the class-name position.
    ''' </summary>
    Dim _DefaultStartupCodeVb As String =
"Imports Ixdaza.UserApi
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

'YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME
Namespace QDV_Macro

	'DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS
	'YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED
	'setDB is the calling set database. When the macro is not attached to a set database, setDB equals to Nothing
	Public Class {0}

		' DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD
		' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED
		' If you want your macro to be compatible with older versions – before 7.12.445,
		' you can switch to the legacy API format by removing all occurrences of the 'Ixdaza.UserApi' text in the macro
		' and by replacing the signature with this one:
		' Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)
		Public Shared Sub EntryMethod(ByVal setDB As Ixdaza.UserApi.ISetDatabase, ByVal context as Ixdaza.UserApi.ICallingContext)

			Try 'This is recommended to catch all errors to deliver proper error messages

			'This is the entry point of your macro
			'You can add your code here below...

				MessageBox.Show(""Hello World!"")

			Catch GeneralError As Exception 'Catches all error to get proper message

				MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error)

				Context.MustCancel = True 'Cancel the event if it is called through an event

			End Try

		End Sub

	End Class

End Namespace
"

    ''' <summary>
    ''' C# counterpart of the VB template, with the same namespace and EntryMethod signature;
    ''' besides {0} it holds literal braces, and both templates are exposed only after passing
    ''' through EscapeStartupCodeStringForFormat.
    ''' </summary>
    Dim _DefaultStartupCodeCsharp As String =
"using System;
using System.Collections.Generic;
using System.Text;
using Ixdaza.UserApi;
using System.Windows.Forms;

// YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME
namespace QDV_Macro
	{
	// DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS
	// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED
	//setDB is the calling set database. When the macro is not attached to a set database, setDB is null
	public class {0} {

		// DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD
		// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED
		// If you want your macro to be compatible with older versions – before 7.12.445,
		// you can switch to the legacy API format by removing all occurrences of the 'Ixdaza.UserApi' text in the macro
		// and by replacing the signature with this one:
		// public static void EntryMethod(QDVUserAPI.QdvSetDatabase setDB, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)
		[STAThread]
		public static void EntryMethod(Ixdaza.UserApi.ISetDatabase setDB, Ixdaza.UserApi.ICallingContext context)
		{
			try {

			//Above Try statement is recommended to catch all errors to deliver proper error messages

			// This is the entry point of your macro
			// You can add your code here below...

			MessageBox.Show(""Hello World!"");

			}
			catch (Exception GeneralError) {
				// Catches all error to get proper message
				MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error);
				context.MustCancel = true;
			}
		}
	}
}
"

    Public Overrides ReadOnly Property DefaultStartupCodeVb As String
        Get
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeVb)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultStartupCodeCsharp As String
        Get
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeCsharp)
        End Get
    End Property

    Public Overrides ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property

    ''' <summary>
    ''' Keeps no local state: reading or setting goes straight to the underlying database's flag.
    ''' </summary>
    Public Overrides Property IsDirty As Boolean
        Get
            Return underlyingSetDB.IsDirty
        End Get
        Set(ByVal value As Boolean)
            underlyingSetDB.IsDirty = value
        End Set
    End Property

    Public Overrides ReadOnly Property Kind As Ixdaza.Macro.MacroContainerKinds
        Get
            Return Ixdaza.Macro.MacroContainerKinds.SetDatabase
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the wrapper rather than the GroupDatabase, the same object macros get as setDB.
    ''' </summary>
    Public Overrides ReadOnly Property [Object] As Object
        Get
            Return setDB
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing; this container supplies no user ID.
    ''' </summary>
    Public Overrides ReadOnly Property UserID As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' setDB must not be Nothing and must expose UnderlyingSetDB, because both are dereferenced in
    ''' the base call before any field is set. FullName and Name are read once here and keep these
    ''' values for the owner's lifetime.
    ''' </summary>
    Sub New(ByVal setDB As QDVSetDatabaseClass, ByVal callingContextProvider As IExecutionContextProvider)
        MyBase.New(setDB.UnderlyingSetDB.QdvApi, callingContextProvider)
        Me.setDB = setDB
        underlyingSetDB = setDB.UnderlyingSetDB
        _FullName = underlyingSetDB.DatabaseInfo.FullName
        _Name = underlyingSetDB.DatabaseInfo.Name
    End Sub

    ''' <summary>
    ''' Like RemoveMacro, RenameMacro and SaveMacroFromZipFile below, passes its arguments straight
    ''' to the underlying database; replace defaults to True.
    ''' </summary>
    Public Overrides Sub GetMacroZipFile(ByVal macroID As String, ByVal savingLocation As String, Optional replace As Boolean = True)
        underlyingSetDB.GetMacro(macroID, savingLocation, replace)
    End Sub

    Public Overrides Sub RemoveMacro(ByVal macroID As String)
        underlyingSetDB.RemoveMacro(macroID)
    End Sub

    Public Overrides Sub RenameMacro(ByVal macroID As String, ByVal newMacroName As String)
        underlyingSetDB.RenameMacro(macroID, newMacroName)
    End Sub

    Public Overrides Sub SaveMacroFromZipFile(ByVal macroID As String, ByVal sourceLocation As String, Optional ByVal displayName As String = "")
        underlyingSetDB.SaveMacro(macroID, sourceLocation, displayName)
    End Sub

    ''' <summary>
    ''' Compiles a normal macro from files in macroFolder and, unless JustCompile is set, runs its
    ''' EntryMethod. Returns Nothing when compilation yields no result or any error (details are in
    ''' compilerErrors), when only compiling, or when the run raises a global error message; an
    ''' exception while running is shown in a message box and not rethrown.
    ''' </summary>
    Public Overrides Function CompileAndRunNormalMacro(ByVal MacroName As String, ByVal macroFolder As String, ByVal FilesToCompile() As String, ByVal MacroID As String, ByVal MacroLanguage As String, ByRef MessageStack() As String, ByVal CalledFromForeignMacroOwner As Boolean, ByVal PathToDLL As String, ByVal JustCompile As Boolean,
                                                       ByVal LinkedLibraries As Dictionary(Of String, String), ByVal compileOptions As Ixdaza.DynamicCompilation.CompileOptions, ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection,
                                                       Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object
        Dim returnedObj As Object = Nothing
        Dim context As ICommonCallingContext

        ' Clears the silent stack and global error only for a top-level, local call; a foreign or
        ' nested call leaves them for the caller to collect.
        If Not CalledFromForeignMacroOwner AndAlso ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            ErrorHandling.EmptySilentMessageStack()
            ErrorHandling.EmptyGlobalErrorMessage()
        End If

        'analyse version en cours du macro 
        Dim version = Ixdaza.Macro.MacroCodeAnalyser.GetUserApiVersionUsedInMacro(macroFolder, FilesToCompile, MacroLanguage)
        ' The compiler is told which EntryMethod signature to expect in each language: the
        ' interface-based one from the templates by default, replaced below by the legacy
        ' QDVUserAPI signatures when the analyser reports Api1.
        Dim signatureVb = "Public Shared Sub EntryMethod(ByVal setDB As Ixdaza.UserApi.ISetDatabase, ByVal context as Ixdaza.UserApi.ICallingContext)"
        Dim signatureCs = "public static void EntryMethod(Ixdaza.UserApi.ISetDatabase setDB, Ixdaza.UserApi.ICallingContext context)"
        If version = UserApiVersion.Api1 Then
            signatureVb = "Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)"
            signatureCs = "public static void EntryMethod(QDVUserAPI.QdvSetDatabase setDB, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)"
        End If

        Dim compiler As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)
        Dim tempResults As System.CodeDom.Compiler.CompilerResults = compiler.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage, PathToDLL, LinkedLibraries, signatureVb, signatureCs, compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)
        compilerErrors = compiler.CompilerErrors

        ' compilerErrors is already set, so callers can read the failure details from it after
        ' this Nothing.
        If tempResults Is Nothing OrElse tempResults.Errors.Count <> 0 Then
            Return Nothing
        End If

        If Not JustCompile Then
            Try
                'on lance le macro
                executionNestingLevel += 1
                ' Fixed type and method looked up in the compiled assembly, matching the namespace
                ' and method in the templates.
                Dim functionNameSpaceAndClassName As String = "QDV_Macro.Startup"
                Dim functionName As String = "EntryMethod"
                Dim dynAssember As System.Reflection.Assembly = tempResults.CompiledAssembly

                ' Checked again because the first clearing is skipped for foreign calls; a
                ' top-level foreign call still gets an empty silent stack here, though its global
                ' error message is left as is.
                If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then ErrorHandling.EmptySilentMessageStack()


                ' Raised for the whole run; it is lowered after the run and again in Finally, so
                ' an exception cannot leave it set.
                Common.PreventEstimatesDowngradeOrUpgrade = True
                Dim argsToPass() As Object = Nothing
                ' Both branches pass (setDB, context). A local call gets the provider's context
                ' labelled "Called_From_Compiler" and the wrapper as setDB; a foreign call gets a
                ' new legacy CallingContext flagged IsForeignMacro with no event name, and Nothing
                ' as setDB. MustCancel and UserDefinedObject are reset in both so the macro starts
                ' from a clean context.
                If Not CalledFromForeignMacroOwner Then
                    Dim actx As ICommonCallingContext = GetContextForUserMacros("Called_From_Compiler", False, True)
                    context = actx
                    actx.MustCancel = False
                    actx.UserDefinedObject = Nothing
                    ReDim argsToPass(1)
                    argsToPass(0) = setDB
                    argsToPass(1) = actx
                Else
                    Dim actx As QDVAPIFunctions.CallingContext = New QDVAPIFunctions.CallingContext(ExecutionContextProvider.QdvProxy.QdvManager)
                    context = actx
                    actx.MustCancel = False
                    actx.UserDefinedObject = Nothing
                    actx.CallingEventName = ""
                    actx.IsFromEventMacro = False
                    actx.IsForeignMacro = True
                    ReDim argsToPass(1)
                    argsToPass(0) = Nothing
                    argsToPass(1) = actx
                End If
                ' Only the outermost run notifies the provider; the matching OnAfterMacroExecute
                ' is in Finally under the same level test and gets the context chosen here.
                If executionNestingLevel = 1 Then ExecutionContextProvider.OnBeforeMacroExecute(context)
                Dim dynAssembliesEM As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
                returnedObj = dynAssembliesEM.RunCompiledMacro(dynAssember, functionNameSpaceAndClassName, functionName, argsToPass, DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)
                Common.PreventEstimatesDowngradeOrUpgrade = False

                ' MessageStack receives whatever piled up on the silent stack during the run. A
                ' non-empty global error message is shown and the result dropped; this Return
                ' still runs Finally, which restores the flag and the nesting counter.
                MessageStack = ErrorHandling.GetSilentMessageStack()
                Dim glbErrorMess As String = ErrorHandling.GetGlobalErrorMessage
                If glbErrorMess <> "" Then
                    Common.MsgBox(glbErrorMess, MsgBoxStyle.Exclamation)
                    Return Nothing
                End If

            Catch ex As Exception
                Dim errMessaage = ex.Message
                ' Uses the inner exception's message when there is one and it is non-empty,
                ' otherwise the outer message.
                If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message <> "" Then errMessaage = ex.InnerException.Message
                Common.MsgBox(My.Resources.CannotCompileOrRun & vbCrLf & vbCrLf & errMessaage, MsgBoxStyle.Exclamation)
            Finally
                Common.PreventEstimatesDowngradeOrUpgrade = False
                If (executionNestingLevel = 1) Then Me.ExecutionContextProvider.OnAfterMacroExecute(context)
                ' Decremented last, after the level test, so the outermost run still sees 1 when
                ' deciding whether to call OnAfterMacroExecute.
                executionNestingLevel -= 1
            End Try
        End If

        Return returnedObj

    End Function

    ''' <summary>
    ''' Compiles mini-editor code text and runs it only when DLLFullPath is empty and compilation
    ''' has no errors. It does not change executionNestingLevel or call the before and after hooks.
    ''' Any exception is swallowed without a message box: MessageStack is still collected and
    ''' whatever ReturnedObj holds is returned, Nothing if the run had not finished.
    ''' </summary>
    Public Overrides Function CompileAndRunMiniMacro(ByVal MacroName As String, ByVal SelectedScope As String, ByVal CodeText As String, ByVal MacroID As String, ByRef MessageStack() As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean, ByVal DLLFullPath As String, ByVal ForEvents As Boolean, ByVal EventName As String, ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object
        Dim ReturnedObj As Object = Nothing
        Dim argsToPass() As Object
        Try

            If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then ErrorHandling.EmptySilentMessageStack()
            ' A plain mini macro gets only setDB; an event mini macro gets (setDB, EventName,
            ' False for WasCanceled, context labelled "Called_From_Editor"), the order of the
            ' EntryMethod built in GetMiniMacroDeclarationAndEndCode.
            If Not ForEvents Then
                ReDim argsToPass(0)
                argsToPass(0) = setDB
            Else
                Dim actx As ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
                actx.MustCancel = False
                actx.UserDefinedObject = Nothing
                ReDim argsToPass(3)
                argsToPass(0) = setDB
                argsToPass(1) = EventName
                argsToPass(2) = False
                argsToPass(3) = actx
            End If
            Dim CompiledObj As System.CodeDom.Compiler.CompilerResults = Nothing
            Dim compiler As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)
            CompiledObj = compiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
            compilerErrors = compiler.CompilerErrors

            If DLLFullPath.Length = 0 AndAlso CompiledObj.Errors.Count() = 0 Then
                Dim dynAssembliesMM As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
                ' TickHandler is attached only for this run and detached in Finally, even if the
                ' run throws, so the subscription never outlives the call.
                AddHandler dynAssembliesMM.ExecutionProgressTick, AddressOf TickHandler
                Try
                    ReturnedObj = dynAssembliesMM.RunCompiledMiniMacro(CompiledObj.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", argsToPass, ForEvents, False)
                Finally
                    RemoveHandler dynAssembliesMM.ExecutionProgressTick, AddressOf TickHandler
                End Try
            End If

            MessageStack = ErrorHandling.GetSilentMessageStack()

            Return ReturnedObj
        Catch ex As Exception
            MessageStack = ErrorHandling.GetSilentMessageStack()
        End Try
        Return ReturnedObj

    End Function

    Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
        Return underlyingSetDB.GetAllMacros
    End Function
    Public Overrides Function GetContextForUserMacros(ByVal callingEventName As String, ByVal isFromEventMacro As Boolean, ByVal isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext
        Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
    End Function

    Public Overrides Function MacroExists(ByVal macroID As String) As Boolean
        Return underlyingSetDB.MacroExists(macroID)
    End Function

    Public ReadOnly Overrides Property MiniMacroProcessor As MiniMacroPreprocessor
        Get
            Return _MiniMacroProcessor
        End Get
    End Property

    ''' <summary>
    ''' Runs an already compiled macro DLL and reports NeedsRecompilation, Error or OK instead of
    ''' the macro's own return value. The argument shape depends on ForMicroLanguage and
    ''' EventIdentifier, and for normal and event macros the by-reference outputs are read back from
    ''' the argument array after the run.
    ''' </summary>
    Public Overrides Function RunCompiledNormalOrMiniMacro(ByVal FullPathToDLL As String, ByVal SelectedScope As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean, ByVal ForMicroLanguage As Boolean, ByVal EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String, ByVal context As Ixdaza.UserApi.ICommonCallingContext, ByVal RefreshMacroOwnerFirst As Boolean, ByVal PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult
        Dim needRecompilation As Boolean = False
        ' GetOrCreateAssembly sets needRecompilation by reference. The early return comes before
        ' the flag, the nesting counter and the message stack are touched, so there is nothing to
        ' undo.
        Dim dynAssembly As System.Reflection.Assembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, needRecompilation)
        If needRecompilation AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(dynAssembly) Then Return MacroExecutionResult.NeedsRecompilation
        If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then ErrorHandling.EmptySilentMessageStack()
        ' Raised outside the Try but lowered in its Finally, which covers every later exit,
        ' including the Returns in Catch.
        Common.PreventEstimatesDowngradeOrUpgrade = True
        Try

            executionNestingLevel += 1
            If executionNestingLevel = 1 Then ExecutionContextProvider.OnBeforeMacroExecute(context)

            Dim classAndNamespace As String = "QDV_Macro.Startup"
            Dim methodName As String = "EntryMethod"
            Dim argsToPass() As Object
            Dim macroKind As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown
            ' Three shapes: a normal macro gets (setDB, context); an event macro gets (setDB,
            ' EventIdentifier, WasCanceled, context); a micro-language request gets (setDB,
            ' SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute) and no context.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    ReDim argsToPass(1)
                    argsToPass(0) = setDB
                    ' TryCast passes Nothing to the macro when context does not implement
                    ' ICallingContext.
                    argsToPass(1) = TryCast(context, ICallingContext)
                    macroKind = DynamicAssemblies.MacroKind.NormalMacro
                Else
                    ReDim argsToPass(3)
                    argsToPass(0) = setDB
                    argsToPass(1) = EventIdentifier
                    argsToPass(2) = WasCanceled
                    argsToPass(3) = TryCast(context, ICallingContext)
                    macroKind = DynamicAssemblies.MacroKind.EventMacro
                End If
            Else
                ReDim argsToPass(3)
                argsToPass(0) = setDB
                argsToPass(1) = SelectedScope
                argsToPass(2) = IncludeDbOfEstimate
                argsToPass(3) = IncludeOverheadMinute
                macroKind = DynamicAssemblies.MacroKind.Request
            End If
            Dim DynamicAssembliesCM As DynamicAssemblies = New DynamicAssemblies(ExecutionContextProvider)
            AddHandler DynamicAssembliesCM.ExecutionProgressTick, AddressOf TickHandler
            Try
                ' The run's return value is not kept; True and FullPathToDLL are passed through to
                ' DynamicAssemblies unchanged.
                DynamicAssembliesCM.RunCompiledMacro(dynAssembly, classAndNamespace, methodName, argsToPass, macroKind, True, FullPathToDLL)

            Finally
                RemoveHandler DynamicAssembliesCM.ExecutionProgressTick, AddressOf TickHandler
            End Try

            ' Reads slots back from the same array, so values the run left there become
            ' WasCanceled and context. context is a ByVal parameter, so the new value only reaches
            ' OnAfterMacroExecute in Finally, not the caller.
            If Not ForMicroLanguage Then
                If EventIdentifier = "" Then
                    context = TryCast(argsToPass(1), ICallingContext)
                Else
                    WasCanceled = CType(argsToPass(2), Boolean)
                    context = TryCast(argsToPass(3), ICallingContext)
                End If
            End If

            MessageStack = ErrorHandling.GetSilentMessageStack()

        Catch ex As Exception

            ' When PostMessageWhenNeedRecompilation is False, a missing assembly or changed type
            ' returns NeedsRecompilation with no message so the caller can rebuild. Every other
            ' error, and every error when it is True, is shown and returns Error.
            Dim executionError = DynamicAssemblies.AnalyzeExecutionError(ex)
            If Not PostMessageWhenNeedRecompilation Then
                If executionError.IsMissingAssembly Or executionError.TypeWasChanged Then
                    Return MacroExecutionResult.NeedsRecompilation
                Else
                    Common.MsgBox(My.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionError.ErrorMessage, MsgBoxStyle.Exclamation)
                    Return MacroExecutionResult.Error
                End If
            Else
                Common.MsgBox(My.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionError.ErrorMessage, MsgBoxStyle.Exclamation)
                Return MacroExecutionResult.Error
            End If

        Finally
            Common.PreventEstimatesDowngradeOrUpgrade = False

            ' Gets the context as possibly replaced from the argument array above.
            If executionNestingLevel = 1 Then ExecutionContextProvider.OnAfterMacroExecute(context)
            executionNestingLevel -= 1
        End Try


        ' Reached only after a run without exception. A global error message wins and returns
        ' Error; otherwise a non-Nothing MessageStack shows its first entry and returns Error.
        ' Example: the run ends, the global message is "" and GetSilentMessageStack returned
        ' Nothing, so the result is OK; had it returned a one-entry array, that entry would be
        ' shown and Error returned.
        Dim glbErrorMess As String = ErrorHandling.GetGlobalErrorMessage
        If glbErrorMess <> "" Then
            Common.MsgBox(glbErrorMess, MsgBoxStyle.Exclamation, My.Resources.General_Information)
            Return MacroExecutionResult.Error
        End If
        If Not IsNothing(MessageStack) Then
            Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.General_Error)
            Return MacroExecutionResult.Error
        End If

        Return MacroExecutionResult.OK

    End Function

    ''' <summary>
    ''' Two owners of this class are equal only when they wrap the very same GroupDatabase object;
    ''' any other container is compared by FullName text. Nothing is never equal.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As IMacroContainer) As Boolean
        If obj Is Nothing Then Return False
        Dim owner As QdvSetDatabaseMacroOwner = TryCast(obj, QdvSetDatabaseMacroOwner)
        If owner IsNot Nothing Then
            Return ReferenceEquals(underlyingSetDB, owner.underlyingSetDB)
        Else
            Return FullName = obj.FullName
        End If
    End Function

    Public Overrides Sub OnAfterMiniMacroExecute(ByVal executionSucceeded As Boolean, ByVal forEvents As Boolean)
        ' Nothing to do here
    End Sub

    ''' <summary>
    ''' Produces the code that wraps a mini macro's own lines. DeclarationCode opens namespace
    ''' QDV_Macro, class Startup, EntryMethod and ProceedWithEvents up to the start marker; EndCode
    ''' closes ProceedWithEvents, adds the helper members and closes class and namespace. The user
    ''' lines must go between the two so they run inside ProceedWithEvents. The generated code uses
    ''' the legacy QDVUserAPI types.
    ''' </summary>
    Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ByVal ForEventsMacro As Boolean, ByVal FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), ByVal GlobalVariables As Dictionary(Of String, GlobalVariableInfo))
        Dim startCode As New System.Text.StringBuilder
        startCode.AppendLine("Imports Microsoft.VisualBasic")
        startCode.Append("Imports QDVUserAPI")
        startCode.AppendLine()
        startCode.Append("Imports System.Windows.Forms")
        startCode.AppendLine()
        startCode.Append("Imports System")
        startCode.AppendLine()
        startCode.Append("Imports System.Collections.Generic")
        startCode.AppendLine()
        startCode.Append("NameSpace QDV_Macro")
        startCode.AppendLine()
        startCode.Append("Public Class Startup")
        startCode.AppendLine()
        startCode.Append("Private Shared _RequestForExit as Boolean = False")
        startCode.AppendLine()
        startCode.Append("Private Shared _ReturnedError As QDVUserAPI.MacroExecutionError")
        startCode.AppendLine()
        ' Generated entry has four parameters in the same order as the four-slot event arrays
        ' built in this class: setDB, event name, WasCanceled by reference, context.
        startCode.Append("Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByVal EventName as String, ByRef WasCanceled as boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
        startCode.AppendLine()
        ' The generated entry resets WasCanceled, the global error message and both Shared fields
        ' on every call, since Shared fields keep their values between runs of the same compiled
        ' class.
        startCode.Append("WasCanceled = False")
        startCode.AppendLine()
        startCode.Append("'Es.ResetCounterDataWritten()")
        startCode.AppendLine()
        startCode.Append("ErrorHandling.EmptyGlobalErrorMessage()")
        startCode.AppendLine()
        startCode.Append("'Es.ClearAnomalyList()")
        startCode.AppendLine()
        startCode.Append("_RequestForExit = False")
        startCode.AppendLine()
        startCode.Append("_ReturnedError = Nothing")
        startCode.AppendLine()
        startCode.Append("ProceedWithEvents(setDB, EventName, WasCanceled, context)")
        startCode.AppendLine()
        startCode.Append("End Sub")
        startCode.AppendLine()
        startCode.AppendLine()
        startCode.Append("Private Shared Sub ProceedWithEvents(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByVal EventName As String, ByRef WasCanceled As Boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
        startCode.AppendLine()
        startCode.Append("_ReturnedError.ErrorMessage = """"")
        startCode.AppendLine()
        startCode.Append("_ReturnedError.ErrorNumber = 0")
        startCode.AppendLine()

        startCode.AppendLine("'Custom lines start here")

        Dim EndOfCodeMethod As New System.Text.StringBuilder
        EndOfCodeMethod.Append("'Custom lines end here")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("End Sub")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.AppendLine()
        ' The generated helpers read back the message and number held in _ReturnedError.
        EndOfCodeMethod.Append("Private Shared Function ReturnGlobalErrorMessage() As String")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("Return _ReturnedError.ErrorMessage")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("End function")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("Private Shared Function ReturnGlobalErrorNumber() As Integer")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("Return _ReturnedError.ErrorNumber")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("End function")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.AppendLine("Public Enum IconType")
        EndOfCodeMethod.AppendLine("    Information = 0")
        EndOfCodeMethod.AppendLine("    Exclamation = 1")
        EndOfCodeMethod.AppendLine("    Critical = 2")
        EndOfCodeMethod.AppendLine("    Question = 3")
        EndOfCodeMethod.AppendLine("End Enum")
        EndOfCodeMethod.AppendLine("")
        ' Generated helper maps each IconType to the matching MsgBoxStyle with an empty title; any
        ' other value shows a plain MsgBox.
        EndOfCodeMethod.AppendLine("Public Shared Sub PostMessageWithIcon(ByVal MessageToBePosted As String, Icon As IconType)")
        EndOfCodeMethod.AppendLine("    Select Case Icon")
        EndOfCodeMethod.AppendLine("        Case IconType.Critical")
        EndOfCodeMethod.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Critical, """")")
        EndOfCodeMethod.AppendLine("        Case IconType.Information")
        EndOfCodeMethod.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Information, """")")
        EndOfCodeMethod.AppendLine("        Case IconType.Question")
        EndOfCodeMethod.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Question, """")")
        EndOfCodeMethod.AppendLine("        Case IconType.Exclamation")
        EndOfCodeMethod.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Exclamation, """")")
        EndOfCodeMethod.AppendLine("        Case Else")
        EndOfCodeMethod.AppendLine("            MsgBox(MessageToBePosted)")
        EndOfCodeMethod.AppendLine("    End Select")
        EndOfCodeMethod.AppendLine("End Sub")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("End Class")
        EndOfCodeMethod.AppendLine()
        EndOfCodeMethod.Append("End Namespace")
        DeclarationCode = startCode.ToString
        EndCode = EndOfCodeMethod.ToString
    End Sub

    ''' <summary>
    ''' Event mini macros get the four event-only verbs plus Mini_Verb_pSHOWMESSAGE (five entries);
    ''' other mini macros get only Mini_Verb_pSHOWMESSAGE.
    ''' </summary>
    Public Overrides Function GetAllowedMiniMacroVerbs(ByVal forEvents As Boolean) As System.Collections.Generic.IList(Of String)
        Dim list As New List(Of String)
        If forEvents Then
            list.Add("Mini_Verb_pRUNMACRO")
            list.Add("Mini_Verb_pCANCELOPERATION")
            list.Add("Mini_Verb_pGETERRORMESSAGE")
            list.Add("Mini_Verb_pGETERRORNUMBER")
        End If
        list.Add("Mini_Verb_pSHOWMESSAGE")
        Return list
    End Function

    ''' <summary>
    ''' Fixed list of the four events a set database offers; a new list is built on each call and
    ''' does not depend on the instance.
    ''' </summary>
    Public Overrides Function GetAllowedEvents() As IList(Of String)
        Return New List(Of String) From {
            "event_On_Open_Set",
            "event_On_Close_Set",
            "event_Before_Drag_Set",
            "event_After_Drop_Set"
        }
    End Function
End Class
