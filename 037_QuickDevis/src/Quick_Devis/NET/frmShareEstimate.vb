' Dialog that creates child estimates of the current estimate for the users the owner ticks, with
' the sharing options chosen on screen. The constructor takes the source estimate and settings
' from the given estimate form and locks the non-transparent option where it can't be used. Load
' fills the user list and restores the options saved in the estimate's information values. The
' radio and checkbox handlers keep dependent options consistent, and a timer checks the ticked
' users' owner types once the ticks have settled. The create button packs everything into
' TaskSharingOptions and PlannerSharingOptions and passes them to CreateChildEstimates.
Imports System.IO
Imports Ixdaza.CommonApi.Sharing
Imports QDAPI.Sharing
Imports Ixdaza.UserApi
Imports MelneRia
Imports My.Resources
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Public Class frmShareEstimate
    Dim SourceEstimate As QDAPI.Estimate
    Dim ForParent As Boolean ' true if we are sharing the estimate with the owner's parent, false if we are sharing with owner's child
    Dim Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Maps each user id shown in lstUsers to its user info; an empty UserPath marks a real owner
    ''' and a non-empty one a group owner. Filled on Load and read on each timer tick.
    ''' </summary>
    Dim applicableUsers As IDictionary(Of String, QDAPI.Estimate.UserInfo)

    ''' <summary>
    ''' Initializes a new instance of the frmShareEstimate class
    ''' </summary>
    ''' <param name="ForParent">True if we are sharing the estimate with the owner's parent, false if we are sharing with owner's child</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frmestimate As NET.frmEstimate, ByVal ForParent As Boolean)

        ' These are set before InitializeComponent, so any CheckedChanged handler raised while the
        ' designer sets the initial control states can already read frmestimate and
        ' SourceEstimate.
        Me.frmestimate = frmestimate
        Settings = frmestimate.MyAPI.MainSettings
        SourceEstimate = frmestimate.MatchingEstimate
        Me.ForParent = ForParent
        ' This call is required by the designer.
        InitializeComponent()

        ' Below main form version 40 the non-transparent option is never offered.
        If frmestimate.MyAPI.Mainform.Version < 40 Then
            rbNo.Enabled = False

        ElseIf Not frmestimate.MatchingEstimate.UserPath = "" AndAlso Not frmestimate.MatchingEstimate.Transparency Then
            rbNo.Enabled = False
        End If

        ' rbNo_CheckedChanged disables this panel again if the non-transparent option is later
        ' chosen.
        PanelGantt.Enabled = Not (frmestimate.MatchingEstimate.GanttFeature = QDAPI.GanttFeatureMode.Disabled)

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Handles the Load event of the frmShareEstimate control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub frmShareEstimate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        applicableUsers = Sharing.EstimateSharing.GetUsersWithSomeTasks(SourceEstimate)

        lstUsers.Items.AddRange(applicableUsers.Keys.ToArray())
        ' Setting Sorted after AddRange still sorts the items already added.
        lstUsers.Sorted = True

        ' The saved sharing folder is used when set; otherwise the folder holding the source
        ' estimate file. For example, with no saved folder and an estimate at C:\Est\A.qdv, the
        ' box shows C:\Est.
        txtSharingDir.Text = If(Settings.DirSharingEstimates <> "",
                                Settings.DirSharingEstimates,
                                Path.GetDirectoryName(SourceEstimate.FullPathOnDisk))
        ' Comparing upper-cased paths makes the check case-insensitive, so the "estimate folder"
        ' button is disabled only when the box already points there.
        btnEstimatesFolder.Enabled = Not txtSharingDir.Text.ToUpper = Path.GetDirectoryName(SourceEstimate.FullPathOnDisk).ToUpper

        chkAllowQuantity.Enabled = frmestimate.QuantityEnabled
        ' When the estimate's UserPath is empty this option is always enabled; otherwise
        ' frmestimate.AllInParentEnabled decides.
        chkAllowAllInParentBranch.Enabled = If(frmestimate.MatchingEstimate.UserPath <> "", frmestimate.AllInParentEnabled, True)
        chkAllowForced.Enabled = frmestimate.ForcedEnabled
        chkShareBranches.Enabled = frmestimate.ShareBranches
        chkAllowSubTasks.Enabled = frmestimate.SubtasksEnabled
        chkAllowDocument.Enabled = frmestimate.WordDocumentEnabled
        chkAllowWorkbook.Enabled = frmestimate.WorkbookEnabled
        ChkBoxExportAllFromDb.Enabled = frmestimate.MatchingEstimate.DatabaseOfEstimate
        ChkChildrenCanEditDb.Enabled = frmestimate.MatchingEstimate.DatabaseOfEstimate


        ' Run before the saved state is restored; checking rbNo below raises rbNo_CheckedChanged,
        ' which calls it again.
        HandleSyncWithProMoCheckBox()

        ' A checkbox is restored only while enabled, and any non-zero stored value means checked.
        ' Any exception is swallowed, so a failure midway leaves the remaining options at their
        ' current state and the dialog still opens.
        Try
            If rbNo.Enabled = True Then
                ' rbNo is restored first because checking it resets every dependent checkbox. The
                ' lines after it then apply the stored values only to the checkboxes still
                ' enabled.
                If SourceEstimate.GetInformationValue("SharedFull", False) = 0 Then rbNo.Checked = True
            End If
            If chkRemoveRows.Enabled = True Then
                chkRemoveRows.Checked = SourceEstimate.GetInformationValue("SharedRemoveRows", False) <> 0
            End If
            If chkShareBranches.Enabled = True Then
                chkShareBranches.Checked = SourceEstimate.GetInformationValue("SharedShareBranches", False) <> 0
            End If
            If chkAllowSubTasks.Enabled = True Then
                chkAllowSubTasks.Checked = SourceEstimate.GetInformationValue("SharedAllowSubTasks", False) <> 0
            End If
            If chkAllowAllInParentBranch.Enabled = True Then
                chkAllowAllInParentBranch.Checked = SourceEstimate.GetInformationValue("SharedAllowAllInParentBranch", False) <> 0
            End If
            If chkAllowQuantity.Enabled = True Then
                chkAllowQuantity.Checked = SourceEstimate.GetInformationValue("SharedAllowQuantity", False) <> 0
            End If
            If chkAllowForced.Enabled = True Then
                chkAllowForced.Checked = SourceEstimate.GetInformationValue("SharedAllowForced", False) <> 0
            End If
            If chkExportAllOwners.Enabled = True Then
                chkExportAllOwners.Checked = SourceEstimate.GetInformationValue("SharedExportAllOwners", False) <> 0
            End If
            If chkSyncWithProMo.Enabled = True Then
                chkSyncWithProMo.Checked = SourceEstimate.GetInformationValue("SharedSyncWithProMo", False) <> 0
            End If
            If chkGanttEditing.Enabled = True Then
                chkGanttEditing.Checked = SourceEstimate.GetInformationValue("SharedGanttEditing", False) <> 0
            End If
            If ChkBoxExportAllFromDb.Enabled = True Then
                ChkBoxExportAllFromDb.Checked = SourceEstimate.GetInformationValue("SharedFullDbOfEstimate", False) <> 0
            End If
            If ChkChildrenCanEditDb.Enabled = True Then
                ChkChildrenCanEditDb.Checked = SourceEstimate.GetInformationValue("SharedCanEditingDbOfEstimate", False) <> 0
            End If
            ' The Gantt choices are restored whether or not the panel is enabled. If several
            ' stored flags are non-zero, each later line checks its own radio button, so the last
            ' one set wins where the buttons share a container.
            If SourceEstimate.GetInformationValue("SharedGanttComplete", False) <> 0 Then rbGanttComplete.Checked = True
            If SourceEstimate.GetInformationValue("SharedGanttMyAndChild", False) <> 0 Then rbGanttMyAndChild.Checked = True
            If SourceEstimate.GetInformationValue("SharedGanttMyAndRelated", False) <> 0 Then rbGanttMyAndRelated.Checked = True
            If SourceEstimate.GetInformationValue("SharedGanttOnlyChild", False) <> 0 Then rbGanttOnlyChild.Checked = True
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Handles the Sync with PM Plus CheckBox in all cases.
    ''' </summary>
    Private Sub HandleSyncWithProMoCheckBox()
        ' Three outcomes. Non-transparent sharing turns sync off and locks it. Project management
        ' tracking turns it on and locks it when children must be registered; without that rule it
        ' unlocks the checkbox and clears it. Any other tracking turns it off and locks it.
        If rbNo.Checked Then
            chkSyncWithProMo.Checked = False
            chkSyncWithProMo.Enabled = False

        Else
            Dim idTracking As Integer
            Dim trackingEstimateId As String = ""
            Dim nodeId As String = ""
            ' GetProjectInfo fills its three arguments by reference; only idTracking is used here.
            SourceEstimate.GetProjectInfo(idTracking, trackingEstimateId, nodeId)

            If idTracking = QDAPI.EstimateTracking.ProjMan Then ' project management tracking
                If SourceEstimate.MyAPI.CommonSettings.RegisterChildrenToProMo Then
                    chkSyncWithProMo.Checked = True
                    chkSyncWithProMo.Enabled = False
                Else
                    chkSyncWithProMo.Checked = False
                    chkSyncWithProMo.Enabled = True
                End If

            Else
                chkSyncWithProMo.Checked = False
                chkSyncWithProMo.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    '''     Creates a child estimate for each selected user
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCreateFiles_Click(sender As Object, e As EventArgs) Handles btnCreateFiles.Click
        ' Checked items are the same id strings that key applicableUsers.
        Dim userIds As New List(Of String)
        For Each checkedUser As String In lstUsers.CheckedItems
            userIds.Add(checkedUser)
        Next

        Dim taskSharing As New TaskSharingOptions()

        taskSharing.AllowAllChangesInWbs = chkAllowAllInParentBranch.Checked
        taskSharing.AllowCreatingSubtasks = chkAllowSubTasks.Checked
        taskSharing.AllowEditQuantityInWbs = chkAllowQuantity.Checked
        taskSharing.AllowForcedSellingPricesInWbs = chkAllowForced.Checked
        taskSharing.ExportAllOwners = chkExportAllOwners.Checked
        taskSharing.FullDbOfEstimate = ChkBoxExportAllFromDb.Checked
        taskSharing.CanEditingDbOfEstimate = ChkChildrenCanEditDb.Checked
        taskSharing.GiveRightsToFullBranches = chkShareBranches.Checked
        taskSharing.RegisterToProMoPlus = chkSyncWithProMo.Checked
        taskSharing.RemoveOtherOwnerTasks = chkRemoveRows.Checked
        ' Transparency is true only for the full sharing option.
        taskSharing.Transparency = rbFull.Checked

        Dim plannerSharing As New PlannerSharingOptions()
        plannerSharing.AllowPlannerEdit = chkGanttEditing.Checked
        ' If no Gantt radio button is checked, GanttTaskExport keeps the default given by
        ' PlannerSharingOptions.
        If rbGanttComplete.Checked Then
            plannerSharing.GanttTaskExport = GanttTaskExportType.AllTasks
        ElseIf rbGanttOnlyChild.Checked Then
            plannerSharing.GanttTaskExport = GanttTaskExportType.OwnerTasks
        ElseIf rbGanttMyAndChild.Checked Then
            plannerSharing.GanttTaskExport = GanttTaskExportType.OwnerAndChildTasks
        ElseIf rbGanttMyAndRelated.Checked Then
            plannerSharing.GanttTaskExport = GanttTaskExportType.OwnerAndRelatedTasks
        End If

        Dim sharingPath = txtSharingDir.Text

        ' Always passed as False from this dialog.
        Dim autoSyncEstimates As Boolean = False
        Dim estimatesShared As Integer = 0

        Try
            Dim sharingResults = frmestimate.Sharing.CreateChildEstimates(userIds, taskSharing, plannerSharing, sharingPath,
                                                                          autoSyncEstimates)
            ' A user whose share failed doesn't raise an exception here; it only lowers the count.
            ' With three users and one error result, the message reports 2.
            estimatesShared = sharingResults.Count(Function(result) result.ErrorID = ErrorIDs.NoError)

            ' OK is set even when no estimate was created.
            DialogResult = DialogResult.OK

            ' The box is disabled only in the group-owner case, where its text was cleared, so an
            ' empty folder is never saved as the default.
            If txtSharingDir.Enabled Then
                Settings.DirSharingEstimates = txtSharingDir.Text
            End If

            clTopMostMessageBox.Show(String.Format(Resources.ChildEstimatesHaveBeenCreated, estimatesShared),
                                     Resources.General_Information, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Close()

        Catch ex As Exception
            ' On failure the dialog stays open, its DialogResult is left unchanged, and the folder
            ' setting isn't saved.
            clTopMostMessageBox.Show(ex.Message, Resources.General_Warning, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Acts only when full sharing becomes checked. It re-enables each option according to
    ''' frmestimate's capabilities and resets the checks to defaults: remove rows, workbook and
    ''' document on, everything else off.
    ''' </summary>
    Private Sub rbFull_CheckedChanged(sender As Object, e As EventArgs) Handles rbFull.CheckedChanged

        If rbFull.Checked Then
            chkRemoveRows.Enabled = True
            chkAllowQuantity.Enabled = frmestimate.QuantityEnabled
            chkAllowAllInParentBranch.Enabled = If(frmestimate.MatchingEstimate.UserPath <> "", frmestimate.AllInParentEnabled, True)
            chkAllowForced.Enabled = frmestimate.ForcedEnabled
            chkShareBranches.Enabled = frmestimate.ShareBranches
            chkAllowSubTasks.Enabled = frmestimate.SubtasksEnabled
            chkAllowDocument.Enabled = frmestimate.WordDocumentEnabled
            chkAllowWorkbook.Enabled = frmestimate.WorkbookEnabled
            ChkBoxExportAllFromDb.Enabled = frmestimate.MatchingEstimate.DatabaseOfEstimate
            ChkChildrenCanEditDb.Enabled = frmestimate.MatchingEstimate.DatabaseOfEstimate
            chkExportAllOwners.Enabled = True

            ' Unchecking share branches and all-in-parent here raises their handlers only if the
            ' value actually changes. With rbFull checked, those handlers re-enable subtasks,
            ' quantity and forced prices by capability.
            chkRemoveRows.Checked = True
            chkShareBranches.Checked = False
            chkAllowSubTasks.Checked = False
            chkAllowAllInParentBranch.Checked = False
            chkAllowForced.Checked = False
            chkAllowQuantity.Checked = False
            chkAllowWorkbook.Checked = True
            chkAllowDocument.Checked = True
            chkExportAllOwners.Checked = False
            ChkBoxExportAllFromDb.Checked = False
            ChkChildrenCanEditDb.Checked = False

            PanelGantt.Enabled = Not (SourceEstimate.GanttFeature = QDAPI.GanttFeatureMode.Disabled)

            HandleSyncWithProMoCheckBox()
        End If

    End Sub

    ''' <summary>
    ''' Non-transparent sharing locks every option except quantity and sets fixed values.
    ''' </summary>
    Private Sub rbNo_CheckedChanged(sender As Object, e As EventArgs) Handles rbNo.CheckedChanged
        If rbNo.Checked Then
            chkRemoveRows.Enabled = False
            chkShareBranches.Enabled = False
            chkAllowSubTasks.Enabled = False
            chkAllowAllInParentBranch.Enabled = False
            chkAllowForced.Enabled = False
            ' Quantity editing is the only option left enabled in this mode.
            chkAllowQuantity.Enabled = True
            chkAllowDocument.Enabled = False
            chkAllowWorkbook.Enabled = False
            chkExportAllOwners.Enabled = False
            ChkBoxExportAllFromDb.Enabled = False
            ChkChildrenCanEditDb.Enabled = False

            chkRemoveRows.Checked = True
            chkShareBranches.Checked = False
            chkAllowSubTasks.Checked = True
            chkAllowAllInParentBranch.Checked = False
            chkAllowForced.Checked = False
            chkAllowQuantity.Checked = True
            chkAllowDocument.Checked = False
            chkAllowWorkbook.Checked = False
            chkExportAllOwners.Checked = False
            ChkBoxExportAllFromDb.Checked = False
            ChkChildrenCanEditDb.Checked = False

            ' Gantt export options aren't available for non-transparent sharing.
            PanelGantt.Enabled = False

            HandleSyncWithProMoCheckBox()
        End If
    End Sub

    Private Sub chkAllowSubTasks_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllowSubTasks.CheckedChanged
        If rbFull.Checked Then

        End If
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        ' The browser opens on the current folder. Cancelling leaves the box unchanged.
        FolderBrowserDialog1.SelectedPath = txtSharingDir.Text
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtSharingDir.Text = FolderBrowserDialog1.SelectedPath
            btnEstimatesFolder.Enabled = Not txtSharingDir.Text.ToUpper = Path.GetDirectoryName(SourceEstimate.FullPathOnDisk).ToUpper
        End If
    End Sub

    Private Sub btnEstimatesFolder_Click(sender As Object, e As EventArgs) Handles btnEstimatesFolder.Click
        ' Setting the text also raises TextChanged, which enables the button; the next line
        ' disables it again.
        txtSharingDir.Text = Path.GetDirectoryName(SourceEstimate.FullPathOnDisk)
        btnEstimatesFolder.Enabled = False
    End Sub

    Private Sub lstUsers_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstUsers.ItemCheck
        ' ItemCheck fires before the item's check state changes, so CheckedItems would still be
        ' stale here. The timer defers the check until after the change, and the Enabled test
        ' folds several quick clicks into one tick.
        If Timer1.Enabled = False Then Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Stopped first so each tick runs once per burst of clicks.
        Timer1.Enabled = False
        Dim hasRealOwner = False
        Dim hasGroupOwner = False
        For Each checkedUser As String In lstUsers.CheckedItems
            ' Ticked users missing from the dictionary count as neither type.
            If applicableUsers.ContainsKey(checkedUser) Then
                If applicableUsers(checkedUser).UserPath = "" Then
                    hasRealOwner = True
                Else
                    hasGroupOwner = True
                End If
            End If
        Next

        ' Real owners and group owners can't be shared to in one run. For example, ticking one
        ' user with an empty UserPath and one with a non-empty UserPath disables Create and shows
        ' the warning.
        If hasRealOwner And hasGroupOwner Then
            btnCreateFiles.Enabled = False
            MdlCommonQDV.MsgBox(Resources.DifferentOwnerTypes, vbExclamation + vbOKOnly, Resources.General_Warning, 0)

        Else
            ' With nothing ticked, both flags are false and the real-owner branch below runs, so
            ' Create is enabled.
            If hasGroupOwner Then
                ' sharing with only group owners => we put it in the same folder as the original estimate
                txtSharingDir.Text = ""
                txtSharingDir.Enabled = False
                ' Clearing the text raised TextChanged, which enabled this button, so it must be
                ' disabled after the clear.
                btnEstimatesFolder.Enabled = False
                btnBrowse.Enabled = False
                btnCreateFiles.Enabled = True

            Else
                ' sharing with only real owners => it can be placed in the common directory
                txtSharingDir.Text = If(Settings.DirSharingEstimates <> "",
                                        Settings.DirSharingEstimates,
                                        Path.GetDirectoryName(SourceEstimate.FullPathOnDisk))
                txtSharingDir.Enabled = True
                btnBrowse.Enabled = True
                btnCreateFiles.Enabled = True
                ' Recomputed because the text may have been replaced just above.
                btnEstimatesFolder.Enabled = Not txtSharingDir.Text.ToUpper = Path.GetDirectoryName(SourceEstimate.FullPathOnDisk).ToUpper
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sharing full branches implies sub-task creation, so that option is forced on and locked.
    ''' Unchecking restores it only under full sharing, because non-transparent sharing fixes it
    ''' itself.
    ''' </summary>
    Private Sub chkShareBranches_CheckedChanged(sender As Object, e As EventArgs) Handles chkShareBranches.CheckedChanged
        If chkShareBranches.Checked Then
            chkAllowSubTasks.Enabled = False
            chkAllowSubTasks.Checked = True
        Else
            If rbFull.Checked Then
                chkAllowSubTasks.Enabled = frmestimate.SubtasksEnabled
                chkAllowSubTasks.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Allowing all changes in the parent branch implies quantity and forced price edits, so both
    ''' are forced on and locked. Unchecking restores them only under full sharing.
    ''' </summary>
    Private Sub chkAllowAllInParentBranch_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllowAllInParentBranch.CheckedChanged
        If chkAllowAllInParentBranch.Checked Then
            chkAllowQuantity.Enabled = False
            chkAllowQuantity.Checked = True
            chkAllowForced.Enabled = False
            chkAllowForced.Checked = True
        Else
            If rbFull.Checked Then
                chkAllowQuantity.Enabled = frmestimate.QuantityEnabled
                chkAllowQuantity.Checked = False
                chkAllowForced.Enabled = frmestimate.ForcedEnabled
                chkAllowForced.Checked = False
            End If
        End If
    End Sub

    Private Sub txtSharingDir_TextChanged(sender As Object, e As EventArgs) Handles txtSharingDir.TextChanged
        ' Keeps the "estimate folder" button in step with any edit, including typing and
        ' programmatic changes.
        btnEstimatesFolder.Enabled = Not txtSharingDir.Text.ToUpper = Path.GetDirectoryName(SourceEstimate.FullPathOnDisk).ToUpper
    End Sub

    Private Sub frmShareEstimate_HelpRequested(sender As System.Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        ' Opens the help topic for task sharing and marks the event handled so no default help is
        ' shown.
        clHelp.GetHelp(Me, "Task_Sharing", "")
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
