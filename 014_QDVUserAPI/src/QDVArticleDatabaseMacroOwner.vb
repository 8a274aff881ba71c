' Adapts an article database to the macro-owner contract so macros can be stored, listed, compiled
' and run against it. The constructor captures the article database wrapper and the database
' beneath it, and the macro storage calls and the dirty flag forward to that underlying database.
' Mini macros follow one path: GetMiniMacrosFieldsList picks the fields macro code may use.
' GetMiniMacroDeclarationAndEndCode wraps the user's lines in a generated Startup class that loops
' over every article row. CompileAndRunMiniMacro compiles that source and invokes its EntryMethod,
' while RunCompiledNormalOrMiniMacro runs an existing DLL between the provider's before and after
' hooks.
Imports QDAPI
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports MelneRia
Imports Ixdaza.Macro

Friend Class QdvArticleDatabaseMacroOwner
    Inherits MacroOwnerBase

    ''' <summary>
    ''' Wrapper handed to generated macros as the argument of EntryMethod and exposed through
    ''' Object; ChangedFieldsCount is also read from it.
    ''' </summary>
    Private articleDB As QDVArticleDatabase
    ''' <summary>
    ''' Taken from articleDB._CurrentArticleDatabase once in the constructor; every storage call,
    ''' IsDirty and the column map use this reference.
    ''' </summary>
    Private underlyingArticleDB As QDAPI.QDVDatabase
    ''' <summary>
    ''' Returned by MiniMacroProcessor; its FieldAccessPrefix names both the generated fields class
    ''' and its instance in GetMiniMacroDeclarationAndEndCode.
    ''' </summary>
    Private _MiniMacroProcessor As New ArticleDatabaseMiniMacroPreprocessor
    ''' <summary>
    ''' Column keys kept out of mini macros, matched exactly (case-sensitive List.Contains) against
    ''' the column map keys in GetMiniMacrosFieldsList.
    ''' </summary>
    Private ReadOnly Property FieldsNotToExposeToAPIs As List(Of String)
        Get
            ' Built on first read and cached in _FieldsNotToExposeToAPIs, so later reads return
            ' the same list instance.
            If _FieldsNotToExposeToAPIs Is Nothing Then
                Dim result As New List(Of String)
                result.Add("RowID")
                result.Add("TaskIndex")
                result.Add("ProgressStatementItBelongs")
                result.Add("ReferenceToInternalArticle")
                result.Add("QuantityForSellingPrice")
                result.Add("IsSplittedIntoSeveralGantt")
                result.Add("FreeField")
                result.Add("EncodingFreeNumField")
                result.Add("NewFreeTextField")
                result.Add("DataIsWrong")
                result.Add("SellingDataIsWrong")
                result.Add("LockedStatus")
                result.Add("SetStatus")
                result.Add("FutureUse1")
                result.Add("FutureUse2")
                result.Add("FutureUse3")
                result.Add("FutureUse4")
                result.Add("FutureUse5")
                result.Add("FutureUse6")
                result.Add("InternalArticleName")
                result.Add("EmbeddedExcelNeedsCalc")
                result.Add("TextInGantt")
                result.Add("KeyInGantt")
                result.Add("Percent")
                result.Add("TextInWBS")
                result.Add("KeyInWBS")
                result.Add("PercentWBS")
                result.Add("TaskInWBS")
                result.Add("QuantityInOptions")
                result.Add("QuantityInMinutes")
                _FieldsNotToExposeToAPIs = result
            End If
            Return _FieldsNotToExposeToAPIs
        End Get
    End Property
    ''' <summary>
    ''' Backing cache for FieldsNotToExposeToAPIs; stays Nothing until the property is first read.
    ''' </summary>
    Private _FieldsNotToExposeToAPIs As List(Of String) = Nothing

    Public Overrides ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property

    ''' <summary>
    ''' No flag of its own: reads and writes go straight to the underlying database.
    ''' </summary>
    Public Overrides Property IsDirty As Boolean
        Get
            Return underlyingArticleDB.IsDirty
        End Get
        Set(value As Boolean)
            underlyingArticleDB.IsDirty = value
        End Set
    End Property

    Public Overrides ReadOnly Property Kind As MacroContainerKinds
        Get
            Return MacroContainerKinds.ArticleDatabase
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Public Overrides ReadOnly Property [Object] As Object
        Get
            Return articleDB
        End Get
    End Property

    ''' <summary>
    ''' This owner reports no user identifier and always returns Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property UserID As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The generated EntryMethod calls ResetChangedDataCount before its query, so after a mini
    ''' macro this counts changes from that run.
    ''' </summary>
    Public Overrides ReadOnly Property ChangedFieldsCount As Integer
        Get
            Return articleDB.ChangedFieldsCount
        End Get
    End Property


    Public Overrides ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor
        Get
            Return _MiniMacroProcessor
        End Get
    End Property


    ''' <summary>
    ''' Needs a non-null wrapper whose current database and DatabaseInfo are set, because all of
    ''' them are dereferenced here; Name and FullName are read once and never refreshed.
    ''' </summary>
    Public Sub New(ByVal articleDB As QDVArticleDatabase, ByVal qdvApi As QDAPI.Common, ByVal callingContextProvider As IExecutionContextProvider)
        MyBase.New(qdvApi, callingContextProvider)
        Me.articleDB = articleDB
        underlyingArticleDB = articleDB._CurrentArticleDatabase
        _FullName = underlyingArticleDB.DatabaseInfo.FullName
        _Name = underlyingArticleDB.DatabaseInfo.Name
    End Sub

    ''' <summary>
    ''' Forwards to the underlying database; replace defaults to True.
    ''' </summary>
    Public Overrides Sub GetMacroZipFile(ByVal macroID As String, ByVal savingLocation As String, Optional ByVal replace As Boolean = True)
        underlyingArticleDB.GetMacro(macroID, savingLocation, replace)
    End Sub

    ''' <summary>
    ''' Builds the two halves of a VB source file; the user's mini macro lines belong between
    ''' DeclarationCode and EndCode, where they become the body of a For Each over row IDs that the
    ''' two halves open and close.
    ''' </summary>
    Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean, FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), GlobalVariables As Dictionary(Of String, GlobalVariableInfo))
        ' For example, with a prefix of "F" the class is named "FFieldsClass" and the IntelliSense
        ' member below becomes "Private F as FFieldsClass = New FFieldsClass()".
        Dim fieldClassName = String.Format("{0}FieldsClass", MiniMacroProcessor.FieldAccessPrefix)

        Dim classDeclaration As New Text.StringBuilder
        ' The fields class is emitted only for non-event macros with at least one field; the same
        ' condition guards the instance member below, so the member never refers to a class that
        ' was not declared.
        If Not ForEventsMacro Then
            If FieldList.Count > 0 Then
                classDeclaration.Append(String.Format("Public Class {0}", fieldClassName))
                classDeclaration.AppendLine()
                classDeclaration.Append("'This class contains the articles FieldNames")
                classDeclaration.AppendLine()
                ' Each field entry adds one member line built by CreateFieldsDeclaration.
                For Each item In FieldList
                    classDeclaration.Append(CreateFieldsDeclaration(item))
                    classDeclaration.AppendLine()
                Next
                classDeclaration.Append("End Class")
                classDeclaration.AppendLine()
            End If
        End If


        Dim stb As New Text.StringBuilder
        stb.Append("Imports QDVUserAPI")
        stb.AppendLine()
        stb.Append("Imports System.Windows.Forms")
        stb.AppendLine()
        stb.Append("Imports System")
        stb.AppendLine()
        stb.Append("Imports System.Collections.Generic")
        stb.AppendLine()
        stb.Append("NameSpace QDV_Macro")
        stb.AppendLine()
        stb.Append(classDeclaration.ToString())
        stb.Append("Public Class Startup")
        stb.AppendLine()
        stb.Append("'TO BE REPLACED BY USED FIELDS")
        stb.AppendLine()
        stb.AppendLine("' used for IntelliSense")
        If Not ForEventsMacro AndAlso FieldList.Count > 0 Then
            stb.Append(String.Format("Private {1} as {0} = New {0}()", fieldClassName, MiniMacroProcessor.FieldAccessPrefix))
            stb.AppendLine()
        End If
        ' Shared in the generated class, so EntryMethod resets it on each call before
        ' ExecuteQuery, otherwise an exit request from an earlier run would stop the next one at
        ' once.
        stb.Append("Private Shared _RequestForExit as Boolean = False")
        stb.AppendLine()
        stb.Append("Public Shared Event Tick(currentTick as Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
        stb.AppendLine()
        ' Must match the "QDV_Macro.Startup" class and "EntryMethod" name used by both run
        ' methods, and its single parameter matches the one-element argument array passed for
        ' non-event runs.
        stb.Append("Public Shared Sub EntryMethod(ByVal articleDB As QDVUserAPI.QDVArticleDatabase)")
        stb.AppendLine()
        stb.Append("articleDB.ResetChangedDataCount()")
        stb.AppendLine()
        stb.Append("'Es.RestrictFieldsToSpeedUp(WBSFields, MinuteFields)")
        stb.AppendLine()
        stb.Append("ErrorHandling.EmptyGlobalErrorMessage()")
        stb.AppendLine()
        stb.Append("_RequestForExit = False")
        stb.AppendLine()
        stb.Append("ExecuteQuery(articleDB)")
        stb.AppendLine()
        stb.Append("If _RequestForExit = True then Exit Sub")
        stb.AppendLine()
        stb.Append("End Sub")
        stb.AppendLine()
        stb.Append("Private Shared Sub ExecuteQuery(ByVal articleDB As QDVUserAPI.QDVArticleDatabase)")
        stb.AppendLine()
        stb.Append("Dim tick As Decimal = 0")
        stb.AppendLine()
        ' Row IDs are fetched before preloading, so the loop runs over that list;
        ' PreLoadAllArticles reports progress through OnTick, and an exit request during preload
        ' returns before any row is processed.
        stb.Append("Dim rowIDs As IList(Of Long) = articleDB.GetAllArticleRowIDs()")
        stb.AppendLine()
        stb.AppendLine("articleDB.PreLoadAllArticles(AddressOf OnTick)")
        stb.AppendLine("If _RequestForExit = True Then Return")
        stb.AppendLine()
        ' This loop stays open at the end of DeclarationCode; the "Next" in EndCode closes it, so
        ' the user's lines run once per row ID.
        stb.Append("For Each rowId As Long In rowIDs")
        stb.AppendLine()
        stb.Append("'Custom lines start here")
        stb.AppendLine()

        ' After the user's lines, tick is raised and passed with rowIDs.Count: with 200 rows the
        ' third pass reports (3, 200). exitRequested is a fresh False each pass, so a handler must
        ' set it on the pass where it wants to stop, and Exit For then ends the loop.
        Dim endCodeBuilder As New Text.StringBuilder
        endCodeBuilder.Append("'Custom lines end here")
        endCodeBuilder.AppendLine()
        endCodeBuilder.Append("tick += 1")
        endCodeBuilder.AppendLine()
        endCodeBuilder.AppendLine("Dim exitRequested As Boolean = false")
        endCodeBuilder.AppendLine("OnTick(tick, rowIDs.Count, exitRequested)")
        endCodeBuilder.Append("If _RequestForExit = True Then Exit For")
        endCodeBuilder.AppendLine()
        endCodeBuilder.Append("Next")
        endCodeBuilder.AppendLine()
        endCodeBuilder.Append("End Sub")
        endCodeBuilder.AppendLine()
        endCodeBuilder.AppendLine()
        ' Raises Tick and latches an exit request into _RequestForExit, which stays True until the
        ' next EntryMethod resets it.
        endCodeBuilder.AppendLine("Private Shared Sub OnTick(currentTick As Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
        endCodeBuilder.AppendLine("  RaiseEvent Tick(currentTick, maxTick, exitRequested)")
        endCodeBuilder.AppendLine("  If exitRequested Then")
        endCodeBuilder.AppendLine("    _RequestForExit = True")
        endCodeBuilder.AppendLine("  End If")
        endCodeBuilder.AppendLine("End Sub")
        endCodeBuilder.AppendLine()
        endCodeBuilder.Append("End Class")
        endCodeBuilder.AppendLine()
        endCodeBuilder.Append("End Namespace")
        ' Both ByRef outputs are assigned only here, after both builders are complete.
        DeclarationCode = stb.ToString()
        EndCode = endCodeBuilder.ToString()
    End Sub

    ''' <summary>
    ''' This owner does nothing after a mini macro runs, whatever the outcome.
    ''' </summary>
    Public Overrides Sub OnAfterMiniMacroExecute(ByVal executionSucceeded As Boolean, ByVal forEvents As Boolean)
    End Sub

    Public Overrides Sub RemoveMacro(ByVal macroID As String)
        underlyingArticleDB.RemoveMacro(macroID)
    End Sub

    Public Overrides Sub RenameMacro(ByVal macroID As String, ByVal newMacroName As String)
        underlyingArticleDB.RenameMacro(macroID, newMacroName)
    End Sub

    Public Overrides Sub SaveMacroFromZipFile(ByVal macroID As String, ByVal sourceLocation As String, Optional ByVal displayName As String = "")
        underlyingArticleDB.SaveMacro(macroID, sourceLocation, displayName)
    End Sub

    ''' <summary>
    ''' Compiles CodeText and, only when DLLFullPath is empty and there are no errors, runs
    ''' Startup.EntryMethod in memory and returns its result; otherwise it returns Nothing.
    ''' Exceptions do not escape: their message becomes the single MessageStack entry.
    ''' </summary>
    Public Overrides Function CompileAndRunMiniMacro(MacroName As String, SelectedScope As String, CodeText As String, MacroID As String, ByRef MessageStack() As String, IncludeDbOfEstimate As Boolean, IncludeOverheadMinute As Boolean, DLLFullPath As String, ForEvents As Boolean, EventName As String,
                                                    ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection,
                                                    Optional ByRef ErrorMetWhileCompiling As Boolean = False) As Object
        Dim compileAssembly As Object = Nothing
        Try
            ' The silent message stack is cleared only when no macro is already executing, so a
            ' nested run keeps the messages of the outer run.
            If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
                ErrorHandling.EmptySilentMessageStack()
            End If
            Dim Arguments() As Object
            ' Non-event code gets only the wrapper; event code gets four arguments, with a calling
            ' context from the editor whose MustCancel starts False.
            If ForEvents = False Then
                Arguments = New Object() {articleDB}
            Else
                Dim callingContext As Ixdaza.UserApi.ICommonCallingContext = GetContextForUserMacros("Called_From_Editor", False, False)
                callingContext.MustCancel = False
                callingContext.UserDefinedObject = Nothing
                ' TryCast yields Nothing if the context does not implement ICallingContext, and
                ' that Nothing is passed on as the fourth argument.
                Arguments = New Object() {articleDB, EventName, False, TryCast(callingContext, Ixdaza.UserApi.ICallingContext)}
            End If

            Dim compileResults As CodeDom.Compiler.CompilerResults = Nothing
            Dim dyncompile As New Ixdaza.DynamicCompilation.DynamicCompiler(QdvApi)

            compileResults = dyncompile.CompileMacroForMiniEditor(CodeText, DLLFullPath, ForEvents, ErrorMetWhileCompiling)

            ' Set from the compiler object whether or not the code is run, so callers can show
            ' compile errors either way.
            compilerErrors = dyncompile.CompilerErrors

            ' A non-empty DLL path means compile only: nothing runs and Nothing is returned.
            If DLLFullPath.Length = 0 Then
                If compileResults.Errors.Count = 0 Then
                    Dim dynassemb As New DynamicAssemblies(ExecutionContextProvider)
                    ' TickHandler receives progress only during this run; Finally detaches it even
                    ' when the macro throws.
                    AddHandler dynassemb.ExecutionProgressTick, AddressOf TickHandler
                    Try
                        compileAssembly = dynassemb.RunCompiledMiniMacro(compileResults.CompiledAssembly, "QDV_Macro.Startup", "EntryMethod", Arguments, ForEvents, False)
                    Finally
                        RemoveHandler dynassemb.ExecutionProgressTick, AddressOf TickHandler
                    End Try
                End If
            End If

            ' On success MessageStack holds whatever messages were gathered silently during
            ' compilation and the run.
            MessageStack = ErrorHandling.GetSilentMessageStack()
            Return compileAssembly
        Catch ex As Exception
            ' Exception text replaces the message stack; compiler errors already copied to
            ' compilerErrors are kept.
            MessageStack = New String() {ex.Message}
        End Try
        Return compileAssembly
    End Function

    ''' <summary>
    ''' Two owners of this class are equal only when they share the same underlying database
    ''' instance; any other container is compared by FullName text.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Ixdaza.Macro.IMacroContainer) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Dim aobj = TryCast(obj, QdvArticleDatabaseMacroOwner)
        If Not aobj Is Nothing Then
            Return underlyingArticleDB Is aobj.underlyingArticleDB
        End If
        Return FullName = obj.FullName
    End Function

    Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
        Return underlyingArticleDB.GetAllMacros
    End Function

    ''' <summary>
    ''' Delegates to the execution context provider with the same three arguments.
    ''' </summary>
    Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext
        Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
    End Function

    Public Overrides Function MacroExists(ByVal macroID As String) As Boolean
        Return underlyingArticleDB.MacroExists(macroID)
    End Function

    ''' <summary>
    ''' Loads or reuses the DLL and, on first load only, returns NeedsRecompilation before running
    ''' anything if its references fail the check. Returns Error on exceptions, on a global error
    ''' message or on a non-null message stack, and OK otherwise.
    ''' </summary>
    Public Overrides Function RunCompiledNormalOrMiniMacro(ByVal FullPathToDLL As String, ByVal SelectedScope As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean, ByVal ForMicroLanguage As Boolean, ByVal EventIdentifier As String, ByRef WasCanceled As Boolean, ByRef MessageStack() As String, context As Ixdaza.UserApi.ICommonCallingContext, RefreshMacroOwnerFirst As Boolean, PostMessageWhenNeedRecompilation As Boolean) As MacroExecutionResult
        Dim firstLoad As Boolean = False
        Dim currentAssembly = DynamicAssemblies.GetOrCreateAssembly(FullPathToDLL, firstLoad)
        If firstLoad Then
            If Not DynamicAssemblies.ReferencedAssembliesAreOK(currentAssembly) Then
                Return MacroExecutionResult.NeedsRecompilation
            End If
        End If
        If ExecutionContextProvider.QdvProxy.ExecutingMacrosStack.Count = 0 Then
            ErrorHandling.EmptySilentMessageStack()
        End If
        ' Global flag held for the whole run; Finally clears it and calls OnAfterMacroExecute even
        ' when a Return in Catch leaves early.
        QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = True
        Try
            ExecutionContextProvider.OnBeforeMacroExecute(context)
            Dim [Class] As String = "QDV_Macro.Startup"
            Dim MethodName As String = "EntryMethod"
            Dim currentMacroKind As DynamicAssemblies.MacroKind = DynamicAssemblies.MacroKind.Unknown
            Dim Arguments() As Object
            ' Normal macros take no arguments; micro-language ones take the wrapper and are a
            ' Request when EventIdentifier is null or empty, else an EventMacro.
            If ForMicroLanguage = False Then
                Arguments = New Object() {}
                currentMacroKind = DynamicAssemblies.MacroKind.NormalMacro
            Else
                Arguments = New Object() {articleDB}
                If String.IsNullOrEmpty(EventIdentifier) Then
                    currentMacroKind = DynamicAssemblies.MacroKind.Request
                Else
                    currentMacroKind = DynamicAssemblies.MacroKind.EventMacro
                End If
            End If

            Dim dynassemb As New DynamicAssemblies(ExecutionContextProvider)
            AddHandler dynassemb.ExecutionProgressTick, AddressOf TickHandler
            Try
                dynassemb.RunCompiledMacro(currentAssembly, [Class], MethodName, Arguments, currentMacroKind, True, FullPathToDLL)
            Finally
                RemoveHandler dynassemb.ExecutionProgressTick, AddressOf TickHandler
            End Try
            MessageStack = ErrorHandling.GetSilentMessageStack()
        Catch ex As Exception
            ' With PostMessageWhenNeedRecompilation False, a missing assembly or changed type
            ' returns NeedsRecompilation without any message; every other failure, and every
            ' failure when it is True, shows a message box and returns Error.
            Dim err As DynamicAssemblies.ExecutionErrorInfo = DynamicAssemblies.AnalyzeExecutionError(ex)
            If Not PostMessageWhenNeedRecompilation Then
                If err.IsMissingAssembly Or err.TypeWasChanged Then
                    Return MacroExecutionResult.NeedsRecompilation
                Else
                    QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & err.ErrorMessage, MsgBoxStyle.Exclamation, "")
                    Return MacroExecutionResult.Error
                End If
            Else
                QDAPI.Common.MsgBox(My.Resources.Resources.ErrorRunningMacro & "  " & vbCrLf & vbCrLf & err.ErrorMessage, MsgBoxStyle.Exclamation, "")
                Return MacroExecutionResult.Error
            End If
        Finally
            QDAPI.Common.PreventEstimatesDowngradeOrUpgrade = False
            ExecutionContextProvider.OnAfterMacroExecute(context)
        End Try

        ' The global error message takes precedence; only when it is empty is a non-null message
        ' stack shown, as its first entry only.
        Dim GlobalErrorMessage As String = ErrorHandling.GetGlobalErrorMessage
        If GlobalErrorMessage <> "" Then
            QDAPI.Common.MsgBox(GlobalErrorMessage, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
            Return MacroExecutionResult.Error
        ElseIf Not IsNothing(MessageStack) Then
            QDAPI.Common.MsgBox(MessageStack(0), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Return MacroExecutionResult.Error
        End If
        Return MacroExecutionResult.OK
    End Function

    ''' <summary>
    ''' Returns an empty dictionary when there is no underlying database or its column map is empty.
    ''' Otherwise it keeps columns that are not embedded Excel or Word (matched regardless of case),
    ''' not reserved for the system and not in the hidden list.
    ''' </summary>
    Public Overrides Function GetMiniMacrosFieldsList() As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
        If Not underlyingArticleDB Is Nothing Then
            Dim validFieldsDefs = underlyingArticleDB.GetColumnDefinitionMap()
            If validFieldsDefs.Count > 0 Then
                Dim result As New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
                For i = 0 To validFieldsDefs.Count - 1
                    Dim isEmbedded As Boolean = False
                    If validFieldsDefs.Values(i).ColumnId.ToLower() = "embeddedexcel" OrElse validFieldsDefs.Values(i).ColumnId.ToLower() = "embeddedword" Then
                        isEmbedded = True
                    End If
                    ' The embedded and reserved tests use the column definition, while the
                    ' hidden-list test uses the map key.
                    If (Not isEmbedded) _
                        And (Not validFieldsDefs.Values(i).ReservedForSystem) _
                        AndAlso Not FieldsNotToExposeToAPIs.Contains(validFieldsDefs.Keys(i)) Then
                        Dim item As MiniMacroPreprocessor.FieldAssociatedType
                        item.FieldType = validFieldsDefs.Values(i).FieldFormat
                        Dim colID = validFieldsDefs.Values(i).ColumnId
                        ' DatabaseSource and DatabasePath are always read-only; any other column
                        ' is read-only exactly when AllowEntry is 0, so AllowEntry 1 gives a
                        ' writable field.
                        If colID = "DatabaseSource" OrElse colID = "DatabasePath" Then
                            item.IsReadOnly = True
                        Else
                            item.IsReadOnly = validFieldsDefs.Values(i).AllowEntry = 0
                        End If
                        result.Add(validFieldsDefs.Keys(i), item)
                    End If
                Next
                Return result
            End If
        End If
        Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
    End Function

    Public Overrides Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As IList(Of String)
        ' The same three verbs are allowed whatever forEvents is.
        Return New List(Of String) From {"Mini_Verb_pEXITREQUEST", "Mini_Verb_pSHOWMESSAGE", "Mini_Verb_pDELETEARTICLE"}
    End Function
End Class
