' Provides the shared base for macro containers that keep macros as zip packages: it extracts a
' package to a temp folder, runs the compiled DLL from it, and when a run reports
' NeedsRecompilation it recompiles, runs again and stores the rebuilt package back. Derived
' classes supply the storage members (GetMacroZipFile, SaveMacroFromZipFile, GetAllMacros,
' MacroExists) and the compile and run engines, and this class puts them in order. Stored macros
' are keyed by an ID made of a prefix such as "#NORMAL#", "#MINI#" or "#EVENTS#" followed by the
' macro name. Macros given as file paths use "#EXTERNAL#" instead. For the events macro, the DLL
' stays in the temp folder after the first run, and the AvoidLoadingEventsMacro flag lets later
' event calls skip extraction.
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports Ixdaza.DynamicCompilation
Imports System.CodeDom.Compiler
Imports Ixdaza.CommonApi

''' <summary>
''' Inherits MarshalByRefObject so it can be called across application domains.
''' InitializeLifetimeService returns Nothing, which keeps the remote lease from expiring.
''' </summary>
Friend MustInherit Class MacroOwnerBase
	Inherits MarshalByRefObject
	Implements IMacroOwner


#Region "Properties : Finy Version"
	Public MustOverride ReadOnly Property UserID As String Implements IMacroContainer.UserID
	Public MustOverride ReadOnly Property DefaultStartupCodeVb() As String Implements IMacroContainer.DefaultStartupCodeVb
	Public MustOverride ReadOnly Property DefaultStartupCodeCsharp() As String Implements IMacroContainer.DefaultStartupCodeCsharp
	Public MustOverride ReadOnly Property [Object] As Object Implements IMacroContainer.Object
	Public MustOverride ReadOnly Property Kind As MacroContainerKinds Implements IMacroContainer.Kind
	Public MustOverride Property IsDirty As Boolean Implements IMacroContainer.IsDirty
	Public MustOverride ReadOnly Property Name As String Implements IMacroContainer.Name
	Public MustOverride ReadOnly Property FullName As String Implements IMacroContainer.FullName
	''' <summary>
	''' Writes the stored package for a full prefixed ID to savingLocation. It serves both
	''' GetMacroZipFile and GetMacro of the interface. Callers here treat any exception as a failed
	''' extraction.
	''' </summary>
	Public MustOverride Sub GetMacroZipFile(macroID As String, savingLocation As String, Optional replace As Boolean = True) Implements IMacroContainer.GetMacroZipFile, IMacroContainer.GetMacro
	Public MustOverride Sub RemoveMacro(macroID As String) Implements IMacroContainer.RemoveMacro
	Public MustOverride Sub RenameMacro(macroID As String, newMacroName As String) Implements IMacroContainer.RenameMacro
	''' <summary>
	''' Stores a package under a full prefixed ID. StoreRecompiledMacro relies on this member
	''' throwing to detect failure.
	''' </summary>
	Public MustOverride Sub SaveMacroFromZipFile(macroID As String, sourceLocation As String, Optional displayName As String = "") Implements IMacroContainer.SaveMacroFromZipFile, IMacroContainer.SaveMacro
	''' <summary>
	''' Keys are full prefixed IDs and values are display names. GetMacroZipFileForExecution matches
	''' the value against the requested name and checks the key's prefix.
	''' </summary>
	Public MustOverride Function GetAllMacros() As System.Collections.Generic.Dictionary(Of String, String) Implements IMacroContainer.GetAllMacros
	Public MustOverride Function MacroExists(macroID As String) As Boolean Implements IMacroContainer.MacroExists


	''' <summary>
	''' Every caller in this class passes JustCompile = True. Errors come back through
	''' compilerErrors and ErrorMetWhileCompiling, which the recompile logic reads after the call.
	''' </summary>
	Public MustOverride Function CompileAndRunNormalMacro(MacroName As String, macroFolder As String, FilesToCompile() As String, MacroID As String, _
	MacroLanguage As String, ByRef MessageStack() As String, CalledFromForeignMacroOwner As Boolean, _
	PathToDLL As String, JustCompile As Boolean, LinkedLibraries As Dictionary(Of String, String), _
	compileOptions As CompileOptions, ByRef compilerErrors As CompilerErrorCollection, _
	Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object Implements IMacroOwner.CompileAndRunNormalMacro

	''' <summary>
	''' Compiles mini-language code that is already given as text. RecompileMacro supplies the
	''' converted code from AdoptMiniMacroCode.
	''' </summary>
	Public MustOverride Function CompileAndRunMiniMacro(MacroName As String, SelectedScope As String, CodeText As String, MacroID As String, _
	ByRef MessageStack() As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, _
	DLLFullPath As String, ForEvents As Boolean, EventName As String, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object Implements IMacroOwner.CompileAndRunMiniMacro

	''' <summary>
	''' The returned MacroExecutionResult drives the recompile flow here. Callers pass
	''' PostMessageWhenNeedRecompilation = False on the first attempt and True on the retry after
	''' recompiling.
	''' </summary>
	Public MustOverride Function RunCompiledNormalOrMiniMacro(FullPathToDLL As String, SelectedScope As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, _
	ForMicroLanguage As Boolean, EventIdentifier As String, ByRef WasCanceled As Boolean, _
	ByRef MessageStack() As String, context As ICommonCallingContext, _
	RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult Implements IMacroOwner.RunCompiledNormalOrMiniMacro

	Public MustOverride Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext Implements IMacroOwner.GetContextForUserMacros

	Public MustOverride Function Equals(obj As IMacroContainer) As Boolean Implements IMacroContainer.Equals

	Public MustOverride Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean) Implements IMacroOwner.OnAfterMiniMacroExecute

	''' <summary>
	''' Fills the ByRef declaration and end code. AdoptMiniMacroCode puts these around the converted
	''' macro body.
	''' </summary>
	Public MustOverride Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean, FieldList As System.Collections.Generic.Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), GlobalVariables As System.Collections.Generic.Dictionary(Of String, GlobalVariableInfo)) Implements IMacroOwner.GetMiniMacroDeclarationAndEndCode

#End Region


#Region "Events"

	''' <summary>
	''' Raised only through OnExecutionProgressTick. A handler can set exitRequested, which travels
	''' back ByRef to the code that raised the tick.
	''' </summary>
	Public Event ExecutionProgressTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean) Implements IMacroOwner.ExecutionProgressTick

#End Region


#Region "Fields"

	Private ReadOnly contextProvider As IExecutionContextProvider
	Private ReadOnly _QdvApi As QDAPI.Common
	''' <summary>
	''' Stays False until RunEventsMacro has extracted and run the events macro once. After that,
	''' RunEventsMacro reuses the DLL already in the temp folder.
	''' </summary>
	Private _AvoidLoadingEventsMacro As Boolean = False

#End Region


#Region "Properties"

	Public ReadOnly Property ExecutionContextProvider() As IExecutionContextProvider Implements IMacroOwner.ExecutionContextProvider
		Get
			Return contextProvider
		End Get
	End Property

	Public ReadOnly Property QdvApi() As QDAPI.Common Implements IMacroOwner.QdvApi
		Get
			Return _QdvApi
		End Get
	End Property

	Public Overridable Property AvoidLoadingEventsMacro() As Boolean Implements IMacroOwner.AvoidLoadingEventsMacro
		Get
			Return _AvoidLoadingEventsMacro
		End Get
		Set(ByVal Value As Boolean)
			_AvoidLoadingEventsMacro = Value
		End Set
	End Property

	''' <summary>
	''' The base reports no changed fields. Derived owners that track changes override this.
	''' </summary>
	Public Overridable ReadOnly Property ChangedFieldsCount As Integer Implements IMacroOwner.ChangedFieldsCount
		Get
			Return 0
		End Get
	End Property

	Public Overridable ReadOnly Property ChangedGlobalVariablesCount As Integer Implements IMacroOwner.ChangedGlobalVariablesCount
		Get
			Return 0
		End Get
	End Property

	''' <summary>
	''' A new empty dictionary is built on every read, so anything added to the returned instance is
	''' lost.
	''' </summary>
	Public Overridable ReadOnly Property Anomalies As Generic.Dictionary(Of String, String) Implements IMacroOwner.Anomalies
		Get
			Return New Generic.Dictionary(Of String, String)()
		End Get
	End Property

	''' <summary>
	''' The null processor is what AdoptMiniMacroCode uses to convert mini code unless a derived
	''' class supplies a real one.
	''' </summary>
	Public Overridable ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor Implements IMacroOwner.MiniMacroProcessor
		Get
			Return MiniMacroPreprocessor.NullProcessor
		End Get
	End Property

	''' <summary>
	''' Nothing turns off the retry with transformed code in RecompileMacro. A derived class returns
	''' a transformation to turn it on.
	''' </summary>
	Protected Overridable ReadOnly Property TransformationForWrongLegacyMacro As MacroCodeTransformation
		Get
			Return Nothing
		End Get
	End Property

#End Region


#Region "Constructor"

	''' <summary>
	''' Neither argument is checked. UpdateMacroButton tolerates a missing provider, but
	''' RunEventsMacro reads ExecutionContextProvider.QdvProxy directly.
	''' </summary>
	Protected Sub New(qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider)
		Me._QdvApi = qdvApi
		Me.contextProvider = callingContextProvider
	End Sub


#End Region


#Region "Methods: Common Finy Versuio"

	''' <summary>
	''' Starts as True, so any exception while loading or querying the macro leaves the macro
	''' reported as editable.
	''' </summary>
	Public Function IsMacroEditableInQdv(macroName As String, macroID As String) As Boolean Implements IMacroOwner.IsMacroEditableInQdv
		Dim editable As Boolean = True
		Try

			Using macro As QdvMacro = QdvMacro.CreateFromMacroContainer(macroName, macroID, Me, 3)
				editable = macro.IsMacroEditableInQdv()
			End Using
		Catch ex As Exception

		End Try
		Return editable
	End Function


	''' <summary>
	''' Doubles every brace except the "{0}" slot, so the result can go through String.Format with
	''' one argument. For example "Sub A() {0} { }" becomes "Sub A() {0} {{ }}": "{0}" is swapped
	''' for a placeholder, the braces are doubled, and the placeholder is restored.
	''' </summary>
	Protected Function EscapeStartupCodeStringForFormat(str As String) As String
		Dim placeHolder As String = "648E00B0-7A7F-4938-A9E5-0BCBC9DFE0CB"
		str = str.Replace("{0}", placeHolder)
		str = str.Replace("{", "{{")
		str = str.Replace("}", "}}")
		Return str.Replace(placeHolder, "{0}")
	End Function


	''' <summary>
	''' Compiles a normal macro
	''' </summary>
	''' <param name="macro">Macro to compile</param>
	''' <param name="compileOptions">Specifies if the dll has to be created or not (only check compilation)</param>
	Public Function CompileNormalMacro(macro As QdvMacro, compileOptions As CompileOptions, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object Implements IMacroOwner.CompileNormalMacro
		' Every language other than CSharp, including unknown values, compiles as "VB.NET".
		Dim lang As String
		Select Case macro.Language
			Case MacroLanguage.CSharp
				lang = "C#"
			Case Else
				lang = "VB.NET"
		End Select

		Dim messageStack() As String = Nothing
		' Only compiles, because JustCompile is True. References are keyed by file name without
		' extension, so two references with the same base name make ToDictionary throw an
		' ArgumentException.
		Return CompileAndRunNormalMacro(macro.MacroName, macro.MacroTmpFolder, macro.CodeFiles.Select(Function(cf) cf.RealPath).ToArray(), macro.MacroIdWithoutPrefix, lang, messageStack, False, macro.MacroDllPath, True, macro.References.ToDictionary(Function(linkLib) IO.Path.GetFileNameWithoutExtension(linkLib)), compileOptions, compilerErrors, ErrorMetWhileCompiling, AvoidLicenseMessage)
	End Function

	''' <summary>
	''' Returns False when there is no events macro, when events are suppressed, or when preparation
	''' fails. Otherwise it returns the cancel flag set by the macro. When the macro reports errors,
	''' the fast path returns True and the first-load path returns False.
	''' </summary>
	Public Overridable Function RunEventsMacro(MacroIdentifier As String, context As ICommonCallingContext) As Boolean Implements IMacroOwner.RunEventsMacro

		Dim EventsMacroFile As String = "MACRORESERVEDNAMEFOREVENTS.QDVMACRO"
		Dim EventsMacroDllFile As String = "MACRORESERVEDNAMEFOREVENTS.dll"
		' Note that this qdvMacro file works also for the old legacy events macro
		' (so that we don't have to worry about messages when importing a qda file

		Dim EventsMacroZipFile As String = "MACRORESERVEDNAMEFOREVENTS.zip"
		' The full storage ID is the events prefix followed by the reserved name. MacroExists,
		' GetMacroZipFile and StoreRecompiledMacro all use this form.
		Dim EventsMacroCompleteID As String = "#EVENTS#" & "MACRORESERVEDNAMEFOREVENTS"
		Dim Canceled As Boolean = False


		If MacroExists(EventsMacroCompleteID) = False Then
			Return False
		End If
		' While a macro is running, the proxy suppresses events, so an event raised by that macro
		' does not start the events macro again inside itself.
		If ExecutionContextProvider.QdvProxy.DoNotFireEvents Then
			' Since an event if fired, by executing another event, inside another event macro,
			' Don't fire events if this is from a macro execution (4-JAN-2017)
			Return False
		End If

		' The folder depends only on the container's FullName, so repeated calls for the same
		' container share the same DLL and package files.
		Dim EventMacroPath As String = GetMacroTmpFolderForExecution()

		EventsMacroFile = IO.Path.Combine(EventMacroPath, EventsMacroFile)
		EventsMacroDllFile = IO.Path.Combine(EventMacroPath, EventsMacroDllFile)
		EventsMacroZipFile = IO.Path.Combine(EventMacroPath, EventsMacroZipFile)

		' Fast path: the DLL is already extracted and a previous call set the flag, so no
		' extraction happens. The non-short-circuit And evaluates both conditions.
		If IO.File.Exists(EventsMacroDllFile) And AvoidLoadingEventsMacro = True Then
			' If the EventsMacroDllFile file is the latest version and
			' the compiles events macro has already been loaded
			' immediately execute the events macro
			Dim ErrorMessages() As String = Nothing
			Dim ExecutionResult As MacroExecutionResult
			' First attempt without a recompile message. The Canceled flag and any error messages
			' come back ByRef.
			ExecutionResult = RunCompiledNormalOrMiniMacro(EventsMacroDllFile, "", False, False, False, MacroIdentifier, Canceled, ErrorMessages, context, False, False)
			If ExecutionResult = MacroExecutionResult.NeedsRecompilation Then
				' RecompileMacro returns 0 on success. With isMiniMacro and isEventsMacro both
				' True, it uses the "#EVENTS#" prefix and the mini compile path, and writes
				' MACRORESERVEDNAMEFOREVENTS.zip next to the DLL.
				Dim recompileMacroSucceeded As Boolean = RecompileMacro(EventsMacroFile, "Reserved Name for Events", "MACRORESERVEDNAMEFOREVENTS", EventsMacroDllFile, True, True, IO.Path.GetFileName(EventsMacroZipFile)) = 0
				If Not recompileMacroSucceeded Then
					ShowCannotRecompileMessage("", True, context)
				Else
					' Second run after a successful rebuild, this time allowing the recompile
					' message if the macro still needs recompiling.
					ExecutionResult = RunCompiledNormalOrMiniMacro(EventsMacroDllFile, "", False, False, False, MacroIdentifier, Canceled, ErrorMessages, context, False, True)
					If ExecutionResult = MacroExecutionResult.Ok Then
						If Not IO.File.Exists(EventsMacroZipFile) Then
							ShowCannotRecompileMessage("", True, context)
						Else
							' Writes the rebuilt package back under the events ID, so later
							' sessions extract a DLL that no longer needs recompiling.
							Dim result = StoreRecompiledMacro(EventsMacroZipFile, "#EVENTS#" & "MACRORESERVEDNAMEFOREVENTS", "Reserved Name for Events")
							If result <> 0 Then
								ShowCannotRecompileMessage("", True, context)
							End If
						End If
					End If
				End If
			End If
			' Only the first collected message is shown to the user.
			If Not IsNothing(ErrorMessages) Then
				Dim MessageForMacroErrorsReported As String = ""
				MessageForMacroErrorsReported = ErrorMessages(0)

				QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, MessageForMacroErrorsReported), MsgBoxStyle.Critical)
				Return True
			End If
			Return Canceled
		End If

		' This code is executed only the first time the events macro is executed
		' for each edit session
		If IO.File.Exists(EventsMacroFile) Then
			' Stale files from an earlier session are removed first, so the existence checks below
			' only succeed for files extracted in this call.
			Try
				IO.File.Delete(EventsMacroFile)
			Catch ex As Exception
				QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, EventsMacroFile), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
				Return False
			End Try
		End If
		If IO.File.Exists(EventsMacroDllFile) Then
			Try
				IO.File.Delete(EventsMacroDllFile)
			Catch ex As Exception
				QDAPI.Common.MsgBox(String.Format(My.Resources.CannotDeleteFile, EventsMacroDllFile), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
				Return False
			End Try
		End If
		Try
			' Pulls the stored events package into the temp folder. Any exception aborts with a
			' message and returns False.
			GetMacroZipFile(EventsMacroCompleteID, EventsMacroFile, True)
		Catch
			QDAPI.Common.MsgBox(String.Format(My.Resources.CannotExtractEventsMacro, EventsMacroFile), MsgBoxStyle.Exclamation, String.Format(My.Resources.CannotRunMacroForEvents, MacroIdentifier))
			Return False
		End Try

		If IO.File.Exists(EventsMacroFile) = True Then

			' Extracts the DLL entries of the package to the EventsMacroDllFile path.
			QdvMacro.ExtractFilesFromMacroZip(EventsMacroFile, EventsMacroDllFile, QdvApi.GeneralTempDirectory, "*.dll", True)

			If IO.File.Exists(EventsMacroDllFile) Then


				' Removes a leftover rebuilt package, so the File.Exists check after recompiling
				' reflects only this run.
				If IO.File.Exists(EventsMacroZipFile) Then
					Try
						IO.File.Delete(EventsMacroZipFile)
					Catch
					End Try
				End If
				Dim ErrorMessages() As String = Nothing
				Dim ExecutionResult As MacroExecutionResult
				ExecutionResult = RunCompiledNormalOrMiniMacro(EventsMacroDllFile, "", False, False, False, MacroIdentifier, Canceled, ErrorMessages, context, False, False)
				If ExecutionResult = MacroExecutionResult.NeedsRecompilation Then
					Dim recompileMacroSucceeded As Boolean = RecompileMacro(EventsMacroFile, "Reserved Name for Events", "MACRORESERVEDNAMEFOREVENTS", EventsMacroDllFile, True, True, IO.Path.GetFileName(EventsMacroZipFile)) = 0
					If Not recompileMacroSucceeded Then
						ShowCannotRecompileMessage("", True, context)
					Else
						ExecutionResult = RunCompiledNormalOrMiniMacro(EventsMacroDllFile, "", False, False, False, MacroIdentifier, Canceled, ErrorMessages, context, False, True)
						If ExecutionResult = MacroExecutionResult.Ok Then
							If Not IO.File.Exists(EventsMacroZipFile) Then
								ShowCannotRecompileMessage("", True, context)
							Else
								Dim result = StoreRecompiledMacro(EventsMacroZipFile, "#EVENTS#" & "MACRORESERVEDNAMEFOREVENTS", "Reserved Name for Events")
								If result <> 0 Then
									ShowCannotRecompileMessage("", True, context)
								End If
							End If
						End If
					End If
				End If
				If Not IsNothing(ErrorMessages) Then
					Dim MessageForMacroErrorsReported As String = ""
					MessageForMacroErrorsReported = ErrorMessages(0)

					QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, My.Resources.MacroForEvents, vbCrLf, MessageForMacroErrorsReported), MsgBoxStyle.Critical)
					Return False
				End If
			Else
				' No Dll file found
				Return False
			End If

			' Reached whenever the DLL existed and no error messages came back, including after a
			' failed recompile. From then on, calls take the fast path.
			AvoidLoadingEventsMacro = True
		End If

		Return Canceled
	End Function

	''' <summary>
	''' Get the path of the folder where the macro files are extracted before their execution
	''' </summary>
	Private Function GetMacroTmpFolderForExecution() As String
		' The folder name is the container file's name plus ".blob". For example, a FullName of
		' "C:\Data\Job1.est" gives "<GeneralTempDirectory>\Job1.est.blob\", with a trailing
		' separator.
		Return IO.Path.Combine(QdvApi.GeneralTempDirectory, IO.Path.GetFileName(FullName).Trim() & ".blob\")
	End Function

	''' <summary>
	''' Get the path of the folder where the macro files are extracted before their execution
	''' </summary>
	Private Function GetExternalMacroTmpFolderForExecution(externalMacroFile As String) As String
		' Same naming rule applied to an external macro file, so each external file gets its own
		' ".blob" folder.
		Return IO.Path.Combine(QdvApi.GeneralTempDirectory, IO.Path.GetFileName(externalMacroFile).Trim() & ".blob\")
	End Function

	''' <summary>
	''' Returns 0 only after the rebuilt DLL is copied to recompiledDllPath and the rebuilt package
	''' is written beside it. Every failure, including any swallowed exception, returns 1.
	''' </summary>
	Private Function RecompileMacro(originalMacroZipPath As String, MacroName As String, MacroID As String, recompiledDllPath As String, isMiniMacro As Boolean, isEventsMacro As Boolean, recompiledMacroZipFilename As String, Optional compileOptions As CompileOptions = CompileOptions.DllCreation) As Integer Implements IMacroContainer.RecompileMacro
		Try

			' The events prefix takes priority over the mini prefix when both flags are set.
			Dim prefix As String = "#NORMAL#"
			If isEventsMacro Then
				prefix = "#EVENTS#"
			ElseIf isMiniMacro Then
				prefix = "#MINI#"
			End If
			' Loads the package into a macro object whose code files and DLL path point into
			' GeneralTempDirectory.
			Using macro As QdvMacro = QdvMacro.CreateFromMacroZipFile(MacroName, prefix & MacroID, originalMacroZipPath, QdvApi.GeneralTempDirectory, 3)
				' Without an existing DLL path the method gives up before deleting anything.
				If macro.MacroExistingDllPath Is Nothing Then
					' We cannot recompile since we don't have the source code.
					' (this happens when we are connected in a version that cannot compile the C# user function)
					Return 1
				End If
				' Delete the existing dll
				macro.CleanCompiledDll()

				Dim MessageStack() As String = Nothing

				Try

					' Both branches compile from the real paths of the extracted code files.
					Dim codeFiles As String() = macro.CodeFiles.Select(Function(cf) cf.RealPath).ToArray()
					' Normal macros are compiled from their files with their references. Mini and
					' events macros are rebuilt from text.
					If Not isMiniMacro Then
						Dim linkLibs As Dictionary(Of String, String) = macro.References.ToDictionary(Function(linkLib) IO.Path.GetFileNameWithoutExtension(linkLib))
						Dim lang As String
						If macro.Language = MacroLanguage.CSharp Then
							lang = "C#"
						Else
							lang = "VB.NET"
						End If

						' Forces silent mode during compilation so messages go to the silent
						' stack. The caller's setting is restored in Finally, even on exception.
						' initialMessageCount lets the code below spot messages added by this
						' compile.
						Dim wasSilent As Boolean = QDAPI.Common.MustBeSilent
						Dim initialMessageCount As Integer = 0
						If QDAPI.Common.GetSilentMessageStack() IsNot Nothing Then
							initialMessageCount = QDAPI.Common.GetSilentMessageStack().Length
						End If
						QDAPI.Common.MustBeSilent = True
						Dim errorMetWhileCompiling As Boolean = False
						Dim compilerErrors As CompilerErrorCollection = Nothing
						Try
							' The last argument suppresses the license message during this
							' background rebuild.
							CompileAndRunNormalMacro(MacroName, macro.MacroTmpFolder, codeFiles, MacroID, lang, MessageStack, False, macro.MacroDllPath, True, linkLibs, compileOptions, compilerErrors, errorMetWhileCompiling, True)
						Finally
							QDAPI.Common.MustBeSilent = wasSilent
						End Try
						' Kept because a retry overwrites compilerErrors, while the error text
						' shown to the user must come from the first attempt.
						Dim firstCompilerErrors As CompilerErrorCollection = compilerErrors
						If errorMetWhileCompiling Then
							' When a transformation exists and reports that it rewrote the code,
							' the error state is cleared and the code is compiled again. The
							' outcome of that second compile decides the return value.
							If TransformationForWrongLegacyMacro IsNot Nothing AndAlso TransformationForWrongLegacyMacro.TransformCode(macro.MacroTmpFolder, codeFiles, linkLibs, lang, compilerErrors) Then
								errorMetWhileCompiling = False
								MessageStack = Nothing
								CompileAndRunNormalMacro(MacroName, macro.MacroTmpFolder, codeFiles, MacroID, lang, MessageStack, False, macro.MacroDllPath, True, linkLibs, compileOptions, compilerErrors, errorMetWhileCompiling, True)
							ElseIf Not QDAPI.Common.MustBeSilent Then
								Dim errorMessage As String = ""
								Dim messageCount As Integer = 0
								If QDAPI.Common.GetSilentMessageStack() IsNot Nothing Then
									messageCount = QDAPI.Common.GetSilentMessageStack().Length
								End If
								' The newest silent message becomes the headline, followed by
								' non-warning errors from the first five entries. For example,
								' with entries 0 to 6 and entry 1 a warning, only entries 0, 2, 3
								' and 4 are listed.
								If messageCount > initialMessageCount Then
									errorMessage = QDAPI.Common.GetSilentMessageStack()(messageCount - 1)
									If firstCompilerErrors IsNot Nothing Then
										Dim errorList As String = ""
										Dim maxErrors As Integer = 5
										For index As Integer = 0 To firstCompilerErrors.Count - 1
											If index + 1 <= maxErrors AndAlso Not firstCompilerErrors(index).IsWarning Then
												errorList &= "  - "
												errorList &= firstCompilerErrors(index).ErrorText
												errorList &= vbCrLf
											End If
										Next
										If errorList <> "" Then
											errorMessage = errorMessage & vbCrLf & vbCrLf & errorList
										End If
									End If
								Else
									' Fallback text when compiling added no message to the silent
									' stack.
									errorMessage = String.Format("Compile Errors in {0} Macro", MacroName)
								End If
								QDAPI.Common.MsgBox(errorMessage, MsgBoxStyle.Exclamation)
							End If
						End If
						' Still failing after any retry, so nothing is exported or copied.
						If errorMetWhileCompiling Then
							Return 1
						End If
					Else
						' Store the original code of the macro (so that an old macro can be recompiled if needed,
						' and the consistency of the original macro is not messed-up)
						Dim originalCode As String = ""
						' Only the first code file is read. With no code files, an empty string is
						' converted.
						If codeFiles.Length > 0 Then
							Using sr As New IO.StreamReader(codeFiles(0))
								originalCode = sr.ReadToEnd()
							End Using
						End If
						' Turns the mini-language source into full VB wrapped in the owner's
						' declaration and end code.
						Dim targetCode = AdoptMiniMacroCode(originalCode, isEventsMacro)

						Dim MessageFordMacrosCompilationErrors As Boolean = False
						Dim compilerErrors As CompilerErrorCollection = Nothing
						' ForEvents follows isEventsMacro. A compile failure is reported through
						' the ByRef flag, not through an exception.
						CompileAndRunMiniMacro(MacroName, "", targetCode, MacroID, MessageStack, False, False, macro.MacroDllPath, isEventsMacro, "", compilerErrors, MessageFordMacrosCompilationErrors)
						If MessageFordMacrosCompilationErrors Then
							Return 1
						End If
					End If

					' Save the macro to macro zip file
					Dim tmpMacroPasswordHash As String = macro.MacroPasswordHash
					' A missing password hash is exported as an empty string.
					If tmpMacroPasswordHash Is Nothing Then tmpMacroPasswordHash = ""
					' The package goes into the folder of recompiledDllPath under the given file
					' name. Callers check for exactly this file before storing it.
					macro.ExportToZipFile(IO.Path.Combine(IO.Path.GetDirectoryName(recompiledDllPath), recompiledMacroZipFilename), tmpMacroPasswordHash, True)


					' Copy it
					IO.File.Copy(macro.MacroDllPath, recompiledDllPath, True)

					' Success is returned only after both the export and the DLL copy have
					' completed.
					Return 0

				Catch
				End Try
			End Using
		Catch

		End Try

		' Reached when an exception was swallowed inside the Using or around it.
		Return 1
	End Function

	''' <summary>
	''' Converts any exception from SaveMacroFromZipFile into 1. Returns 0 otherwise.
	''' </summary>
	Private Function StoreRecompiledMacro(ZipFileToStore As String, CompleteMacroID As String, MacroName As String) As Integer Implements IMacroContainer.StoreRecompiledMacro
		Try
			SaveMacroFromZipFile(CompleteMacroID, ZipFileToStore, MacroName)

		Catch
			Return 1
		End Try

		Return 0
	End Function

	''' <summary>
	''' Runs a stored or external macro and recompiles once if needed. Setup failures are reported
	''' through e. forMiniRequest selects the mini run and the "#MINI#" lookup.
	''' </summary>
	Public Overridable Sub RunCompiledNormalMacroOrRequestWithRecompile(macroNameOrPath As String, wbsScope As String, includeDbOfEstimate As Boolean, includeOverheadMinute As Boolean, ByRef e As MacroExecutionError, forMiniRequest As Boolean, ByRef messageStack() As String, context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean) Implements IMacroOwner.RunCompiledNormalMacroOrRequestWithRecompile

		Dim MacroIsExternal As Boolean = IsMacroExternal(macroNameOrPath)

		Dim macroID As String = ""
		' On success macroID receives the key prefix, for example "#NORMAL#". Nothing means e
		' already holds the error.
		Dim ZipFileToExtract As String = GetMacroZipFileForExecution(macroNameOrPath, e, macroID, forMiniRequest)
		If ZipFileToExtract Is Nothing Then
			Return
		End If

		' The DLL and the rebuilt package share the package's base name. For example
		' "<tmp>\Report.QDVMACRO" gives "<tmp>\Report.dll" and "<tmp>\Report.zip".
		Dim tmpFolder As String = IO.Path.GetDirectoryName(ZipFileToExtract) & "\"
		Dim macroName As String = IO.Path.GetFileNameWithoutExtension(IO.Path.GetFileName(ZipFileToExtract))
		Dim RecompiledMacroFile As String = macroName & ".zip"
		RecompiledMacroFile = IO.Path.Combine(tmpFolder, RecompiledMacroFile)
		Dim DllName As String = macroName & ".dll"
		DllName = IO.Path.Combine(tmpFolder, DllName)

		If IO.File.Exists(ZipFileToExtract) = False Then
			Return
		End If

		' Extracts the DLL entries of the package to DllName. If no DLL appears, error 6 is set
		' below.
		QdvMacro.ExtractFilesFromMacroZip(ZipFileToExtract, DllName, QdvApi.GeneralTempDirectory, "*.dll", True)
		If IO.File.Exists(DllName) Then

			If forMiniRequest = False Then

				' Normal macro path: first run, then a rebuild through RecompileMacro with the
				' name only, which adds "#NORMAL#" back itself.
				Dim executionResult = RunCompiledNormalMacro(DllName, messageStack, context, RefreshMacroOwnerFirst, False)
				If executionResult = MacroExecutionResult.NeedsRecompilation Then
					If RecompileMacro(ZipFileToExtract, macroNameOrPath, macroName, DllName, False, False, IO.Path.GetFileName(RecompiledMacroFile), CompileOptions.DllCreation) = 0 Then
						Dim secondResult = RunCompiledNormalMacro(DllName, messageStack, context, RefreshMacroOwnerFirst, True)
						If secondResult = MacroExecutionResult.Ok Then
							If Not IO.File.Exists(RecompiledMacroFile) Then
								ShowCannotRecompileMessage(macroNameOrPath, False, context)
								Return
							Else
								If Not MacroIsExternal Then
									' External macros come from a file path, not from the
									' container, so only stored macros are written back under
									' prefix plus name.
									Dim result = StoreRecompiledMacro(RecompiledMacroFile, macroID & macroName, macroNameOrPath)
									If result <> 0 Then
										ShowCannotRecompileMessage(macroNameOrPath, False, context)
										Return
									End If
								End If
							End If
						End If
					Else
						ShowCannotRecompileMessage(macroNameOrPath, False, context)
						Return
					End If
				End If

			Else

				' Mini request path. The cancel flag is passed as Nothing, so any cancellation the
				' macro reports is not kept.
				Dim executionResult = RunCompiledNormalOrMiniMacro(DllName, wbsScope, includeDbOfEstimate, includeOverheadMinute, True, "", Nothing, messageStack, context, RefreshMacroOwnerFirst, False)
				If executionResult = MacroExecutionResult.NeedsRecompilation Then
					If RecompileMacro(ZipFileToExtract, macroNameOrPath, macroName, DllName, True, False, IO.Path.GetFileName(RecompiledMacroFile), CompileOptions.DllCreation) = 0 Then
						Dim secondResult = RunCompiledNormalOrMiniMacro(DllName, wbsScope, includeDbOfEstimate, includeOverheadMinute, True, "", Nothing, messageStack, context, RefreshMacroOwnerFirst, True)
						If secondResult = 0 Then
							If Not IO.File.Exists(RecompiledMacroFile) Then
								ShowCannotRecompileMessage(macroNameOrPath, True, context)
								Return
							Else
								If Not MacroIsExternal Then
									Dim result = StoreRecompiledMacro(RecompiledMacroFile, macroID & macroName, macroNameOrPath)
									If result <> 0 Then
										ShowCannotRecompileMessage(macroNameOrPath, True, context)
										Return
									End If
								End If
							End If
						End If
					Else
						ShowCannotRecompileMessage(macroNameOrPath, True, context)
						Return
					End If
				End If

			End If


		Else
			' Error 6 means no DLL could be extracted. The codes used elsewhere are 2 for not
			' found, 3 and 4 for delete failures, and 5 for folder or extraction failures.
			e.ErrorMessage = My.Resources.MacroNotCompiled
			e.ErrorNumber = 6
			Return
		End If
	End Sub

	''' <summary>
	''' Runs with no scope or event identifier and no mini flags. The cancel value is passed as a
	''' literal and is therefore discarded.
	''' </summary>
	Public Function RunCompiledNormalMacro(FullPathToDLL As String, MessageStack() As String, context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult Implements IMacroOwner.RunCompiledNormalMacro
		Return RunCompiledNormalOrMiniMacro(FullPathToDLL, "", False, False, False, "", False, MessageStack, context, RefreshMacroOwnerFirst, PostMessageWhenNeedRecompilation)
	End Function

	''' <summary>
	''' Turns failures into cancellation of the calling context: a setup error in e, or any message
	''' in the stack, whose first entry becomes the error message with number 1.
	''' </summary>
	Public Overridable Sub RunCompiledNormalMacroWithRecompile(macroNameOrPath As String, ByRef e As MacroExecutionError, context As ICommonCallingContext) Implements IMacroOwner.RunCompiledNormalMacroWithRecompile
		Dim messageStack() As String = Nothing
		RunCompiledNormalMacroOrRequestWithRecompile(macroNameOrPath, "", False, False, e, False, messageStack, context, False)
		If e.ErrorNumber <> 0 AndAlso e.ErrorMessage <> "" Then
			context.MustCancel = True
			Return
		End If
		If IsNothing(messageStack) = False Then
			e.ErrorNumber = 1
			e.ErrorMessage = messageStack(0)
			context.MustCancel = True
			Return
		End If
	End Sub

	''' <summary>
	''' Resolves the name to a storage ID, clears stale files, ensures the temp folder exists, and
	''' copies or extracts the package there. Returns the package path, or Nothing with err filled.
	''' </summary>
	Protected Friend Function GetMacroZipFileForExecution(MacroNameOrPath As String, ByRef err As MacroExecutionError, ByRef Prefix As String, isRequest As Boolean) As String

		Prefix = ""
		If isRequest Then
			Prefix = "#MINI#"
		Else
			Prefix = "#NORMAL#"
		End If
		' The path is adapted before the external check, so both this check and IsMacroExternal
		' see the same form.
		MacroNameOrPath = LorsaTro.Common.CommonUtility.AdaptPathWithUserNameAndOtherStuff(MacroNameOrPath)
		Dim MacroName As String = ""
		Dim tmpFolder As String
		Dim MacroIsExternal = IsMacroExternal(MacroNameOrPath)
		If MacroIsExternal = True Then
			Prefix = "#EXTERNAL#"
			MacroName = IO.Path.GetFileNameWithoutExtension(MacroNameOrPath.Trim())
			tmpFolder = GetExternalMacroTmpFolderForExecution(MacroNameOrPath)
		Else

			Dim dictAllMacros As Dictionary(Of String, String) = GetAllMacros()

			' The display name must match after trimming, ignoring case, and the key must start
			' with the requested prefix. The first match wins.
			For Each kvp In dictAllMacros
				If kvp.Value.ToUpper().Trim() = MacroNameOrPath.ToUpper().Trim() _
		   AndAlso Left(kvp.Key, Len(Prefix)) = Prefix Then
					MacroName = kvp.Key
					Exit For
				End If
			Next
			If MacroName = "" Then

				err.ErrorMessage = String.Format(My.Resources.CannotFindMacro, MacroNameOrPath)
				err.ErrorNumber = 2
				Return Nothing
			End If

			' Splits the key after its second "#". For example "#NORMAL#Report" gives Prefix
			' "#NORMAL#" and MacroName "Report".
			Dim i As Integer = 0
			For position As Integer = 1 To Len(MacroName)
				If Mid(MacroName, position, 1) = "#" Then
					i = i + 1
					If i = 2 Then
						Prefix = Left(MacroName, position).Trim()
						MacroName = Mid(MacroName, position + 1).Trim()
						Exit For
					End If
				End If
			Next

			tmpFolder = GetMacroTmpFolderForExecution()
		End If

		Dim ZipFileToExtract As String = MacroName & ".QDVMACRO"
		ZipFileToExtract = IO.Path.Combine(tmpFolder, ZipFileToExtract)
		Dim DllName As String = MacroName & ".dll"
		DllName = IO.Path.Combine(tmpFolder, DllName)

		' Stale files are deleted first, so the returned package is always freshly extracted for
		' this run.
		If IO.File.Exists(ZipFileToExtract) Then
			Try
				IO.File.Delete(ZipFileToExtract)
			Catch ex As Exception
				err.ErrorMessage = String.Format(My.Resources.CannotDeleteFile, ZipFileToExtract)
				err.ErrorNumber = 3
				Return Nothing
			End Try
		End If
		If IO.File.Exists(DllName) Then
			Try
				IO.File.Delete(DllName)
			Catch ex As Exception
				err.ErrorMessage = String.Format(My.Resources.CannotDeleteFile, DllName)
				err.ErrorNumber = 4
				Return Nothing
			End Try
		End If
		Try
			If IO.Directory.Exists(tmpFolder) = False Then
				IO.Directory.CreateDirectory(tmpFolder)
			End If
		Catch ex As Exception
			err.ErrorMessage = String.Format(My.Resources.CannotCreateFolder, tmpFolder)
			err.ErrorNumber = 5
			Return Nothing
		End Try

		' External macros are copied from their path. Stored macros are extracted through the
		' derived container.
		Try
			If MacroIsExternal Then
				IO.File.Copy(MacroNameOrPath, ZipFileToExtract, True)
			Else
				GetMacroZipFile(Prefix & MacroName, ZipFileToExtract, True)
			End If
		Catch
			err.ErrorMessage = String.Format(My.Resources.CannotExtractMacro, ZipFileToExtract)
			err.ErrorNumber = 5
			Return Nothing
		End Try

		Return ZipFileToExtract
	End Function

	''' <summary>
	''' True for drive-letter paths such as "D:\m\x.zip" and for paths starting with "\\" or "//".
	''' "Report" gives False. Padding keeps Mid and Left valid for short input: "" becomes "  ", so
	''' the second character is a space. AndAlso binds tighter than OrElse, so the drive test is one
	''' group.
	''' </summary>
	Protected Friend Shared Function IsMacroExternal(MacroNameOrPath As String) As Boolean
		MacroNameOrPath = LorsaTro.Common.CommonUtility.AdaptPathWithUserNameAndOtherStuff(MacroNameOrPath)
		Return Mid(MacroNameOrPath & "  ", 2, 1) = ":" AndAlso Asc(UCase(Left(MacroNameOrPath & " ", 1))) >= 65 AndAlso Asc(UCase(Left(MacroNameOrPath & " ", 1))) <= 90 OrElse MacroNameOrPath.StartsWith("//") OrElse MacroNameOrPath.StartsWith("\\")
	End Function

	''' <summary>
	''' Order matters: first get the fields and globals, then build the declaration and end code,
	''' let SpeedUpMiniMacroCode edit all three builders, and only then convert the body.
	''' </summary>
	Protected Overridable Function AdoptMiniMacroCode(sourceCode As String, IsTheEventsMacro As Boolean) As String
		Dim FieldsList = GetMiniMacrosFieldsList()
		Dim GlobalVariables = GetGlobalVariablesList()

		Dim declarationCode As String = ""
		Dim endCode As String = ""
		GetMiniMacroDeclarationAndEndCode(declarationCode, endCode, IsTheEventsMacro, FieldsList, GlobalVariables)

		Dim sourceCodeBuilder As New Text.StringBuilder(sourceCode)
		Dim declarationCodeBuilder As New Text.StringBuilder(declarationCode)
		Dim endCodeBuilder As New Text.StringBuilder(endCode)

		SpeedUpMiniMacroCode(sourceCodeBuilder, declarationCodeBuilder, endCodeBuilder)

		sourceCode = sourceCodeBuilder.ToString()
		declarationCode = declarationCodeBuilder.ToString()
		endCode = endCodeBuilder.ToString()

		Dim targetCode As String = MiniMacroProcessor.ConvertMiniMacroCodeToVB(sourceCode, FieldsList, GlobalVariables)

		' "CANCEL" from the converter is passed back unwrapped, so no declaration or end code is
		' added around it.
		If targetCode = "CANCEL" Then
			Return targetCode
		End If
		' Result layout is declaration, converted body and end code, separated by line breaks.
		targetCode = declarationCode & vbCrLf & targetCode & vbCrLf & endCode

		Return targetCode
	End Function

	''' <summary>
	''' Normal macros get the macro wording. Mini code from an event context gets the event wording
	''' and the event's name. Other mini code gets the request wording.
	''' </summary>
	Private Sub ShowCannotRecompileMessage(name As String, ForMiniLanguage As Boolean, context As ICommonCallingContext) Implements IMacroContainer.ShowCannotRecompileMessage
		Dim MacroType As String = ""
		Dim MacroErrorsDescription As String = ""
		If ForMiniLanguage = False Then
			MacroErrorsDescription = String.Format(My.Resources.MacroHasWrongReferences, vbCrLf)
			MacroType = My.Resources.MustRecompileMacro
		Else
			If context IsNot Nothing AndAlso context.IsFromEventMacro Then
				MacroErrorsDescription = String.Format(My.Resources.EventHasWrongReferences, vbCrLf)
				MacroType = My.Resources.MustRecompileEvent
				name = context.CallingEventName
			Else
				MacroErrorsDescription = String.Format(My.Resources.RequestHasWrongReferences, vbCrLf)
				MacroType = My.Resources.MustRecompileRequest
			End If
		End If

		' The details are added only when there is a name. For events this is the event name from
		' the context, even though RunEventsMacro passes an empty string.
		If String.IsNullOrEmpty(name) = False Then
			MacroErrorsDescription &= vbCrLf & vbCrLf & String.Format(My.Resources.RecompileWarningDetails, vbCrLf, name, Me.Name)
		End If
		QDAPI.Common.MsgBox(MacroErrorsDescription, MsgBoxStyle.Critical, MacroType)
	End Sub

	''' <summary>
	''' The base supplies no fields, so mini code converted here sees no field declarations unless a
	''' derived class overrides this.
	''' </summary>
	Public Overridable Function GetMiniMacrosFieldsList() As System.Collections.Generic.Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType) Implements IMacroOwner.GetMiniMacrosFieldsList
		Return New System.Collections.Generic.Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)()
	End Function

	Public Overridable Function GetGlobalVariablesList() As Dictionary(Of String, GlobalVariableInfo) Implements IMacroOwner.GetGlobalVariablesList
		Return New Dictionary(Of String, GlobalVariableInfo)
	End Function

	''' <summary>
	''' The name is escaped first and then bracketed. Numeric globals start at 0, dates at Nothing,
	''' and every other type at an empty string.
	''' </summary>
	Protected Function CreateGlobalVariablesDeclaration(globVar As Generic.KeyValuePair(Of String, GlobalVariableInfo)) As String

		Dim globVarName As String = MiniMacroPreprocessor.EscapeGlobalVarName(globVar.Key)

		Select Case globVar.Value.VarType
			Case EGlobalVarType.TypeNumeric
				Return "Public [" & globVarName & "] As Double = 0"
			Case EGlobalVarType.TypeDate
				Return "Public [" & globVarName & "] As Date = Nothing"
			Case Else
				Return "Public [" & globVarName & "] As String = """" "
		End Select
	End Function

	''' <summary>
	''' Maps each field format to a VB declaration with a default value. Unlisted formats use the
	''' field type's ToString as the type name, with no initializer.
	''' </summary>
	Protected Function CreateFieldsDeclaration(fld As Generic.KeyValuePair(Of String, MiniMacroPreprocessor.FieldAssociatedType)) As String
		Select Case fld.Value.FieldType
			Case FieldFormat.yUnformatted, FieldFormat.yLongText, FieldFormat.TypeString, FieldFormat.TypeNonValidatedString
				Return "Public [" & fld.Key & "] As String = """" "

			Case FieldFormat.yValue, FieldFormat.TypeNumeric
				Return "Public [" & fld.Key & "] As Double = 0"
			Case FieldFormat.yInteger
				Return "Public [" & fld.Key & "] As Integer = 0"

			Case FieldFormat.yDate
				Return "Public [" & fld.Key & "] As Date = Nothing"
			Case FieldFormat.yBoolean
				Return "Public [" & fld.Key & "] As Boolean = False"
			Case FieldFormat.yGUID
				Return "Public [" & fld.Key & "] As Guid = Nothing"
			Case FieldFormat.yObject
				Return "Public [" & fld.Key & "] As Object = Nothing"
			Case FieldFormat.Unknown
				Return "Public [" & fld.Key & "] As Object = Nothing"
			Case Else
				Return "Public [" & fld.Key & "] As " & fld.Value.ToString()
		End Select
	End Function

	''' <summary>
	''' Receives the mutable builders before conversion, so an override can rewrite the body, the
	''' declaration code and the end code together.
	''' </summary>
	Public Overridable Sub SpeedUpMiniMacroCode(macroCode As Text.StringBuilder, declarationCode As Text.StringBuilder, endCode As Text.StringBuilder) Implements IMacroOwner.SpeedUpMiniMacroCode
		' To be optionally overridden in the inherited class
	End Sub

	Public Overridable Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String) Implements IMacroOwner.GetAllowedMiniMacroVerbs
		Return New List(Of String)
	End Function

	Public Overridable Function GetAllowedEvents() As IList(Of String) Implements IMacroOwner.GetAllowedEvents
		Return New List(Of String)
	End Function

	''' <summary>
	''' Its signature matches the event, so it can be attached as a handler that forwards engine
	''' ticks to subscribers of ExecutionProgressTick.
	''' </summary>
	Protected Sub TickHandler(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
		OnExecutionProgressTick(currentTick, maxTick, exitRequested)
	End Sub

	Protected Sub OnExecutionProgressTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)
		RaiseEvent ExecutionProgressTick(currentTick, maxTick, exitRequested)
	End Sub

	''' <summary>
	''' Does nothing when there is no execution context provider.
	''' </summary>
	Public Overridable Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements IMacroOwner.UpdateMacroButton
		If ExecutionContextProvider IsNot Nothing Then
			ExecutionContextProvider.UpdateMacroButton(macroButtonNumber, macroButtonNewData)
		End If
	End Sub

	''' <summary>
	''' For each prefixed macro it lowers the macro version to the target and saves the macro back.
	''' Normal macros other than the reserved events macro also get fixed references and a
	''' recompile. If that compile fails, the original DLL is restored.
	''' </summary>
	Public Overridable Sub ConvertAllMacrosToEstimateFileVersion(estimateFileVersion As Decimal) Implements IMacroOwner.ConvertAllMacrosToEstimateFileVersion
		Dim allMacros = GetAllMacros()
		For Each pair In allMacros
			Dim macroID = pair.Key
			Dim macroName = pair.Value
			If macroID.StartsWith("#NORMAL#") OrElse macroID.StartsWith("#MINI#") OrElse macroID.StartsWith("#EVENTS#") Then
				Using macro = Ixdaza.Macro.QdvMacro.CreateFromMacroContainer(macroName, macroID, Me, 3)
					' The version is only ever lowered to the value for the target file version,
					' never raised.
					Dim proxyVersion As Integer = QDVUserAPI.ProxyVersion.GetProxyVersionFromEstimateFileVersion(estimateFileVersion)
					If macro.MacroVersion > proxyVersion Then
						macro.MacroVersion = proxyVersion
					End If
					' Excludes the events macro when it is stored under the normal prefix with the
					' reserved display name.
					If macroID.StartsWith("#NORMAL#") AndAlso Not macroName.Equals("Reserved Name for Events", System.StringComparison.InvariantCultureIgnoreCase) Then
						'update the referenced libraries
						Dim referencedLibs As IList(Of String) = New List(Of String)
						For Each linkLib In macro.References
							referencedLibs.Add(IO.Path.GetFileNameWithoutExtension(linkLib))
						Next
						Ixdaza.Macro.MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(referencedLibs, macro.UserApiVersion, False, estimateFileVersion)
						macro.SetReferences(referencedLibs)

						'try to recompile the macro
						Dim dllFile = IO.Directory.GetFiles(macro.MacroTmpFolder, "*.dll").FirstOrDefault()
						If dllFile IsNot Nothing Then

							'backup the original macro in order to recover it if the recompiliation fails
							Dim dllBackup = dllFile + ".old"
							Try
								IO.File.Copy(dllFile, dllBackup)
								Dim recompileOptions As CompileOptions = CompileOptions.DllCreationCheckCompilation
								' Compiles to a DLL and checks the compilation, using this owner
								' as the compile engine.
								Dim compilationSucceeded = macro.CompileMacro(Me, recompileOptions)

								If compilationSucceeded Then
									Try
										'remove the backup
										IO.File.Delete(dllBackup)
									Catch ex As Exception

									End Try
								Else
									Try
										'copy the backup in the tmp dll dile
										IO.File.Copy(dllBackup, dllFile, True)

										' After restoring the old DLL, marks it for recompilation
										' instead of leaving the failed rebuild in place.
										Ixdaza.DynamicCompilation.AssemblyInjector.MarkIxdazaMacroAssemblyForRecompilation(dllFile)
									Catch ex As Exception

									End Try
								End If

							Catch ex As Exception

							Finally
								'remove the backup
								If IO.File.Exists(dllBackup) Then
									Try
										IO.File.Delete(dllBackup)
									Catch ex As Exception

									End Try
								End If

							End Try

						End If
					End If
					' Runs for every prefixed macro, so version and reference changes are saved
					' even when no recompile happened.
					macro.SaveToMacroContainer(Me, False)
				End Using
			End If
		Next
	End Sub

	''' <summary>
	''' Returning Nothing gives the remoted object an unlimited lease, so it stays alive as long as
	''' its app domain does.
	''' </summary>
	Public Overrides Function InitializeLifetimeService() As Object
		Return Nothing
	End Function

#End Region

End Class
