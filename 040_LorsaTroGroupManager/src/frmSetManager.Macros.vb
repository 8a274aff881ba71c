Imports MelneRia
Imports System.Threading
Imports Ixdaza.UserApi
Imports QDVUserAPI

Partial Public Class frmSetManager

    ''' <summary>
    ''' The list of the macros of the set database: to run one (JustToRun) or to manage them.
    ''' </summary>
    Private Sub OpenListMacro(Optional JustToRun As Boolean = False)
        Dim frmMacroList As New frmOpenMacro(SetDbMacroOwner, MainForm, myAPI, JustToRun)
        frmMacroList.ShowDialog()
        frmMacroList.Dispose()
    End Sub

    ''' <summary>
    ''' The editor of the events macro of the set database.
    ''' </summary>
    Private Sub OpenEvents()
        _QdvProxy = New QdvProxy(myAPI, Nothing, Nothing)
        Dim editor As New QDV_Editor.EditorMini(myAPI.CommonSettings.UserInterfaceLanguageCode, SetDbMacroOwner, False, True, myAPI)
        editor.SplitContainer1.Panel1Collapsed = True
        editor.OpenEditor()
        editor.Dispose()
    End Sub

    ''' <summary>
    ''' A user event of the set database (On_Open_Set, ...): its events macro runs in the context of the
    ''' set; a macro that cancels sets Canceled.
    ''' </summary>
    Private Sub TriggerUserEvent(ByVal EventName As String, ByVal SetReference As String, ByVal SetID As Long, ByVal SetWorkbook As SpreadsheetGear.IWorkbook, ByRef Canceled As Boolean)
        Try
            Dim owner As IMacroOwner = SetDbMacroOwner
            If owner Is Nothing Then Exit Sub
            Dim context As CallingContext = CType(GetCallingContextForUserMacros(EventName, True, False), CallingContext)
            context.CallingContextSetInfo.ID = SetID
            context.CallingContextSetInfo.Reference = SetReference
            context.CallingContextSetInfo.Workbook = SetWorkbook
            owner.RunEventsMacro(EventName, context)
            If context.MustCancel Then Canceled = True
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#Region "IExecutionContextProvider"

    Private ReadOnly Property CancellationToken As CancellationToken Implements IExecutionContextProvider.CancellationToken
        Get
            Return cancellationManager.CancellationToken
        End Get
    End Property

    Private ReadOnly Property QdvProxy As QdvProxy Implements IExecutionContextProvider.QdvProxy
        Get
            If _QdvProxy Is Nothing Then
                _QdvProxy = New QdvProxy(myAPI, Nothing, Nothing)
            End If
            Return _QdvProxy
        End Get
    End Property

    Private Sub MakeExecutionCancelable(debugMode As Boolean) Implements IExecutionContextProvider.MakeExecutionCancelable
        cancellationManager.MakeExecutionCancelable(debugMode)
    End Sub

    Private Sub CancelExecution() Implements IExecutionContextProvider.CancelExecution
        cancellationManager.CancelExecution()
    End Sub

    Private Function OnAfterExecutionCanceled() As Boolean Implements IExecutionContextProvider.OnAfterExecutionCanceled
        Return cancellationManager.OnAfterExecutionCanceled()
    End Function

    ''' <summary>
    ''' Macros run in the set manager, on the set shown: its row id, reference and live workbook.
    ''' </summary>
    Public Function GetCallingContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As ICommonCallingContext Implements IExecutionContextProvider.GetCallingContextForUserMacros
        Dim context As New QDVAPIFunctions.CallingContext(QdvProxy.QdvManager)
        context.CallingTabPage = QDAPI.CallingTabPage.SetManager
        context.MustCancel = False
        context.UserDefinedObject = Nothing
        context.CallingEventName = callingEventName
        context.IsFromEventMacro = isFromEventMacro
        context.IsForeignMacro = isForeignMacro
        context.CallingContextSetInfo.ID = CurrentGroupID
        If CurrentGroupID >= 0 AndAlso ColReference >= 0 AndAlso wbView1.ActiveCell IsNot Nothing Then
            context.CallingContextSetInfo.Reference = GroupSheet.Cells(wbView1.ActiveCell.Row, ColReference).Text
        End If
        context.CallingContextSetInfo.Workbook = wbView2.ActiveWorkbook
        Return context
    End Function

    ''' <summary>
    ''' Remembers the set shown and the sets of the database, so that a macro adding or removing sets
    ''' is followed by a new list.
    ''' </summary>
    Public Sub OnBeforeMacroExecute(context As ICommonCallingContext) Implements IExecutionContextProvider.OnBeforeMacroExecute
        BeforeMacroExecuteCurrentSetId = CurrentGroupID
        BeforeMacroExecuteSetIds = GetSetIdsOfDatabase()
    End Sub

    Public Sub OnAfterMacroExecute(context As ICommonCallingContext) Implements IExecutionContextProvider.OnAfterMacroExecute
        Try
            Dim setIds As List(Of Long) = GetSetIdsOfDatabase()
            If BeforeMacroExecuteSetIds IsNot Nothing AndAlso setIds IsNot Nothing AndAlso
               Not BeforeMacroExecuteSetIds.SequenceEqual(setIds) Then
                RefreshSets()
            End If
            ' The macro worked on the live workbook of the set shown: in the editing view it is stored
            ' like any change.
            If BeforeMacroExecuteCurrentSetId = CurrentGroupID AndAlso CurrentViewMode = LorsaTro.Common.ViewMode.Editing Then
                MustBeStored = True
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            BeforeMacroExecuteSetIds = Nothing
        End Try
    End Sub

    Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements IExecutionContextProvider.UpdateMacroButton
    End Sub

    Private Function GetSetIdsOfDatabase() As List(Of Long)
        If GroupDB Is Nothing Then Return Nothing
        Dim ids As New List(Of Long)
        Using cmd As System.Data.Common.DbCommand = GroupDB.GetNewCommand
            cmd.CommandText = "select RowID from Groups order by RowID"
            Using reader As System.Data.Common.DbDataReader = cmd.ExecuteReader
                Do While reader.Read
                    ids.Add(reader.GetInt64(0))
                Loop
            End Using
        End Using
        Return ids
    End Function

#End Region

End Class

''' <summary>
''' The results of compiling or running a macro package, as the macro windows compare them: 0 is
''' success; an assembly that must be compiled again is reported as the run result NeedsRecompilation.
''' </summary>
Public Enum CompileResults
    CR_SUCCESSFUL = 0
    CR_CANNOT_COMPILE_ASSEMBLY_INVALID = QDVUserAPI.MacroExecutionResult.NeedsRecompilation
End Enum

''' <summary>
''' Runs the compiled macros of an owner as the set manager and the macro list call them.
''' </summary>
Friend Module MacroOwnerRunExtensions

    ''' <summary>
    ''' Runs a macro of the owner by its name (or the path of an external macro), recompiling it when
    ''' needed; the error, if any, comes back in e.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Sub RunCompiledMacro(owner As IMacroOwner, macroNameOrPath As String, ByRef e As MacroExecutionError, context As ICommonCallingContext)
        owner.RunCompiledNormalMacroWithRecompile(macroNameOrPath, e, context)
    End Sub

    ''' <summary>
    ''' Runs the assembly of a macro; the messages of the macro come back in errors. Returns a
    ''' CompileResults value (CR_CANNOT_COMPILE_ASSEMBLY_INVALID when it must be compiled again).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Function RunCompiledMacro(owner As IMacroOwner, fullPathToDll As String, ByRef errors() As String, context As ICommonCallingContext,
                                     refreshMacroOwnerFirst As Boolean, Optional postMessageWhenNeedRecompilation As Boolean = False) As Integer
        Dim canceled As Boolean = False
        Return owner.RunCompiledNormalOrMiniMacro(fullPathToDll, "", False, False, False, "", canceled, errors, context, refreshMacroOwnerFirst, postMessageWhenNeedRecompilation)
    End Function

End Module
