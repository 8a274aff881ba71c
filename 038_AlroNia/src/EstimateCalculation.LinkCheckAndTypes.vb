' Decides whether an estimate that is under workflow control may stay linked to project
' management, and declares the enum, structures and delegates the class shares. The check reads
' and updates the estimate's flags (WorkFlowControlled, ChildIsRegistered, DisconnectedFromPM) and
' the shared Mgmt bridge. Any failure path clears Mgmt or marks the estimate disconnected, so
' callers should read those flags after calling it.
Imports System.IO
Imports LorsaTro.ManagementBridge

Partial Public Class EstimateCalculation
    Inherits Object


    ''' <summary>
    ''' Returns True when the estimate has no user path, is not workflow controlled, or passes every
    ''' check. Returns False when it must run disconnected.
    ''' </summary>
    Public Function EstimateProperlyLinkedToPM() As Boolean
        If estimate.UserPath = "" Then
            Return True
        End If
        If estimate.WorkFlowControlled Then
            ' Both paths are lower-cased, so a file under the temp folder is matched
            ' case-insensitively. That case, and silent mode, return False without prompting or
            ' setting DisconnectedFromPM.
            Dim tempPath As String = Path.GetTempPath().ToLower()
            If estimate.FullPathOnDisk.ToLower().Contains(tempPath) Or QDAPI.Common.MustBeSilent Then
                Return False
            End If
            Try
                If QDAPI.Common.ProjectManagementDisabled AndAlso Not estimate.ChildIsRegistered Then
                    QDAPI.Common.MsgBox(My.Resources.EstimateNotRegisteredAndNoConnection, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    estimate.DisconnectedFromPM = True
                    Return False
                End If
                ' The PM record is fetched before Mgmt is tested. Nothing means the estimate is no
                ' longer known there, so it is released from workflow and opening continues.
                Dim pmEstimate As PMEstimate = GetPMEstimate()
                If Mgmt Is Nothing Then
                    If Not estimate.ChildIsRegistered Then
                        QDAPI.Common.MsgBox(My.Resources.EstimateNotRegisteredAndNoConnection, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                    estimate.DisconnectedFromPM = True
                    Return False
                End If
                If pmEstimate Is Nothing Then
                    estimate.WorkFlowControlled = False
                    estimate.ChildIsRegistered = False
                    Return True
                End If
                ' On the first open the user must confirm the link. New Guid(ProjectID) throws on
                ' a malformed ID, which lands in the Catch and disconnects.
                If pmEstimate IsNot Nothing AndAlso Not pmEstimate.IsOpenedOnce Then
                    If QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.FirstTimeChildIsOpened, vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.General_Question, CType(0, MsgBoxResult)) = MsgBoxResult.Yes Then
                        Mgmt.AssignProject(New Guid(ProjectID), estimate.FullPathOnDisk)
                        estimate.ChildIsRegistered = True
                        SetOpened_once()
                        Return True
                    End If
                    ' Declining drops the bridge for this session and leaves the child
                    ' unregistered.
                    Mgmt = Nothing
                    estimate.DisconnectedFromPM = True
                    estimate.ChildIsRegistered = False
                    Return False
                End If
            Catch ex As Exception
                Mgmt = Nothing
                estimate.DisconnectedFromPM = True
                Return False
            End Try
        End If
        ' Also reached when the PM record was already opened once.
        Return True
    End Function

    ''' <summary>
    ''' The bridge is initialised first. Only a ProMoManagement bridge can report an enabled
    ''' workflow; any other bridge or Nothing gives False.
    ''' </summary>
    Public Function IsWorkFlowEnabled() As Boolean
        InitializeMgmtBridge(False)
        If TypeOf Mgmt Is ProMoManagement Then
            Return DirectCast(Mgmt, IPMEstimateWorkflow).IsEnabled
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Members without values number from 0, so MenuButton is 0 and InitialSaveAs is 6. Aliases
    ''' share a value: OpenAQDVEstimate equals Open (5), so a comparison cannot tell them apart.
    ''' Explicit values continue from 7 to 11.
    ''' </summary>
    Public Enum CodePoint
        MenuButton
        Calculation
        Saving
        Initial
        Unassign
        Open
        InitialSaveAs
        ' The names the estimate windows (part 037) use: the same points under other names, and
        ' points of their own (project handling not required by the settings there).
        OpenAQDVEstimate = Open
        SaveAsSaveEstimateStatus = Saving
        BuildManagementDatabase = MenuButton
        CurrentCode_99 = 7
        FillEstDataFromPM = 8
        ReinitializeMgmtSession = 9
        SharingChild = 10
        UserMacros = 11
    End Enum

    Private Structure RowInfo
        Public FirstRowInCondensed As Integer
        Public LastRowInCondensed As Integer
        Public FirstRowInExpanded As Integer
        Public LastRowInExpanded As Integer
        Public LastNormalRow As Integer
        Public TotalHeaderRow As Integer
        Public FreeArea As Integer
    End Structure

    ''' <summary>
    ''' Holds one Integer per cash-flow header, total or derived line. Being a structure, it is
    ''' copied on assignment, and unset fields stay 0.
    ''' </summary>
    Public Structure CashMnemonics
        Public Header_Liabilities As Integer
        Public Total_Liabilities As Integer
        Public Header_Outcome As Integer
        Public Total_Outcome As Integer
        Public Header_AdditionalOutcome As Integer
        Public Total_AdditionalOutcome As Integer
        Public Header_AdditionalLiability As Integer
        Public Total_AdditionalLiability As Integer
        Public Header_Invoicing As Integer
        Public Total_Invoicing As Integer
        Public Header_Income As Integer
        Public Total_Income As Integer
        Public Cumulative_Outcome As Integer
        Public Cumulative_Income As Integer
        Public Overall_CashFlow As Integer
        Public Interest As Integer
        Public Financial_Charges As Integer
        Public Invoicing_Minus_Liabilities As Integer
        Public Income_Minus_Liabilities As Integer
    End Structure

    Public Delegate Sub MissingListDelegate(ByVal MissingData As DataTable)
    Public Delegate Sub ReIndexDelegate()
    Public Delegate Sub RefreshDelegate(ByVal start As Boolean)
    Public Delegate Sub CalculationExceptionEventHandler(ByVal ex As QDAPI.QDAPIException)
End Class
