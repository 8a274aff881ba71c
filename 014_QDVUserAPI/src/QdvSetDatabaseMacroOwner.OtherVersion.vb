' Compiles, runs and stores the macros attached to one set database, acting as that database's
' macro owner on top of MacroOwnerBase. Storage calls (get, save, rename, remove, list, exists)
' are passed straight to the underlying set database. Source is built with a DynamicCompiler, and
' built DLLs are run through DynamicAssemblies; the DLL runner reports 0 for success, 1 for an
' error already shown and 9 for a DLL that must be rebuilt. Callers that get 9 rebuild from the
' stored zip, run again with rebuild messages turned on, then write the rebuilt zip back into the
' database. A nesting counter shared by the run paths makes the before and after execution hooks
' fire only for the outermost run, and the DontDowngradeOfUpgrade flag is held on only while user
' code runs.
Imports System.IO
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.Macro
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.UserApi

''' <summary>
''' Name and FullName are read once in the constructor from the database info and kept as snapshots,
''' while IsDirty and all macro storage go live to the underlying database.
''' </summary>
Class QdvSetDatabaseMacroOwner 'This class is used to run macros that are attached to set databases
	Inherits MacroOwnerBase

	''' <summary>
	''' Counts how deeply runs on this owner are nested: a macro that starts another run on the same
	''' owner raises it to 2, and only the run at level 1 calls OnBeforeMacroExecute and, in its
	''' Finally, OnAfterMacroExecute. Each increment is paired with a decrement in a Finally block.
	''' </summary>
	Private executionNestingLevel As Integer = 0

	''' <summary>
	''' Preprocessor used by AdoptMiniMacroCode to turn mini-macro text into VB, exposed through the
	''' base-typed MiniMacroProcessor property.
	''' </summary>
	Private ReadOnly _MiniMacroProcessor As QdvSetDatabaseMiniMacroPreprocessor = New QdvSetDatabaseMiniMacroPreprocessor()
	Public Overrides ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor
		Get
			Return _MiniMacroProcessor
		End Get
	End Property

	''' <summary>
	''' VB template for a new macro; {0} is where the class name goes, and the signature shown is
	''' the current-API one that CompileAndRunMacro expects unless the source is detected as the
	''' older API.
	''' </summary>
	Private ReadOnly _DefaultStartupCodeVb As String = "Imports Qdv.UserApi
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
		' you can switch to the legacy API format by removing all occurrences of the 'Qdv.UserApi' text in the macro
		' and by replacing the signature with this one:
		' Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)
		Public Shared Sub EntryMethod(ByVal setDB As Qdv.UserApi.ISetDatabase, ByVal context as Qdv.UserApi.ICallingContext)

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
	''' C# counterpart of the VB template, with the same {0} class-name slot and the same
	''' current-API EntryMethod signature; besides the slot it holds the literal braces of the C#
	''' blocks.
	''' </summary>
	Private ReadOnly _DefaultStartupCodeCsharp As String = "using System;
using System.Collections.Generic;
using System.Text;
using Qdv.UserApi;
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
		// you can switch to the legacy API format by removing all occurrences of the 'Qdv.UserApi' text in the macro
		// and by replacing the signature with this one:
		// public static void EntryMethod(QDVUserAPI.QdvSetDatabase setDB, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)
		[STAThread]
		public static void EntryMethod(Qdv.UserApi.ISetDatabase setDB, Qdv.UserApi.ICallingContext context)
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

	''' <summary>
	''' The wrapper object, which is what user macros receive as their setDB argument.
	''' </summary>
	Private ReadOnly setDB As QdvSetDatabaseClass 'setDB is the set database to which the macro is attached to
	''' <summary>
	''' API object behind the wrapper; it is used for storage calls and is cast to QDAPI.QDVDatabase
	''' to reach QdvApi and the database info.
	''' </summary>
	Private ReadOnly underlyingSetDB As Ixdaza.UserApi.ISetDatabase 'This is the set database which is attached to the macro
	Private ReadOnly _FullName As String
	Private ReadOnly _Name As String

	''' <summary>
	''' Casts the wrapper's underlying database to QDAPI.QDVDatabase to get the QdvApi for the base
	''' class and the names, so a database of any other type fails here with an
	''' InvalidCastException.
	''' </summary>
	Public Sub New(ByVal setDB As QdvSetDatabaseClass, ByVal callingContextProvider As IExecutionContextProvider)
		MyBase.New(DirectCast(setDB.UnderlyingSetDB, QDAPI.QDVDatabase).QdvApi, callingContextProvider)
		Me.setDB = setDB
		Me.underlyingSetDB = setDB.UnderlyingSetDB
		_FullName = DirectCast(underlyingSetDB, QDAPI.QDVDatabase).DatabaseInfo.FullName
		_Name = DirectCast(underlyingSetDB, QDAPI.QDVDatabase).DatabaseInfo.Name
	End Sub

	''' <summary>
	''' Both template properties return the stored text after it has been run through
	''' EscapeStartupCodeStringForFormat, never the raw string.
	''' </summary>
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
	''' No dirty state is kept here; reads and writes go to the underlying database.
	''' </summary>
	Public Overrides Property IsDirty As Boolean
		Get
			Return underlyingSetDB.IsDirty
		End Get
		Set
			underlyingSetDB.IsDirty = Value
		End Set
	End Property

	''' <summary>
	''' Identifies this container as a set database to code that branches on the container kind.
	''' </summary>
	Public Overrides ReadOnly Property Kind As MacroContainerKinds
		Get
			Return MacroContainerKinds.SetDatabase
		End Get
	End Property

	Public Overrides ReadOnly Property Name As String
		Get
			Return _Name
		End Get
	End Property

	''' <summary>
	''' Returns the wrapper rather than the underlying database, which is the same object passed as
	''' setDB to user macros.
	''' </summary>
	Public Overrides ReadOnly Property [Object] As Object
		Get
			Return setDB
		End Get
	End Property

	''' <summary>
	''' Storage members forward unchanged to the underlying database; replace defaults to True,
	''' which RunEventsMacro relies on when it writes the events macro into its temp folder.
	''' </summary>
	Public Overrides Sub GetMacro(ByVal macroID As String, ByVal savingLocation As String, Optional ByVal replace As Boolean = True)
		underlyingSetDB.GetMacro(macroID, savingLocation, replace)
	End Sub

	Public Overrides Sub RemoveMacro(ByVal macroID As String)
		underlyingSetDB.RemoveMacro(macroID)
	End Sub

	Public Overrides Sub RenameMacro(ByVal macroID As String, ByVal newMacroName As String)
		underlyingSetDB.RenameMacro(macroID, newMacroName)
	End Sub

	Public Overrides Sub SaveMacro(ByVal macroID As String, ByVal sourceLocation As String, Optional ByVal displayName As String = "")
		underlyingSetDB.SaveMacro(macroID, sourceLocation, displayName)
	End Sub

	''' <summary>
	''' Compiles the source files and, unless JustCompile is set, runs QDV_Macro.Startup.EntryMethod
	''' from the resulting assembly. It returns the macro's return value, or Nothing when compiling
	''' fails, a global error message is set, the run throws or only a compile was asked for.
	''' compilerErrors is filled from the compiler right after compiling, so callers can show
	''' compile errors even when Nothing comes back.
	''' </summary>
	Public Overrides Function CompileAndRunMacro(ByVal MacroName As String, ByVal macroFolder As String, ByVal FilesToCompile() As String, ByVal MacroID As String, ByVal MacroLanguage As String, ByRef MessageStack() As String, ByVal CalledFromForeignMacroOwner As Boolean, ByVal PathToDLL As String, ByVal JustCompile As Boolean, ByVal LinkedLibraries As Dictionary(Of String, String), ByVal compileOptions As CompileOptions, ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional ByVal AvoidLicenseMessage As Boolean = False) As Object
		Dim context As Ixdaza.UserApi.ICommonCallingContext = Nothing

		' Message state is reset only for a top-level run that is not foreign, so a macro started
		' from inside another keeps the outer run's silent messages and global error.
		If CalledFromForeignMacroOwner = False AndAlso ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
			ErrorHandling.EmptySilentMessageStack()
			ErrorHandling.EmptyGlobalErrorMessage()
		End If

		' The API version is read from the source itself and decides which EntryMethod signature
		' the compiler is told to look for.
		Dim apiVersion As Ixdaza.Macro.UserApiVersion = MacroCodeAnalyser.GetUserApiVersionUsedInMacro(macroFolder, FilesToCompile, MacroLanguage)

		Dim vbStartupMethod As String = "Public Shared Sub EntryMethod(ByVal setDB As Qdv.UserApi.ISetDatabase, ByVal context as Qdv.UserApi.ICallingContext)"
		Dim csStartupMethod As String = "public static void EntryMethod(Qdv.UserApi.ISetDatabase setDB, Qdv.UserApi.ICallingContext context)"
		' For V1 sources the expected entry point uses the legacy QDVUserAPI types and takes the
		' context ByRef.
		If apiVersion = UserApiVersion.V1 Then
			vbStartupMethod = "Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)"
			csStartupMethod = "public static void EntryMethod(QDVUserAPI.QdvSetDatabase setDB, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)"
		End If

		Dim compiler As New DynamicCompiler(Me.QdvApi)
		Dim result As CodeDom.Compiler.CompilerResults = compiler.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage, PathToDLL, LinkedLibraries, vbStartupMethod, csStartupMethod, compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)
		compilerErrors = compiler.CompilerErrors

		' Any compile error, or no result at all, stops here before the nesting counter or the
		' flag are touched.
		If result Is Nothing OrElse result.Errors.Count <> 0 Then
			Return Nothing
		End If

		Dim macroRunningReturn As Object = Nothing

		If Not JustCompile Then
			Try
				executionNestingLevel += 1

				' The class and method names are fixed, so the compiled macro must keep the
				' QDV_Macro namespace, the Startup class and EntryMethod, as the templates warn.
				Dim className As String = "QDV_Macro.Startup"
				Dim methodName As String = "EntryMethod"
				Dim assembly As System.Reflection.Assembly = result.CompiledAssembly

				If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
					ErrorHandling.EmptySilentMessageStack()
				End If
				' Held True only while user code runs; it is set back to False after the run and
				' again in Finally, so an exception cannot leave it on.
				QDAPI.Common.DontDowngradeOfUpgrade = True

				' Two arguments, matching the two-parameter EntryMethod: the set database and a
				' calling context.
				Dim methodParameters(1) As Object

				' A normal run gets a context from the execution provider tagged
				' Called_From_Compiler, with MustCancel and UserDefinedObject cleared so values
				' from an earlier run do not carry over.
				If CalledFromForeignMacroOwner = False Then
					Dim calledFromCompilerCallingContext = GetContextForUserMacros("Called_From_Compiler", False, True)
					calledFromCompilerCallingContext.MustCancel = False
					calledFromCompilerCallingContext.UserDefinedObject = Nothing

					methodParameters(0) = setDB
					methodParameters(1) = calledFromCompilerCallingContext
					context = calledFromCompilerCallingContext
				Else
					' A foreign run, started by another macro owner, passes Nothing as setDB and
					' builds a fresh CallingContext marked IsForeignMacro with an empty event
					' name, so the macro sees no attached database.
					Dim calledFromCompilerCallingContext As New QDVAPIFunctions.CallingContext(ExecutionContextProvider.QdvProxy.QdvManager)
					calledFromCompilerCallingContext.MustCancel = False
					calledFromCompilerCallingContext.UserDefinedObject = Nothing
					calledFromCompilerCallingContext.CallingEventName = ""
					calledFromCompilerCallingContext.IsFromEventMacro = False
					calledFromCompilerCallingContext.IsForeignMacro = True

					methodParameters(0) = Nothing
					methodParameters(1) = calledFromCompilerCallingContext
					context = calledFromCompilerCallingContext
				End If
				' Only the outermost run fires the before hook; context is assigned first because
				' the same value is handed to OnAfterMacroExecute in Finally.
				If executionNestingLevel = 1 Then
					ExecutionContextProvider.OnBeforeMacroExecute(context)
				End If

				Dim macroRunner As New DynamicAssemblies(ExecutionContextProvider)
				macroRunningReturn = macroRunner.RunCompiledMacro(assembly, className, methodName, methodParameters, DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)
				QDAPI.Common.DontDowngradeOfUpgrade = False
				' When no other macro was executing, the silent stack was emptied before the run,
				' so in that case MessageStack holds only messages from this run.
				MessageStack = ErrorHandling.GetSilentMessageStack

				Dim globalErrMess As String = ErrorHandling.GetGlobalErrorMessage
				' A global error message set during the run is shown and turns the result into
				' Nothing; Finally still clears the flag, fires the after hook and lowers the
				' counter.
				If globalErrMess <> "" Then
					QDAPI.Common.MsgBox(globalErrMess, MsgBoxStyle.Exclamation, "")
					Return Nothing
				End If
			Catch ex As Exception
				' The inner exception's message is shown when there is one and it is non-empty,
				' otherwise the outer one; macroRunningReturn then keeps whatever it held,
				' normally Nothing.
				Dim message As String = ex.Message
				If Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message <> "" Then
					message = ex.InnerException.Message
				End If
				QDAPI.Common.MsgBox(My.Resources.CannotCompileOrRun & vbCrLf & vbCrLf & message, MsgBoxStyle.Exclamation, "")
			Finally
				QDAPI.Common.DontDowngradeOfUpgrade = False
				If executionNestingLevel = 1 Then
					ExecutionContextProvider.OnAfterMacroExecute(context)
				End If
				executionNestingLevel -= 1
			End Try
		End If
		Return macroRunningReturn
	End Function

	''' <summary>
	''' Compiles mini-editor code and, when DLLFullPath is empty, runs it once as a test; when
	''' DLLFullPath is set the code is only built to that path for later use. Every exception is
	''' swallowed, and the return is whatever the macro returned before any failure, usually
	''' Nothing.
	''' </summary>
	Public Overrides Function CompileAndRunMacroForMiniEditor(ByVal MacroName As String, ByVal SelectedScope As String, ByVal CodeText As String, ByVal MacroID As String, ByRef MessageStack() As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean, ByVal DLLFullPath As String, ByVal ForEvents As Boolean, ByVal EventName As String, ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object

		Dim macroReturnValue As Object = Nothing

		Try

			If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
				ErrorHandling.EmptySilentMessageStack()
			End If

			Dim methodParameters As Object()
			' A plain mini macro receives only the set database, while an event mini macro
			' receives the database, the event name, a WasCanceled flag starting False and a
			' Called_From_Editor context, the four values the EntryMethod written by
			' GetMiniMacroDeclarationAndEndCode takes.
			If ForEvents = False Then
				methodParameters = New Object() {setDB}
			Else
				Dim calledFromCompilerCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
				calledFromCompilerCallingContext.MustCancel = False
				calledFromCompilerCallingContext.UserDefinedObject = Nothing
				methodParameters = New Object() {setDB, EventName, False, calledFromCompilerCallingContext}
			End If

			Dim compilerResults As System.CodeDom.Compiler.CompilerResults = Nothing
			Dim compiler As New DynamicCompiler(Me.QdvApi)
			compilerResults = compiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
			compilerErrors = compiler.CompilerErrors

			If DLLFullPath.Length = 0 AndAlso compilerResults.Errors.Count = 0 Then 'Always run the macro to test it once compiled, except if it has just been compiled for being used by others (DLLFullPath <> "")
				Dim macroRunner As New DynamicAssemblies(ExecutionContextProvider)
				' The tick handler is attached only for the run and removed in Finally, so the
				' per-call runner does not keep this owner subscribed.
				AddHandler macroRunner.ExecutionProgressTick, AddressOf Me.TickHandler
				Try
					macroReturnValue = macroRunner.RunCompiledMiniMacro(compilerResults.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", methodParameters, ForEvents, False)
				Finally
					RemoveHandler macroRunner.ExecutionProgressTick, AddressOf Me.TickHandler
				End Try
			End If

			' The message stack is handed back even when nothing ran, as when the code was only
			' built to DLLFullPath.
			MessageStack = ErrorHandling.GetSilentMessageStack

			Return macroReturnValue
		Catch ex As Exception
			' This is to absorb all exceptions which can happen after. In fact, if there is one, compiler errors will be returned, thus an error message box will appear. So this is no need to display another one here.
		End Try
		Return macroReturnValue
	End Function

	Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
		Return underlyingSetDB.GetAllMacros()
	End Function

	''' <summary>
	''' Contexts come from the execution provider, so every run path here shares the provider's
	''' context construction.
	''' </summary>
	Public Overrides Function GetContextForUserMacros(ByVal callingEventName As String, ByVal isFromEventMacro As Boolean, ByVal isForeignMacro As Boolean) As ICommonCallingContext
		Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
	End Function

	Public Overrides Function MacroExists(ByVal macroID As String) As Boolean
		Return underlyingSetDB.MacroExists(macroID)
	End Function

	''' <summary>
	''' Runs an already built macro DLL and returns 0 on success, 1 when an error was shown, or 9
	''' when the DLL must be rebuilt. The argument array and MacroKind are chosen from
	''' ForMicroLanguage and EventIdentifier, and for normal and event macros the context and
	''' WasCanceled are read back from that array after the run.
	''' </summary>
	Public Overrides Function RunCompiledMacro(ByVal FullPathToDLL As String, ByVal SelectedScope As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean, ByVal ForMicroLanguage As Boolean, ByVal EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String, ByVal context As ICommonCallingContext, ByVal RefreshMacroOwnerFirst As Boolean, ByVal PostMessageWhenNeedRecompilation As Boolean) As Integer

		'Below, make sure not to refresh the set database object stored in the macro owner. Rather, we will work with the setDB object instead

		Dim isLoaded As Boolean = False

		' Only when isLoaded comes back True are the assembly's references checked; a failed check
		' returns 9 before the message stack, the flag or the counter are touched.
		Dim assemb As System.Reflection.Assembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, isLoaded)

		If isLoaded AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(assemb) Then
			Return 9
		End If

		If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
			ErrorHandling.EmptySilentMessageStack()
		End If

		' Set before the Try so that the Finally clears it on every path out.
		QDAPI.Common.DontDowngradeOfUpgrade = True

		Try
			executionNestingLevel += 1
			' The before hook fires for the outermost run only, using the context the caller
			' passed.
			If executionNestingLevel = 1 Then
				ExecutionContextProvider.OnBeforeMacroExecute(context)
			End If

			Dim className As String = "QDV_Macro.Startup"
			Dim methodName As String = "EntryMethod"
			Dim assembly As System.Reflection.Assembly = assemb
			Dim methodParameters As Object()
			Dim macroForSelection As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown

			' Three call shapes: no event id gives a normal macro with (setDB, context); an event
			' id gives an event macro with (setDB, event id, WasCanceled, context);
			' ForMicroLanguage gives a request with (setDB, scope, two include flags) and no
			' context. For example, ForMicroLanguage False with EventIdentifier
			' "event_On_Open_Set" builds four values and MacroKind.EventMacro.
			If ForMicroLanguage = False Then
				If EventIdentifier = "" Then
					' TryCast hands Nothing to the macro when context is not an ICallingContext
					' instead of throwing.
					methodParameters = New Object() {setDB, TryCast(context, ICallingContext)}
					macroForSelection = DynamicAssemblies.MacroKind.NormalMacro
				Else
					methodParameters = New Object() {setDB, EventIdentifier, WasCanceled, TryCast(context, ICallingContext)}
					macroForSelection = DynamicAssemblies.MacroKind.EventMacro
				End If
			Else
				methodParameters = New Object() {setDB, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute}
				macroForSelection = DynamicAssemblies.MacroKind.Request
			End If

			Dim macroRunner As New DynamicAssemblies(ExecutionContextProvider)
			AddHandler macroRunner.ExecutionProgressTick, AddressOf Me.TickHandler
			Try
				' The runner's return value is not used here; the outcome is carried by
				' exceptions, the global error message and the message stack.
				macroRunner.RunCompiledMacro(assembly, className, methodName, methodParameters, macroForSelection, True, FullPathToDLL)
			Finally
				RemoveHandler macroRunner.ExecutionProgressTick, AddressOf Me.TickHandler
			End Try

			If ForMicroLanguage = False Then 'This is neeed because, when the macro is run by ES from CalculateEstimate(), the set database object in ES must not be refreshed, otherwise the reference in ES to the calling estimate will be lost, leading to dirty estimate not being saved first and so, not being recalculated if needed
				If EventIdentifier = "" Then
					' Values are read back from the argument array, so a context or WasCanceled
					' the macro assigned through a ByRef parameter reaches the caller.
					context = TryCast(methodParameters(1), ICallingContext)
				Else
					WasCanceled = CBool(methodParameters(2))
					context = TryCast(methodParameters(3), ICallingContext)
				End If
			End If

			MessageStack = ErrorHandling.GetSilentMessageStack

		Catch ex As Exception
			' A missing assembly or a changed type marks the DLL as stale. With
			' PostMessageWhenNeedRecompilation False that returns 9 without a message so the
			' caller can rebuild; with it True, as on the retry after a rebuild, the error is
			' shown and 1 returned, so the caller does not rebuild again.
			Dim executionErrorInfo As DynamicAssemblies.ExecutionErrorInfo = DynamicAssemblies.AnalyzeExecutionError(ex)
			If PostMessageWhenNeedRecompilation = False Then
				If executionErrorInfo.IsMissingAssembly Or executionErrorInfo.TypeWasChanged Then
					Return 9 ' They will explain to the user that the macro needs to be recompiled
				Else
					QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionErrorInfo.ErrorMessage, MsgBoxStyle.Exclamation, "")
					Return 1
				End If
			Else
				QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & executionErrorInfo.ErrorMessage, MsgBoxStyle.Exclamation, "")
				Return 1
			End If
		Finally
			QDAPI.Common.DontDowngradeOfUpgrade = False
			If executionNestingLevel = 1 Then
				ExecutionContextProvider.OnAfterMacroExecute(context)
			End If
			executionNestingLevel -= 1
		End Try

		' Reached only when no exception occurred. A global error message outranks the message
		' stack, and any non-Nothing stack counts as a failure with its first entry shown; for
		' instance a stack holding one warning gives a critical box with that text and returns 1.
		Dim globalErrMess As String = ErrorHandling.GetGlobalErrorMessage
		If globalErrMess <> "" Then
			QDAPI.Common.MsgBox(globalErrMess, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
			Return 1
		ElseIf Not IsNothing(MessageStack) Then
			QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
			Return 1
		Else
			Return 0
		End If

	End Function

	''' <summary>
	''' Runs a stored macro by name, then reports failures and sets MustCancel on the context. An
	''' error in e is shown only when it has both a non-zero number and a non-empty message;
	''' otherwise the first entry of the returned message stack, if any, is shown.
	''' </summary>
	Public Overrides Sub RunCompiledMacro(ByVal MacroName As String, ByRef e As MacroExecutionError, ByVal context As ICommonCallingContext)

		Dim returnedError() As String = Nothing

		' ScopeWBS 0 and ForMiniRequest False select the normal-macro path.
		Me.RunInternalQDVMacro(MacroName, 0, e, False, returnedError, context, 0, False)

		If e.ErrorNumber <> 0 AndAlso e.ErrorMessage <> "" Then
			QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, e.ErrorMessage), MsgBoxStyle.Critical, "")
			context.MustCancel = True
		ElseIf Not IsNothing(returnedError) Then
			Dim x As String = ""
			x = returnedError(0)
			QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, x), MsgBoxStyle.Critical, "")
			context.MustCancel = True
		End If
	End Sub

	''' <summary>
	''' Extracts the stored macro zip, expands its DLL beside it and runs it, rebuilding and storing
	''' the rebuilt zip when the run reports 9. Results come back only through e, MessageStack and
	''' the context.
	''' </summary>
	Private Sub RunInternalQDVMacro(ByVal MacroName As String, ByVal ScopeWBS As Integer, ByRef e As MacroExecutionError, ByVal ForMiniRequest As Boolean, ByRef MessageStack() As String, ByVal context As ICommonCallingContext, Optional ByVal RefreshCompleteEstimateFirst As Integer = 0, Optional ByVal ForMini As Boolean = False)

		Dim FullPathToMacro As String = ""
		' The returned path is Nothing when extraction fails, with e already set; FullPathToMacro
		' is filled for storing a rebuilt copy later.
		Dim macroID As String = ExtractMacroZipFile(MacroName, e, FullPathToMacro, ForMini)
		If IsNothing(macroID) Then Exit Sub

		' Paths are derived from the extracted file: for a\b\Test.qdvmacro this gives folder a\b\,
		' zip Test.qdvmacro, temp zip Test.zip and DLL Test.dll.
		Dim macroFolder As String = Path.GetDirectoryName(macroID) & "\"
		Dim macroZipFile As String = Path.GetFileName(macroID)
		Dim macroNameTemp As String = Path.GetFileNameWithoutExtension(macroZipFile)
		Dim macroZipFileTemp As String = macroNameTemp & ".zip"
		Dim macroDllFile As String = macroNameTemp & ".dll"

		If System.IO.File.Exists(macroFolder & macroZipFile) Then ' if the macro is generated from existing original file, macroFolder exists, otherwise we are only testing if the file itself exists in the blob folder
			Dim expandMessage As String = ""
			' Only *.dll entries are expanded, into the DLL path; success is judged by the file
			' check below, not by expandMessage.
			DirectCast(underlyingSetDB, QDAPI.QDVDatabase).QdvApi.ExpandFile(macroFolder & macroZipFile, macroFolder & macroDllFile, "*.dll", "", False, "", expandMessage, False, Nothing)

			If System.IO.File.Exists(macroFolder & macroDllFile) Then
				If ForMiniRequest = False Then
					' Run; on 9 rebuild from the zip; if the rebuild returns 0 run again with
					' rebuild messages on; if that returns 0 store the rebuilt temp zip under
					' FullPathToMacro plus the macro name. A failed rebuild, a missing temp zip or
					' a failed store shows the cannot-recompile message and stops; a second run
					' that does not return 0 simply ends.
					If RunCompiledMacro(macroFolder & macroDllFile, MessageStack, context, RefreshCompleteEstimateFirst = 1, False) = 9 Then
						If RecompileMacro(macroFolder & macroZipFile, MacroName, macroNameTemp, macroFolder & macroDllFile, False, False, macroZipFileTemp) = 0 Then
							If RunCompiledMacro(macroFolder & macroDllFile, MessageStack, context, RefreshCompleteEstimateFirst = 1, True) = 0 Then
								If System.IO.File.Exists(macroFolder & "\" & macroZipFileTemp) Then
									If StoreRecompiledMacro(macroFolder & "\" & macroZipFileTemp, FullPathToMacro & macroNameTemp, MacroName) <> 0 Then
										ShowCannotRecompileMessage(MacroName, False, context)
										Exit Sub
									End If
								Else
									ShowCannotRecompileMessage(MacroName, False, context)
									Exit Sub
								End If
							End If
						Else
							ShowCannotRecompileMessage(MacroName, False, context)
							Exit Sub
						End If
					End If
				Else
                       ' A mini request uses the request overload with scope "001" when ScopeWBS
                       ' is 1, else empty, and passes True where the normal path passes False to
                       ' RecompileMacro and ShowCannotRecompileMessage.
                       If Me.RunCompiledMacro(macroFolder & macroDllFile, CStr(IIf(ScopeWBS = 1, "001", "")), False, False, True, "", False, MessageStack, context, RefreshCompleteEstimateFirst = 1, False) = 9 Then
                           If RecompileMacro(macroFolder & macroZipFile, MacroName, macroNameTemp, macroFolder & macroDllFile, True, False, macroZipFileTemp) = 0 Then
                               If Me.RunCompiledMacro(macroFolder & macroDllFile, CStr(IIf(ScopeWBS = 1, "001", "")), False, False, True, "", False, MessageStack, context, RefreshCompleteEstimateFirst = 1, True) = 0 Then
                                   If System.IO.File.Exists(macroFolder & "\" & macroZipFileTemp) Then
                                       If StoreRecompiledMacro(macroFolder & "\" & macroZipFileTemp, FullPathToMacro & macroNameTemp, MacroName) <> 0 Then
                                           ShowCannotRecompileMessage(MacroName, True, context)
                                           Exit Sub
                                       End If
                                   Else
                                       ShowCannotRecompileMessage(MacroName, True, context)
                                       Exit Sub
                                   End If
                               End If
                           Else
                               ShowCannotRecompileMessage(MacroName, True, context)
                               Exit Sub
                           End If
                       End If
                   End If
			Else
				' A zip that expands without a DLL is reported with the MacroNotCompiled text as
				' error 6; if the zip itself is absent, e is left as extraction set it.
				e.ErrorMessage = My.Resources.MacroNotCompiled
				e.ErrorNumber = 6
			End If
		End If
	End Sub

	''' <summary>
	''' Runs the database's single events macro for one event and returns True when the event should
	''' be cancelled. It returns False at once when no events macro is stored, reuses the DLL
	''' already expanded in the temp folder once NoNeedForLoadingEventsMacro is set, and otherwise
	''' deletes stale temp copies, extracts and expands afresh, then sets that flag on success.
	''' </summary>
	Public Overrides Function RunEventsMacro(ByVal MacroIdentifier As String, ByVal context As ICommonCallingContext) As Boolean
		' Fixed names: the macro is stored under #EVENTS# plus the reserved name and written to
		' temp under these file names.
		Dim tmpZipFile_forEvents As String = "MACRORESERVEDNAMEFOREVENTS.QDVMACRO"
		Dim tmpDllFile_forEvents As String = "MACRORESERVEDNAMEFOREVENTS.dll"
		Dim tmpZipFileNameTemp_forEvents As String = "MACRORESERVEDNAMEFOREVENTS.zip"
		Dim macroIDMacroForEvents As String = "#EVENTS#"
		Const macroNameForEvents As String = "MACRORESERVEDNAMEFOREVENTS"
		Const macroDisplayNameForEvents As String = "Reserved Name for Events"

		Dim WasCanceled As Boolean = False

		If MacroExists(macroIDMacroForEvents & macroNameForEvents) = False Then
			Return False
		End If

		'extract the Dll file for running it
		Dim tmpZipFile_forEventsFullPath As String = Path.GetTempPath() & Path.GetFileName(Me.FullName).Trim() & ".blob" & "\" ' Me.FullName is like array_xx, so Path.GetFileName(..) returns array_xx

		' Fast path for a DLL expanded by an earlier event. The temp folder is the FullName's file
		' name plus .blob under the user temp path, which already ends with a separator; a
		' FullName ending in array_12 gives array_12.blob there.
		If System.IO.File.Exists(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents) And NoNeedForLoadingEventsMacro Then
			Dim returnedError() As String = Nothing
			' Same run, rebuild, rerun and store chain as for named macros, with the event id
			' passed so the event-macro argument shape is used and WasCanceled carries the macro's
			' decision back.
			If RunCompiledMacro(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, "", False, False, False, MacroIdentifier, WasCanceled, returnedError, context, False, False) = 9 Then
				If RecompileMacro(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents, macroDisplayNameForEvents, macroNameForEvents, tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, True, True, tmpZipFileNameTemp_forEvents) = 0 Then
					If RunCompiledMacro(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, "", False, False, False, MacroIdentifier, WasCanceled, returnedError, context, False, True) = 0 Then
						If System.IO.File.Exists(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents) Then
							If StoreRecompiledMacro(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents, macroIDMacroForEvents & macroNameForEvents, macroDisplayNameForEvents) <> 0 Then
								ShowCannotRecompileMessage("", True, context)
							End If
						Else
							ShowCannotRecompileMessage("", True, context)
						End If
					End If
				Else
					ShowCannotRecompileMessage("", True, context)
				End If
			End If

			' On this cached path a reported error shows a message and returns True, which cancels
			' the event; on the loading path below a reported error returns False.
			If Not IsNothing(returnedError) Then
				Dim x As String = ""
				x = returnedError(0)
				QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, x), MsgBoxStyle.Critical, "")
				Return True
			Else
				Return WasCanceled
			End If

		Else
			'First check if the event macro exists, if yes delete it to avoid overwriting
			If System.IO.File.Exists(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents) Then
				' Stale copies are deleted first; if either cannot be deleted nothing is run and
				' False is returned.
				Try
					System.IO.File.Delete(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents)
				Catch ex As Exception
					QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, tmpZipFile_forEventsFullPath & tmpZipFile_forEvents), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
					Return False
				End Try
			End If

			If System.IO.File.Exists(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents) Then
				Try
					System.IO.File.Delete(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents)
				Catch ex As Exception
					QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, tmpZipFile_forEventsFullPath & tmpDllFile_forEvents), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
					Return False
				End Try
			End If

			Try
				' A failed extraction is reported and returns False, so the event is not
				' cancelled.
				GetMacro(macroIDMacroForEvents & macroNameForEvents, tmpZipFile_forEventsFullPath & tmpZipFile_forEvents, True)
			Catch
				QDAPI.Common.MsgBox(String.Format(My.Resources.CannotExtractEventsMacro, tmpZipFile_forEventsFullPath & tmpZipFile_forEvents), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
				Return False
			End Try

			If System.IO.File.Exists(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents) Then
				Dim expandMessage As String = ""
				DirectCast(underlyingSetDB, QDAPI.QDVDatabase).QdvApi.ExpandFile(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents, tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, "*.dll", "", False, "", expandMessage, False, Nothing)
				If System.IO.File.Exists(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents) Then
					' A leftover rebuilt zip is removed, ignoring failures, so the existence check
					' after a rebuild sees only a freshly written one.
					If System.IO.File.Exists(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents) Then
						Try
							System.IO.File.Delete(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents)
						Catch
						End Try
					End If

					Dim returnedError() As String = Nothing
					If RunCompiledMacro(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, "", False, False, False, MacroIdentifier, WasCanceled, returnedError, context, False, False) = 9 Then
						If RecompileMacro(tmpZipFile_forEventsFullPath & tmpZipFile_forEvents, macroDisplayNameForEvents, macroNameForEvents, tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, True, True, tmpZipFileNameTemp_forEvents) = 0 Then
							If RunCompiledMacro(tmpZipFile_forEventsFullPath & tmpDllFile_forEvents, "", False, False, False, MacroIdentifier, WasCanceled, returnedError, context, False, True) = 0 Then
								If System.IO.File.Exists(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents) Then
									If StoreRecompiledMacro(tmpZipFile_forEventsFullPath & "\" & tmpZipFileNameTemp_forEvents, macroIDMacroForEvents & macroNameForEvents, macroDisplayNameForEvents) <> 0 Then
										ShowCannotRecompileMessage("", True, context)
									End If
								Else
									ShowCannotRecompileMessage("", True, context)
								End If
							End If
						Else
							ShowCannotRecompileMessage("", True, context)
						End If
					End If

					If Not IsNothing(returnedError) Then
						Dim x As String = ""
						x = returnedError(0)
						QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, x), MsgBoxStyle.Critical, "")
						Return False
					End If

					' Set only after a run with no reported error, so the next event takes the
					' fast path and skips extraction.
					NoNeedForLoadingEventsMacro = True
				Else
					' The zip expanded without producing a DLL.
					Return False
				End If
			End If

			' Also reached when the extracted zip is missing, in which case WasCanceled is still
			' False.
			Return WasCanceled
		End If
	End Function

	''' <summary>
	''' Converts mini-macro text to VB using the current fields and global variables, then wraps it
	''' between the generated declaration and end code. The preprocessor's "CANCEL" result is passed
	''' back unwrapped.
	''' </summary>
	Protected Overrides Function AdoptMiniMacroCode(ByVal sourceCode As String, ByVal IsTheEventsMacro As Boolean) As String

		Dim fields As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType) = GetFieldsList()
		Dim globalVariables As Dictionary(Of String, GlobalVariableInfo) = GetGlobalVariablesList()

		Dim code As String = MiniMacroProcessor.ConvertMiniMacroCodeToVB(sourceCode, fields, globalVariables)

		If code = "CANCEL" Then
			Return code
		End If

		Dim declarationCode1 As String = ""
		Dim endCode As String = ""
		GetMiniMacroDeclarationAndEndCode(declarationCode1, endCode, IsTheEventsMacro, fields, globalVariables)
		code = declarationCode1 & vbCrLf & code & vbCrLf & endCode

		Return code
	End Function

	''' <summary>
	''' Two set-database owners are equal only when they wrap the very same underlying database
	''' object; any other container is compared by FullName. So two owners built from different
	''' objects are not equal even when their FullName matches.
	''' </summary>
	Public Overrides Overloads Function Equals(obj As IMacroContainer) As Boolean
		If obj Is Nothing Then
			Return False
		Else
			Dim container = TryCast(obj, QdvSetDatabaseMacroOwner)
			If container Is Nothing Then '2020.02.28 TFS#12564
				Return Me.FullName = obj.FullName
			Else
				Return Me.underlyingSetDB Is container.underlyingSetDB '2020.02.28 TFS#12564
			End If
		End If
	End Function

	''' <summary>
	''' Left empty: no set-database state is updated after a mini macro runs.
	''' </summary>
	Public Overrides Sub OnAfterMiniMacroExecute(ByVal executionSucceeded As Boolean, ByVal forEvents As Boolean)
	End Sub

	''' <summary>
	''' Builds the VB text around converted mini-macro code. The declaration part opens
	''' QDV_Macro.Startup with a legacy-API EntryMethod, resets WasCanceled and the global error,
	''' and calls ProceedWithEvents, whose body is the user code. The end part closes that method
	''' and adds the error getters, an IconType enum and PostMessageWithIcon before closing the
	''' class and namespace.
	''' </summary>
	Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ByVal ForEventsMacro As Boolean, ByVal FieldList As System.Collections.Generic.Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), ByVal GlobalVariables As Dictionary(Of String, GlobalVariableInfo))

		Dim code As New System.Text.StringBuilder

		code.AppendLine("Imports Microsoft.VisualBasic")
		code.Append("Imports QDVUserAPI")
		code.AppendLine()
		code.Append("Imports System.Windows.Forms")
		code.AppendLine()
		code.Append("Imports System")
		code.AppendLine()
		code.Append("Imports System.Collections.Generic")
		code.AppendLine()
		code.Append("NameSpace QDV_Macro")
		code.AppendLine()
		code.Append("Public Class Startup")
		code.AppendLine()
		code.Append("Private Shared _RequestForExit as Boolean = False")
		code.AppendLine()
		code.Append("Private Shared _ReturnedError As QDVUserAPI.MacroExecutionError")
		code.AppendLine()
		' The four-value argument arrays built for event and editor event runs match this
		' signature; WasCanceled is ByRef so the macro's decision can be read back.
		code.Append("Public Shared Sub EntryMethod(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByVal EventName as String, ByRef WasCanceled as boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
		code.AppendLine()
		code.Append("WasCanceled = False")
		code.AppendLine()
		code.Append("'Es.ResetCounterDataWritten()")
		code.AppendLine()
		code.Append("ErrorHandling.EmptyGlobalErrorMessage()")
		code.AppendLine()
		code.Append("'Es.ClearAnomalyList()")
		code.AppendLine()
		code.Append("_RequestForExit = False")
		code.AppendLine()
		code.Append("_ReturnedError = Nothing")
		code.AppendLine()
		code.Append("ProceedWithEvents(setDB, EventName, WasCanceled, context)")
		code.AppendLine()
		code.Append("End Sub")
		code.AppendLine()
		code.AppendLine()
		code.Append("Private Shared Sub ProceedWithEvents(ByVal setDB As QDVUserAPI.QdvSetDatabase, ByVal EventName As String, ByRef WasCanceled As Boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
		code.AppendLine()
		' Clears the shared error before the custom lines run, so ReturnGlobalErrorMessage and
		' ReturnGlobalErrorNumber report only errors from this call.
		code.Append("_ReturnedError.ErrorMessage = """"")
		code.AppendLine()
		code.Append("_ReturnedError.ErrorNumber = 0")
		code.AppendLine()
		' The converted code is inserted right after this marker line, inside ProceedWithEvents.
		code.AppendLine("'Custom lines start here")

		Dim endCode1 As New System.Text.StringBuilder

		endCode1.Append("'Custom lines end here")
		endCode1.AppendLine()
		endCode1.Append("End Sub")
		endCode1.AppendLine()
		endCode1.AppendLine()
		endCode1.Append("Private Shared Function ReturnGlobalErrorMessage() As String")
		endCode1.AppendLine()
		endCode1.Append("Return _ReturnedError.ErrorMessage")
		endCode1.AppendLine()
		endCode1.Append("End function")
		endCode1.AppendLine()
		endCode1.AppendLine()
		endCode1.Append("Private Shared Function ReturnGlobalErrorNumber() As Integer")
		endCode1.AppendLine()
		endCode1.Append("Return _ReturnedError.ErrorNumber")
		endCode1.AppendLine()
		endCode1.Append("End function")
		endCode1.AppendLine()

		endCode1.AppendLine("Public Enum IconType")
		endCode1.AppendLine("    Information = 0")
		endCode1.AppendLine("    Exclamation = 1")
		endCode1.AppendLine("    Critical = 2")
		endCode1.AppendLine("    Question = 3")
		endCode1.AppendLine("End Enum")
		endCode1.AppendLine("")
		' Maps each IconType to the MsgBoxStyle of the same name with an empty title; any other
		' value falls back to a plain MsgBox.
		endCode1.AppendLine("Public Shared Sub PostMessageWithIcon(ByVal MessageToBePosted As String, Icon As IconType)")
		endCode1.AppendLine("    Select Case Icon")
		endCode1.AppendLine("        Case IconType.Critical")
		endCode1.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Critical, """")")
		endCode1.AppendLine("        Case IconType.Information")
		endCode1.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Information, """")")
		endCode1.AppendLine("        Case IconType.Question")
		endCode1.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Question, """")")
		endCode1.AppendLine("        Case IconType.Exclamation")
		endCode1.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Exclamation, """")")
		endCode1.AppendLine("        Case Else")
		endCode1.AppendLine("            MsgBox(MessageToBePosted)")
		endCode1.AppendLine("    End Select")
		endCode1.AppendLine("End Sub")
		endCode1.AppendLine()

		endCode1.Append("End Class")
		endCode1.AppendLine()
		endCode1.Append("End Namespace")

		DeclarationCode = code.ToString()
		EndCode = endCode1.ToString()
	End Sub

	''' <summary>
	''' Event macros may use the run, cancel and error-reading verbs plus the message verb; other
	''' mini macros get only the message verb, a list of one.
	''' </summary>
	Public Overrides Function GetAllowedMiniMacroVerbs(ByVal forEvents As Boolean) As System.Collections.Generic.IList(Of String)

		Dim result As New List(Of String)

		If forEvents Then
			result.Add("Mini_Verb_pRUNMACRO")
			result.Add("Mini_Verb_pCANCELOPERATION")
			result.Add("Mini_Verb_pGETERRORMESSAGE")
			result.Add("Mini_Verb_pGETERRORNUMBER")
		End If

		result.Add("Mini_Verb_pSHOWMESSAGE")

		Return result
	End Function

	''' <summary>
	''' The four set-database events an events macro can handle: opening and closing a set, before a
	''' drag and after a drop.
	''' </summary>
	Public Overrides Function GetAllowedEvents() As IList(Of String)
		Return New List(Of String) From {"event_On_Open_Set", "event_On_Close_Set", "event_Before_Drag_Set", "event_After_Drop_Set"}
	End Function

End Class
