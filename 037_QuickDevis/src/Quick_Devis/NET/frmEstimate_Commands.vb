' Ribbon command handlers and macro-callable actions for the estimate window. Most handlers call
' WhereAmI to get a view code such as "A", "B", "M" or "O", and act only when that code is one
' they handle; any other code does nothing, with no message. The DataChanged handlers return early
' while MDIChildHandler.AdaptRibbonBusy is set, so only toggle changes made outside ribbon
' adaptation trigger an action. The public methods that implement QDAPI.IMacrosFrmEstimate hold
' the real work, and their _Executed handlers only forward to them, so macros and ribbon buttons
' behave the same. LockChildEstimate runs ComputeAll twice before it allows an unlock, then stores
' the protected flag and refreshes the ribbon.
Imports System.Collections.Generic
Imports Elegant.Ui
Imports QDV_VsConnector
Imports LorsaTro.Data
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Chooses the field set from the current view: codes A, B and C1 open the "WBS" field manager,
    ''' and M, N and O open "Minutes". Any other code, for example C2, matches neither branch and
    ''' nothing opens.
    ''' </summary>
    Private Sub FieldsManager_Executed(ByVal sender As Object,
                                       ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' The Nothing test lets this run before the overhead control exists. If overhead editing
        ' is in progress, the field manager is refused with a warning.
        If Me.clOverhead IsNot Nothing AndAlso Me.clOverhead.IsCurrentlyEditing() Then
            MsgBox(My.Resources.CannotUseFieldManager, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   My.Resources.General_Warning)
            Exit Sub
        End If
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" OrElse WhereIAm = "C1" Then
            FieldManager("WBS")
        ElseIf WhereIAm = "M" OrElse WhereIAm = "N" OrElse WhereIAm = "O" Then
            FieldManager("Minutes")
        End If
    End Sub

    ''' <summary>
    ''' Same editing guard as FieldsManager_Executed, but it always opens the "WBS" set, whatever
    ''' the current view.
    ''' </summary>
    Private Sub WBSFieldsManager_Executed(ByVal sender As Object,
                                       ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If Me.clOverhead IsNot Nothing AndAlso Me.clOverhead.IsCurrentlyEditing() Then
            MsgBox(My.Resources.CannotUseFieldManager, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   My.Resources.General_Warning)
            Exit Sub
        End If
        FieldManager("WBS")
    End Sub

    ''' <summary>
    ''' Same editing guard, but it always opens the "Minutes" set, whatever the current view.
    ''' </summary>
    Private Sub MinutesFieldsManager_Executed(ByVal sender As Object,
                                       ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If Me.clOverhead IsNot Nothing AndAlso Me.clOverhead.IsCurrentlyEditing() Then
            MsgBox(My.Resources.CannotUseFieldManager, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   My.Resources.General_Warning)
            Exit Sub
        End If
        FieldManager("Minutes")
    End Sub

    Private Sub Permissions_Executed(ByVal sender As Object,
                                          ByVal e As CommandExecutedEventArgs)
        PermissionsManager()
    End Sub

    ''' <summary>
    ''' The toggle's Command.Data holds its checked state. That state becomes the Edit flag, and it
    ''' is ignored while the ribbon is being adapted.
    ''' </summary>
    Private Sub EditMode_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy = False Then
            EditMode(CBool(e.Command.Data))
        End If
    End Sub

    ''' <summary>
    ''' Start or end edit for the current view
    ''' </summary>
    ''' <param name="Edit">A boolean showing if we start edit or end edit</param>
    ''' <remarks>Calls the appropriate edit function in the corresponding control</remarks>
    Public Sub EditMode(ByVal Edit As Boolean)
        ' Unlike the other handlers in this file, this call passes True as the first WhereAmI
        ' argument. Codes C2, P2 and R are only dispatched here. Codes with no case, such as P1 or
        ' X, leave every control untouched.
        Dim WhereIAm As String = WhereAmI(True, False)
        Select Case WhereIAm
            Case "A", "B"
                Me.clBoq.StartEditEndEdit(Edit)

            Case "C1"
                Me.clWBS.StartEditEndEdit(Edit)

            Case "C2"
                clWBSMinutes.StartEditEndEdit(Edit)

            Case "M"
                Me.clMinutes.StartEditEndEdit(Edit)

            Case "N"
                Me.clNomen.StartEditEndEdit(Edit)

            Case "P2"
                clGantt.StartEditEndEdit(Edit)

            Case "O"
                ' With the QDVLight license, overhead editing is refused with a message and
                ' clOverhead.StartEditEndEdit is never called.
                If LicenseVersion.WhichVersion = LicenseVersion.QDV7Versions.QDVLight Then
                    MsgBox(My.Resources.CannotCustomizeOverhead, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                  My.Resources.CannotCustomizeOverheadTitle)
                    Exit Sub
                End If
                Me.clOverhead.StartEditEndEdit(Edit)

            Case "R"
                Me.clReports.StartEditEndEdit(Edit)
        End Select

    End Sub

    Private Sub ViewGlobalVariables_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' Opens frmGlobalVars modally with True as the second argument, where
        ' EditGlobalVariables_Executed passes False. The Using block disposes the form when the
        ' dialog closes.
        Using GVForm As New frmGlobalVars(MatchingEstimate, True, False, "", False, "", Nothing, Nothing, Nothing)
            GVForm.ShowDialog()
        End Using
    End Sub

    Private Sub EditGlobalVariables_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Using GVForm As New frmGlobalVars(MatchingEstimate, False, False, "", False, "", Nothing, Nothing, Nothing)
            GVForm.ShowDialog()
        End Using
        'Force a recalculation
        RepaintCurrentView(False, True, True)
        ' Called after the repaint, so values that depend on the edited variables are recomputed
        ' when ComputeAllIfNeeded decides it is needed.
        ComputeAllIfNeeded()
    End Sub

    Private Sub RemovePMPVariables_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemovePMPVariables()
    End Sub

    ''' <summary>
    ''' Remove all global variables related to a PMP Estimate and GED Data
    ''' </summary>
    Public Sub RemovePMPVariables() Implements QDAPI.IMacrosFrmEstimate.RemovePMPVariables

        ' The three locals are passed to GetProjectInfo and ProjID is tested afterwards. Only a
        ' ProjID of -1 lets the removal go on; any other value, including 0, stops here with a
        ' warning.
        Dim ProjID As Integer
        Dim ProjName As String = ""
        Dim GUID As String = ""
        MatchingEstimate.GetProjectInfo(ProjID, ProjName, GUID)
        If ProjID <> -1 Then
            MsgBox((String.Format(My.Resources.CannotRemoveVariables, vbNewLine)), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning) 'We cannot remove associated variables when the project is still active
            Exit Sub
        End If

        ' MsgBoxResult.Yes is passed as the last argument, and the removal runs only when the user
        ' answers Yes.
        If MsgBox(My.Resources.SureToRemoveVariables, MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                  My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            'The user wants to remove associated variables
            Using CmdVar As New SQLite.SQLiteCommand("Select count(*) From GlobalVars Where ProgressStatementItBelongs = @ProgressStatement" &
                                                     " AND (Varname Like 'PMP_%' OR Varname Like 'MGT_%')",
                                                     MatchingEstimate.EstimateConnection)
                ' The count is limited to the current progress statement through the bound
                ' parameter. In SQLite LIKE, "_" matches any single character and "%" any run of
                ' characters, so the patterns need "PMP" or "MGT" followed by at least one more
                ' character.
                CmdVar.Parameters.AddWithValue("@ProgressStatement", MatchingEstimate.ProgressStatement)
                ' The count is read before StoreProjectInfo runs, so the message can report how
                ' many matching variables there were. The query itself changes nothing; the only
                ' data-changing call here is StoreProjectInfo with -1 and empty strings.
                Dim VarToRemove As Integer = CInt(CmdVar.ExecuteScalar())
                MatchingEstimate.StoreProjectInfo(-1, "", "", True)
                MsgBox(String.Format(My.Resources.XVariablesRemoved, VarToRemove), MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                              My.Resources.General_Information)
            End Using
            ' Repaints only when the user confirmed. Answering No leaves both the data and the
            ' view as they were.
            RepaintCurrentView(False, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Only views B and R support pasting a name, and each forwards to its own control.
    ''' </summary>
    Private Sub PasteName_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "B" Then
            Me.clBoq.PasteName()
        ElseIf WhereIAm = "R" Then
            Me.clReports.PasteName()
        End If
    End Sub

    ''' <summary>
    ''' Same dispatch as PasteName_Executed: B goes to the BOQ control, R to the reports control,
    ''' and other views do nothing.
    ''' </summary>
    Private Sub ManageNames_Executed(ByVal sender As Object,
                                     ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "B" Then
            Me.clBoq.ManageNames()
        ElseIf WhereIAm = "R" Then
            Me.clReports.ManageNames()
        End If
    End Sub

    Private Sub WriteVariable_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        ' WriteVariable is only available in view O. Other views ignore the command.
        If WhereIAm = "O" Then Me.clOverhead.WriteVariable()
    End Sub

    ''' <summary>
    ''' Set the compensation row
    ''' </summary>
    ''' <remarks>Calls <code>clMinutes.SetResetTargetValue</code></remarks>
    Private Sub SetCompensationRow_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        SetCompensationRow()
    End Sub

    ''' <summary>
    ''' Shared by the ribbon handler and the macro API. It works only in view M; elsewhere the call
    ''' does nothing.
    ''' </summary>
    Public Sub SetCompensationRow() Implements QDAPI.IMacrosFrmEstimate.SetCompensationRow
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "M" Then
            Me.clMinutes.SetResetTargetValue()
        End If
    End Sub

    ''' <summary>
    ''' Places the cell cursor on the compensation row (DS or DD)
    ''' </summary>
    ''' <remarks>Calls <code>clMinutes.ReachTargetValue</code></remarks>
    Private Sub ReachCompensationRow_Executed(ByVal sender As Object,
                                              ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ReachCompensationRow()
    End Sub

    ''' <summary>
    ''' Like SetCompensationRow, this moves the cursor only when the current view is M.
    ''' </summary>
    Public Sub ReachCompensationRow() Implements QDAPI.IMacrosFrmEstimate.ReachCompensationRow
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "M" Then
            Me.clMinutes.ReachTargetValue()
        End If
    End Sub

    Private Sub UpdateWholeEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        UpdateWholeEstimate()
    End Sub

    ''' <summary>
    ''' The copy to the whole estimate is started only from view M. Calls made from other views have
    ''' no effect.
    ''' </summary>
    Public Sub UpdateWholeEstimate() Implements QDAPI.IMacrosFrmEstimate.UpdateWholeEstimate
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "M" Then
            Me.clMinutes.CopyToWholeEstimate()
        End If
    End Sub

    ''' <summary>
    ''' frmGenerateLinks receives this form and is shown modally only in views A and B. It is
    ''' disposed when the dialog closes.
    ''' </summary>
    Private Sub AutoCreateLinks_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" Then
            Using frm As New frmGenerateLinks(Me)
                frm.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The toggle's checked state is passed to clBoq.AssignParent. As with the other DataChanged
    ''' handlers, nothing happens during ribbon adaptation or outside views A and B.
    ''' </summary>
    Private Sub AssignParent_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy = False Then
            Dim WhereIAm As String = WhereAmI(False, False)
            If WhereIAm = "A" OrElse WhereIAm = "B" Then
                Me.clBoq.AssignParent(CBool(e.Command.Data))
            End If
        End If
    End Sub

    Private Sub CreateStandardLink_DataChanged(ByVal sender As Object,
                                               ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy = False Then
            Dim WhereIAm As String = WhereAmI(False, False)
            If WhereIAm = "A" OrElse WhereIAm = "B" Then
                Me.clBoq.CreateStandardLink(CBool(e.Command.Data))
            End If
        End If
    End Sub

    Private Sub DeleteLink_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        DeleteLink()
    End Sub

    ''' <summary>
    ''' Fixed arguments True and "" are passed to clBoq.DeleteLink. Only views A and B act.
    ''' </summary>
    Public Sub DeleteLink() Implements QDAPI.IMacrosFrmEstimate.DeleteLink
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" Then
            Me.clBoq.DeleteLink(True, "")
        End If
    End Sub

    Private Sub RemoveAllLinks_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemoveAllLinks()
    End Sub

    ''' <summary>
    ''' Removes all links through clBoq.DeleteAllLinks, and only in views A and B.
    ''' </summary>
    Public Sub RemoveAllLinks() Implements QDAPI.IMacrosFrmEstimate.RemoveAllLinks
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" Then
            Me.clBoq.DeleteAllLinks()
        End If
    End Sub

    Private Sub DisplayLinks_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" Then
            Me.clBoq.DisplayLinks()
        End If
    End Sub

    ''' <summary>
    ''' The three editor commands share the same view list (A, B, M, N, P1, O) and differ only in
    ''' the flags passed to RequestEditor. This one passes (False, False).
    ''' </summary>
    Private Sub RequestEditor_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" OrElse WhereIAm = "M" OrElse WhereIAm = "N" OrElse WhereIAm = "P1" _
            OrElse WhereIAm = "O" Then
            RequestEditor(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Execute again the last request done to the editor
    ''' </summary>
    ''' <remarks>Calls <code>RequestEditor</code>. Do nothing in the current view is none of the usual views related to a default formula</remarks>
    Private Sub ExecuteRequest_Executed()
        'Executes again the current request
        Dim WhereIAm As String = WhereAmI(False, False)
        ' Re-execution passes True as the first RequestEditor flag. EventsManagement_Executed
        ' passes True as the second flag instead.
        If WhereIAm = "A" OrElse WhereIAm = "B" OrElse WhereIAm = "M" OrElse WhereIAm = "N" OrElse WhereIAm = "P1" _
            OrElse WhereIAm = "O" Then
            RequestEditor(True, False)
        End If
    End Sub

    Private Sub OpenQDVMacro_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        ' The three macro commands run in every view except X. OpenListMacro's flag separates
        ' running a macro (True) from opening the list (False).
        If WhereIAm <> "X" Then OpenListMacro(False)
    End Sub

    Private Sub EditMacro_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm <> "X" Then EditExcelMacros()
    End Sub

    Private Sub RunMacro_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm <> "X" Then OpenListMacro(True)
    End Sub


    Private Sub EventsManagement_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhereIAm As String = WhereAmI(False, False)
        If WhereIAm = "A" OrElse WhereIAm = "B" OrElse WhereIAm = "M" OrElse WhereIAm = "N" OrElse WhereIAm = "P1" _
            OrElse WhereIAm = "O" Then
            RequestEditor(False, True)
        End If
    End Sub

    Private Sub UserMacro1_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' The ten user macro buttons each fire the event named On_Macro_Button_N for their own
        ' number. The FireUserEvent result is ignored, unlike in CreateFileFor_Executed.
        FireUserEvent("On_Macro_Button_1")
    End Sub

    Private Sub UserMacro2_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_2")
    End Sub

    Private Sub UserMacro3_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_3")
    End Sub

    Private Sub UserMacro4_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_4")
    End Sub

    Private Sub UserMacro5_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_5")
    End Sub

    Private Sub UserMacro6_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_6")
    End Sub

    Private Sub UserMacro7_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_7")
    End Sub

    Private Sub UserMacro8_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_8")
    End Sub

    Private Sub UserMacro9_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_9")
    End Sub

    Private Sub UserMacro10_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        FireUserEvent("On_Macro_Button_10")
    End Sub

    Private Sub UserManagement_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Manage ID Owner
        Dim IDOwner As Boolean
        ' The five sharing flags default to False when there is no BOQ control. Otherwise they
        ' start from the BOQ control's current values and are passed to frmUserNames.
        Dim MergeId As Boolean
        Dim MergingDate As Boolean
        Dim MergingVersion As Boolean
        Dim SourceFile As Boolean
        If Me.clBoq IsNot Nothing Then
            IDOwner = Me.clBoq.IDOwner
            MergeId = Me.clBoq.MergeId
            MergingDate = Me.clBoq.MergingDate
            MergingVersion = Me.clBoq.MergingVersion
            SourceFile = Me.clBoq.SourceFile
        End If

        Dim UpdateWBSNeeded As Boolean = False
        Dim RenamedUsers As IDictionary(Of String, String) = Nothing
        Dim WhereIAm As String = WhereAmI(False, False)
        ' Only view B opens the dialog with False as the second argument, then reads the five
        ' flags back and applies them to the BOQ sharing columns and validation list. Every other
        ' view passes True and keeps only UpdateWBSNeeded and RenamedUsers.
        If WhereIAm = "B" Then
            'The first menu must allow user name modifications - added in QDV6SP6
            Dim Form As New frmUserNames(MatchingEstimate, False, IDOwner, MergeId, MergingDate, SourceFile, MergingVersion)
            Form.ShowDialog()
            UpdateWBSNeeded = Form.UpdateWBSNeeded
            RenamedUsers = Form.RenamedUsers
            Form.Dispose()
            IDOwner = Form.IDOwner
            MergeId = Form.MergeId
            MergingDate = Form.MergingDate
            SourceFile = Form.SourceFile
            MergingVersion = Form.MergingVersion
            Me.clBoq.ShowSharing(IDOwner, MergeId, MergingDate, SourceFile, MergingVersion)
            Me.clBoq.CreateValidationList()
        Else
            Dim Form As New frmUserNames(MatchingEstimate, True, IDOwner, MergeId, MergingDate, SourceFile, MergingVersion)
            Form.ShowDialog()
            UpdateWBSNeeded = Form.UpdateWBSNeeded
            RenamedUsers = Form.RenamedUsers
            Form.Dispose()
        End If
        'Now check if we have to update the interface after the user manager.
        If Me.clPlanner IsNot Nothing Then
            ' The planner gets the renamed users map and is told to initialize again, in every
            ' view, whenever the planner control exists.
            Me.clPlanner.UpdateOwners(RenamedUsers)
            Me.clPlanner.MustInitialize()
        End If

        ' Expanded IDs are rewritten only when the dialog reports UpdateWBSNeeded. The BOQ
        ' adaptations are skipped when there is no BOQ control.
        If UpdateWBSNeeded Then
            'Update Owner and GUID in the expanded ID
            MatchingEstimate.AdaptOwnerAndGuidInExpanded("")
            If Me.clBoq IsNot Nothing Then
                Me.clBoq.AdaptSourceFileInExpanded("")
                Me.clBoq.AdaptMergingDateInExpanded("")
            End If
        End If
    End Sub

    Private Sub ShowSharingColumns_DataChanged(
        ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)

        If MDIChildHandler.AdaptRibbonBusy = False Then
            Dim WhereIAm As String = WhereAmI(False, False)
            If WhereIAm = "B" Then
                ' One toggle value drives all five sharing columns at once. For example,
                ' unchecking hides owner, merge id, merging date, source file and merging version
                ' together.
                Me.clBoq.ShowSharing(CBool(e.Command.Data), CBool(e.Command.Data), CBool(e.Command.Data),
                                     CBool(e.Command.Data), CBool(e.Command.Data))
            End If
        End If
    End Sub

    Private Sub CreateFileFor_Executed(
        ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

        'THE EVENT WE LAUNCH ALLOWS THE USER TO SPLIT OR MERGE THE ESTIMATE
        'WITHOUT CONSIDERING THE SHARING OR MERGING INFORMATION
        If FireUserEvent("On_Open_Sharing_Dialog") = False Then
            'Else if we do not want to replace the user macro, we must continue with the procedure
            Using ChildEstimate As New frmShareEstimate(Me, False)
                ChildEstimate.ShowDialog()
            End Using
        End If
    End Sub

    Private Sub UnlockFile_DataChanged(
        ByVal sender As Object, ByVal e As CommandDataEventArgs)

        If MDIChildHandler.AdaptRibbonBusy = False Then
            ' The toggle's checked state becomes the Locked flag, so unchecking the toggle asks
            ' for an unlock.
            LockChildEstimate(CBool(e.Command.Data))
        End If
    End Sub

    ''' <summary>
    ''' Locking (Locked = True) skips every check. Unlocking needs ComputeAll to return 0 twice in a
    ''' row and SYS_Prevent_From_Merging to be absent or 0. Every refusal shows a message, calls
    ''' AdaptRibbonDelayed and exits before the stored flag changes. A ComputeAll result outside 0
    ''' to 3 gets no case, so execution goes on to the lock step.
    ''' </summary>
    Public Sub LockChildEstimate(ByVal Locked As Boolean)
        If Locked = False Then
            'We try to unlock the Estimate. 1 - Check if we can unlock
            Dim BadGVArray As New List(Of String)
            ' Codes handled: 0 success, 1 sync error, 2 calculation errors, 3 global variable
            ' errors, with the offending names collected in BadGVArray.
            Select Case ComputeAll(False, True, False, BadGVArray)
                Case 0 '- Computation was successful
                    ' The list is cleared so the second pass reports only the names it finds
                    ' itself, not names left from the first pass.
                    BadGVArray.Clear()
                    Select Case ComputeAll(False, True, False, BadGVArray)
                        Case 0 '- No errors
                            Dim GlobalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) =
                                    MatchingEstimate.GetGlobalVariables(-1)
                            ' The ContainsKey test avoids reading a missing variable. The message
                            ' shown depends on whether the estimate is workflow controlled.
                            If GlobalVars.ContainsKey("SYS_Prevent_From_Merging") AndAlso GlobalVars(
                                "SYS_Prevent_From_Merging").Value <> 0 Then
                                If MatchingEstimate.WorkFlowControlled Then
                                    MsgBox(My.Resources.CannotUnlockBecauseSignatures,
                                                  MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                                  My.Resources.General_Warning)
                                Else
                                    MsgBox(My.Resources.CannotUnlockBecauseGlobalVar,
                                                  MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                                  My.Resources.General_Warning)
                                End If
                                AdaptRibbonDelayed()
                                Exit Sub
                            End If
                        Case 1 '- Sync error
                            MsgBox(My.Resources.CannotUnlockBecauseNoSync, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                          My.Resources.General_Warning)
                            AdaptRibbonDelayed()
                            Exit Sub
                        Case 2 '- Calculation errors
                            MsgBox(My.Resources.CannotUnlockBecauseCalcErrors,
                                          MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                          My.Resources.General_Warning)
                            AdaptRibbonDelayed()
                            Exit Sub
                        Case 3 '- Global var errors
                            Dim Bad As String = ""
                            For Each VarName As String In BadGVArray
                                ' Each bad name goes on its own line. For example, {"VAT", "Rate"}
                                ' gives a newline then "-VAT", then a newline then "-Rate", which
                                ' fills the resource's format placeholder.
                                Bad &= ControlChars.NewLine & "-" & VarName
                            Next
                            MsgBox(String.Format(My.Resources.CannotUnlockBecauseGlobalVars, Bad),
                                          MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                          My.Resources.General_Warning)
                            AdaptRibbonDelayed()
                            Exit Sub
                    End Select
                Case 1 '- Sync error
                    MsgBox(My.Resources.CannotUnlockBecauseNoSync, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                  My.Resources.General_Warning)
                    AdaptRibbonDelayed()
                    Exit Sub
                Case 2 '- Calculation errors
                    MsgBox(My.Resources.CannotUnlockBecauseCalcErrors,
                                  MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                  My.Resources.General_Warning)
                    AdaptRibbonDelayed()
                    Exit Sub
                Case 3 '- Global var errors
                    ' Same list building as in the second pass, used when the first ComputeAll
                    ' already reports global variable errors.
                    Dim Bad As String = ""
                    For Each VarName As String In BadGVArray
                        Bad &= ControlChars.NewLine & "-" & VarName
                    Next
                    MsgBox(String.Format(My.Resources.CannotUnlockBecauseGlobalVars, Bad), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                                  My.Resources.General_Warning)
                    AdaptRibbonDelayed()
                    Exit Sub
            End Select
        End If

        'Now we try to lock
        If MatchingEstimate.WorkFlowControlled Then
            ' For workflow-controlled estimates, the new state is first sent through
            ' SetLockedStatusInProMo with EstimateCalc.ProjectID. A False result aborts before the
            ' local flag is written.
            If EstimateCalc.SetLockedStatusInProMo(EstimateCalc.ProjectID, Locked) = False Then
                MsgBox(My.Resources.LockedCannotBeChanged, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                              My.Resources.General_Warning)
                AdaptRibbonDelayed()
                Exit Sub
            End If
        End If
        ' CInt(True) is -1 in Visual Basic, so a locked estimate stores -1 under
        ' "ChildEstimateIsProtected" and an unlocked one stores 0.
        MatchingEstimate.SetInformation("ChildEstimateIsProtected", CInt(Locked), "", False, True)
        ' The ribbon is adapted again on the success path too, so the unlock toggle matches the
        ' stored state.
        AdaptRibbonDelayed()
    End Sub
End Class
End Namespace
