' Adapts a QDAPI.Estimate to the macro-owner contract of MacroOwnerBase, so the macro machinery
' can store, list, rename, remove and run macros kept in an estimate. Most storage members forward
' directly to the wrapped estimate held in es, and properties such as IsDirty and
' NoNeedForLoadingEventsMacro read and write the estimate's own flags. Running goes from
' RunCompiledMacro into RunInternalQDVMacro, which finds the macro code, runs its dll, and on a
' return of 9 recompiles, reruns and stores the result. Mini-macros are converted to VB by
' MiniMacroProcessor and wrapped in generated declaration and end code built from the estimate's
' minute fields and global variables, while the verb and event lists bound what such code may use.
Imports Ixdaza.UserApi

Friend MustInherit Class EstimateMacroOwner
    Inherits MacroOwnerBase
    ''' <summary>
    ''' Wrapped estimate, set once in the constructor and used by nearly every member; its object
    ''' identity also decides Equals between two estimate owners.
    ''' </summary>
    Private es As QDAPI.Estimate
    ''' <summary>
    ''' Fixed at construction from es.RealName, so a later change of the estimate's RealName is not
    ''' reflected here.
    ''' </summary>
    Public Overrides ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property
    Private _FullName As String
    ''' <summary>
    ''' Dirty state lives on the estimate's mustrecord flag rather than in this object, so setting
    ''' it here marks or clears the estimate itself.
    ''' </summary>
    Public Overrides Property IsDirty As Boolean
        Get
            Return es.mustrecord
        End Get
        Set(value As Boolean)
            es.mustrecord = value
        End Set
    End Property
    Public Overrides ReadOnly Property Kind As Ixdaza.Macro.MacroContainerKinds
        Get
            Return Ixdaza.Macro.MacroContainerKinds.Estimate
        End Get
    End Property
    ''' <summary>
    ''' Short name derived in the constructor; see there for the fallback when the real name is not
    ''' a usable path.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' Exposes the wrapped QDAPI.Estimate itself to callers that need the underlying object.
    ''' </summary>
    Public Overrides ReadOnly Property [Object] As Object
        Get
            Return es
        End Get
    End Property
    ''' <summary>
    ''' The templates carry a {0} placeholder for the startup class name, and the C# one also has
    ''' literal braces, so callers only ever get them after EscapeStartupCodeStringForFormat, never
    ''' the raw fields.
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
    ''' <summary>
    ''' VB template for a new macro: fixed imports, the QDV_Macro namespace, a class named by {0},
    ''' and an EntryMethod taking IEstimate and ICallingContext whose catch shows the error and sets
    ''' Context.MustCancel.
    ''' </summary>
    Private ReadOnly _DefaultStartupCodeVb As String = "Imports System" & vbCrLf &
"Imports System.IO" & vbCrLf &
"Imports System.Windows.Forms" & vbCrLf &
"Imports System.Collections.Generic" & vbCrLf &
"Imports Microsoft.VisualBasic" & vbCrLf &
"Imports SpreadsheetGear" & vbCrLf &
"Imports SpreadsheetGear.Advanced.Cells" & vbCrLf &
"Imports Qdv.CommonApi" & vbCrLf &
"Imports Qdv.UserApi" & vbCrLf &
vbCrLf &
"'YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
"Namespace QDV_Macro" & vbCrLf &
vbCrLf &
vbTab & "' DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
vbTab & "' Es is the calling estimate. When the macro is not attached to an estimate, Es is set to Nothing" & vbCrLf &
vbTab & "Public Class {0}" & vbCrLf &
vbCrLf &
vbTab & vbTab & "' DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
vbTab & vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
vbTab & vbTab & "' If you want your macro to be compatible with older versions – before 7.12.445," & vbCrLf &
vbTab & vbTab & "' you can switch to the legacy API format by removing all occurrences of the 'Qdv.UserApi' text in the macro" & vbCrLf &
vbTab & vbTab & "' and by replacing the signature with this one:" & vbCrLf &
vbTab & vbTab & "' Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)" & vbCrLf &
vbTab & vbTab & "Public Shared Sub EntryMethod(ByVal Es As Qdv.UserApi.IEstimate, ByVal Context As Qdv.UserApi.ICallingContext)" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "Try 'This is recommended to catch all errors to deliver proper error messages" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "'This is the entry point of your macro" & vbCrLf &
vbTab & vbTab & vbTab & "'You can add your code here below..." & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"")" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "Catch GeneralError As Exception 'Catches all error to get proper message" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error)" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & vbTab & "Context.MustCancel = True 'Cancel the event if it is called through an event" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "End Try" & vbCrLf &
vbCrLf &
vbTab & vbTab & "End Sub" & vbCrLf &
vbCrLf &
vbTab & "End Class" & vbCrLf &
vbCrLf &
"End Namespace" & vbCrLf
    ''' <summary>
    ''' C# counterpart of the VB template, with the same {0} class placeholder and entry parameters;
    ''' it marks EntryMethod with STAThread and cancels through context.MustCancel in its catch.
    ''' </summary>
    Private ReadOnly _DefaultStartupCodeCsharp As String = "using System;" & vbCrLf &
"using System.Collections.Generic;" & vbCrLf &
"using System.Text;" & vbCrLf &
"using System.Windows.Forms;" & vbCrLf &
"using Qdv.CommonApi;" & vbCrLf &
"using Qdv.UserApi;" & vbCrLf &
vbCrLf &
"// YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
"namespace QDV_Macro" & vbCrLf &
vbTab & "{" & vbCrLf &
vbTab & "// DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
vbTab & "//es is the calling estimate. When the macro is not attached to an estimate, es is null" & vbCrLf &
vbTab & "public class {0} {" & vbCrLf &
vbCrLf &
vbTab & vbTab & "// DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
vbTab & vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
vbTab & vbTab & "// If you want your macro to be compatible with older versions – before 7.12.445," & vbCrLf &
vbTab & vbTab & "// you can switch to the legacy API format by removing all occurrences of the 'Qdv.UserApi' text in the macro" & vbCrLf &
vbTab & vbTab & "// and by replacing the signature with this one:" & vbCrLf &
vbTab & vbTab & "// public static void EntryMethod(ref QDVUserAPI.QDVEstimate es, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)" & vbCrLf &
vbTab & vbTab & "[STAThread]" & vbCrLf &
vbTab & vbTab & "public static void EntryMethod(Qdv.UserApi.IEstimate es, Qdv.UserApi.ICallingContext context)" & vbCrLf &
vbTab & vbTab & "{" & vbCrLf &
vbTab & vbTab & vbTab & "try {" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "//Above Try statement is recommended to catch all errors to deliver proper error messages" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "// This is the entry point of your macro" & vbCrLf &
vbTab & vbTab & vbTab & "// You can add your code here below..." & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"");" & vbCrLf &
vbCrLf &
vbTab & vbTab & vbTab & "}" & vbCrLf &
vbTab & vbTab & vbTab & "catch (Exception GeneralError) {" & vbCrLf &
vbTab & vbTab & vbTab & vbTab & "// Catches all error to get proper message" & vbCrLf &
vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error);" & vbCrLf &
vbTab & vbTab & vbTab & vbTab & "context.MustCancel = true;" & vbCrLf &
vbTab & vbTab & vbTab & "}" & vbCrLf &
vbTab & vbTab & "}" & vbCrLf &
vbTab & "}" & vbCrLf &
"}" & vbCrLf
    ''' <summary>
    ''' Preprocessor that turns mini-macro source into VB; AdoptMiniMacroCode and
    ''' GetMiniMacroDeclarationAndEndCode both use its conversion and FieldAccessPrefix, so the
    ''' generated wrapper and the converted body agree on naming.
    ''' </summary>
    Private _MiniMacroProcessor As MiniMacroPreprocessor = New EstimateMiniMacroPreprocessor

    Private _Name As String
    ''' <summary>
    ''' Passes straight through to the estimate's own flag; nothing is cached in this object.
    ''' </summary>
    Public Overrides Property NoNeedForLoadingEventsMacro As Boolean
        Get
            Return es.NoNeedForLoadingEventsMacro
        End Get
        Set(value As Boolean)
            es.NoNeedForLoadingEventsMacro = value
        End Set
    End Property
    Public Overrides ReadOnly Property MiniMacroProcessor As MiniMacroPreprocessor
        Get
            Return _MiniMacroProcessor
        End Get
    End Property

    ''' <summary>
    ''' Built lazily on the first read of TransformationForWrongLegacyMacro and then reused for the
    ''' owner's lifetime.
    ''' </summary>
    Private _TransformationForWrongLegacyMacro As CompositeMacroCodeTransformation = Nothing
    Protected Overrides ReadOnly Property TransformationForWrongLegacyMacro As MacroCodeTransformation
        Get
            ' The two estimate legacy transformations are added to the composite's Transformations
            ' list in this order, the unnumbered one first and the numbered one second.
            If _TransformationForWrongLegacyMacro Is Nothing Then
                _TransformationForWrongLegacyMacro = New CompositeMacroCodeTransformation
                Dim transform As MacroCodeTransformation = New EstimateLegacyMacroCodeTransformation
                _TransformationForWrongLegacyMacro.Transformations.Add(transform)
                transform = New EstimateLegacyMacroCodeTransformation2
                _TransformationForWrongLegacyMacro.Transformations.Add(transform)
            End If
            Return _TransformationForWrongLegacyMacro
        End Get
    End Property
    ''' <summary>
    ''' Hands the estimate's MyAPI and the context provider to the base, then caches the full and
    ''' short names from es.RealName.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, callingContextProvider As IExecutionContextProvider)
        MyBase.New(estimate.MyAPI, callingContextProvider)
        es = estimate
        _FullName = es.RealName
        ' GetFileNameWithoutExtension can throw for a RealName that is not a valid path, and the
        ' catch then uses the whole RealName as Name. Example: RealName 'C:\Bids\Tower.dat' gives
        ' FullName 'C:\Bids\Tower.dat' and Name 'Tower'.
        Try
            _Name = System.IO.Path.GetFileNameWithoutExtension(es.RealName)
        Catch ex As Exception
            _Name = es.RealName
        End Try
    End Sub

    ''' <summary>
    ''' The storage members from here to MacroExists forward directly to the estimate, so their
    ''' validation and failure behaviour is the estimate's; replace defaults to True here.
    ''' </summary>
    Public Overrides Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True)
        es.GetMacroFromEstimate(macroID, savingLocation, replace)
    End Sub

    Public Overrides Sub RemoveMacro(macroID As String)
        es.RemoveMacroFromEstimate(macroID)
    End Sub

    Public Overrides Sub RenameMacro(macroID As String, newMacroName As String)
        es.RenameMacroInEstimate(macroID, newMacroName)
    End Sub

    Public Overrides Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "")
        es.SaveMacroToEstimate(macroID, sourceLocation, displayName)
    End Sub

    Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
        Return es.GetAllMacrosFromEstimate()
    End Function

    Public Overrides Function MacroExists(macroID As String) As Boolean
        Return es.CheckIfMacroExists(macroID)
    End Function


    ''' <summary>
    ''' Runs a compiled macro with no WBS, database or overhead scope and not as a mini request.
    ''' Problems come back two ways: through e, when ErrorNumber is nonzero and ErrorMessage is
    ''' non-empty, or otherwise through MessageStack, whose first entry is shown. Either way a
    ''' critical box formatted from ErrorsReportedMacro is shown and context.MustCancel is set, so
    ''' an event that triggered the macro is cancelled.
    ''' </summary>
    Public Overrides Sub RunCompiledMacro(MacroName As String, ByRef e As Ixdaza.UserApi.MacroExecutionError, context As ICommonCallingContext)
        ' Starts as Nothing; only a stack that is no longer Nothing after the run counts as a
        ' reported problem.
        Dim MessageStack() As String = Nothing
        ' RefreshCompleteEstimateFirst 0 reaches the run as False, and ForMiniRequest False
        ' selects the plain run overload inside RunInternalQDVMacro.
        RunInternalQDVMacro(MacroName, 0, 0, 0, e, False, MessageStack, context, 0, False)
        ' An ErrorNumber with an empty message falls through to the MessageStack check instead of
        ' being shown.
        If e.ErrorNumber <> 0 AndAlso e.ErrorMessage <> "" Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, e.ErrorMessage), MsgBoxStyle.Critical, "", Nothing)
            context.MustCancel = True
        ElseIf Not IsNothing(MessageStack) Then
            Dim errorMessage As String = ""
            errorMessage = MessageStack(0)
            QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, errorMessage), MsgBoxStyle.Critical, "", Nothing)
            context.MustCancel = True
        End If
    End Sub

    ''' <summary>
    ''' Finds the macro code, obtains its dll and runs it, recompiling once when the run returns 9.
    ''' ForMiniRequest picks the run overload: False uses the plain one, True the one that also
    ''' takes a WBS scope string and database and overhead flags. After a successful recompile and
    ''' rerun, the recompiled zip is stored back through StoreRecompiledMacro, except for names
    ''' taken as file paths. Any failure in the recompile chain shows ShowCannotRecompileMessage,
    ''' whose second argument mirrors ForMiniRequest, and leaves the method.
    ''' </summary>
    Private Sub RunInternalQDVMacro(MacroName As String, ScopeWBS As Integer, ScopeDatabaseOfEstimate As Integer, ScopeOverheadMinute As Integer,
                                    ByRef e As Ixdaza.UserApi.MacroExecutionError, ForMiniRequest As Boolean, ByRef MessageStack As String(),
                                context As ICommonCallingContext,
                                Optional RefreshCompleteEstimateFirst As Integer = 0, Optional ForMini As Boolean = False)
        ' A name counts as a file path when it starts with '//' or with a character from 'A' to
        ' 'Z' followed by a colon. Examples: '//server/share/m.myvb' and 'C:\m\m.myvb' set ForBEC,
        ' while 'Pricing' does not and goes through ExtractMacroZipFile.
        Dim ForBEC = False
        If MacroName.StartsWith("//") Then
            ForBEC = True
        Else
            Dim DriveLetter As String = MacroName.Substring(0, 1)
            If DriveLetter >= "A" AndAlso DriveLetter <= "Z" AndAlso MacroName.Substring(1, 1) = ":" Then
                ForBEC = True
            End If
        End If

        ' Filled only by ExtractMacroZipFile; it stays empty for file paths, which never reach
        ' StoreRecompiledMacro.
        Dim DirectoryForCompilation As String = ""
        Dim MacroCodeProvisoinalNoDb As String = ""
        If ForBEC Then
            MacroCodeProvisoinalNoDb = GetMacroFromFile(MacroName, e)
        Else
            MacroCodeProvisoinalNoDb = ExtractMacroZipFile(MacroName, e, DirectoryForCompilation, ForMini)
        End If

        ' Both loaders receive e and return Nothing when no code path is produced; in that case
        ' this method does nothing more.
        If MacroCodeProvisoinalNoDb IsNot Nothing Then
            ' The returned value is a full path to the code file; its folder becomes the working
            ' directory, and the dll and zip share the code file's base name. Example:
            ' 'T:\w\Calc.MYVB' gives TempDirectory 'T:\w\', Calc.dll and Calc.zip.
            Dim TempDirectory As String = System.IO.Path.GetDirectoryName(MacroCodeProvisoinalNoDb) + "\"
            Dim MacroName_codeFile As String = System.IO.Path.GetFileName(MacroCodeProvisoinalNoDb) 'With or without .MYVB
            Dim MacroName_withoutMYVB As String = System.IO.Path.GetFileNameWithoutExtension(MacroName_codeFile)
            Dim Macro_DBzipped As String = MacroName_withoutMYVB + ".zip"
            Dim MacroName_dll As String = MacroName_withoutMYVB + ".dll"
            ' When the code file is not at that path, the method ends without setting e.
            If System.IO.File.Exists(TempDirectory + MacroName_codeFile) Then
                ' ExpandFile is asked for the *.dll content of the code file, written to
                ' MacroName_dll; the Exists check after it decides whether there is a dll to run.
                QdvApi.ExpandFile(TempDirectory + MacroName_codeFile, TempDirectory + MacroName_dll, "*.dll", "", False, "", "", False, Nothing)
                If System.IO.File.Exists(TempDirectory + MacroName_dll) Then
                    If ForMiniRequest = False Then
                        ' RefreshCompleteEstimateFirst = 1 is passed as a Boolean; the final
                        ' argument is False on the first run and True on the rerun after
                        ' recompiling.
                        Dim returned As Integer = RunCompiledMacro(TempDirectory + MacroName_dll, MessageStack, context, RefreshCompleteEstimateFirst = 1, False)
                        ' Only a return of 9 leads to recompilation; any other value leaves the
                        ' method with whatever MessageStack now holds.
                        If returned = 9 Then
                            ' RecompileMacro must return 0 to continue, and the rerun must return
                            ' 0 as well; a nonzero rerun stores nothing and shows no recompile
                            ' message here.
                            If RecompileMacro(TempDirectory + MacroName_codeFile, MacroName, MacroName_withoutMYVB, TempDirectory + MacroName_dll, False, False, Macro_DBzipped, Ixdaza.DynamicCompilation.CompileOptions.Optimize) = 0 Then
                                If RunCompiledMacro(TempDirectory + MacroName_dll, MessageStack, context, RefreshCompleteEstimateFirst = 1, True) = 0 Then
                                    ' The recompiled zip must exist in the working directory; a
                                    ' missing zip counts as a failed recompile even though the
                                    ' rerun returned 0.
                                    If System.IO.File.Exists(TempDirectory + "\" + Macro_DBzipped) Then
                                        ' For file-path macros the recompiled zip is left where it
                                        ' is; other macros are stored under
                                        ' DirectoryForCompilation plus the base name, and a
                                        ' nonzero result from StoreRecompiledMacro is a failure.
                                        If Not ForBEC Then
                                            If StoreRecompiledMacro(TempDirectory + "\" + Macro_DBzipped, DirectoryForCompilation + MacroName_withoutMYVB, MacroName) <> 0 Then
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
                                ShowCannotRecompileMessage(MacroName, False, context)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' A requested database or overhead scope is dropped to 0 when the estimate
                        ' has no database of estimate or no Hat. Example: ScopeDatabaseOfEstimate
                        ' 1 with es.DatabaseOfEstimate False becomes 0, so the generated
                        ' EntryMethod gets IncludeDbOfEstimate False.
                        If ScopeDatabaseOfEstimate = 1 AndAlso es.DatabaseOfEstimate = False Then ScopeDatabaseOfEstimate = 0
                        If ScopeOverheadMinute = 1 AndAlso es.Hat = False Then ScopeOverheadMinute = 0
                        ' ScopeWBS = 1 becomes the scope string '001', anything else an empty
                        ' string, which the generated EntryMethod takes as no WBS pass; the rerun
                        ' after recompiling repeats these arguments except the final flag.
                        Dim returned As Integer = RunCompiledMacro(TempDirectory + MacroName_dll, IIf(ScopeWBS = 1, "001", ""), ScopeDatabaseOfEstimate = 1, ScopeOverheadMinute = 1, True, "", False, MessageStack, context, RefreshCompleteEstimateFirst = 1, False)
                        If returned = 9 Then
                            ' Same recompile, store and message chain as the full-macro branch,
                            ' with the mini flag passed as True to RecompileMacro and
                            ' ShowCannotRecompileMessage.
                            If RecompileMacro(TempDirectory + MacroName_codeFile, MacroName, MacroName_withoutMYVB, TempDirectory + MacroName_dll, True, False, Macro_DBzipped, Ixdaza.DynamicCompilation.CompileOptions.Optimize) = 0 Then
                                If RunCompiledMacro(TempDirectory + MacroName_dll, IIf(ScopeWBS = 1, "001", ""), ScopeDatabaseOfEstimate = 1, ScopeOverheadMinute = 1, True, "", False, MessageStack, context, RefreshCompleteEstimateFirst = 1, True) = 0 Then
                                    If System.IO.File.Exists(TempDirectory + "\" + Macro_DBzipped) Then
                                        If Not ForBEC Then
                                            If StoreRecompiledMacro(TempDirectory + "\" + Macro_DBzipped, DirectoryForCompilation + MacroName_withoutMYVB, MacroName) <> 0 Then
                                                ShowCannotRecompileMessage(MacroName, True, context)
                                                Exit Sub
                                            End If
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
                    ' Reached when no dll exists after expansion, unlike a missing code file,
                    ' which leaves e untouched.
                    e.ErrorMessage = My.Resources.MacroNotCompiled
                    e.ErrorNumber = 6
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Converts mini-macro source to VB against the estimate's current exposed fields and global
    ''' variables, then wraps it between the generated declaration and end code so the converted
    ''' lines land inside the row loop or the event body. The string 'CANCEL' from the converter is
    ''' returned unwrapped, so callers must test for it before compiling.
    ''' </summary>
    Protected Overrides Function AdoptMiniMacroCode(sourceCode As String, IsTheEventsMacro As Boolean) As String

        ' Fields and variables are read fresh on each call, so column or variable changes in the
        ' estimate show up at the next conversion.
        Dim FieldsList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType) = GetFieldsList()
        Dim GlobalVariables As Dictionary(Of String, GlobalVariableInfo) = GetGlobalVariablesList()
        Dim Code As String = MiniMacroProcessor.ConvertMiniMacroCodeToVB(sourceCode, FieldsList, GlobalVariables)

        If Code = "CANCEL" Then
            Return Code
        Else
            Dim DeclarationCode As String = ""
            Dim EndCode As String = ""
            GetMiniMacroDeclarationAndEndCode(DeclarationCode, EndCode, IsTheEventsMacro, FieldsList, GlobalVariables)
            Return DeclarationCode + vbCrLf + Code + vbCrLf + EndCode
        End If
    End Function

    ''' <summary>
    ''' Delegates to ExecutionContextProvider with the arguments unchanged.
    ''' </summary>
    Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext
        Return ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
    End Function

    ''' <summary>
    ''' Two estimate owners are equal only when they wrap the very same estimate object, even if
    ''' their names match; any other container is compared by its FullName text.
    ''' </summary>
    Public Overrides Function Equals(obj As Ixdaza.Macro.IMacroContainer) As Boolean
        If obj Is Nothing Then
            Return False
        Else
            Dim objAsEstimateMacroOwner = TryCast(obj, EstimateMacroOwner)
            If objAsEstimateMacroOwner IsNot Nothing Then
                Return es Is objAsEstimateMacroOwner.es
            Else
                Return FullName = obj.FullName
            End If
        End If
    End Function

    ''' <summary>
    ''' After a successful events run, pushes changed macro-button states to the estimate form.
    ''' Slots 0 to 9 map to buttons 1 to 10. Each Changed flag is cleared after handling, also when
    ''' no form is attached, so a change made while the form is absent is not pushed on a later run.
    ''' </summary>
    Public Overrides Sub OnAfterMiniMacroExecute(executionSucceeded As Boolean, forEvents As Boolean)
        If executionSucceeded Then
            ' rafraichissement des boutons uniqument pour les events
            If forEvents Then
                Dim index = 0
                Do While (index < 10)
                    If es.ButtonStatusForMacro(index).Changed Then
                        If Not IsNothing(es._InterfaceFrmEstimate) Then
                            es._InterfaceFrmEstimate.AdaptMacroButton(index + 1, es.ButtonStatusForMacro(index))
                        End If
                        es.ButtonStatusForMacro(index).Changed = False
                    End If
                    index += 1
                Loop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the mini-macro view of minute columns from the MINUTE_VIEW column map. A column is
    ''' left out when its ColumnId is embeddedexcel or embeddedword in any case, ends with 'Periods'
    ''' (case-sensitive), is ReservedForSystem, or its key is in es.MinutesFieldsNotToExposeToAPIs.
    ''' A missing estimate or an empty map yields a new empty dictionary rather than Nothing.
    ''' </summary>
    Public Overrides Function GetFieldsList() As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
        If es IsNot Nothing Then
            Dim estFields = es.GetColumnDefinitionMap(QDAPI.Estimate.View.MINUTE_VIEW, True, "")
            If estFields.Count > 0 Then
                Dim fields = New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
                ' nb is the last index, so the loop visits each entry of the map once, by
                ' position.
                Dim nb = estFields.Count - 1
                For index = 0 To nb
                    Dim partOfGroup As Boolean = False
                    If estFields.Values(index).ColumnId.ToLower = "embeddedexcel" OrElse estFields.Values(index).ColumnId.ToLower = "embeddedword" Then
                        partOfGroup = True
                    End If
                    If estFields.Values(index).ColumnId.EndsWith("Periods") Then
                        partOfGroup = True
                    End If
                    ' The map key, not the ColumnId, is the name checked against the not-to-expose
                    ' list and the key of the result.
                    If Not partOfGroup And Not estFields.Values(index).ReservedForSystem AndAlso Not es.MinutesFieldsNotToExposeToAPIs.Contains(estFields.Keys(index)) Then
                        Dim fieldInfo As MiniMacroPreprocessor.FieldAssociatedType
                        fieldInfo.FieldType = estFields.Values(index).FieldFormat
                        ' DatabaseSource and DatabasePath follow the Editable flag of the user
                        ' profile's 'M' column, IsGroupHeader is always writable, and any other
                        ' column is read-only only when AllowEntry is 0. Example: a column with
                        ' AllowEntry 2 is writable.
                        Select Case estFields.Values(index).ColumnId
                            Case "DatabaseSource", "DatabasePath"
                                fieldInfo.IsReadOnly = Not es.UserProfile.GetColumnProfile("M", estFields.Values(index).ColumnId, "", "").Editable
                            Case "IsGroupHeader"
                                fieldInfo.IsReadOnly = False
                            Case Else
                                fieldInfo.IsReadOnly = (estFields.Values(index).AllowEntry = 0)
                        End Select
                        fields.Add(estFields.Keys(index), fieldInfo)
                    End If
                Next
                Return fields
            End If
        End If
        Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)

    End Function

    ''' <summary>
    ''' Converts the global variables the estimate returns for -1 into the public GlobalVariableInfo
    ''' shape.
    ''' </summary>
    Public Overrides Function GetGlobalVariablesList() As Dictionary(Of String, GlobalVariableInfo)
        Dim GlobalVariables = es.GetGlobalVariables(-1)
        Return ConvertGlobalVarsFromEstimate(GlobalVariables)
    End Function

    ''' <summary>
    ''' Copies Access, Value, VarName and VarType for each entry under the same key. A Nothing input
    ''' gives Nothing, while an empty input gives an empty dictionary.
    ''' </summary>
    Private Function ConvertGlobalVarsFromEstimate(globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)) As Dictionary(Of String, GlobalVariableInfo)
        If globalVars Is Nothing Then
            Return Nothing
        Else
            Dim result = New Dictionary(Of String, GlobalVariableInfo)
            For Each key In globalVars.Keys
                Dim qdvVariable = globalVars.Item(key)
                Dim publicVariable As GlobalVariableInfo
                publicVariable.Access = qdvVariable.Access
                publicVariable.Value = qdvVariable.Value
                publicVariable.VarName = qdvVariable.VarName
                publicVariable.VarType = qdvVariable.VarType
                result.Add(key, publicVariable)
            Next
            Return result
        End If
    End Function
    ''' <summary>
    ''' Produces the two halves of a complete VB macro around the converted mini-macro lines.
    ''' DeclarationCode opens the namespace, the Startup class, EntryMethod and then either
    ''' ProceedWithWBS with two open loops or ProceedWithEvents; EndCode closes those loops and
    ''' methods, adds helpers, and closes class and namespace. Neither half compiles alone, so any
    ''' block opened on one side needs its end on the other.
    ''' </summary>
    Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ForEventsMacro As Boolean, FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType), GlobalVariables As Dictionary(Of String, GlobalVariableInfo))
        'TO BE USED IF the code does not generate a full macro but a function
        'specific to a mini-macro procedure
        Dim MiniMacroName As String = MiniMacroProcessor.FieldAccessPrefix + "FieldsClass"
        ' Helper classes for IntelliSense come first inside the namespace: the fields class only
        ' for non-event macros with at least one field, the globals class whenever at least one
        ' variable exists.
        Dim globalVars As New Text.StringBuilder
        If Not ForEventsMacro AndAlso FieldList.Count > 0 Then
            globalVars.Append($"Public Class {MiniMacroName}")
            globalVars.AppendLine()
            globalVars.Append("'This class contains the minutes FieldNames.")
            globalVars.Append("'It is used only during editing, for Intellisense.")
            globalVars.AppendLine()
            For Each field In FieldList
                globalVars.Append(CreateFieldsDeclaration(field))
                globalVars.AppendLine()
            Next
            globalVars.Append("End Class")
            globalVars.AppendLine()

        End If
        If GlobalVariables.Count > 0 Then
            globalVars.Append("Public Class GlobalVariablesClass")
            globalVars.AppendLine()
            globalVars.Append("'This class contains the global variable names.")
            globalVars.Append("'It is used only during editing, for Intellisense.")
            globalVars.AppendLine()
            For Each variable In GlobalVariables
                globalVars.Append(CreateGlobalVariablesDeclaration(variable))
                globalVars.AppendLine()
            Next
            globalVars.Append("End Class")
            globalVars.AppendLine()

        End If

        Dim result As New Text.StringBuilder
        result.Append("Imports QDVUserAPI")
        result.AppendLine()
        result.Append("Imports System.Windows.Forms")
        result.AppendLine()
        result.Append("Imports System")
        result.AppendLine()
        result.Append("Imports System.Collections.Generic")
        result.AppendLine()
        result.Append("NameSpace QDV_Macro")
        result.AppendLine()
        result.Append(globalVars.ToString)
        result.Append("Public Class Startup")
        result.AppendLine()

        result.Append("'TO BE REPLACED BY USED FIELDS")
        result.AppendLine()
        If Not ForEventsMacro AndAlso FieldList.Count > 0 Then
            result.AppendLine("' used for IntelliSense")
            ' {1} is the prefix and {0} the class name, so with prefix P this reads 'Private P as
            ' PFieldsClass = New PFieldsClass', letting prefixed field access resolve during
            ' editing.
            result.Append(String.Format("Private {1} as {0} = New {0}", MiniMacroName, MiniMacroProcessor.FieldAccessPrefix))
            result.AppendLine()
        End If
        If GlobalVariables.Count > 0 Then
            result.Append("Private GlobalVariables as GlobalVariablesClass = New GlobalVariablesClass")
            result.AppendLine()
        End If
        ' _RequestForExit is shared and set back to False at each EntryMethod call, so an exit
        ' request from an earlier run does not carry into the next.
        result.Append("Private Shared _RequestForExit as Boolean = False")
        result.AppendLine()
        If ForEventsMacro Then
            result.Append("Private Shared _ReturnedError As QDVUserAPI.QDVEstimate.RunMacroEvent")
            result.AppendLine()
        End If
        ' Non-event macros declare the Tick progress event and take the scope string plus database
        ' and overhead flags; event macros take the event name, a ByRef WasCanceled reset to
        ' False, and the legacy CallingContext.
        If Not ForEventsMacro Then
            result.Append("Public Shared Event Tick(currentTick as Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
            result.AppendLine()
            result.Append("Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByVal SelectedScope As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean)")
        Else
            result.Append("Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByVal EventName as String, ByRef WasCanceled as boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
            result.AppendLine()
            result.Append("WasCanceled = False")
        End If
        result.AppendLine()

        ' These resets run at the start of every generated EntryMethod, before any pass, so
        ' counters, the global error message and the anomaly list begin empty.
        result.Append("Es.ResetCounterDataWritten()")
        result.AppendLine()
        If Not ForEventsMacro Then
            result.Append("Es.RestrictFieldsToSpeedUp(WBSFields, MinuteFields)")
            result.AppendLine()
        End If

        result.Append("ErrorHandling.EmptyGlobalErrorMessage()")
        result.AppendLine()
        result.Append("Es.ClearAnomalyList()")
        result.AppendLine()
        result.Append("_RequestForExit = False")
        result.AppendLine()
        ' Up to three passes run in order, WBS scope, database of estimate, then overhead, each
        ' through ProceedWithWBS, and _RequestForExit is checked after each so an exit skips the
        ' remaining passes.
        If Not ForEventsMacro Then
            result.Append("If SelectedScope <> """" Then")
            result.AppendLine()
            result.Append("ProceedWithWBS(Es, SelectedScope)")
            result.AppendLine()
            result.Append("End If")
            result.AppendLine()
            result.Append("If _RequestForExit = True then Exit Sub")
            result.AppendLine()
            result.Append("If IncludeDbOfEstimate = True Then")
            result.AppendLine()
            result.Append("ProceedWithWBS(Es, ""YYYYYYYYYYYYYYYYYYYYYYYY"")")
            result.AppendLine()
            result.Append("End If")
            result.AppendLine()
            result.Append("If _RequestForExit = True then Exit Sub")
            result.AppendLine()
            result.Append("If IncludeOverheadMinute = True Then")
            result.AppendLine()
            result.Append("ProceedWithWBS(Es, ""ZZZZZZZZZZZZZZZZZZZZZZZZ"")")
            result.AppendLine()
            result.Append("End If")
            result.AppendLine()
            result.Append("If _RequestForExit = True then Exit Sub")
            result.AppendLine()
        Else
            result.Append("_ReturnedError = Nothing")
            result.AppendLine()
            result.Append("ProceedWithEvents(Es, EventName, WasCanceled, context)")
            result.AppendLine()
        End If
        result.Append("End Sub")
        result.AppendLine()
        If Not ForEventsMacro Then
            ' The outer For Each over hex IDs and the inner For x over rows are left open here and
            ' closed by EndCode.
            result.Append("Private Shared Sub ProceedWithWBS(ByRef Es As QDVUserAPI.QDVEstimate, ByVal SelectedScope As String)")
            result.AppendLine()
            result.Append("Dim wbs As QDVWBS = Es.CurrentWBS")
            result.AppendLine()
            result.Append("Dim hexIds As New List(Of String)")
            result.AppendLine()
            ' The fixed Y and Z strings passed by EntryMethod skip the WBS lookup and form a
            ' one-entry list; any other scope gets its hex IDs from GetHexIDForScope and its
            ' branch minutes preloaded.
            result.Append("If SelectedScope = ""ZZZZZZZZZZZZZZZZZZZZZZZZ"" OrElse SelectedScope = ""YYYYYYYYYYYYYYYYYYYYYYYY"" Then")
            result.AppendLine()
            result.Append("hexIds.Add(SelectedScope)")
            result.AppendLine()
            result.Append("Else 'WBS")
            result.AppendLine()
            result.Append("hexIds = wbs.GetHexIDForScope(SelectedScope)")
            result.AppendLine()
            result.Append("wbs.PreLoadAllMinuteForABranch(SelectedScope)")
            result.AppendLine()
            result.Append("End If")
            result.AppendLine()
            ' Progress is scaled to 1000 units per hex ID. Example: three hex IDs give hexMax
            ' 3000; a branch with four rows gives tickVal 250, so tick rises by 1000 across that
            ' branch. With zero rows the inner loop does not run and tickVal keeps its earlier
            ' value.
            result.Append("Dim hexMax As Integer = hexIds.Count * 1000")
            result.AppendLine()
            result.Append("Dim tickVal As Decimal = 0")
            result.AppendLine()
            result.Append("Dim tick As Decimal = 0")
            result.AppendLine()
            result.Append("For Each hexID As String In hexIds")
            result.AppendLine()
            result.Append("Dim i As Integer = wbs.GetMinuteRowsCount(hexID)")
            result.AppendLine()
            result.Append("If i > 0 Then tickVal = 1000 / i")
            result.AppendLine()
            result.Append("For x As Integer = 1 To i")
            result.AppendLine()
        Else
            result.AppendLine()
            ' _ReturnedError is cleared here after EntryMethod set it to Nothing, so
            ' ReturnGlobalErrorMessage and ReturnGlobalErrorNumber report only values set during
            ' this run.
            result.Append("Private Shared Sub ProceedWithEvents(ByRef Es As QDVUserAPI.QDVEstimate, ByVal EventName As String, ByRef WasCanceled As Boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
            result.AppendLine()
            result.Append("Dim wbs As QDVWBS = Es.CurrentWBS")
            result.AppendLine()
            result.Append("_ReturnedError.ErrorMessage = """"")
            result.AppendLine()
            result.Append("_ReturnedError.ErrorNumber = 0")
            result.AppendLine()
        End If
        ' The converted mini-macro lines are inserted right after this marker, so for row macros
        ' they run once per row x of the current hex ID.
        result.Append("'Custom lines start here")
        result.AppendLine()
        Dim bottomPart As New Text.StringBuilder
        bottomPart.Append("'Custom lines end here")
        bottomPart.AppendLine()
        ' An exit requested by a Tick handler only sets _RequestForExit; the inner loop still
        ' finishes the current hex ID's rows before Exit For leaves the outer loop.
        If Not ForEventsMacro Then
            bottomPart.Append("tick += tickVal")
            bottomPart.AppendLine()
            bottomPart.AppendLine("Dim exitRequested As Boolean = false")
            bottomPart.Append("RaiseEvent Tick(tick, hexMax, exitRequested)")
            bottomPart.AppendLine()
            bottomPart.AppendLine("If exitRequested Then")
            bottomPart.AppendLine("  _RequestForExit = True")
            bottomPart.AppendLine("End If")
            bottomPart.Append("Next")
            bottomPart.AppendLine()
            bottomPart.Append("If _RequestForExit = True Then Exit For")
            bottomPart.AppendLine()
            bottomPart.Append("Next")
            bottomPart.AppendLine()
        End If
        bottomPart.Append("End Sub")
        bottomPart.AppendLine()
        ' Non-event macros get AppendToAnomalyList, which forwards to the estimate; event macros
        ' get accessors for the shared _ReturnedError message and number.
        If Not ForEventsMacro Then
            bottomPart.Append("Private Shared Sub AppendToAnomalyList (Es As QDVUserAPI.QDVEstimate, ByVal HexID as string, ByVal LineNumber as integer, ByVal Message as string)")
            bottomPart.AppendLine()
            bottomPart.Append("es.AppendToAnomalyList(HexID, LineNumber, Message)")
            bottomPart.AppendLine()
            bottomPart.Append("End Sub")
            bottomPart.AppendLine()
        Else
            bottomPart.AppendLine()
            bottomPart.Append("Private Shared Function ReturnGlobalErrorMessage() As String")
            bottomPart.AppendLine()
            bottomPart.Append("Return _ReturnedError.ErrorMessage")
            bottomPart.AppendLine()
            bottomPart.Append("End function")
            bottomPart.AppendLine()

            bottomPart.AppendLine()
            bottomPart.Append("Private Shared Function ReturnGlobalErrorNumber() As Integer")
            bottomPart.AppendLine()
            bottomPart.Append("Return _ReturnedError.ErrorNumber")
            bottomPart.AppendLine()
            bottomPart.Append("End function")
            bottomPart.AppendLine()
        End If
        bottomPart.Append("End Class")
        bottomPart.AppendLine()
        bottomPart.Append("End Namespace")
        DeclarationCode = result.ToString
        EndCode = bottomPart.ToString
    End Sub

    ''' <summary>
    ''' Verb names a mini-macro may use: 30 for event macros, mostly estimate-wide actions, and 5
    ''' for row macros, namely anomaly, exit request and row clearing plus the show-message and
    ''' move-to-column verbs both kinds share. A new list is built on each call.
    ''' </summary>
    Public Overrides Function GetAllowedMiniMacroVerbs(forEvents As Boolean) As System.Collections.Generic.IList(Of String)
        Dim result As New List(Of String)
        'le test sur le fieldaccessprefix pour retrouver le nom de la methode est trop laxiste
        If forEvents Then
            result.Add("Mini_Verb_pRUNMACRO")
            result.Add("Mini_Verb_pRUNREQUEST")
            result.Add("Mini_Verb_pCANCELOPERATION")
            result.Add("Mini_Verb_pSETMACROBUTTON")
            result.Add("Mini_Verb_pRUNMACROEXCEL")
            result.Add("Mini_Verb_pCOMPUTEALL")
            result.Add("Mini_Verb_pCOMPUTECOSTSONLY")
            result.Add("Mini_Verb_pREPAINTCURRENTVIEW")
            result.Add("Mini_Verb_pCHECKANDREPAINTALL")
            result.Add("Mini_Verb_pGETERRORMESSAGE")
            result.Add("Mini_Verb_pGETERRORNUMBER")
            result.Add("Mini_Verb_pFORCESELLINGPRICES")
            result.Add("Mini_Verb_pCHANGECALCULATIONMODE")
            result.Add("Mini_Verb_pCHANGETARGETVALUEFLAG")
            result.Add("Mini_Verb_pSETVALUETOWBSCOLUMN")
            result.Add("Mini_Verb_pSETVALUETOMINUTECOLUMN")
            result.Add("Mini_Verb_pMAKEGROUPSSETS")
            result.Add("Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE")
            result.Add("Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY")
            result.Add("Mini_Verb_pSETWBSCOLUMNVISIBLEMODE")
            result.Add("Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE")
            result.Add("Mini_Verb_pSETMINUTECOLUMNFORMULA")
            result.Add("Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE")
            result.Add("Mini_Verb_pCOPYWBSCOLUMNVALUES")
            result.Add("Mini_Verb_pREMOVETOTALMODEEVERYWHERE")
            result.Add("Mini_Verb_pREMOVEALLWBSLINKS")
            result.Add("Mini_Verb_pREFRESHALL")
            result.Add("Mini_Verb_pACTIVATETAB")
        Else
            result.Add("Mini_Verb_pADDTOANOMALY")
            result.Add("Mini_Verb_pEXITREQUEST")
            result.Add("Mini_Verb_pCLEARROWVALUES")
        End If
        result.Add("Mini_Verb_pSHOWMESSAGE")
        result.Add("Mini_Verb_pMOVETOCOLUMN")
        Return result
    End Function

    ''' <summary>
    ''' Event names a macro in an estimate may handle, built as a new list on each call; it holds
    ''' before and after pairs for delete, delete-restore, push, freeze, article insertion and save,
    ''' plus ten macro-button events.
    ''' </summary>
    Public Overrides Function GetAllowedEvents() As System.Collections.Generic.IList(Of String)
        Return New List(Of String) From {
                                        "event_On_After_Create_DataSource",
                                        "event_On_Before_Create_Analytic_Report",
                                        "event_On_After_Delete_Estimate",
                                        "event_On_After_Delete_Progress",
                                        "event_On_After_Delete_Version",
                                        "event_On_After_DeleteRestore_Estimate",
                                        "event_On_After_DeleteRestore_Progress",
                                        "event_On_After_DeleteRestore_Version",
                                        "event_On_After_Estimate_Opened",
                                        "event_On_After_Insert_Article_Reference",
                                        "event_On_After_Push_Estimate",
                                        "event_On_After_Push_Progress",
                                        "event_On_After_Push_Version",
                                        "event_On_After_Freeze",
                                        "event_On_After_Save_Estimate",
                                        "event_On_Before_Create_File_For_Parent",
                                        "event_On_Before_Delete_Estimate",
                                        "event_On_Before_Delete_Progress",
                                        "event_On_Before_Delete_Version",
                                        "event_On_Before_DeleteRestore_Estimate",
                                        "event_On_Before_DeleteRestore_Progress",
                                        "event_On_Before_DeleteRestore_Version",
                                        "event_On_Before_Insert_Article_Reference",
                                        "event_On_Before_Push_Estimate",
                                        "event_On_Before_Push_Progress",
                                        "event_On_Before_Push_Version",
                                        "event_On_Before_Freeze",
                                        "event_On_Before_Save_Estimate",
                                        "event_On_Save_Estimate_As",
                                        "event_On_Close_Estimate",
                                        "event_On_Custom_Read_From_Management",
                                        "event_On_Custom_Write_To_Management",
                                        "event_On_End_Compute_Costs",
                                        "event_On_End_Compute_SP",
                                        "event_On_End_Produce_Word_Document",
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
                                        "event_On_Open_Estimate",
                                        "event_On_Open_Estimate_After_Read_Management",
                                        "event_On_Open_Sharing_Dialog",
                                        "event_On_Start_Compute_Costs",
                                        "event_On_Start_Compute_SP",
                                        "event_On_Start_Produce_Word_Document"
                                        }

    End Function
End Class
