' Runs user event macros for a set (group) database on behalf of an estimate form, and supplies
' the execution context those macros need. FireUserEventForSetDatabase records the set's
' reference, ID and workbook, then builds a calling context from the parent form and runs the
' event through the macro owner of a lazily created user-API set database. Later calling contexts
' requested by running macros reuse those recorded values, so they carry set data only after an
' event has been fired; before that they hold Nothing and 0. Cancellation requests go to one
' shared ExecutionCancellationManager, and the before/after macro hooks forward to the parent
' form.
#Region "Imports"

Imports BSES = Ixdaza.CommonApi.BackupService
Imports LorsaTro.Common
#End Region

Namespace Quick_Devis.NET

    Partial Friend Class TemporarySetDbExecutionContextProvider : Implements QDVUserAPI.IExecutionContextProvider
        Private _GroupDB As QDAPI.GroupDatabase
        Public ReadOnly Property DbFullPath As String
            Get
                Return Me.GroupDB.FullPathToDb
            End Get
        End Property
        Public ReadOnly Property GroupDB As QDAPI.GroupDatabase
            Get
                Return _GroupDB
            End Get
        End Property

        Private _SetDbInUserApiFormat As QDVUserAPI.QdvSetDatabase = Nothing
        Friend ReadOnly Property SetDbInUserApiFormat As QDVUserAPI.QdvSetDatabase
            Get
                ' Built once and cached; while GroupDB is Nothing this returns Nothing and
                ' creation is retried on the next read.
                If Me._SetDbInUserApiFormat Is Nothing AndAlso Me.GroupDB IsNot Nothing Then
                    ' Passing Me makes this object the execution context provider for macros run
                    ' from the set database, so their context, proxy and cancellation calls come
                    ' back here.
                    Me._SetDbInUserApiFormat = QDVUserAPI.UserApiObjectFactory.CreateQdvSetDatabase(Me.GroupDB, Me)
                End If
                Return Me._SetDbInUserApiFormat
            End Get
        End Property

        '*** Macro execution management
        Friend ReadOnly Property SetDbMacroOwner As QDVUserAPI.IMacroOwner
            Get
                Return QDVUserAPI.MacroOwnerExtensionMethods.GetMacroOwner(Me.SetDbInUserApiFormat)
            End Get
        End Property

        ''' <summary>
        ''' Set info from the most recent fired event, replayed by GetCallingContextForUserMacros so
        ''' macros started from that event see the same set.
        ''' </summary>
        Private originalSetReference As String = Nothing
        Private originalSetID As Long = 0
        Private originalSetWorkbook As SpreadsheetGear.IWorkbook = Nothing
        Public Sub New(parentFrmEstimate As frmEstimate, groupDB As QDAPI.GroupDatabase)
            Me.parentFrmEstimate = parentFrmEstimate
            Me._GroupDB = groupDB
        End Sub

        Public Sub FireUserEventForSetDatabase(eventName As String, setReference As String, setID As Long, setWorkbook As SpreadsheetGear.IWorkbook, ByRef canceled As Boolean)
            ' When the parent form suppresses user events nothing is recorded and canceled keeps
            ' whatever value the caller passed in.
            If Not Me.parentFrmEstimate.PreventUserEventsFromBeingFired Then
                ' Stored before the macro runs so that any calling context requested while it runs
                ' already sees this set.
                Me.originalSetReference = setReference
                Me.originalSetID = setID
                Me.originalSetWorkbook = setWorkbook

                Dim localCallingContext = Me.parentFrmEstimate.GetCallingContextForUserMacros(eventName, True, False)
                ' Every event starts with no cancel request and no user object, whatever the
                ' parent form returned.
                localCallingContext.MustCancel = False
                localCallingContext.UserDefinedObject = Nothing
                ' Only contexts implementing ICallingContext carry set information; others run the
                ' macro without it.
                Dim asCallingContext = TryCast(localCallingContext, Ixdaza.UserApi.ICallingContext)
                If asCallingContext IsNot Nothing Then
                    asCallingContext.CallingContextSetInfo.Workbook = setWorkbook
                    asCallingContext.CallingContextSetInfo.Reference = setReference
                    asCallingContext.CallingContextSetInfo.ID = setID
                End If

                canceled = Me.SetDbMacroOwner.RunEventsMacro(eventName, localCallingContext)
                ' Combines both signals: canceled ends True if RunEventsMacro returned True or a
                ' macro set MustCancel, and MustCancel can only turn cancellation on, never off.
                If localCallingContext.MustCancel Then canceled = True
            End If
        End Sub

        Private ReadOnly Property CancellationToken As Threading.CancellationToken Implements QDVUserAPI.IExecutionContextProvider.CancellationToken
            Get
                Return Me.cancellationManager.CancellationToken
            End Get
        End Property
        Private _QdvProxy As QDVUserAPI.QdvProxy
        Private ReadOnly Property QdvProxy As QDVUserAPI.QdvProxy Implements QDVUserAPI.IExecutionContextProvider.QdvProxy
            Get
                ' Created on first use from the parent form's API and reused for every later
                ' macro.
                If Me._QdvProxy Is Nothing Then
                    Me._QdvProxy = New QDVUserAPI.QdvProxy(Me.parentFrmEstimate.MyAPI, Nothing, Nothing)
                End If
                Return Me._QdvProxy
            End Get
        End Property
        ''' <summary>
        ''' One manager is behind the cancellation token and all three cancellation members, so a
        ''' cancel request reaches whichever execution made itself cancelable.
        ''' </summary>
        Private ReadOnly cancellationManager As New QDVUserAPI.ExecutionCancellationManager
        Private Sub MakeExecutionCancelable(debugMode As Boolean) Implements QDVUserAPI.IExecutionContextProvider.MakeExecutionCancelable
            Me.cancellationManager.MakeExecutionCancelable(debugMode)
        End Sub

        Private Sub CancelExecution() Implements QDVUserAPI.IExecutionContextProvider.CancelExecution
            Me.cancellationManager.CancelExecution()
        End Sub

        Private Function OnAfterExecutionCanceled() As Boolean Implements QDVUserAPI.IExecutionContextProvider.OnAfterExecutionCanceled
            Return Me.cancellationManager.OnAfterExecutionCanceled()
        End Function

        '*** Calling context and macro call tracking
        Public Function GetCallingContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext Implements QDVUserAPI.IExecutionContextProvider.GetCallingContextForUserMacros
            Dim result As Ixdaza.UserApi.ICommonCallingContext
            result = Me.parentFrmEstimate.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
            result.MustCancel = False
            result.UserDefinedObject = Nothing
            Dim asCallingContext = TryCast(result, Ixdaza.UserApi.ICallingContext)
            If asCallingContext IsNot Nothing Then
                ' Uses the values stored by the last FireUserEventForSetDatabase call instead of
                ' arguments, so these may be Nothing and 0 if no event was fired yet.
                asCallingContext.CallingContextSetInfo.Workbook = originalSetWorkbook
                asCallingContext.CallingContextSetInfo.Reference = originalSetReference
                asCallingContext.CallingContextSetInfo.ID = originalSetID
            End If
            Return result
        End Function

        Public Sub OnBeforeMacroExecute(context As Ixdaza.UserApi.ICommonCallingContext) Implements QDVUserAPI.IExecutionContextProvider.OnBeforeMacroExecute
            Me.parentFrmEstimate.OnBeforeMacroExecute(context)
        End Sub

        Public Sub OnAfterMacroExecute(context As Ixdaza.UserApi.ICommonCallingContext) Implements QDVUserAPI.IExecutionContextProvider.OnAfterMacroExecute
            Me.parentFrmEstimate.OnAfterMacroExecute(context)
        End Sub

        '*** Macro options synchronization
        Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements QDVUserAPI.IExecutionContextProvider.UpdateMacroButton
        End Sub
    End Class

End Namespace
