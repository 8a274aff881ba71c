Imports LorsaTro.Data
Imports Ixdaza.Macro
Imports QDAPI = Ixdaza.UserApi
Imports System.CodeDom.Compiler
Imports Ixdaza.UserApi
Imports Ixdaza.DynamicCompilation
Imports QDVCoreAPI

Friend Class QdvArticleDatabaseMacroOwner
  Inherits MacroOwnerBase

#Region "Fields"

  Private articleDB As QDVArticleDatabase
  Private underlyingArticleDB As ArticleDatabase

#End Region

#Region "Properties"

''' <summary>
''' Returns the number of changes that have been performed
''' </summary>
Public Overrides ReadOnly Property ChangedFieldsCount As Integer
    Get
      Return articleDB.ChangedFieldsCount
    End Get
End Property

Public Overrides ReadOnly Property MiniMacroProcessor() As MiniMacroPreprocessor
    Get
        Return _MiniMacroProcessor
    End Get
End Property
Private _MiniMacroProcessor As New ArticleDatabaseMiniMacroPreprocessor()

Private _FieldsNotToExposeToAPIs As List(Of String) = Nothing
Private ReadOnly Property FieldsNotToExposeToAPIs As List(Of String)
  Get
    ' The list is built once per owner on first use. GetFieldsList compares it against column
    ' map keys, not ColumnIds.
    If _FieldsNotToExposeToAPIs Is Nothing Then
      Dim fieldList As New List(Of String)
              fieldList.Add("RowID")
              fieldList.Add("TaskIndex")
              fieldList.Add("ProgressStatementItBelongs")
      fieldList.Add("ReferenceToInternalArticle")
      fieldList.Add("QuantityForSellingPrice")
              fieldList.Add("IsSplittedIntoSeveralGantt")
              fieldList.Add("FreeField")
              fieldList.Add("EncodingFreeNumField")
              fieldList.Add("NewFreeTextField")
      fieldList.Add("DataIsWrong")
      fieldList.Add("SellingDataIsWrong")
              fieldList.Add("LockedStatus")
              fieldList.Add("SetStatus")
      fieldList.Add("FutureUse1")
      fieldList.Add("FutureUse2")
      fieldList.Add("FutureUse3")
      fieldList.Add("FutureUse4")
      fieldList.Add("FutureUse5")
      fieldList.Add("FutureUse6")
      fieldList.Add("InternalArticleName")
      fieldList.Add("EmbeddedExcelNeedsCalc")

      fieldList.Add("TextInGantt")
      fieldList.Add("KeyInGantt")
      fieldList.Add("Percent")

      fieldList.Add("TextInWBS")
      fieldList.Add("KeyInWBS")
      fieldList.Add("PercentWBS")
      'obsolete fields
      fieldList.Add("TaskInWBS")
              fieldList.Add("QuantityInOptions")
              fieldList.Add("QuantityInMinutes")
              _FieldsNotToExposeToAPIs = fieldList
    End If
    Return _FieldsNotToExposeToAPIs
  End Get
End Property

''' <summary>
''' Returns code to be placed in a macro that would use by default this macroOwner
''' </summary>
Public Overrides ReadOnly Property DefaultStartupCodeCsharp As String
  Get
    Throw New NotImplementedException
  End Get
End Property

''' <summary>
''' Returns code to be placed in a macro that would use by default this macroOwner
''' </summary>
Public Overrides ReadOnly Property DefaultStartupCodeVb As String
  Get
    Throw New NotImplementedException
  End Get
End Property


Public Overrides ReadOnly Property FullName As String
  Get
    Return _FullName 'access underlying DB for faster access
  End Get
End Property
Private _FullName As String

Public Overrides Property IsDirty As Boolean
  Get
    ' The dirty flag lives on the underlying database, so it is shared with anything else that
    ' holds the same database.
    Return underlyingArticleDB.IsDirty
  End Get
  Set(value As Boolean)
    underlyingArticleDB.IsDirty = value
  End Set
End Property

Public Overrides ReadOnly Property Kind As Ixdaza.Macro.MacroContainerKinds
  Get
    Return MacroContainerKinds.ArticleDatabase
  End Get
End Property

Public Overrides ReadOnly Property Name As String
  Get
    Return _Name  'access underlying DB for faster access
  End Get
End Property
Private _Name As String

Public Overrides ReadOnly Property [Object] As Object
  Get
    Return articleDB
  End Get
End Property

#End Region

#Region "Methods"

Public Sub New(ByVal articleDB As QDVArticleDatabase, qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider)
  MyBase.New(qdvApi, callingContextProvider)
  Me.articleDB = articleDB
  ' The underlying database is fixed at construction. Macro storage and IsDirty always go to
  ' this instance.
  Me.underlyingArticleDB = articleDB._CurrentArticleDatabase
  ' FullName and Name are read once here and not refreshed afterwards.
  _FullName = underlyingArticleDB.DatabaseInfo.FullName
  _Name = underlyingArticleDB.DatabaseInfo.Name
End Sub


''' <summary>
''' Copy the given macro to the given location
''' </summary>
''' <param name="replace">[OPTIONAL, DEFAULT=TRUE] If set to TRUE and a macro with the
''' same name already exist, it will replace it</param>
Public Overrides Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True)
  underlyingArticleDB.GetMacro(macroID, savingLocation, replace)
End Sub

''' <summary>
''' Returns the "top" and "bottom" part of the code that containes the default
''' declarations and namespaces as well as the events handler.
''' </summary>
''' <param name="DeclarationCode">Returned "top" part of the macro container's default code</param>
''' <param name="EndCode">Returned "bottom" part of the macro container's default code</param>
''' <param name="ForEventsMacro">Caller indicates if we are talking about the code
''' that should be placed in an events macro</param>
''' <param name="FieldList">List of the fields that are available for current container</param>
''' <param name="GlobalVariables">List of global variables in the current container
''' </param>
''' <remarks>
''' This method is only used by mini-macro processing in order to get the "default code"
''' needed for the user code to successfully compile. Thus it's OK to remove
''' instruction(s) that refer to not-yet-implemented feature that are not part of
''' the mini-macro processing, as long as everything needed for mini-macro is still
''' available in the generated default code
''' </remarks>
Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String,
                                                       ByRef EndCode As String,
                                                       ForEventsMacro As Boolean,
                                                       FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType),
                                                       GlobalVariables As Dictionary(Of String, GlobalVariableInfo))
    'At this level, we don't support which global variable are available, nor event handlers declaration
    ' we create only the list if specified fields

    Dim fieldAccessVarName As String = Me.MiniMacroProcessor.FieldAccessPrefix & "FieldsClass"
    Dim fieldsClass As New System.Text.StringBuilder
    ' The fields class is generated only for non-event macros that have at least one field.
    ' Otherwise nothing is appended for it.
    If ForEventsMacro = False AndAlso FieldList.Count > 0 Then
          fieldsClass.Append(String.Format("Public Class {0}", fieldAccessVarName))
          fieldsClass.AppendLine()
          fieldsClass.Append("'This class contains the articles FieldNames")
          fieldsClass.AppendLine()
          For Each field In FieldList
              fieldsClass.Append(CreateFieldsDeclaration(field))
              fieldsClass.AppendLine()
          Next
          fieldsClass.Append("End Class")
          fieldsClass.AppendLine()
      End If
    'And then generates the return string
    Dim returnValue As New System.Text.StringBuilder
    returnValue.Append("Imports QDVUserAPI")
    returnValue.AppendLine()
    returnValue.Append("Imports System.Windows.Forms")
    returnValue.AppendLine()
    returnValue.Append("Imports System")
    returnValue.AppendLine()
    returnValue.Append("Imports System.Collections.Generic")
    returnValue.AppendLine()

    returnValue.Append("NameSpace QDV_Macro")
    returnValue.AppendLine()

    returnValue.Append(fieldsClass.ToString)

    returnValue.Append("Public Class Startup")
    returnValue.AppendLine()
    returnValue.Append("'TO BE REPLACED BY USED FIELDS")
    returnValue.AppendLine()
    returnValue.AppendLine("' used for IntelliSense")
    ' The variable name is the field access prefix itself, and its type is the generated
    ' "<prefix>FieldsClass".
    If ForEventsMacro = False AndAlso FieldList.Count > 0 Then
      returnValue.Append(String.Format("Private {1} as {0} = New {0}()", fieldAccessVarName, Me.MiniMacroProcessor.FieldAccessPrefix))
      returnValue.AppendLine()
    End If

    ' The generated class keeps this flag and the Tick event as Shared members, because
    ' EntryMethod is Shared and is invoked without an instance.
    returnValue.Append("Private Shared _RequestForExit as Boolean = False")
    returnValue.AppendLine()

    returnValue.Append("Public Shared Event Tick(currentTick as Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
    returnValue.AppendLine()

    returnValue.Append("Public Shared Sub EntryMethod(ByVal articleDB As QDVUserAPI.QDVArticleDatabase)")
    returnValue.AppendLine()
    returnValue.Append("articleDB.ResetChangedDataCount()")
    returnValue.AppendLine()
    returnValue.Append("'Es.RestrictFieldsToSpeedUp(WBSFields, MinuteFields)")
    returnValue.AppendLine()
    returnValue.Append("ErrorHandling.EmptyGlobalErrorMessage()")
    returnValue.AppendLine()
    ' _RequestForExit is Shared, so it keeps its value between runs of the same loaded assembly.
    ' It is reset at every entry so a cancelled earlier run does not stop this one.
    returnValue.Append("_RequestForExit = False")
    returnValue.AppendLine()
    returnValue.Append("ExecuteQuery(articleDB)")
    returnValue.AppendLine()
    returnValue.Append("If _RequestForExit = True then Exit Sub")
    returnValue.AppendLine()
    returnValue.Append("End Sub")
    returnValue.AppendLine()

    returnValue.Append("Private Shared Sub ExecuteQuery(ByVal articleDB As QDVUserAPI.QDVArticleDatabase)")
    returnValue.AppendLine()
    returnValue.Append("Dim tick As Decimal = 0")
    returnValue.AppendLine()
    returnValue.Append("Dim rowIDs As IList(Of Long) = articleDB.GetAllArticleRowIDs()")
    returnValue.AppendLine()
    ' Preloading reports progress through OnTick, so the user can cancel during the preload. The
    ' check that follows skips the row loop in that case.
    returnValue.AppendLine("articleDB.PreLoadAllArticles(AddressOf OnTick)")
    returnValue.AppendLine("If _RequestForExit = True Then Return")
    returnValue.AppendLine()
    ' DeclarationCode ends here, inside an open For Each, Sub, Class and Namespace. The
    ' converted user code is inserted next and becomes the loop body with rowId in scope, and
    ' EndCode closes these blocks in reverse order. Keep both halves in step when editing
    ' either.
    returnValue.Append("For Each rowId As Long In rowIDs")
    returnValue.AppendLine()
    returnValue.Append("'Custom lines start here")
    returnValue.AppendLine()
    'Finish the declaration string - Adding the end of code string.
    Dim ending As New System.Text.StringBuilder
    ' This is the start of EndCode, which closes exactly what DeclarationCode left open: the
    ' loop, ExecuteQuery, Startup and the namespace.
    ending.Append("'Custom lines end here")
    ending.AppendLine()
    ' tick counts processed rows. For example, with 3 rows OnTick is raised with (1, 3), (2, 3)
    ' and (3, 3).
    ending.Append("tick += 1")
    ending.AppendLine()
    ' exitRequested starts False for every row. A Tick subscriber sets it through ByRef, and
    ' OnTick copies it into the shared _RequestForExit so the loop can stop.
    ending.AppendLine("Dim exitRequested As Boolean = false")
    ending.AppendLine("OnTick(tick, rowIDs.Count, exitRequested)")
    ending.Append("If _RequestForExit = True Then Exit For")
    ending.AppendLine()
    ending.Append("Next")
    ending.AppendLine()
    ending.Append("End Sub")
    ending.AppendLine()
    ending.AppendLine()
    ending.AppendLine("Private Shared Sub OnTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
    ending.AppendLine("  RaiseEvent Tick(currentTick, maxTick, exitRequested)")
    ending.AppendLine("  If exitRequested Then")
    ending.AppendLine("    _RequestForExit = True")
    ending.AppendLine("  End If")
    ending.AppendLine("End Sub")
    ending.AppendLine()
  ending.Append("End Class")
  ending.AppendLine()
  ending.Append("End Namespace")
  'Load all to the var.
  DeclarationCode = returnValue.ToString
  EndCode = ending.ToString
End Sub

''' <summary>
''' This method will be called each time the execution of a mini-macro is finished
''' </summary>
''' <remarks>
''' Can be useful for MacroOwner for databases, in order to refresh the screen, before and
''' after script execution.
''' </remarks>
  Public Overrides Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean)
  End Sub


''' <summary>
''' Removes a macro
''' </summary>
Public Overrides Sub RemoveMacro(macroID As String)
  underlyingArticleDB.RemoveMacro(macroID)
End Sub

''' <summary>
''' Renames a macro
''' </summary>
Public Overrides Sub RenameMacro(macroID As String, newMacroName As String)
  underlyingArticleDB.RenameMacro(macroID, newMacroName)
End Sub

''' <summary>
''' Executes a macro corresponding to a DLL that has already been compiled.
''' </summary>
Public Overrides Sub RunCompiledMacro(ByVal MacroName As String, ByRef e As Ixdaza.UserApi.MacroExecutionError, context As Ixdaza.UserApi.ICommonCallingContext)
  Throw New NotImplementedException
End Sub

''' <summary>
''' Save a macro to the give location, with an optional displayName for said macro
''' </summary>
''' <param name="displayName">[OPTIONAL] whem empty name is taken from macroID</param>
Public Overrides Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "")
  underlyingArticleDB.SaveMacro(macroID, sourceLocation, displayName)
End Sub


Public Overrides Function CompileAndRunMacro(MacroName As String, macroFolder As String, FilesToCompile() As String, MacroID As String, MacroLanguage As String, ByRef MessageStack() As String, CalledFromForeignMacroOwner As Boolean, PathToDLL As String, JustCompile As Boolean, LinkedLibraries As Dictionary(Of String, String), compileOptions As CompileOptions, ByRef compilerErrors As CompilerErrorCollection, Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object
  Throw New NotImplementedException()
End Function

''' <summary>
''' Compile and execute code transmitted as string (generally by a MinEditor)
''' </summary>
''' <returns>The code that has been actually compiled (with auto-generated as well as
''' user-defined parts)</returns>
Public Overrides Function CompileAndRunMacroForMiniEditor(MacroName As String, SelectedScope As String,
                                                            CodeText As String, MacroID As String,
                                                            ByRef MessageStack() As String, IncludeDbOfEstimate As Boolean,
                                                            IncludeOverheadMinute As Boolean,
                                                            DLLFullPath As String, ForEvents As Boolean,
                                                            EventName As String,
                                                            ByRef compilerErrors As CompilerErrorCollection,
                                                            Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object

  'CalledFromForeignMacroOwner is supposed to be false, and MacroName is "" -> placeholder parameter passed from another runner

      If articleDB Is Nothing Then Return Nothing

      ' Nothing is returned when nothing was run or when an exception was caught below.
      Dim returnValue As Object = Nothing

      Try
          ' An empty ExecutingMacrosStack means this is the outermost macro. Nested macros keep
          ' the messages gathered by the macros that called them.
          If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
              'As the message stack is a shared variable, empty it upon entrance in the first macro of
              'a new macro stack... but not NEXT macro
              ErrorHandling.EmptySilentMessageStack()
          End If

          ' Compile the DLLs.

          Dim MacroArguments As Object() = Nothing
          ' The arguments must match what EntryMethod receives. Normal mini macros get only the
          ' article database. Event runs pass four values: the database, the event name, False,
          ' and a calling context with MustCancel cleared and no user object.
          If ForEvents = False Then
              MacroArguments = New Object() {articleDB}
          Else
              ' The context is built as not coming from an event macro and not foreign, with the
              ' event name "Called_From_Editor".
              Dim callContext As ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
              callContext.MustCancel = False
              callContext.UserDefinedObject = Nothing
              MacroArguments = New Object() {articleDB, EventName, False, callContext}
          End If


          Dim compileResult As CompilerResults = Nothing
          Dim DynamicCompile As DynamicCompiler

          DynamicCompile = New DynamicCompiler(QdvApi)

          compileResult = DynamicCompile.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)

          ' compilerErrors is filled even when the macro is not run afterwards.
          compilerErrors = DynamicCompile.CompilerErrors

          ' When DLLFullPath is given, or compilation reported errors, the code is only compiled
          ' and returnValue stays Nothing.
          If DLLFullPath.Length = 0 AndAlso compileResult.Errors.Count = 0 Then
              'running macro is only done if dll was not named and there was no error during compilation
              Dim da As New DynamicAssemblies(Me.ExecutionContextProvider)
              AddHandler da.ExecutionProgressTick, AddressOf Me.TickHandler
              Try
                  ' Ticks from the run are forwarded to TickHandler. The handler is removed in
                  ' Finally, so it is detached even when RunCompiledMiniMacro throws, and this
                  ' owner stops receiving ticks from this DynamicAssemblies instance.
                  returnValue = da.RunCompiledMiniMacro(compileResult.CompiledAssembly, "QDV_Macro.Startup",
                                                     "EntryMethod", MacroArguments, ForEvents, False)
              Finally
                  RemoveHandler da.ExecutionProgressTick, AddressOf Me.TickHandler
              End Try

          End If

          'Compute message stack
          MessageStack = ErrorHandling.GetSilentMessageStack()
          'Compute return value
          Return returnValue
      Catch ex As Exception
          'For Now we suppose any exception is supposed to be caught in class DynamicAssemblies

      End Try
      Return returnValue

  End Function

''' <summary>
''' Checks if this macro owner is equal to another one, that means refers to the same underlying element
''' </summary>
Public Overrides Function Equals(obj As Ixdaza.Macro.IMacroContainer) As Boolean
  If obj Is Nothing Then
    Return False
  End If

  Dim articleDBMacroOwner As QdvArticleDatabaseMacroOwner = TryCast(obj, QdvArticleDatabaseMacroOwner)
  If articleDBMacroOwner IsNot Nothing Then
    ' Two owners of this class are equal only when they wrap the very same underlying database
    ' object. Any other container is compared by FullName.
    Return Me.underlyingArticleDB Is articleDBMacroOwner.underlyingArticleDB
  Else
    Return Me.FullName = obj.FullName
  End If
End Function

''' <summary>
''' Returns all macros for the current database
''' </summary>
''' <returns>key=MacroID, value=Macro Name</returns>
Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
  Return underlyingArticleDB.GetAllMacros()
End Function

''' <summary>
''' Returns a calling context to be used when running user macros
''' </summary>
Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext
  Return Me.ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
End Function

''' <summary>
''' Checks if a macro exists in database
''' </summary>
''' <param name="macroID">Identifier of the macro</param>
Public Overrides Function MacroExists(macroID As String) As Boolean
  Return underlyingArticleDB.MacroExists(macroID)
End Function


''' <summary>
''' Executes a macro corresponding to a DLL that has already been compiled.
''' </summary>
''' <param name="RefreshMacroOwnerFirst">If set to true, This macro owner will be made non-dirty
''' before trying to execute macro. Actually this allows to succsfully run macros from QdvMacroOwner</param>
''' <returns>1 - There was an error - Macro was cancelled
''' 9 - The macro needs to be recompiled
''' 0 - ?
''' </returns>
Public Overrides Function RunCompiledMacro(FullPathToDLL As String, SelectedScope As String, IncludeDbOfEstimate As Boolean,
                                             IncludeOverheadMinute As Boolean, ForMicroLanguage As Boolean,
                                             EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String,
                                             context As ICommonCallingContext, RefreshMacroOwnerFirst As Boolean,
                                             PostMessageWhenNeedRecompilation As Boolean) As Integer

  ' A freshly created assembly skips the reference check. Only an assembly that was already
  ' loaded is tested, and it returns 9 so the caller can recompile.
  Dim assemblyAlreadyCreated As Boolean = False
  Dim macroAssembly As System.Reflection.Assembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, assemblyAlreadyCreated)
  If assemblyAlreadyCreated AndAlso Not DynamicAssemblies.ReferencedAssembliesAreOK(macroAssembly) Then
    Return 9 'Needs recompilation
  End If

  'As the message stack is a shared variable, empty it upon entrance in the first macro of
  'a new macro stack... but not NEXT macro
  If Me.ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
    ErrorHandling.EmptySilentMessageStack()
  End If

  'This is to reinitialize status that could prevents running macros in case 
  'the user canceled the last runned macro
  QDAPI.Common.DontDowngradeOfUpgrade = True

  Try

    ' OnBeforeMacroExecute is inside Try, so OnAfterMacroExecute in Finally runs even if
    ' OnBeforeMacroExecute itself throws.
    Me.ExecutionContextProvider.OnBeforeMacroExecute(context)

    Dim macroNamespace As String = "QDV_Macro.Startup"
    Dim methodName As String = "EntryMethod"
    Dim DLLFile As System.Reflection.Assembly = macroAssembly
    Dim macroArguments() As Object
    Dim macroKind As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown

      ' Normal compiled macros take no arguments. Micro-language macros receive the article
      ' database, and an empty EventIdentifier makes them a Request instead of an EventMacro.
      If ForMicroLanguage = False Then
          macroArguments = New Object() {}
          macroKind = DynamicAssemblies.MacroKind.NormalMacro
      Else
          macroArguments = New Object() {articleDB}
          If String.IsNullOrEmpty(EventIdentifier) Then
              macroKind = DynamicAssemblies.MacroKind.Request
          Else
              macroKind = DynamicAssemblies.MacroKind.EventMacro
          End If
      End If

      Dim da As New DynamicAssemblies(Me.ExecutionContextProvider)
      AddHandler da.ExecutionProgressTick, AddressOf Me.TickHandler
      Try
          da.RunCompiledMacro(DLLFile, macroNamespace, methodName, macroArguments, macroKind, True, FullPathToDLL)
      Finally
          RemoveHandler da.ExecutionProgressTick, AddressOf Me.TickHandler
      End Try

      'Compute message stack
      MessageStack = ErrorHandling.GetSilentMessageStack()
  Catch ex As Exception
    Dim umee As DynamicAssemblies.ExecutionErrorInfo = DynamicAssemblies.AnalyzeExecutionError(ex)
    ' When no message is to be posted, a missing assembly or a changed type returns 9 silently.
    ' Any other error shows a message and returns 1. When messages are to be posted, every error
    ' shows a message and returns 1.
    If PostMessageWhenNeedRecompilation = False Then
      If (umee.IsMissingAssembly = True Or umee.TypeWasChanged = True) Then
        Return 9
      Else
        QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbNewLine & vbNewLine & umee.ErrorMessage, MsgBoxStyle.Exclamation)
        'database,  Macro was cancelled
        Return 1
      End If
    Else
      QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbNewLine & vbNewLine & umee.ErrorMessage, MsgBoxStyle.Exclamation)
      'database,  Macro was cancelled
      Return 1
    End If
  Finally
    ' The flag is cleared in Finally, so it reverts whatever the outcome of the run.
    QDAPI.Common.DontDowngradeOfUpgrade = False
    Me.ExecutionContextProvider.OnAfterMacroExecute(context)
  End Try

  'Check if macro comes with a non empty message stack
  Dim Ms As String = ErrorHandling.GetGlobalErrorMessage
  ' This is reached only after a run without exceptions. A global error message takes precedence
  ' over the message stack, and either one turns the result into 1. 0 means neither was present.
  If Ms <> "" Then
    QDAPI.Common.MsgBox(Ms, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
    Return 1
  ElseIf Not IsNothing(MessageStack) Then
    QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
    Return 1
  End If

  Return 0

End Function

Public Overrides Function RunEventsMacro(MacroIdentifier As String, context As ICommonCallingContext) As Boolean
    Throw New NotImplementedException()
End Function


''' <summary>
''' An override to include GenerateEvent() method as well
''' </summary>
Protected Overrides Function AdoptMiniMacroCode(sourceCode As String, IsTheEventsMacro As Boolean) As String
  'First retrieve available fields
  Dim FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType) = GetFieldsList()
  'and global variables
  Dim GlobalVariables As Dictionary(Of String, GlobalVariableInfo) = GetGlobalVariablesList()

  ' "CANCEL" is a sentinel from the converter and is returned unwrapped. Callers must test for
  ' it before compiling.
  Dim ConvertedMacro As String = Me.MiniMacroProcessor.ConvertMiniMacroCodeToVB(sourceCode, FieldList, GlobalVariables)
  'If conversion has gone wrong
  If ConvertedMacro = "CANCEL" Then Return ConvertedMacro
  'Start and end code
  Dim DeclarationCode As String = ""
  Dim EndCode As String = ""
  ' The wrapper is generated from the same FieldList and GlobalVariables used for conversion, so
  ' the fields class matches the fields the converted code refers to.
  GetMiniMacroDeclarationAndEndCode(DeclarationCode, EndCode, IsTheEventsMacro, FieldList, GlobalVariables)

  ' vbNewLine separators keep the user code on its own lines between the generated halves.
  Return DeclarationCode & vbNewLine & ConvertedMacro & vbNewLine & EndCode     'add default declaration and ending code


End Function

#Region "Fields-related"


Public Overrides Function GetFieldsList() As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
  'One should use smaller names, but at this is more tricky in C: one would need to
  'do the same in progress widgets that try to list available fields.
  'So let's simplify the things, and use long names for these actions

  If underlyingArticleDB Is Nothing Then
          ' With no database or an empty column map, an empty dictionary is returned and the
          ' fields class is not generated.
          Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
      End If

      Dim targetDict As Dictionary(Of String, QDAPI.ColumnDefiner) = underlyingArticleDB.GetColumnDefinitionMap

      If targetDict.Count = 0 Then
          Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
      End If

      'exclude embeddedExcel/Word fields
      Dim returnVal As New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
      ' Keys(i) and Values(i) are read by position and assumed to pair up. This holds only while
      ' targetDict is not modified during the loop.
      For i = 0 To targetDict.Count - 1
          Dim isEmbeddedExcel As Boolean = False
          ' ColumnId is lower-cased first, so any casing of the embedded Excel or Word columns
          ' is excluded.
          If targetDict.Values(i).ColumnId.ToLower = "embeddedexcel" OrElse
              targetDict.Values(i).ColumnId.ToLower = "embeddedword" Then
              isEmbeddedExcel = True
          End If

          If isEmbeddedExcel = False And
              targetDict.Values(i).ReservedForSystem = False AndAlso
              FieldsNotToExposeToAPIs.Contains(targetDict.Keys(i)) = False Then
              Dim FieldDef As New MiniMacroPreprocessor.FieldAssociatedType
              FieldDef.FieldType = targetDict.Values(i).FieldFormat

      FieldDef.IsReadOnly = False
      Select Case targetDict.Values(i).ColumnId
        Case "DatabaseSource", "DatabasePath"
          FieldDef.IsReadOnly = True
        Case Else
          FieldDef.IsReadOnly = Not (targetDict.Values(i).AllowEntry)
      End Select


      returnVal.Add(targetDict.Keys(i), FieldDef)

      End If

      Next

      Return returnVal
End Function


''' <summary>
''' overriding due to limitations of ITableResultset (same as datatable)
''' </summary>
Public Overrides Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As System.Collections.Generic.IList(Of String)
  ' The same three verbs are returned whether or not the macro is for events.
  Return {"Mini_Verb_pEXITREQUEST", "Mini_Verb_pSHOWMESSAGE", "Mini_Verb_pDELETEARTICLE"}.ToList
End Function

#End Region

#End Region


End Class
