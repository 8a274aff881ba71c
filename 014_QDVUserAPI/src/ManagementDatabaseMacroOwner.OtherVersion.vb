' Binds macro storage, compilation and execution to one management database. Storage calls (get,
' save, rename, remove, list, exists) pass straight to the underlying management DB.
' Compile-and-run requests go through DynamicCompiler and then DynamicAssemblies, which invoke
' QDV_Macro.Startup.EntryMethod with an argument array whose shape depends on the call kind:
' normal, event, request or mini-editor. The executionNestingLevel counter makes the execution
' provider's before/after hooks fire only around the outermost run. A precompiled DLL that reports
' status 9 is recompiled, run again, and the recompiled package is stored back in the database.
Imports System.CodeDom.Compiler
Imports System.IO
Imports Ixdaza
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase
Imports Ixdaza.DynamicCompilation
Imports System.Text

Friend Class ManagementDatabaseMacroOwner
	Inherits MacroOwnerBase

#Region "Private fields"

	''' <summary>
	''' Counts the runs currently active on this instance. CompileAndRunMacro and RunCompiledMacro
	''' raise it on entry and lower it in their Finally blocks. OnBeforeMacroExecute and
	''' OnAfterMacroExecute fire only when it is 1, so a macro that starts another macro (level 2)
	''' does not repeat the hooks.
	''' </summary>
	Private executionNestingLevel As Integer = 0

	''' <summary>
	''' One preprocessor per owner, exposed through MiniMacroProcessor; AdoptMiniMacroCode uses it
	''' to convert mini-macro source into VB.
	''' </summary>
	Private _MiniMacroProcessor As MiniMacroPreprocessor = New ManagementDatabaseMiniMacroPreprocessor()

	''' <summary>
	''' The wrapper object handed to user macros as their first EntryMethod argument, and the value
	''' returned by the Object property.
	''' </summary>
	Private managementDb As ManagementDatabase
	''' <summary>
	''' The store that every macro persistence call and the IsDirty flag delegate to; Equals
	''' compares owners by this reference.
	''' </summary>
	Private underlyingManagementDB As LorsaTro.Data.IMangementDB

	''' <summary>
	''' VB template for a new macro, with {0} as the class-name placeholder. Its EntryMethod line
	''' must stay character-for-character equal to vbEntryMethodSignature in CompileAndRunMacro,
	''' because that string is what the compiler is given to look for.
	''' </summary>
	Private _DefaultStartupCodeVb As String = _
				   "Imports Qdv.UserApi" & vbCrLf & _
				   "Imports Qdv.UserApi.ManagementDatabase" & vbCrLf & _
				   "Imports System" & vbCrLf & _
				   "Imports System.IO" & vbCrLf & _
				   "Imports System.Windows.Forms" & vbCrLf & _
				   "Imports Microsoft.VisualBasic" & vbCrLf & _
				   "Imports System.Collections.Generic" & vbCrLf & _
				   "Imports SpreadsheetGear" & vbCrLf & _
				   "Imports SpreadsheetGear.Advanced.Cells" & vbCrLf & _
				   vbCrLf & _
				   "'YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf & _
				   "Namespace QDV_Macro" & vbCrLf & vbCrLf & _
				   vbTab & "'DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf & _
				   vbTab & "'YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & vbTab & vbCrLf & _
				   vbTab & "Public Class {0}" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & "' DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf & _
				   vbTab & vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & "''' <param name=""managementDb"">The calling management database. When the macro is not attached to a" & vbCrLf & _
				   vbTab & vbTab & "''' management database, this parameter is set to <see langword=""null""/></param>" & vbCrLf & _
				   vbTab & vbTab & "''' <param name=""context"">The calling context containing additional information.</param>" & vbCrLf & _
				   vbTab & vbTab & "Public Shared Sub EntryMethod(ByVal managementDb As Qdv.UserApi.ManagementDatabase.IManagementDatabase, ByVal context as Qdv.UserApi.IManagementDbCallingContext)" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & "Try 'This is recommended to catch all errors to deliver proper error messages" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & "'This is the entry point of your macro" & vbCrLf & _
				   vbTab & vbTab & vbTab & "'You can add your code here below..." & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"")" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & "Catch GeneralError As Exception 'Catches all error to get proper message" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error)" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & vbTab & "Context.MustCancel = True 'Cancel the event if it is called through an event" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & vbTab & "End Try" & vbCrLf & vbCrLf & _
				   vbTab & vbTab & "End Sub" & vbCrLf & vbCrLf & _
				   vbTab & "End Class" & vbCrLf & vbCrLf & _
				   "End Namespace" & vbCrLf

	''' <summary>
	''' C# counterpart of the VB template. Besides the {0} class-name placeholder it contains
	''' literal braces, so it is only exposed through EscapeStartupCodeStringForFormat. Its
	''' EntryMethod line must match cSharpEntryMethodSignature in CompileAndRunMacro.
	''' </summary>
	Private _DefaultStartupCodeCsharp As String = _
				  "using System;" & vbCrLf & _
				  "using System.Collections.Generic;" & vbCrLf & _
				  "using System.Text;" & vbCrLf & _
				  "using Qdv.UserApi;" & vbCrLf & _
				  "using Qdv.UserApi.ManagementDatabase;" & vbCrLf & _
				  "using System.Windows.Forms;" & vbCrLf & vbCrLf & _
				  "// YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf & _
				  "namespace QDV_Macro" & vbCrLf & _
				  vbTab & "{" & vbCrLf & _
				  vbTab & "// DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf & _
				  vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & _
				  vbTab & "public class {0} {" & vbCrLf & vbCrLf & _
				  vbTab & vbTab & "// DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf & _
				  vbTab & vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf & vbCrLf & _
				  vbTab & vbTab & "/// <param name=""managementDb"">The calling management database. When the macro is not attached to a" & vbCrLf & _
				  vbTab & vbTab & "/// management database, this parameter is set to <see langword=""null""/></param>" & vbCrLf & _
				  vbTab & vbTab & "/// <param name=""context"">The calling context containing additional information.</param>" & vbCrLf & _
				  vbTab & vbTab & "[STAThread]" & vbCrLf & _
				  vbTab & vbTab & "public static void EntryMethod(Qdv.UserApi.ManagementDatabase.IManagementDatabase managementDb, Qdv.UserApi.IManagementDbCallingContext context)" & vbCrLf & _
				  vbTab & vbTab & "{" & vbCrLf & _
				  vbTab & vbTab & vbTab & "try {" & vbCrLf & vbCrLf & _
				  vbTab & vbTab & vbTab & "//Above Try statement is recommended to catch all errors to deliver proper error messages" & vbCrLf & vbCrLf & _
				  vbTab & vbTab & vbTab & "// This is the entry point of your macro" & vbCrLf & _
				  vbTab & vbTab & vbTab & "// You can add your code here below..." & vbCrLf & vbCrLf & _
				  vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"");" & vbCrLf & vbCrLf & _
				  vbTab & vbTab & vbTab & "}" & vbCrLf & _
				  vbTab & vbTab & vbTab & "catch (Exception GeneralError) {" & vbCrLf & _
				  vbTab & vbTab & vbTab & vbTab & "// Catches all error to get proper message" & vbCrLf & _
				  vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error);" & vbCrLf & _
				  vbTab & vbTab & vbTab & vbTab & "context.MustCancel = true;" & vbCrLf & _
				  vbTab & vbTab & vbTab & "}" & vbCrLf & _
				  vbTab & vbTab & "}" & vbCrLf & _
				  vbTab & "}" & vbCrLf & _
				  "}" & vbCrLf

	''' <summary>
	''' Both names are read once in the constructor and are not refreshed afterwards; FullName also
	''' locates the events-macro temp folder in RunEventsMacro.
	''' </summary>
	Private _FullName As String
	Private _Name As String
#End Region

#Region "Constructor"

	''' <summary>
	''' Reads UnderlyingManagementDB from managementDb straight away, so managementDb must not be
	''' Nothing. FullName comes from the connection's Database and Name from
	''' ConnectionManager.DatabaseName.
	''' </summary>
	Public Sub New(managementDb As ManagementDatabase, qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider)

		MyBase.New(qdvApi, callingContextProvider)
		Me.managementDb = managementDb
		underlyingManagementDB = managementDb.UnderlyingManagementDB
		_FullName = underlyingManagementDB.Connection.Database
		_Name = underlyingManagementDB.ConnectionManager.DatabaseName

	End Sub
#End Region

#Region "Public read-only properties"

	Public Overrides ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor
		Get
			Return _MiniMacroProcessor
		End Get
	End Property

	Public Overrides ReadOnly Property FullName As String
		Get
			Return _FullName
		End Get
	End Property

	Public Overrides ReadOnly Property Name As String
		Get
			Return _Name
		End Get
	End Property


	Public Overrides ReadOnly Property [Object] As Object
		Get
			Return managementDb
		End Get
	End Property

	''' <summary>
	''' Pass-through to the underlying database, so marking this owner dirty marks the database
	''' dirty and the reverse.
	''' </summary>
	Public Overrides Property IsDirty As Boolean
		Get
			Return underlyingManagementDB.IsDirty

		End Get
		Set(value As Boolean)
			underlyingManagementDB.IsDirty = value
		End Set
	End Property

	Public Overrides ReadOnly Property Kind As Macro.MacroContainerKinds
		Get
			Return Ixdaza.Macro.MacroContainerKinds.MacroIsInManagementDB
		End Get
	End Property

	''' <summary>
	''' Returns the template after EscapeStartupCodeStringForFormat, so callers receive the
	''' processed form and never the raw field.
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
#End Region

#Region "Public methods"
	''' <summary>
	''' Writes the stored macro identified by macroID to savingLocation. RunEventsMacro uses this to
	''' place the events package in its temp folder.
	''' </summary>
	Public Overrides Sub GetMacro(ByVal macroID As String, ByVal savingLocation As String, Optional ByVal replace As Boolean = True)
		underlyingManagementDB.GetMacro(macroID, savingLocation, replace)
	End Sub

	Public Overrides Sub RemoveMacro(macroID As String)
		underlyingManagementDB.RemoveMacro(macroID)
	End Sub

	Public Overrides Sub RenameMacro(macroID As String, newMacroName As String)
		underlyingManagementDB.RenameMacro(macroID, newMacroName)
	End Sub

	Public Overrides Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "")
		underlyingManagementDB.SaveMacro(macroID, sourceLocation, displayName)
	End Sub

	''' <param name="PathToDLL">This can have a value of a DirectoryName if Management Tool is executing a macro in a collection or
	''' a Database or a complete pathname if it is was called from an event in the Management Tool
	''' It can also be blank i.e. "", in this case, the DLL is created in the same directory as the code file.</param>
	Public Overrides Function CompileAndRunMacro(MacroName As String,
									macroFolder As String,
								   FilesToCompile As String(),
								   MacroID As String,
								   MacroLanguage As String,
								   ByRef MessageStack As String(),
								   CalledFromForeignMacroOwner As Boolean,
								   PathToDLL As String,
								   JustCompile As Boolean,
								   LinkedLibraries As Dictionary(Of String, String),
								   compileOptions As CompileOptions,
								   ByRef compilerErrors As CompilerErrorCollection,
								   Optional ByRef ErrorMetWhileCompiling As Boolean = False,
									Optional ByVal AvoidLicenseMessage As Boolean = False) As Object
		' Compiles FilesToCompile with the VB and C# entry signatures below. Only when there are
		' no compiler errors and JustCompile is False does it invoke
		' QDV_Macro.Startup.EntryMethod. It returns whatever the macro returns, or Nothing when
		' compilation fails, JustCompile is set, a global error message was raised, or the run
		' throws.
		Dim returned As Object = Nothing
		Dim returnedCompiled As CompilerResults = Nothing
		Dim vbEntryMethodSignature As String = "Public Shared Sub EntryMethod(ByVal managementDb As Qdv.UserApi.ManagementDatabase.IManagementDatabase, ByVal context as Qdv.UserApi.IManagementDbCallingContext)"
		Dim cSharpEntryMethodSignature As String = "public static void EntryMethod(Qdv.UserApi.ManagementDatabase.IManagementDatabase managementDb, Qdv.UserApi.IManagementDbCallingContext context)"
		Dim dynamCompile As New DynamicCompiler(Me.QdvApi)
		Dim contextForMacro As ICommonCallingContext = Nothing

		' Only a top-level call, one that is not foreign and has no macro already on the executing
		' stack, clears the silent message stack and the global error message. This keeps a nested
		' macro from wiping messages that the outer macro still has to report.
		If CalledFromForeignMacroOwner = False Then
			If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
				ErrorHandling.EmptySilentMessageStack()
				ErrorHandling.EmptyGlobalErrorMessage()
			End If
		End If

		returnedCompiled = dynamCompile.CompileMacro(MacroName, MacroID, macroFolder, FilesToCompile, MacroLanguage,
													 PathToDLL, LinkedLibraries, vbEntryMethodSignature, cSharpEntryMethodSignature,
													 compileOptions, ErrorMetWhileCompiling, AvoidLicenseMessage)

		' Copied even when compilation failed, so the caller can list the errors;
		' ErrorMetWhileCompiling is filled ByRef by the compiler call above.
		compilerErrors = dynamCompile.CompilerErrors

		' A Nothing result or any compiler error skips execution entirely; the method then returns
		' Nothing without touching MessageStack.
		If returnedCompiled IsNot Nothing AndAlso
		   returnedCompiled.Errors.Count = 0 Then
			If Not JustCompile Then
				Try
					' Raised inside the Try so that the Finally below always balances it, even
					' when the run throws.
					executionNestingLevel += 1
					Dim StartUpClass As String = "QDV_Macro.Startup"
					Dim EntryMethod As String = "EntryMethod"
					Dim args As Object()
					Dim DLLasAssembly As System.Reflection.Assembly = returnedCompiled.CompiledAssembly

					If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
						ErrorHandling.EmptySilentMessageStack()
					End If

					'set common api flag
					QDAPI.Common.DontDowngradeOfUpgrade = True

					' Two slots, matching EntryMethod(managementDb, context) in the templates.
					ReDim args(1)

					' An own call passes the wrapped database and a provider-built context. A
					' foreign call passes Nothing as the database, as the template documentation
					' describes for macros not attached to a database, and a fresh CallingContext
					' flagged IsForeignMacro. Both branches set contextForMacro, so the before and
					' after hooks always receive a context.
					If Not CalledFromForeignMacroOwner Then
						contextForMacro = GetContextForUserMacros("Called_From_Compiler", False, False)
						contextForMacro.MustCancel = False
						contextForMacro.UserDefinedObject = Nothing

						args(0) = managementDb
						args(1) = contextForMacro
					Else
						Dim contextForForeignMacro = New QDVAPIFunctions.CallingContext(
							Me.ExecutionContextProvider.QdvProxy.QdvManager) With
						{.MustCancel = False,
						.UserDefinedObject = Nothing, .CallingEventName = "", .IsFromEventMacro = False,
						.IsForeignMacro = True}

						args(0) = Nothing 'management
						args(1) = contextForForeignMacro
						contextForMacro = contextForForeignMacro
					End If
					If executionNestingLevel = 1 Then Me.ExecutionContextProvider.OnBeforeMacroExecute(contextForMacro)

					Dim dynamicAss As New DynamicAssemblies(Me.ExecutionContextProvider)
					returned = dynamicAss.RunCompiledMacro(DLLasAssembly, StartUpClass, EntryMethod, args, DynamicAssemblies.MacroKind.NormalMacro, False, PathToDLL)

					QDAPI.Common.DontDowngradeOfUpgrade = False


					' The silent message stack is read only after a run that did not throw; on an
					' exception MessageStack keeps its incoming value.
					MessageStack = ErrorHandling.GetSilentMessageStack()

					' A macro can report failure through the global error message without
					' throwing. In that case the message is shown and Nothing is returned in place
					' of the macro's result, while the Finally still runs the after hook.
					Dim customErrorMsg As String = ErrorHandling.GetGlobalErrorMessage
					If customErrorMsg <> "" Then
						QdvApi.MsgBox(customErrorMsg, MsgBoxStyle.Exclamation)
						Return Nothing
					End If

				Catch ex As Exception
					' Uses the inner exception's message when it exists and is not empty, so the
					' user sees the cause raised inside the macro and not the wrapper's message.
					Dim errorMessage As String = ex.Message
					If Not IsNothing(ex.InnerException) AndAlso
					   ex.InnerException.Message <> "" Then
						errorMessage = ex.InnerException.Message
					End If
					QdvApi.MsgBox(My.Resources.Resources.CannotCompileOrRun +
								 vbCrLf + vbCrLf + errorMessage,
								 MsgBoxStyle.Exclamation)
				Finally
					QDAPI.Common.DontDowngradeOfUpgrade = False
					' The after hook runs before the counter is lowered, so at the outermost level
					' it sees level 1, the same condition under which the before hook ran.
					If executionNestingLevel = 1 Then Me.ExecutionContextProvider.OnAfterMacroExecute(contextForMacro)
					executionNestingLevel -= 1
				End Try
			End If

		End If

		Return returned

	End Function

	Public Overrides Function CompileAndRunMacroForMiniEditor(MacroName As String,
															SelectedScope As String,
															CodeText As String,
															MacroID As String,
															ByRef MessageStack As String(),
															IncludeDbOfEstimate As Boolean,
															IncludeOverheadMinute As Boolean,
															DLLFullPath As String,
															ForEvents As Boolean,
															EventName As String,
															ByRef compilerErrors As System.CodeDom.Compiler.CompilerErrorCollection,
															Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object
		' Compiles CodeText from the mini editor and, when DLLFullPath is empty, runs it at once.
		' A plain mini macro gets one argument, the database. An event mini macro gets four:
		' database, EventName, a False canceled flag and a fresh context. The four match the
		' EntryMethod that GetMiniMacroDeclarationAndEndCode generates.
		Dim ReturnValue As Object = Nothing
		Try
			If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
				ErrorHandling.EmptySilentMessageStack()
			End If

			Dim args As Object() = Nothing
			If ForEvents = False Then
				ReDim args(0)
				args(0) = managementDb
			Else
				Dim eventsContext As ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
				eventsContext.MustCancel = False
				eventsContext.UserDefinedObject = Nothing
				ReDim args(3)
				args(0) = managementDb
				args(1) = EventName
				args(2) = False
				args(3) = eventsContext
			End If

			' Call compiler to create the temporary compiled file
			Dim compilerResults As System.CodeDom.Compiler.CompilerResults = Nothing
			Dim dynamicCompiler As New DynamicCompiler(Me.QdvApi)
			compilerResults = dynamicCompiler.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)
			compilerErrors = dynamicCompiler.CompilerErrors

			' Call Run Compiled Macro
			If DLLFullPath.Length = 0 AndAlso
			   compilerResults.Errors.Count = 0 Then
				Dim DynaAss As New DynamicAssemblies(Me.ExecutionContextProvider)
				' The progress-tick handler is attached only for this run and removed in Finally,
				' even when the run throws.
				AddHandler DynaAss.ExecutionProgressTick, AddressOf Me.TickHandler
				Try
					ReturnValue = DynaAss.RunCompiledMiniMacro(compilerResults.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", args, ForEvents, False)
				Finally
					RemoveHandler DynaAss.ExecutionProgressTick, AddressOf Me.TickHandler
				End Try
			End If

			' Get the listing of the messages written with the SHOWMSGBOX
			MessageStack = ErrorHandling.GetSilentMessageStack

			Return ReturnValue

		Catch ex As Exception
			' Internal error
		End Try
		' Any exception is caught without a message, and the method then returns whatever
		' ReturnValue held, Nothing if the run had not finished.
		Return ReturnValue
	End Function

	Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
		Return underlyingManagementDB.GetAllMacros()
	End Function

	''' <summary>
	''' Contexts are built by the execution provider, not by this owner, so every macro kind shares
	''' the same context construction.
	''' </summary>
	Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext
		Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
	End Function

	Public Overrides Function MacroExists(MacroID As String) As Boolean
		Return underlyingManagementDB.MacroExists(MacroID)
	End Function

	''' <summary>
	''' Runs an already compiled DLL and reports a status code. 0 means success. 1 means an error
	''' that was already shown to the user. 9 means the DLL must be recompiled: its references
	''' failed the check on load, or, on a first attempt, execution hit a missing assembly or a
	''' changed type. Callers answer 9 by recompiling and calling again with
	''' PostMessageWhenNeedRecompilation set to True.
	''' </summary>
	Public Overrides Function RunCompiledMacro(FullPathToDLL As String,
											 SelectedScope As String,
											 IncludeDbOfEstimate As Boolean,
											 IncludeOverheadMinute As Boolean,
											 ForMicroLanguage As Boolean,
											 EventIdentifier As String,
											 ByRef WasCanceled As Boolean,
											 ByRef MessageStack As String(),
											 context As ICommonCallingContext,
											 RefreshMacroOwnerFirst As Boolean,
											 PostMessageWhenNeedRecompilation As Boolean) As Integer
		'Determine if the dll must be reloaded 
		Dim dllWasLoaded As Boolean = False
		' dllWasLoaded tells whether this call loaded the file or reused an assembly already
		' loaded. Referenced assemblies are checked only on a fresh load.
		Dim assemblyToCall = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL,
																   dllWasLoaded)

		If dllWasLoaded AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(assemblyToCall) Then
			' Returned before the message stack, flag and hooks are touched, so asking for
			' recompilation leaves no state to undo.
			Return 9
		End If

		If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
			ErrorHandling.EmptySilentMessageStack()
		End If
		'set common API flag
		QDAPI.Common.DontDowngradeOfUpgrade = True

		Try
			executionNestingLevel += 1
			If executionNestingLevel = 1 Then Me.ExecutionContextProvider.OnBeforeMacroExecute(context)
			Dim StartupClass As String = "QDV_Macro.Startup"
			Dim EntryMethod As String = "EntryMethod"

			Dim mustBeCalledAs As Object()
			Dim macroType As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown

			' Three argument shapes. Normal: database and context. Event: database,
			' EventIdentifier, WasCanceled and context. Request (ForMicroLanguage): database,
			' scope, and the two include flags. An empty EventIdentifier is what selects the
			' normal shape over the event shape.
			If Not ForMicroLanguage Then
				If EventIdentifier = "" Then
					' TryCast yields Nothing when the context does not implement
					' IManagementDbCallingContext, and the macro then receives a null context.
					mustBeCalledAs = New Object() {managementDb, TryCast(context, IManagementDbCallingContext)}
					macroType = DynamicAssemblies.MacroKind.NormalMacro
				Else
					mustBeCalledAs = New Object() {managementDb, EventIdentifier, WasCanceled, TryCast(context, IManagementDbCallingContext)}
					macroType = DynamicAssemblies.MacroKind.EventMacro
				End If
			Else
				mustBeCalledAs = New Object() {managementDb, SelectedScope, IncludeDbOfEstimate, IncludeOverheadMinute}
				macroType = DynamicAssemblies.MacroKind.Request
			End If

			Dim dynamicAss As New DynamicAssemblies(Me.ExecutionContextProvider)
			AddHandler dynamicAss.ExecutionProgressTick, AddressOf Me.TickHandler
			Try
				dynamicAss.RunCompiledMacro(assemblyToCall, StartupClass,
					EntryMethod, mustBeCalledAs, macroType, True, FullPathToDLL)
			Finally
				RemoveHandler dynamicAss.ExecutionProgressTick, AddressOf Me.TickHandler
			End Try

			' The event entry method takes canceled ByRef, so the updated value is read back from
			' slot 2 of the argument array after the run.
			If Not ForMicroLanguage AndAlso
				EventIdentifier <> "" Then
				WasCanceled = CBool(mustBeCalledAs(2))
			End If

			MessageStack = ErrorHandling.GetSilentMessageStack


		Catch ex As Exception
			Dim errorDescription = DynamicAssemblies.AnalyzeExecutionError(ex)
			'Message box to show the complete error message
			If Not PostMessageWhenNeedRecompilation Then
				If errorDescription.IsMissingAssembly Or
				errorDescription.TypeWasChanged Then
					Return 9
				Else
					QdvApi.MsgBox(My.Resources.Resources.ErrorRunningMacro + "  " + vbCrLf + vbCrLf + errorDescription.ErrorMessage, MsgBoxStyle.Exclamation)
					Return 1
				End If
			Else
				QdvApi.MsgBox(My.Resources.Resources.ErrorRunningMacro + "  " + vbCrLf + vbCrLf + errorDescription.ErrorMessage, MsgBoxStyle.Exclamation)
				Return 1
			End If
		Finally
			'set common API flag
			QDAPI.Common.DontDowngradeOfUpgrade = False
			If executionNestingLevel = 1 Then Me.ExecutionContextProvider.OnAfterMacroExecute(context)
			executionNestingLevel -= 1
		End Try

		' Checked after the Finally, so the hooks have already run. A global error message takes
		' priority; otherwise a non-Nothing message stack is treated as an error report and only
		' its first entry is shown.
		Dim customErrorMsg As String = ErrorHandling.GetGlobalErrorMessage
		If customErrorMsg <> "" Then
			QdvApi.MsgBox(customErrorMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
			Return 1
		ElseIf Not IsNothing(MessageStack) Then
			QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
			Return 1
		End If
		Return 0
	End Function

	''' <summary>
	''' Runs a stored macro by name and turns any reported failure into a message box plus
	''' context.MustCancel = True. The error can come from the ErrorNumber/ErrorMessage pair in e or
	''' from the silent message stack.
	''' </summary>
	Public Overrides Sub RunCompiledMacro(MacroName As String,
										ByRef e As Ixdaza.UserApi.MacroExecutionError,
										context As ICommonCallingContext)

		''' In the Costing Table, call to this method is made without actually having a selected WBS row from the grid 
		''' So, the scopeWBS has been defined as  0 
		Dim MessageStack As String() = Nothing
		RunInternalQDVMacro(MacroName, 0, e, False, MessageStack, context)
		If e.ErrorNumber <> 0 AndAlso
			e.ErrorMessage <> "" Then
			QdvApi.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, e.ErrorMessage), MsgBoxStyle.Critical)
			context.MustCancel = True  'if error report, cancel estimate to avoid inconsistencies.
			Exit Sub
		End If
		If Not IsNothing(MessageStack) Then
			Dim sMsg As String = ""
			sMsg = MessageStack(0)
			QDAPI.Common.MsgBox(
				String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, sMsg),
				MsgBoxStyle.Critical)
			context.MustCancel = True
		End If

	End Sub

	''' <summary>
	''' Extracts the macro package, expands its DLL next to it and runs it, recompiling once when
	''' the run asks for it. Example: an extracted path C:\Tmp\Abc.qdvmacro gives folder "C:\Tmp\",
	''' zip name "Abc.qdvmacro", DLL "Abc.dll" and recompiled package "Abc.zip".
	''' </summary>
	Private Sub RunInternalQDVMacro(MacroName As String,
										ScopeWBS As Integer,
										ByRef e As MacroExecutionError,
										ForMiniRequest As Boolean,
										ByRef MessageStack As String(),
										context As ICommonCallingContext,
										Optional RefreshCompleteEstimateFirst As Integer = 0,
										Optional ForMini As Boolean = False)
		Dim sDBGUID As String = "" 'to fix  compile warning
		Dim fullpathTozip As String

		' sDBGUID is filled ByRef here and later prefixes the storage key when a recompiled
		' package is written back.
		fullpathTozip = ExtractMacroZipFile(MacroName, e, sDBGUID, ForMini)

		If fullpathTozip Is Nothing Then
			Exit Sub ' was canceled or error
		End If

		Dim folder As String = Path.GetDirectoryName(fullpathTozip) & "\"
		Dim ZipFilename As String = Path.GetFileName(fullpathTozip)
		Dim MacroNameWOExtension As String = Path.GetFileNameWithoutExtension(ZipFilename)
		Dim RecompiledMacroZipName As String = MacroNameWOExtension & ".zip"
		Dim newMacroCodeFilename As String = MacroNameWOExtension & ".dll"

		If Not File.Exists(folder & ZipFilename) Then
			Exit Sub ' should never occur
		End If
		'Expand macro cod file
		QdvApi.ExpandFile(folder & ZipFilename, folder & newMacroCodeFilename, "*.dll", "", False, "", "", False, Nothing)
		If Not File.Exists(folder & newMacroCodeFilename) Then
			e.ErrorMessage = My.Resources.MacroNotCompiled
			e.ErrorNumber = 6
			Exit Sub ' should never occur
		End If

		' Normal path. A status of 9 triggers RecompileMacro; on success the macro is run again
		' with the post-message flag True, and only a clean rerun stores the recompiled package.
		' Every other failure in this chain shows the cannot-recompile message.
		If Not ForMiniRequest Then
			Dim Rez As Integer = RunCompiledMacro(folder & newMacroCodeFilename,
				MessageStack, context, RefreshCompleteEstimateFirst = 1,
				False)
			If Rez = 9 Then ' need recompilation
				Dim Recompiled As Integer = RecompileMacro(folder & ZipFilename,
						MacroName, MacroNameWOExtension, folder & newMacroCodeFilename,
						False, False, RecompiledMacroZipName, CompileOptions.AutomaticRecompilation)
				If Recompiled = 0 Then
					Rez = RunCompiledMacro(folder & newMacroCodeFilename,
						MessageStack, context, RefreshCompleteEstimateFirst = 1, True)
					If Rez = 0 Then
						If File.Exists(folder & "\" & RecompiledMacroZipName) Then
							' The storage key is sDBGUID followed by the macro name without
							' extension, which is the key the package was extracted from.
							If StoreRecompiledMacro(folder & "\" & RecompiledMacroZipName,
										   sDBGUID & MacroNameWOExtension, MacroName) <> 0 Then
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
			' Request path. ScopeWBS 1 becomes the scope string "001" and any other value becomes
			' "", and ForMicroLanguage is True so RunCompiledMacro builds the request argument
			' shape. The recompile chain matches the normal path except that RecompileMacro and
			' ShowCannotRecompileMessage receive True.
			Dim Rez As Integer = RunCompiledMacro(folder & newMacroCodeFilename,
				CStr(IIf(ScopeWBS = 1, "001", "")), False, False, True, "", False,
				MessageStack, context, RefreshCompleteEstimateFirst = 1, False)
			If Rez = 9 Then ' need recompilation
				Dim Recompiled As Integer = RecompileMacro(folder & ZipFilename,
						MacroName, MacroNameWOExtension, folder & newMacroCodeFilename,
						True, False, RecompiledMacroZipName, CompileOptions.AutomaticRecompilation)
				If Recompiled = 0 Then
					Rez = RunCompiledMacro(folder & newMacroCodeFilename,
						CStr(IIf(ScopeWBS = 1, "001", "")), False, False,
						True, "", False, MessageStack, context, RefreshCompleteEstimateFirst = 1, True)
					If Rez = 0 Then
						If File.Exists(folder & "\" & RecompiledMacroZipName) Then
							If StoreRecompiledMacro(folder & "\" & RecompiledMacroZipName,
										 sDBGUID & MacroNameWOExtension, MacroName) <> 0 Then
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

	End Sub

	''' <summary>
	''' Runs the database's events macro for MacroIdentifier and returns the canceled flag the macro
	''' set. It returns False when the database holds no events macro, or when extraction, deletion
	''' or loading fails. The macro is stored under "#EVENTS#" followed by the reserved name, and it
	''' is unpacked once into a temp folder and reused afterwards.
	''' </summary>
	Public Overrides Function RunEventsMacro(MacroIdentifier As String, context As ICommonCallingContext) As Boolean
		Dim EventsMacroName As String = "MACRORESERVEDNAMEFOREVENTS.QDVMACRO"
		Dim DLLName As String = "MACRORESERVEDNAMEFOREVENTS.dll"
		Dim RecompiledMacroZipName As String = "MACRORESERVEDNAMEFOREVENTS.zip"
		Dim BLOBEventsMacroName As String = "#EVENTS#"
		Dim bCanceled As Boolean = False

		' If the underlying Access management database does not contain an event macro then no need to extract, 
		' compile or execute an event macro
		If Not MacroExists(BLOBEventsMacroName & "MACRORESERVEDNAMEFOREVENTS") Then
			Return False
		End If

		' One folder per database, named after the file part of FullName. Example: FullName
		' D:\Db\Costs.mdb gives <temp path>Costs.mdb.blob\.
		Dim folder As String = Path.GetTempPath() & Path.GetFileName(FullName).Trim & ".blob\"

		' The events macro is extracted the first time only, in the temp folder
		' If a DLL exists and is up to date then no need to extract from database, simply run
		If File.Exists(folder & DLLName) And NoNeedForLoadingEventsMacro Then
			Dim messageStack As String() = Nothing
			' Passing MacroIdentifier as EventIdentifier selects the four-argument event shape;
			' bCanceled receives the macro's canceled flag ByRef.
			Dim Rez As Integer = RunCompiledMacro(folder & DLLName, "", False, False, False, MacroIdentifier, bCanceled, messageStack, context, False, False)
			If Rez = 9 Then ' need recompilation
				Dim Recompiled As Integer = RecompileMacro(folder & EventsMacroName, "Reserved Name for Events",
						"MACRORESERVEDNAMEFOREVENTS", folder & DLLName,
						True, True, RecompiledMacroZipName, CompileOptions.AutomaticRecompilation)
				If Recompiled = 0 Then
					Rez = RunCompiledMacro(folder & DLLName, "", False, False, False, MacroIdentifier, bCanceled, messageStack, context, False, True)
					If Rez = 0 Then
						If File.Exists(folder & "\" & RecompiledMacroZipName) Then
							If StoreRecompiledMacro(folder & "\" & RecompiledMacroZipName,
										  BLOBEventsMacroName & "MACRORESERVEDNAMEFOREVENTS",
										  "Reserved Name for Events") <> 0 Then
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
			' An error report from the macro is shown with its first message; on this fast path
			' the method then returns True.
			If Not IsNothing(messageStack) Then
				Dim sMsg As String = ""
				sMsg = messageStack(0)
				QdvApi.MsgBox(
					String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, sMsg),
					MsgBoxStyle.Critical)
				Return True
			End If
		Else
			' Slow path: stale copies of the package and the DLL are deleted first so that the
			' extraction below writes fresh files. A file that cannot be deleted aborts with
			' False, because running an old DLL would not reflect the stored macro.
			If File.Exists(folder & EventsMacroName) Then
				Try
					File.Delete(folder & EventsMacroName)
				Catch ex As Exception
					QdvApi.MsgBox(String.Format(My.Resources.CannotDeleteFile, folder & EventsMacroName),
									MsgBoxStyle.Exclamation,
									String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
					Return False
				End Try
			End If
			' If a DLL exists then has been renamed when the event macro was loaded 
			' previously, delete so it can be re-extracted from the database
			If File.Exists(folder & DLLName) Then
				Try
					File.Delete(folder & DLLName)
				Catch ex As Exception
					QdvApi.MsgBox(String.Format(My.Resources.CannotDeleteFile, folder & DLLName),
									MsgBoxStyle.Exclamation,
									String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
					Return False
				End Try
			End If
			' Extract the event macro from the database
			Try
				GetMacro(BLOBEventsMacroName & "MACRORESERVEDNAMEFOREVENTS", folder & EventsMacroName) ' Extract the events macro from the database
			Catch ex As Exception
				QdvApi.MsgBox(String.Format(My.Resources.CannotExtractEventsMacro, folder & EventsMacroName),
								MsgBoxStyle.Exclamation,
								String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
				Return False
			End Try
			' Event macro zipped folder  (file) has been extracted into the temp folder above
			' If it exists then Expand macro code file 
			If File.Exists(folder & EventsMacroName) Then
				QdvApi.ExpandFile(folder & EventsMacroName, folder & DLLName, "*.dll", "", False, "", "", False, Nothing)
				If File.Exists(folder & DLLName) Then
					' A leftover recompiled package is removed, and failures are ignored, so the
					' File.Exists check after a recompilation can only find a package produced by
					' that recompilation.
					If File.Exists(folder & "\" & RecompiledMacroZipName) Then
						Try
							File.Delete(folder & "\" & RecompiledMacroZipName)
						Catch ex As Exception

						End Try
					End If
					Dim messageStack As String() = Nothing
					Dim Rez As Integer = RunCompiledMacro(folder & DLLName, "", False, False, False, MacroIdentifier, bCanceled, messageStack, context, False, False)
					If Rez = 9 Then ' Need recompilation
						Dim Recompiled As Integer = RecompileMacro(folder & EventsMacroName, "Reserved Name for Events",
								"MACRORESERVEDNAMEFOREVENTS", folder & DLLName,
								True, True, RecompiledMacroZipName, CompileOptions.AutomaticRecompilation)
						If Recompiled = 0 Then
							Rez = RunCompiledMacro(folder & DLLName, "", False, False, False, MacroIdentifier, bCanceled, messageStack, context, False, True)
							If Rez = 0 Then
								If File.Exists(folder & "\" & RecompiledMacroZipName) Then
									If StoreRecompiledMacro(folder & "\" & RecompiledMacroZipName,
												  BLOBEventsMacroName & "MACRORESERVEDNAMEFOREVENTS",
												  "Reserved Name for Events") <> 0 Then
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
					' Only a load that ends without an error report sets
					' NoNeedForLoadingEventsMacro; after that, later events take the fast path and
					' skip extraction.
					If Not IsNothing(messageStack) Then
						Dim sMsg As String = ""
						sMsg = messageStack(0)
						QdvApi.MsgBox(
							String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, sMsg),
							MsgBoxStyle.Critical)
						Return False
					Else
						NoNeedForLoadingEventsMacro = True
					End If
				Else
					Return False
				End If
			End If
		End If
		' False unless the events macro set its ByRef canceled argument during one of the runs
		' above.
		Return bCanceled

	End Function

	''' <summary>
	''' Converts mini-macro source to VB using the current field and global-variable lists, then
	''' wraps it between the generated declaration and end code. The converter's "CANCEL" result is
	''' returned unwrapped so that callers can detect it.
	''' </summary>
	Protected Overrides Function AdoptMiniMacroCode(sourceCode As String, IsTheEventsMacro As Boolean) As String
		Dim FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType) = GetFieldsList()
		Dim GlobalVariables As Dictionary(Of String, GlobalVariableInfo) = GetGlobalVariablesList()
		Dim ConvertedToNormalCode As String = MiniMacroProcessor.ConvertMiniMacroCodeToVB(sourceCode, FieldList, GlobalVariables)
		If ConvertedToNormalCode = "CANCEL" Then
			Return ConvertedToNormalCode
		End If
		Dim Declaration As String = ""
		Dim EndSub As String = ""
		GetMiniMacroDeclarationAndEndCode(Declaration, EndSub, IsTheEventsMacro, FieldList, GlobalVariables)
		Return Declaration + vbCrLf + ConvertedToNormalCode + vbCrLf + EndSub
	End Function

	''' <summary>
	''' Two owners of this type are equal only when they share the same underlying database object.
	''' Any other container is compared by FullName.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Macro.IMacroContainer) As Boolean
		If obj Is Nothing Then
			Return False
		End If

		Dim macroOwner = TryCast(obj, ManagementDatabaseMacroOwner)
		If macroOwner IsNot Nothing Then
			Return Me.underlyingManagementDB Is macroOwner.underlyingManagementDB
		End If

		Return Me.FullName = obj.FullName
	End Function


	Public Overrides Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean)
		' Does nothing
	End Sub


	''' <summary>
	''' Gets the beginning part of the VB code to insert when creating mini macro code: it contains the list of Imports and Public Class NNNNN definition code 
	''' and nested Public Sub EntryMethod  definition line
	''' </summary>
	Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String,
														 ByRef EndCode As String,
														 ForEventsMacro As Boolean,
														 FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType),
														 GlobalVariables As Dictionary(Of String, GlobalVariableInfo))
		' Emits a Startup class whose public EntryMethod takes managementDB, eventName, ByRef
		' canceled and context. This is the four-element event shape that RunCompiledMacro and
		' CompileAndRunMacroForMiniEditor build. EntryMethod resets canceled, the global error
		' message and the shared fields, then calls ProceedWithEvents. The converted user lines
		' become the body of ProceedWithEvents, between the two "Custom lines" markers.
		Dim BeginningOfMacroCode As New StringBuilder()
		BeginningOfMacroCode.AppendLine("Imports Microsoft.VisualBasic")
		BeginningOfMacroCode.AppendLine("Imports Qdv.UserApi.ManagementDatabase")
		BeginningOfMacroCode.AppendLine("Imports Qdv.UserApi")
		BeginningOfMacroCode.AppendLine("Imports QDVUserAPI")
		BeginningOfMacroCode.AppendLine("Imports System.Windows.Forms")
		BeginningOfMacroCode.AppendLine("Imports System")
		BeginningOfMacroCode.AppendLine("Imports System.Collections.Generic")
		BeginningOfMacroCode.AppendLine()
		BeginningOfMacroCode.AppendLine("NameSpace QDV_Macro")
		BeginningOfMacroCode.AppendLine()
		BeginningOfMacroCode.AppendLine("Public Class Startup")
		BeginningOfMacroCode.AppendLine("Private Shared _RequestForExit as Boolean = False")
		BeginningOfMacroCode.AppendLine("Private Shared _ReturnedError As Qdv.UserApi.MacroExecutionError")
		BeginningOfMacroCode.AppendLine("Public Shared Sub EntryMethod(managementDB As Qdv.UserApi.ManagementDatabase.IManagementDatabase, eventName as String, ByRef canceled as boolean, context as  Qdv.UserApi.IManagementDbCallingContext)")
		BeginningOfMacroCode.AppendLine("  canceled = False")
		BeginningOfMacroCode.AppendLine("  ErrorHandling.EmptyGlobalErrorMessage()")
		BeginningOfMacroCode.AppendLine("  _RequestForExit = False")
		BeginningOfMacroCode.AppendLine("  _ReturnedError = Nothing")
		BeginningOfMacroCode.AppendLine("  ProceedWithEvents(managementDB, eventName, canceled, context)")
		BeginningOfMacroCode.AppendLine("End Sub")
		BeginningOfMacroCode.AppendLine()
		BeginningOfMacroCode.AppendLine("Private Shared Sub ProceedWithEvents(managementDB As Qdv.UserApi.ManagementDatabase.IManagementDatabase, eventName as String, ByRef canceled as boolean, context as  Qdv.UserApi.IManagementDbCallingContext)")
		BeginningOfMacroCode.AppendLine("  _ReturnedError.ErrorMessage = """"")
		BeginningOfMacroCode.AppendLine("  _ReturnedError.ErrorNumber = 0")
		BeginningOfMacroCode.AppendLine("'Custom lines start here")

		' Closes ProceedWithEvents, then adds accessors for the stored error message and number.
		' It also adds an IconType enum with PostMessageWithIcon, which maps each enum value to
		' the matching MsgBoxStyle and falls back to a plain MsgBox, and finally closes the class
		' and namespace opened in the declaration.
		Dim EndOfMacroCode As New StringBuilder()
		EndOfMacroCode.AppendLine("'Custom lines end here")
		EndOfMacroCode.AppendLine("End Sub")
		EndOfMacroCode.AppendLine()
		EndOfMacroCode.AppendLine("Private Shared Function ReturnGlobalErrorMessage() As String")
		EndOfMacroCode.AppendLine("  Return _ReturnedError.ErrorMessage")
		EndOfMacroCode.AppendLine("End function")
		EndOfMacroCode.AppendLine()
		EndOfMacroCode.AppendLine("Private Shared Function ReturnGlobalErrorNumber() As Integer")
		EndOfMacroCode.AppendLine("  Return _ReturnedError.ErrorNumber")
		EndOfMacroCode.AppendLine("End function")
		EndOfMacroCode.AppendLine()
		EndOfMacroCode.AppendLine("Public Enum IconType")
		EndOfMacroCode.AppendLine("    Information = 0")
		EndOfMacroCode.AppendLine("    Exclamation = 1")
		EndOfMacroCode.AppendLine("    Critical = 2")
		EndOfMacroCode.AppendLine("    Question = 3")
		EndOfMacroCode.AppendLine("End Enum")
		EndOfMacroCode.AppendLine("")
		EndOfMacroCode.AppendLine("Public Shared Sub PostMessageWithIcon(ByVal MessageToBePosted As String, Icon As IconType)")
		EndOfMacroCode.AppendLine("    Select Case Icon")
		EndOfMacroCode.AppendLine("        Case IconType.Critical")
		EndOfMacroCode.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Critical, """")")
		EndOfMacroCode.AppendLine("        Case IconType.Information")
		EndOfMacroCode.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Information, """")")
		EndOfMacroCode.AppendLine("        Case IconType.Question")
		EndOfMacroCode.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Question, """")")
		EndOfMacroCode.AppendLine("        Case IconType.Exclamation")
		EndOfMacroCode.AppendLine("            MsgBox(MessageToBePosted, MsgBoxStyle.Exclamation, """")")
		EndOfMacroCode.AppendLine("        Case Else")
		EndOfMacroCode.AppendLine("            MsgBox(MessageToBePosted)")
		EndOfMacroCode.AppendLine("    End Select")
		EndOfMacroCode.AppendLine("End Sub")
		EndOfMacroCode.AppendLine()
		EndOfMacroCode.AppendLine("End Class")
		EndOfMacroCode.AppendLine("End Namespace")

		DeclarationCode = BeginningOfMacroCode.ToString()
		EndCode = EndOfMacroCode.ToString()
	End Sub


	''' <summary>
	''' Show-message is always allowed; event macros also get run-macro, set-macro-button and
	''' cancel-operation. Example: forEvents True returns 4 verbs, False returns 1.
	''' </summary>
	Public Overrides Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String)
		Dim allowedMiniMacroVerbs As New List(Of String)
		If forEvents Then
			allowedMiniMacroVerbs.Add("Mini_Verb_pRUNMACRO")
			allowedMiniMacroVerbs.Add("Mini_Verb_pSETMACROBUTTON")
			allowedMiniMacroVerbs.Add("Mini_Verb_pCANCELOPERATION")
		End If

		allowedMiniMacroVerbs.Add("Mini_Verb_pSHOWMESSAGE")
		Return allowedMiniMacroVerbs
	End Function


	''' <summary>
	''' Fixed set of 16 event names: before and after edit for the estimate and for a row, database
	''' open and close, and macro buttons 1 to 10, listed in string order so that Button_10 follows
	''' Button_1.
	''' </summary>
	Public Overrides Function GetAllowedEvents() As IList(Of String)
		Return New List(Of String) From {"event_On_After_Edit_Estimate",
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
				"event_On_Open_Database"}

	End Function

#End Region


End Class
