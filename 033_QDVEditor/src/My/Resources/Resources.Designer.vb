Option Strict On
Option Explicit On

Imports System

' The strongly typed access to the resources of the macro editor (My.Resources.X, My.Resources.Resources.X).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QDV_Editor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ApplicationButtonStyleGreen() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ApplicationButtonStyleGreen", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ApplicationButtonStyleGrey() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ApplicationButtonStyleGrey", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ApplicationButtonStyleRose() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ApplicationButtonStyleRose", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDetermineLanguage() As String
            Get
                Return ResourceManager.GetString("CannotDetermineLanguage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindMacroFile() As String
            Get
                Return ResourceManager.GetString("CannotFindMacroFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotLoadMacro() As String
            Get
                Return ResourceManager.GetString("CannotLoadMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSaveMacroData() As String
            Get
                Return ResourceManager.GetString("CannotSaveMacroData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellsAndGLVWritten() As String
            Get
                Return ResourceManager.GetString("CellsAndGLVWritten", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellsWritten() As String
            Get
                Return ResourceManager.GetString("CellsWritten", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckMessageList() As String
            Get
                Return ResourceManager.GetString("CheckMessageList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeMissing() As String
            Get
                Return ResourceManager.GetString("CodeMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyNativeCode() As String
            Get
                Return ResourceManager.GetString("CopyNativeCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateRequest() As String
            Get
                Return ResourceManager.GetString("CreateRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentEvent() As String
            Get
                Return ResourceManager.GetString("CurrentEvent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentRequest() As String
            Get
                Return ResourceManager.GetString("CurrentRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DebugExceptionOccured() As String
            Get
                Return ResourceManager.GetString("DebugExceptionOccured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DebugExceptionTitle() As String
            Get
                Return ResourceManager.GetString("DebugExceptionTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction1() As String
            Get
                Return ResourceManager.GetString("DescrFunction1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction10() As String
            Get
                Return ResourceManager.GetString("DescrFunction10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction11() As String
            Get
                Return ResourceManager.GetString("DescrFunction11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction12() As String
            Get
                Return ResourceManager.GetString("DescrFunction12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction13() As String
            Get
                Return ResourceManager.GetString("DescrFunction13", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction14() As String
            Get
                Return ResourceManager.GetString("DescrFunction14", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction15() As String
            Get
                Return ResourceManager.GetString("DescrFunction15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction16() As String
            Get
                Return ResourceManager.GetString("DescrFunction16", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction17() As String
            Get
                Return ResourceManager.GetString("DescrFunction17", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction18() As String
            Get
                Return ResourceManager.GetString("DescrFunction18", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction19() As String
            Get
                Return ResourceManager.GetString("DescrFunction19", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction2() As String
            Get
                Return ResourceManager.GetString("DescrFunction2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction20() As String
            Get
                Return ResourceManager.GetString("DescrFunction20", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction21() As String
            Get
                Return ResourceManager.GetString("DescrFunction21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction22() As String
            Get
                Return ResourceManager.GetString("DescrFunction22", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction23() As String
            Get
                Return ResourceManager.GetString("DescrFunction23", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction24() As String
            Get
                Return ResourceManager.GetString("DescrFunction24", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction25() As String
            Get
                Return ResourceManager.GetString("DescrFunction25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction3() As String
            Get
                Return ResourceManager.GetString("DescrFunction3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction4() As String
            Get
                Return ResourceManager.GetString("DescrFunction4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction5() As String
            Get
                Return ResourceManager.GetString("DescrFunction5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction6() As String
            Get
                Return ResourceManager.GetString("DescrFunction6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction7() As String
            Get
                Return ResourceManager.GetString("DescrFunction7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction8() As String
            Get
                Return ResourceManager.GetString("DescrFunction8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescrFunction9() As String
            Get
                Return ResourceManager.GetString("DescrFunction9", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouSaveTheScript() As String
            Get
                Return ResourceManager.GetString("DoYouSaveTheScript", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_AddClass() As String
            Get
                Return ResourceManager.GetString("Editor_AddClass", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_AddForm() As String
            Get
                Return ResourceManager.GetString("Editor_AddForm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_AddModule() As String
            Get
                Return ResourceManager.GetString("Editor_AddModule", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Break() As String
            Get
                Return ResourceManager.GetString("Editor_Break", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_BuildFailed() As String
            Get
                Return ResourceManager.GetString("Editor_BuildFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_BuildSucceeded() As String
            Get
                Return ResourceManager.GetString("Editor_BuildSucceeded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_CannotDebugMacroOwner() As String
            Get
                Return ResourceManager.GetString("Editor_CannotDebugMacroOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_CloseEditor() As String
            Get
                Return ResourceManager.GetString("Editor_CloseEditor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_CloseFile() As String
            Get
                Return ResourceManager.GetString("Editor_CloseFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_CloseMacro() As String
            Get
                Return ResourceManager.GetString("Editor_CloseMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_ColumnColumn() As String
            Get
                Return ResourceManager.GetString("Editor_ColumnColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_ColumnDescription() As String
            Get
                Return ResourceManager.GetString("Editor_ColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_ColumnFile() As String
            Get
                Return ResourceManager.GetString("Editor_ColumnFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_ColumnLine() As String
            Get
                Return ResourceManager.GetString("Editor_ColumnLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Compile() As String
            Get
                Return ResourceManager.GetString("Editor_Compile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Compiling() As String
            Get
                Return ResourceManager.GetString("Editor_Compiling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Continue() As String
            Get
                Return ResourceManager.GetString("Editor_Continue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_DebugRunning() As String
            Get
                Return ResourceManager.GetString("Editor_DebugRunning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_DebugStopped() As String
            Get
                Return ResourceManager.GetString("Editor_DebugStopped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_DeleteFile() As String
            Get
                Return ResourceManager.GetString("Editor_DeleteFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_DeleteFileQuestion() As String
            Get
                Return ResourceManager.GetString("Editor_DeleteFileQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Evaluate() As String
            Get
                Return ResourceManager.GetString("Editor_Evaluate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_FileAdded() As String
            Get
                Return ResourceManager.GetString("Editor_FileAdded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_FileExists() As String
            Get
                Return ResourceManager.GetString("Editor_FileExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_FindReferences() As String
            Get
                Return ResourceManager.GetString("Editor_FindReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MacroCreated() As String
            Get
                Return ResourceManager.GetString("Editor_MacroCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MacroNameExists() As String
            Get
                Return ResourceManager.GetString("Editor_MacroNameExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MacroOpened() As String
            Get
                Return ResourceManager.GetString("Editor_MacroOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MacroSaved() As String
            Get
                Return ResourceManager.GetString("Editor_MacroSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MenuBuild() As String
            Get
                Return ResourceManager.GetString("Editor_MenuBuild", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MenuDebug() As String
            Get
                Return ResourceManager.GetString("Editor_MenuDebug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MenuFile() As String
            Get
                Return ResourceManager.GetString("Editor_MenuFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_MenuView() As String
            Get
                Return ResourceManager.GetString("Editor_MenuView", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_NewMacro() As String
            Get
                Return ResourceManager.GetString("Editor_NewMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_OpenFile() As String
            Get
                Return ResourceManager.GetString("Editor_OpenFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_References() As String
            Get
                Return ResourceManager.GetString("Editor_References", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_RefreshExplorer() As String
            Get
                Return ResourceManager.GetString("Editor_RefreshExplorer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_RenameFile() As String
            Get
                Return ResourceManager.GetString("Editor_RenameFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Run() As String
            Get
                Return ResourceManager.GetString("Editor_Run", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_RunEnded() As String
            Get
                Return ResourceManager.GetString("Editor_RunEnded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_RunFailed() As String
            Get
                Return ResourceManager.GetString("Editor_RunFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Running() As String
            Get
                Return ResourceManager.GetString("Editor_Running", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Save() As String
            Get
                Return ResourceManager.GetString("Editor_Save", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_SaveAll() As String
            Get
                Return ResourceManager.GetString("Editor_SaveAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_SaveChangesOfFile() As String
            Get
                Return ResourceManager.GetString("Editor_SaveChangesOfFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_StartDebug() As String
            Get
                Return ResourceManager.GetString("Editor_StartDebug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_StepInto() As String
            Get
                Return ResourceManager.GetString("Editor_StepInto", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_StepOut() As String
            Get
                Return ResourceManager.GetString("Editor_StepOut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_StepOver() As String
            Get
                Return ResourceManager.GetString("Editor_StepOver", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_StopDebug() As String
            Get
                Return ResourceManager.GetString("Editor_StopDebug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_Title() As String
            Get
                Return ResourceManager.GetString("Editor_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowBreakpoints() As String
            Get
                Return ResourceManager.GetString("Editor_WindowBreakpoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowCallstack() As String
            Get
                Return ResourceManager.GetString("Editor_WindowCallstack", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowErrors() As String
            Get
                Return ResourceManager.GetString("Editor_WindowErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowLocals() As String
            Get
                Return ResourceManager.GetString("Editor_WindowLocals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowOutput() As String
            Get
                Return ResourceManager.GetString("Editor_WindowOutput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowReferences() As String
            Get
                Return ResourceManager.GetString("Editor_WindowReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowThreads() As String
            Get
                Return ResourceManager.GetString("Editor_WindowThreads", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Editor_WindowWatches() As String
            Get
                Return ResourceManager.GetString("Editor_WindowWatches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireArticlesDb() As String
            Get
                Return ResourceManager.GetString("EntireArticlesDb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireEstimate() As String
            Get
                Return ResourceManager.GetString("EntireEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireMacroOwner() As String
            Get
                Return ResourceManager.GetString("EntireMacroOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorOccured() As String
            Get
                Return ResourceManager.GetString("ErrorOccured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSaving() As String
            Get
                Return ResourceManager.GetString("ErrorSaving", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorStackReportsErrors() As String
            Get
                Return ResourceManager.GetString("ErrorStackReportsErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorUpdatingDebuggerWindows() As String
            Get
                Return ResourceManager.GetString("ErrorUpdatingDebuggerWindows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorWarning() As String
            Get
                Return ResourceManager.GetString("ErrorWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorWhileRetrievingStackFrames() As String
            Get
                Return ResourceManager.GetString("ErrorWhileRetrievingStackFrames", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorsReportedMacro() As String
            Get
                Return ResourceManager.GetString("ErrorsReportedMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorsWhileExecuting() As String
            Get
                Return ResourceManager.GetString("ErrorsWhileExecuting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Events_Management_16() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Events_Management_16", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property FixSqlDbForMacroSave() As String
            Get
                Return ResourceManager.GetString("FixSqlDbForMacroSave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GLVWritten() As String
            Get
                Return ResourceManager.GetString("GLVWritten", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GeneralNo() As String
            Get
                Return ResourceManager.GetString("GeneralNo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GeneralYes() As String
            Get
                Return ResourceManager.GetString("GeneralYes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsBoolean() As String
            Get
                Return ResourceManager.GetString("IsBoolean", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsDate() As String
            Get
                Return ResourceManager.GetString("IsDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsNumeric() As String
            Get
                Return ResourceManager.GetString("IsNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsText() As String
            Get
                Return ResourceManager.GetString("IsText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanguageMissing() As String
            Get
                Return ResourceManager.GetString("LanguageMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroConflicts() As String
            Get
                Return ResourceManager.GetString("MacroConflicts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroHasNoID() As String
            Get
                Return ResourceManager.GetString("MacroHasNoID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroNameMissing() As String
            Get
                Return ResourceManager.GetString("MacroNameMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroNameNeeded() As String
            Get
                Return ResourceManager.GetString("MacroNameNeeded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroNotSaved() As String
            Get
                Return ResourceManager.GetString("MacroNotSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroTooNew() As String
            Get
                Return ResourceManager.GetString("MacroTooNew", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MiniEditorTitleEventManager() As String
            Get
                Return ResourceManager.GetString("MiniEditorTitleEventManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MiniEditorTitleRequestEditor() As String
            Get
                Return ResourceManager.GetString("MiniEditorTitleRequestEditor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MiniEditorTitleRequests() As String
            Get
                Return ResourceManager.GetString("MiniEditorTitleRequests", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectMiniToDelete() As String
            Get
                Return ResourceManager.GetString("MustSelectMiniToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NativeCodeCopied() As String
            Get
                Return ResourceManager.GetString("NativeCodeCopied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCode() As String
            Get
                Return ResourceManager.GetString("NoCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoLanguageSet() As String
            Get
                Return ResourceManager.GetString("NoLanguageSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenQDVMini() As String
            Get
                Return ResourceManager.GetString("OpenQDVMini", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QDVMiniFiles() As String
            Get
                Return ResourceManager.GetString("QDVMiniFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveRequest() As String
            Get
                Return ResourceManager.GetString("RemoveRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveRequest2() As String
            Get
                Return ResourceManager.GetString("RemoveRequest2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequestName() As String
            Get
                Return ResourceManager.GetString("RequestName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Requete_Load_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_Load_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Requete_New_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_New_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Requete_Save_out_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_Save_out_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Requete_delete_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_delete_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Requete_out_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_out_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Requete_save_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Requete_save_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RunProgram() As String
            Get
                Return ResourceManager.GetString("RunProgram", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveQDVMini() As String
            Get
                Return ResourceManager.GetString("SaveQDVMini", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveScript() As String
            Get
                Return ResourceManager.GetString("SaveScript", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeMissing() As String
            Get
                Return ResourceManager.GetString("ScopeMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SeeLine() As String
            Get
                Return ResourceManager.GetString("SeeLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectRequestFirst() As String
            Get
                Return ResourceManager.GetString("SelectRequestFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectScope() As String
            Get
                Return ResourceManager.GetString("SelectScope", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementAnd() As String
            Get
                Return ResourceManager.GetString("StatementAnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementElse() As String
            Get
                Return ResourceManager.GetString("StatementElse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementElseIf() As String
            Get
                Return ResourceManager.GetString("StatementElseIf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementEnd() As String
            Get
                Return ResourceManager.GetString("StatementEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementEndIf() As String
            Get
                Return ResourceManager.GetString("StatementEndIf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementIf() As String
            Get
                Return ResourceManager.GetString("StatementIf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementOr() As String
            Get
                Return ResourceManager.GetString("StatementOr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatementThen() As String
            Get
                Return ResourceManager.GetString("StatementThen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ToggleBreakpoint() As String
            Get
                Return ResourceManager.GetString("ToggleBreakpoint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableExitDebuggedMacro() As String
            Get
                Return ResourceManager.GetString("UnableExitDebuggedMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToCopyToClopboard() As String
            Get
                Return ResourceManager.GetString("UnableToCopyToClopboard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToExpandMacroFile() As String
            Get
                Return ResourceManager.GetString("UnableToExpandMacroFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToSetNextStatement() As String
            Get
                Return ResourceManager.GetString("UnableToSetNextStatement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property language_de_requete_32() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("language_de_requete_32", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

    End Module
End Namespace
