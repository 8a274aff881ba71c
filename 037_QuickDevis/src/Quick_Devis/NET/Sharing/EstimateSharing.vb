' Splits an estimate into one child file per owner, builds the consolidated file a child sends
' back, and merges such a file into the parent. CreateChildEstimates saves the tagged parent, then
' copies and reduces it once per owner, writing one timestamp into both files.
' CreateFileForParentWithExceptions reduces a copy through MakeNonTransparent and
' ConsolidateInSharingColumns. ImportSharedEstimate checks that timestamp and the owner path, then
' pastes each GUID from GetSharedGuids back into the parent. While cross-file SQL runs, the second
' file is attached to the first file's connection as ChildEstimate, and Common.MustBeSilent is
' restored on every exit.
Option Explicit On

Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Math
Imports Quick_Devis.NET.LorsaTroTypes
Imports Ixdaza.CommonApi.Sharing
Imports Ixdaza.UserApi
Imports AlroNia
Imports AlroNia.EstimateCalculation
Imports LorsaTro.ManagementBridge
Imports clGuiWrapper = QDAPI.clGuiWrapper
Imports Common = QDAPI.Common
Imports Estimate = QDAPI.Estimate
Imports ColumnDefiner = QDAPI.ColumnDefiner
Imports QDAPIException = QDAPI.QDAPIException
Imports CreateChildEstimateResult = QDAPI.Sharing.CreateChildEstimateResult

Namespace Quick_Devis.NET.Sharing
    Public Class EstimateSharing
        Implements QDAPI.Sharing.IEstimateSharing

        ''' <summary>
        ''' Keeps the form whose MatchingEstimate is the parent for CreateChildEstimates and whose
        ''' StoreBlobs/SaveEstimate pair the instance wrappers rely on; the Shared implementations
        ''' receive the form as an argument instead of reading this field.
        ''' </summary>
        Public Sub New(frmEstimate As frmEstimate)
            Me.frmEstimate = frmEstimate
        End Sub

        ''' <summary>
        ''' Passed by every instance wrapper to its Private Shared counterpart. It supplies
        ''' MatchingEstimate, MyAPI, EstimateCalc, Sharing and the save calls that persist the
        ''' estimate shown in the form.
        ''' </summary>
        Private ReadOnly frmEstimate As frmEstimate
#Region "IEstimateSharing"
        ''' <summary>
        ''' Instance entry point of the interface; the work is in the Shared overload, which gets
        ''' the stored form explicitly so the same code needs no instance state.
        ''' </summary>
        Public Function CreateChildEstimates(owners As IEnumerable(Of String), sharingOptions As TaskSharingOptions, plannerOptions As PlannerSharingOptions, outputFolder As String, silentMode As Boolean) As IEnumerable(Of CreateChildEstimateResult) Implements QDAPI.Sharing.IEstimateSharing.CreateChildEstimates
            Return CreateChildEstimates(Me.frmEstimate, owners, sharingOptions, plannerOptions, outputFolder, silentMode)
        End Function

        ''' <summary>
        ''' Order matters here: all checks run first, then every owner's numbered target path is
        ''' computed, the parent is tagged inside a transaction, the user confirms saving, children
        ''' are optionally registered, and the parent is saved before any copy is taken. The result
        ''' holds one entry per owner that reached a verdict; an owner failing a per-owner check is
        ''' recorded and skipped, while any other exception leaves the loop, so later owners get no
        ''' entry.
        ''' </summary>
        Private Shared Function CreateChildEstimates(parentFrmEstimate As frmEstimate, owners As IEnumerable(Of String), sharingOptions As TaskSharingOptions, plannerOptions As PlannerSharingOptions, outputFolder As String, silentMode As Boolean) As IEnumerable(Of CreateChildEstimateResult)
            ' Owners rejected by a validation query, owners whose overwrite is declined, and
            ' successful owners each add exactly one entry here; answering No to the folder dialog
            ' returns this list before anything is written.
            Dim results As New List(Of CreateChildEstimateResult)

            'save existing pwd for call to API functions
            Dim savedPWD As Boolean = Common.MustBeSilent
            Dim SourceEstimate As Estimate
            Dim SourceEstimateFullPath As String
            Dim SourceEstimateUserPath As String

            Try
                'suspend pwd check for call to API functions
                Common.MustBeSilent = silentMode

                ' MatchingEstimate is read once; every later query, save and copy in this method
                ' works on this same parent object.
                SourceEstimate = parentFrmEstimate.MatchingEstimate
                ' Holds only direct sub-owners of the parent UserPath that own at least one task;
                ' each requested owner is looked up here for its folder and protection flag, so an
                ' owner missing from it throws KeyNotFoundException in the path loop below.
                Dim usersWithTasks As IDictionary(Of String, QDAPI.Estimate.UserInfo) = GetUsersWithSomeTasks(SourceEstimate)

                Dim OutputPath As String
                Dim cmd As System.Data.SQLite.SQLiteCommand
                Dim PotentialTaskWithByTotalError As String
                Dim NewChildEstimate As Estimate
                Dim CurrentChildUser As String
                Dim TotalOfRows As Integer

                ' Each child is first copied here under an unnumbered name and only saved to its
                ' numbered TargetPath at the end of the owner's pass.
                Dim TemporaryFolder As String = Path.GetTempPath
                SourceEstimateFullPath = SourceEstimate.FullPathOnDisk
                SourceEstimateUserPath = SourceEstimate.UserPath
                TotalOfRows = 0

                ' A non-transparent child can only come from a transparent parent, so the
                ' combination of both flags false is refused before anything is written.
                If sharingOptions.Transparency = False AndAlso SourceEstimate.Transparency = False Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.CannotNonTrasnparentFromNonTransparent, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CannotNonTrasnparentFromNonTransparentTitle)
                    Throw New QdvApiException(String.Format(My.Resources.CannotNonTrasnparentFromNonTransparent, vbCrLf), ErrorIDs.PastingAnOwnedTaskInNonTransparent)
                End If

                ' A non-transparent child keeps only shared columns, so at least one shared column
                ' with numeric format has to exist; the scan stops at the first such column, and
                ' none at all aborts with NoSharingCols.
                If sharingOptions.Transparency = False Then
                    ' Check for exsitence of shared fields
                    Dim bSharedFieldsAvailable As Boolean = False
                    For Each column As ColumnDefiner In SourceEstimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "").Values
                        If column.SharedField = 1 Then
                            If column.FieldFormat = Ixdaza.CommonApi.FieldFormat.Number Then
                                bSharedFieldsAvailable = True
                                Exit For
                            End If
                        End If
                    Next
                    If bSharedFieldsAvailable = False Then
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.NoSharingFieldsAvailable, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.NoSharingFieldsAvailable, vbCrLf), ErrorIDs.NoSharingCols)
                    End If
                End If

                ' The overhead must be consistent because the parent is saved with StoreBlobs
                ' further down; checking here fails before any tagging is written.
                If SourceEstimate.OverheadHasErrors Then
                    MdlCommonQDV.MsgBox(My.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.General_Error)
                    Throw New QdvApiException(My.Resources.OverheadHasErrors, ErrorIDs.OdhHasErrors)
                End If

                ' When a transparent child is made from an estimate that is itself a
                ' non-transparent child (non-empty UserPath, Transparency False), every shared
                ' column must carry an Excel formula; the first shared column without one aborts
                ' the whole run.
                If sharingOptions.Transparency Then
                    ' Check if shared fields do not have a formula assigned if the source estimate is non-transparent
                    If SourceEstimate.UserPath <> "" AndAlso SourceEstimate.Transparency = False Then
                        For Each Column As ColumnDefiner In SourceEstimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "").Values
                            If Column.SharedField = 1 Then
                                If Column.ColumnXLFormula = "" Then
                                    MdlCommonQDV.MsgBox(My.Resources.SharedFieldsNeedFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    Throw New QdvApiException(My.Resources.SharedFieldsNeedFormula, ErrorIDs.SharingAddFieldsFirst)
                                End If
                            End If
                        Next
                    End If
                End If
                ' With registration requested, the management bridge and a workflow-enabled
                ' database are checked before any file or tag is written, so a missing bridge
                ' never leaves half-registered children.
                If sharingOptions.RegisterToProMoPlus Then
                    'Check whether a mgmt bridge instance is available
                    parentFrmEstimate.EstimateCalc.InitializeMgmtBridge(False)
                    If parentFrmEstimate.EstimateCalc.Mgmt Is Nothing Then
                        MdlCommonQDV.MsgBox(My.Resources.ChildsCannotBeCreated, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.ChildsCannotBeCreated, ErrorIDs.ErrorWithMgmtBridge)
                    End If

                    'Check whether the database version of the project management database is appropriate
                    If Not parentFrmEstimate.EstimateCalc.IsWorkFlowEnabled Then
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.OldProMoDatabase, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.OldProMoDatabase, vbCrLf), ErrorIDs.ErrorOldPMProject)
                    End If
                    'The Sharing info is stored in the Project Management Database after a successfull creation of a child estimate
                End If 'register to pro mo+

                'the GUIDs have to be set for all changes that are sharing relevant
                ' Otherwise changes made to the tasks will not be synchronized
                SourceEstimate.EnsureBoQGuids()
                ' Both GUID calls run before the copies are taken because every child inherits
                ' these values, and ImportSharedEstimate later matches parent and child rows only
                ' through BoQGuid.
                SourceEstimate.FillProgressGuids()

                'The userpaths of the child estimates owned by the users with a changed name (not control of work flow) need to be adapted in Project Management
                cmd = New SQLiteCommand("", SourceEstimate.EstimateConnection)
                ' Two dictionaries keyed by owner; a duplicate owner in owners makes Add throw,
                ' which the catch below reports as a directory problem and rethrows.
                Dim outputPathsByOwner As New Dictionary(Of String, String)
                Dim newEstimatePathsByOwner As New Dictionary(Of String, String)
                ' Target paths for all owners are computed before any file is copied, so a folder,
                ' lookup or I/O problem stops the run while nothing has been written yet.
                Try
                    Dim bOutputFolderCreateWithoutPrompting As Boolean = False
                    ' In silent mode missing folders are created without the Yes/No/All dialog.
                    If silentMode Then
                        ' New 20160426: no confirmation is required if in silent mode
                        bOutputFolderCreateWithoutPrompting = True
                    End If
                    For Each sCurrentOwner As String In owners
                        'change the path of a child estimate file if the the estimate owner name is not the same as the last path element
                        OutputPath = System.IO.Path.Combine(If(usersWithTasks(sCurrentOwner).UserPath <> "", usersWithTasks(sCurrentOwner).UserPath, outputFolder), Path.GetFileNameWithoutExtension(SourceEstimateFullPath) & " {" & sCurrentOwner & "} ")
                        Dim sFolder As String = Path.GetDirectoryName(OutputPath)
                        Dim sFilename As String = Path.GetFileName(OutputPath)
                        Dim targetDir As New DirectoryInfo(sFolder)
                        ' Only a missing folder triggers the dialog; an existing folder is used as
                        ' it is.
                        If Not targetDir.Exists Then
                            If bOutputFolderCreateWithoutPrompting Then
                                Directory.CreateDirectory(sFolder)
                            Else
                                Dim strMsg As String = String.Format(My.Resources.ConfiguredPathDoesNotExist, sFolder, sCurrentOwner, System.Environment.NewLine)
                                Dim frmYesNo As New MelneRia.frmYesNoAll(My.Resources.General_Yes, My.Resources.General_No, My.Resources.General_All, My.Resources.General_Question, strMsg, System.Drawing.SystemIcons.Question.ToBitmap)
                                frmYesNo.ShowDialog()
                                ' 1 creates the folder; 2 stops the whole run and returns the
                                ' results gathered so far (none yet); 3 creates it and suppresses
                                ' the dialog for all later owners. Any other value creates nothing
                                ' and continues.
                                Select Case frmYesNo.result
                                    Case 1 ' Yes
                                        Directory.CreateDirectory(sFolder)
                                    Case 2 ' No
                                        frmYesNo.Dispose()
                                        Return results
                                    Case 3 ' All
                                        Directory.CreateDirectory(sFolder)
                                        bOutputFolderCreateWithoutPrompting = True
                                End Select
                                frmYesNo.Dispose()
                            End If
                        End If

                        Dim intLastIndex As Integer = 0
                        ' Finds the highest index already used: with Est {Bob} #1.qdv and Est
                        ' {Bob} #3.qdv the stripped remainders are 1 and 3, so the new file
                        ' becomes Est {Bob} #4.qdv; with no matching file the first index is 1.
                        For Each fileItem As FileInfo In targetDir.GetFiles(sFilename & "#*")
                            Dim strNumber As String = fileItem.Name.Replace(sFilename & "#", "")
                            ' Everything from the first dot on is dropped, so 3.qdv and 3.bak.qdv
                            ' both yield 3; remainders that are still not numeric are ignored.
                            If strNumber.Contains(".") = True Then
                                strNumber = strNumber.Substring(0, strNumber.IndexOf("."))
                            End If
                            If IsNumeric(strNumber) Then
                                intLastIndex = Math.Max(intLastIndex, CInt(strNumber))
                            End If
                        Next
                        intLastIndex += 1
                        OutputPath = OutputPath & "#" & intLastIndex.ToString & ".qdv"
                        ' Both dictionaries get the same numbered path: outputPathsByOwner is the
                        ' save target, newEstimatePathsByOwner is what RegisterChilds,
                        ' StoreProjectInfo, SetLockedStatusInProMo and DeleteChildInProMo receive.
                        outputPathsByOwner.Add(sCurrentOwner, OutputPath)
                        newEstimatePathsByOwner.Add(sCurrentOwner, OutputPath)

                    Next
                Catch ex As Exception
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.NotPossibleForCreateDirectory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Throw
                End Try


                ' One timestamp is written as LastShared in the parent and as SharingDate in every
                ' child; ImportSharedEstimate compares the two values for equality, so both must
                ' come from this single variable.
                Dim utcNow = DateTime.UtcNow

                ' Stored as MergingVersion on each owner row in the same UPDATE as LastShared.
                Dim egsVersionID As String = SourceEstimate.GetVersionID

                'Added upd prefix for date
                SourceEstimate.BeginTransaction("frmShareEstimate3")
                ' The transaction opened just above covers the UserNames updates and the
                ' SetInformation tags; it is committed only after the save confirmation and the
                ' optional registration succeed, and each refusal path rolls it back before
                ' throwing.
                Try
                    For Each prefix As String In owners
                        'reset sharing date for all hierarchical successors of a child
                        cmd.CommandText = "Update UserNames Set LastShared = @LastShared, MergingVersion = @MergingVersion Where UserName Like '" & (SourceEstimateUserPath & prefix & "\").Replace("'", "''") & "'"
                        ' LastShared is stored as a Julian day number produced by
                        ' Common.JulianDayFromDateTime; the same conversion is used for
                        ' SharingDate in each child.
                        Common.AddParameter2Cmd(cmd, "@LastShared", DbType.Double, 8, Common.JulianDayFromDateTime(utcNow))
                        Common.AddParameter2Cmd(cmd, "@MergingVersion", DbType.String, 8, egsVersionID)
                        cmd.ExecuteNonQuery()
                    Next
                Catch ex As Exception
                    SourceEstimate.RollbackTransaction()
                    MelneRia.Utility.MyError(ex, True)
                    Throw ex
                End Try

                ' Declining rolls back the tagging transaction, leaving the parent database as it
                ' was; the actual save happens only after the commit further down.
                If Not MdlCommonQDV.MsgBox(String.Format(My.Resources.ParentEstimateMustBeSavedBeforeChildCreation, vbCrLf), MsgBoxStyle.YesNo, My.Resources.SaveQuestion, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    SourceEstimate.RollbackTransaction()
                    Throw New QdvApiException("The user has canceled saving the parent estimate.", ErrorIDs.UserCanceledOperation)
                End If
                'Try to create the child estimates
                If sharingOptions.RegisterToProMoPlus Then
                    ' Registration receives the numbered target paths of all owners; owners
                    ' rejected later in the loop are removed again through DeleteChildInProMo with
                    ' the same path.
                    If Not parentFrmEstimate.EstimateCalc.RegisterChilds(newEstimatePathsByOwner) Then
                        SourceEstimate.RollbackTransaction()
                        Throw New QdvApiException("Cannot register child estimates to ProMo+.", 26012)
                    End If
                End If ' register to ProMo+

                'add info for tagging the parent estimate
                SourceEstimate.SetInformation("SharedFull", CDbl(sharingOptions.Transparency), "")
                ' These parent tags store each option as a double: CDbl of a Boolean gives -1 for
                ' True and 0 for False.
                SourceEstimate.SetInformation("SharedRemoveRows", CDbl(sharingOptions.RemoveOtherOwnerTasks), "")
                SourceEstimate.SetInformation("SharedShareBranches", CDbl(sharingOptions.GiveRightsToFullBranches), "")
                SourceEstimate.SetInformation("SharedAllowSubTasks", CDbl(sharingOptions.AllowCreatingSubtasks), "")
                SourceEstimate.SetInformation("SharedAllowAllInParentBranch", CDbl(sharingOptions.AllowAllChangesInWbs), "")
                SourceEstimate.SetInformation("SharedAllowQuantity", CDbl(sharingOptions.AllowEditQuantityInWbs), "")
                SourceEstimate.SetInformation("SharedAllowForced", CDbl(sharingOptions.AllowForcedSellingPricesInWbs), "")
                SourceEstimate.SetInformation("SharedExportAllOwners", CDbl(sharingOptions.ExportAllOwners), "")
                SourceEstimate.SetInformation("SharedSyncWithProMo", CDbl(sharingOptions.RegisterToProMoPlus), "")
                SourceEstimate.SetInformation("SharedFullDbOfEstimate", CDbl(sharingOptions.FullDbOfEstimate), "")
                SourceEstimate.SetInformation("SharedCanEditingDbOfEstimate", CDbl(sharingOptions.CanEditingDbOfEstimate), "")

                'add info for tagging the parent estimate
                SourceEstimate.SetInformation("SharedGanttEditing", CDbl(plannerOptions.AllowPlannerEdit), "")
                ' For any of the four defined GanttTaskExport values exactly one of these flags is
                ' -1; for any other value all four are 0.
                SourceEstimate.SetInformation("SharedGanttComplete", CDbl(plannerOptions.GanttTaskExport = GanttTaskExportType.All), "")
                SourceEstimate.SetInformation("SharedGanttMyAndChild", CDbl(plannerOptions.GanttTaskExport = GanttTaskExportType.MyAndChildTasks), "")
                SourceEstimate.SetInformation("SharedGanttMyAndRelated", CDbl(plannerOptions.GanttTaskExport = GanttTaskExportType.MyAndRelatedSummaryTasks), "")
                SourceEstimate.SetInformation("SharedGanttOnlyChild", CDbl(plannerOptions.GanttTaskExport = GanttTaskExportType.OnlyChildTasks), "")


                ' From here on the tags and LastShared values are permanent, even if saving or a
                ' later owner fails.
                SourceEstimate.CommitTransaction(False)

                'The parent file must be saved with the sharing info prior to creation of the child files
                SourceEstimate.mustrecord = True
                ' The parent is saved with its tags before copying because each child is produced
                ' with CopyEstimate of this estimate; a failed StoreBlobs or SaveEstimate stops
                ' the run after the commit above.
                If Not parentFrmEstimate.StoreBlobs(False) Then
                    Throw New QdvApiException("Cannot save the parent estimate with consistency errors in the overhead.", ErrorIDs.OdhHasErrors)
                End If
                If Not parentFrmEstimate.SaveEstimate("") Then Throw New QdvApiException("Cannot save the parent estimate.", ErrorIDs.UserCanceledOperation)

                ' Update Global Variables which are stored in the project management database
                parentFrmEstimate.EstimateCalc.WriteProjectData(CodePoint.SharingChild, False, Nothing)
                ' WriteProjectData runs once before the loop; the progress bar is only touched
                ' outside silent mode.
                If Not silentMode Then clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.CreateChildEstimates, 100)
                ' Counts children actually saved; it is incremented only on the success path.
                Dim NewIndex As Integer = 0
                ' Each owner is handled in order; owners skipped with Continue For still pass
                ' through the Finally below, which closes an open child.
                For Each Prefix As String In owners
                    If Not silentMode Then clGuiWrapper.MainWaitingBar.StartProcess(String.Format(My.Resources.CreateChildEstimateFor, Prefix), 100)
                    ' Working copy in the temp folder without an index, e.g. <temp>\Est {Bob}.qdv;
                    ' the same path is reused by later runs and the final file goes to TargetPath.
                    OutputPath = TemporaryFolder & System.IO.Path.GetFileNameWithoutExtension(SourceEstimateFullPath) & " {" & Prefix & "}.qdv"
                    Dim TargetPath As String = outputPathsByOwner(Prefix)
                    ' Used in every owner filter below: parent A\ and owner B give A\B\, so LIKE
                    ' 'A\B\%' matches tasks of B and of B's own sub-owners.
                    CurrentChildUser = SourceEstimateUserPath & Prefix & "\" 'this is the user path

                    ' A non-transparent child cannot carry minutes shared by total; any such
                    ' minute owned under the child path skips this owner with
                    ' SharingMustShareTaskChildByTotal and unregisters its path.
                    If Not sharingOptions.Transparency Then
                        'Check whether all shared tasks by total have only minutes in the current child
                        'Collect all Totaltasks of the current user

                        cmd = New SQLiteCommand("Select count(*) from BoQ Where BoQByTotal = 1 AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQIsAminute = 1 AND BoQTheTaskOwner like '" & CurrentChildUser.Replace("'", "''") & "%'", SourceEstimate.EstimateConnection)
                        ' The count also decides the message text: exactly 1 uses the singular
                        ' resource, more uses the plural one with the number filled in.
                        TotalOfRows = CType(cmd.ExecuteScalar, Integer)
                        If TotalOfRows > 0 Then
                            If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                            If TotalOfRows = 1 Then
                                PotentialTaskWithByTotalError = String.Format(My.Resources.EstimateContains1TaskByTotal, Prefix, vbCrLf)
                            Else
                                PotentialTaskWithByTotalError = String.Format(My.Resources.EstimateContainsxTasksByTotal, TotalOfRows, Prefix, vbCrLf)
                            End If
                            MdlCommonQDV.MsgBox(PotentialTaskWithByTotalError, MsgBoxStyle.Exclamation, My.Resources.General_Warning)

                            'Remove the parent (?not the child) from the progress management database
                            If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))

                            Dim actionResult As New CreateChildEstimateResult
                            actionResult.Owner = Prefix
                            actionResult.Message = PotentialTaskWithByTotalError
                            actionResult.ErrorID = ErrorIDs.SharingMustShareTaskChildByTotal
                            results.Add(actionResult)

                            Continue For
                        End If
                    End If 'transparency = false

                    'Check whether all shared tasks have only owned or shared minutes

                    cmd = New SQLiteCommand("Select count(*) from BoQ Where BoQGuid IN (Select Distinct BoQLinkedGuid from BoQ Where ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQIsAminute = 1" & " AND BoQLinkedGuid <> '' AND BoQTheTaskOwner like '" & CurrentChildUser.Replace("'", "''") & "%') AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQTheTaskOwner NOT like '" & CurrentChildUser.Replace("'", "''") & "%'", SourceEstimate.EstimateConnection)
                    ' Counts tasks outside the child path that are the link target of a minute
                    ' owned by the child; any hit means the child would hold links it cannot
                    ' resolve, so the owner is skipped with SharingInvalidLinksInChild.
                    TotalOfRows = CType(cmd.ExecuteScalar, Integer)
                    If TotalOfRows > 0 Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.InvalidLinksForSharing, Prefix), MsgBoxStyle.Exclamation, My.Resources.General_Warning)

                        'Remove the parent (?not the child) from the progress management database
                        If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))

                        Dim actionResult As New CreateChildEstimateResult
                        actionResult.Owner = Prefix
                        actionResult.Message = String.Format(My.Resources.InvalidLinksForSharing, Prefix)
                        actionResult.ErrorID = ErrorIDs.SharingInvalidLinksInChild
                        results.Add(actionResult)

                        Continue For
                    Else
                        ' The reverse direction: tasks owned by the child that are link targets of
                        ' minutes owned by someone else; any hit skips the owner the same way.
                        cmd = New SQLiteCommand("Select count(*) from BoQ Where BoQGuid IN (Select Distinct BoQLinkedGuid from BoQ Where ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQIsAminute = 1" & " AND BoQLinkedGuid <> '' AND BoQTheTaskOwner NOT like '" & CurrentChildUser.Replace("'", "''") & "%') AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQTheTaskOwner like '" & CurrentChildUser.Replace("'", "''") & "%'", SourceEstimate.EstimateConnection)
                        TotalOfRows = CType(cmd.ExecuteScalar, Integer)
                        If TotalOfRows > 0 Then
                            If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                            MdlCommonQDV.MsgBox(String.Format(My.Resources.InvalidLinksForSharing, Prefix), MsgBoxStyle.Exclamation, My.Resources.General_Warning)

                            'Remove the parent (?not the child) from the progress management database
                            If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))

                            Dim actionResult As New CreateChildEstimateResult
                            actionResult.Owner = Prefix
                            actionResult.Message = String.Format(My.Resources.InvalidLinksForSharing, Prefix)
                            actionResult.ErrorID = ErrorIDs.SharingInvalidLinksInChild
                            results.Add(actionResult)

                            Continue For
                        End If
                    End If

                    ' CopyEstimate runs once per owner, so every child starts as a full copy of
                    ' the saved parent and is reduced afterwards.
                    SourceEstimate.CopyEstimate(OutputPath)
                    ' Opened with the parent's password, which is cleared on the next line so the
                    ' child file carries none.
                    NewChildEstimate = parentFrmEstimate.MyAPI.OpenEstimate(OutputPath, 1, False, 0, SourceEstimate.PassWord, "", False)
                    'Remove the password
                    NewChildEstimate.PassWord = ""
                    ' An explicit transaction on the child is opened only for transparent sharing
                    ' and committed just before VACUUM; the non-transparent path makes its changes
                    ' without one here.
                    NewChildEstimate.TransactionsAreManagedOutside = True
                    ' The transaction name is a label passed to BeginTransaction; the matching
                    ' commit is the CommitTransaction(False) before VACUUM.
                    If sharingOptions.Transparency Then NewChildEstimate.BeginTransaction("frmShareEstimate4")
                    ' Attaching makes the child tables addressable as ChildEstimate.* from the
                    ' parent connection, which MakeNonTransparent needs for its INSERT … SELECT;
                    ' the child is detached after the commit, on the zero-task path and in
                    ' Finally.
                    If System.IO.File.Exists(NewChildEstimate.FullPathInCache) Then
                        SourceEstimate.AttachEstimate(NewChildEstimate.FullPathInCache, "ChildEstimate", True)
                    End If
                    Try
                        Dim NonTransparent As Boolean
                        Dim NonTransparentOverhead As Boolean
                        ' Both flags hold Transparency itself, so WordDocumentEnabled and
                        ' WorkbookEnabled are -1 for transparent children and 0 for
                        ' non-transparent ones.
                        NonTransparent = sharingOptions.Transparency
                        NonTransparentOverhead = sharingOptions.Transparency

                        ' The child's UserPath becomes the owner path, e.g. A\B\;
                        ' ImportSharedEstimate later compares this value with the parent's
                        ' UserPath plus the derived name.
                        NewChildEstimate.UserPath = CurrentChildUser
                        NewChildEstimate.Transparency = sharingOptions.Transparency
                        NewChildEstimate.WorkFlowControlled = sharingOptions.RegisterToProMoPlus
                        NewChildEstimate.ChildIsRegistered = False
                        ' ImportSharedEstimate reads these keys back with GetInformationValue:
                        ' QuantityEnabled, ForcedEnabled, OnlyOwned, ShareBranches,
                        ' SubtasksEnabled, CanEditDbOfEstimate, WordDocumentEnabled,
                        ' WorkbookEnabled, ChildEstimateIsProtected, AllOwnersExported,
                        ' AllInParentEnabled and PlannerEditingEnabled, so renaming a key here
                        ' changes how the merge behaves.
                        NewChildEstimate.SetInformation("QuantityEnabled", CDbl(sharingOptions.AllowEditQuantityInWbs), "")
                        NewChildEstimate.SetInformation("AllInParentEnabled", CDbl(sharingOptions.AllowAllChangesInWbs), "")
                        NewChildEstimate.SetInformation("ForcedEnabled", CDbl(sharingOptions.AllowForcedSellingPricesInWbs), "")
                        NewChildEstimate.SetInformation("OnlyOwned", CDbl(sharingOptions.RemoveOtherOwnerTasks), "")
                        NewChildEstimate.SetInformation("ShareBranches", CDbl(sharingOptions.GiveRightsToFullBranches), "")
                        NewChildEstimate.SetInformation("SubtasksEnabled", CDbl(sharingOptions.AllowCreatingSubtasks), "")
                        NewChildEstimate.SetInformation("WordDocumentEnabled", CDbl(NonTransparent), "")
                        NewChildEstimate.SetInformation("WorkbookEnabled", CDbl(NonTransparentOverhead), "")
                        ' ConsolidatedEstimate 0 marks a plain child;
                        ' CreateFileForParentWithExceptions writes -1, and ImportSharedEstimate
                        ' uses the difference to decide whether to consolidate a non-transparent
                        ' file first.
                        NewChildEstimate.SetInformation("ConsolidatedEstimate", 0, "")
                        NewChildEstimate.SetInformation("SettingsLoadedInNonTransparentChild", 0, "")
                        NewChildEstimate.SetInformation("PlannerEditingEnabled", CDbl(plannerOptions.AllowPlannerEdit), "")
                        NewChildEstimate.SetInformation("ChildEstimateIsProtected", CDbl(usersWithTasks(Prefix).IsProtected), "")
                        NewChildEstimate.SetInformation("AllOwnersExported", CDbl(sharingOptions.ExportAllOwners), "")
                        ' The master currency is stored as the text part of the info entry, with 0
                        ' as the numeric part.
                        NewChildEstimate.SetInformation("MasterCurrencyOfTheParentEstimate", 0, SourceEstimate.GetMasterCurrency)
                        NewChildEstimate.SetInformation("SharedFullDbOfEstimate", CDbl(sharingOptions.FullDbOfEstimate), "")
                        NewChildEstimate.SetInformation("CanEditDbOfEstimate", CDbl(sharingOptions.CanEditingDbOfEstimate), "")

                        ' Set SYS_NameOfParents and SYS_NameOfChild global variables
                        NewChildEstimate.WriteGlobalVariable("SYS_NameOfParents", 0, SourceEstimate.UserPath.TrimEnd("\"c), 1, False, True)
                        ' Extracts the last path part: A\B\ is trimmed to A\B, the part after the
                        ' last backslash is B; a single-level path such as B\ has no inner
                        ' backslash and yields an empty name.
                        Dim NameOfChild As String = NewChildEstimate.UserPath.TrimEnd("\"c)
                        If NameOfChild.Contains("\") Then
                            NameOfChild = NameOfChild.Substring(NameOfChild.LastIndexOf("\")).TrimStart("\"c)
                        Else
                            NameOfChild = ""
                        End If
                        NewChildEstimate.WriteGlobalVariable("SYS_NameOfChild", 0, NameOfChild, 1, False, True)

                        Dim ParentsUsernameString As String

                        ' SYS_UserNameOfParents accumulates Windows login names down the sharing
                        ' chain: an empty value on the parent becomes the current login name, a
                        ' value u1 becomes u1\ followed by the current login name.
                        ParentsUsernameString = CType(SourceEstimate.GetGlobalVariables(-1)("SYS_UserNameOfParents").Value, String)
                        If ParentsUsernameString <> "" Then
                            ParentsUsernameString = ParentsUsernameString & "\" & System.Environment.UserName
                        Else
                            ParentsUsernameString = System.Environment.UserName
                        End If

                        NewChildEstimate.WriteGlobalVariable("SYS_UserNameOfParents", 0, ParentsUsernameString, 1, False, True)

                        ' The WBS feature is removed from every child, whatever the sharing mode.
                        NewChildEstimate.RemoveWBSFeature()
                        ' With registration, the child stores the parent's project id and name
                        ' plus its own numbered path, and SYS_Prevent_From_Merging is written as
                        ' 1; without registration StoreProjectInfo receives -1 and empty strings.
                        If sharingOptions.RegisterToProMoPlus Then
                            'Add information to read data from project database
                            Dim ProjectID As Integer
                            Dim ProjectName As String = ""
                            Dim ProjectDescription As String = ""
                            SourceEstimate.GetProjectInfo(ProjectID, ProjectName, ProjectDescription)
                            NewChildEstimate.StoreProjectInfo(ProjectID, ProjectName, newEstimatePathsByOwner(Prefix))
                            NewChildEstimate.WriteGlobalVariable("SYS_Prevent_From_Merging", 1, 0, 2, False, True)
                        Else
                            NewChildEstimate.StoreProjectInfo(-1, "", "")
                        End If
                        ' The non-transparent path wipes and rebuilds the child through
                        ' MakeNonTransparent, which relies on the ChildEstimate attachment made
                        ' above.
                        If sharingOptions.Transparency = False Then
                            MakeNonTransparent(SourceEstimate, NewChildEstimate)
                        Else

                            'Must reindex the child in the case of a transparent sharing
                            NewChildEstimate.MustReindex = True
                            ' A transparent child is flagged for reindexing and initialisation and
                            ' loses all progress statements before the Gantt and column
                            ' adjustments below.
                            NewChildEstimate.MustInitAfterSharing = True
                            NewChildEstimate.RemoveAllProgressStatements()

                            ' Adapt gantt if enabled in parent. Editing has to be disallowed in the child.
                            If NewChildEstimate.GanttFeature <> Estimate.EGantt.None Then
                                ' Maps the planner export option to the estimate's own
                                ' enumeration; a GanttTaskExport outside the four cases leaves
                                ' SynchroOptions at its default value.
                                Dim SynchroOptions As Estimate.PlannerSharing
                                Select Case plannerOptions.GanttTaskExport
                                    Case GanttTaskExportType.All
                                        SynchroOptions = Estimate.PlannerSharing.AllTasks
                                    Case GanttTaskExportType.OnlyChildTasks
                                        SynchroOptions = Estimate.PlannerSharing.OnlyChildTasks
                                    Case GanttTaskExportType.MyAndChildTasks
                                        SynchroOptions = Estimate.PlannerSharing.MyAndChildTasks
                                    Case GanttTaskExportType.MyAndRelatedSummaryTasks
                                        SynchroOptions = Estimate.PlannerSharing.MyAndRelatedSummaryTasks
                                End Select
                                NewChildEstimate.AdaptGanttForSharing(SourceEstimate.UserPath, SynchroOptions)
                            End If
                            ' A transparent child made from a non-transparent child loses every
                            ' shared column definition and every formatting row whose ColumnID no
                            ' longer has a definition; the overhead sheets are then conformed and
                            ' the blobs rewritten with forced overhead writing.
                            If SourceEstimate.UserPath <> "" AndAlso SourceEstimate.Transparency = False Then
                                ' Remove Sharing Columns information
                                cmd = New SQLiteCommand("Delete From MincolsDefinition Where SharedField = 1", NewChildEstimate.EstimateConnection)
                                ' The row counts are only stored in TotalOfRows; nothing below
                                ' depends on them.
                                TotalOfRows = cmd.ExecuteNonQuery()
                                cmd.CommandText = "Delete From MincolsFormatting Where ColumnID NOT IN (Select ColumnID from MincolsDefinition)"
                                TotalOfRows = cmd.ExecuteNonQuery()
                                NewChildEstimate.ConformOverheadSheetsToEstimate()
                                NewChildEstimate.StoreBlobs(forceOdhWriting:=True, WriteGanttAsXml:=False)

                            End If

                        End If

                        ' With ExportAllOwners, the child's UserNames table receives the direct
                        ' sub-owners of the parent path as sub-owners of the child path.
                        If sharingOptions.ExportAllOwners Then
                            ' Add all users selected to the list of user names
                            cmd = New SQLiteCommand("Select Username,UserPath from UserNames Where UserName like '" & SourceEstimate.UserPath.Replace("'", "''") & "%' ", NewChildEstimate.EstimateConnection)
                            ' The query runs on the child connection; since the child is a copy of
                            ' the parent, it sees the parent's UserNames rows.
                            Dim da As New SQLiteDataAdapter(cmd)
                            Dim dt As New DataTable
                            da.Fill(dt)
                            ' Only add users starting with current UserPath
                            Dim addedUserNames As New Dictionary(Of String, String)
                            Dim userName As String
                            Dim UserPath As String
                            For Each dr As DataRow In dt.Rows
                                userName = dr(0).ToString
                                UserPath = dr(1).ToString
                                ' Strips the parent path: with parent A\ the name A\C\ becomes C\.
                                If SourceEstimate.UserPath <> "" AndAlso userName.StartsWith(SourceEstimate.UserPath) Then
                                    userName = userName.Substring(SourceEstimate.UserPath.Length)
                                End If
                                ' Only names whose first backslash is their last character
                                ' survive, i.e. one level below the parent: C\ is kept, C\D\ and
                                ' the empty string are not.
                                If userName.Length > 0 AndAlso userName.IndexOf("\") = (userName.Length - 1) Then
                                    addedUserNames.Add(userName, UserPath)
                                End If
                            Next
                            ' Add name of current user to the empty string if not exists
                            userName = SourceEstimate.UserPath
                            ' Adds the parent's own last path part: A\B\ trimmed to A\B has its
                            ' last backslash at 1, so the name becomes B\; a single-level path B\
                            ' stays B\, and an empty path adds the empty key.
                            Dim tpos As Integer = userName.TrimEnd("\"c).LastIndexOf("\")
                            If tpos > 0 Then
                                userName = userName.Substring(tpos + 1)
                            End If
                            If Not addedUserNames.ContainsKey(userName) Then
                                addedUserNames.Add(userName, "")
                            End If
                            ' *************************************************
                            Dim bAddLastUpperUsername As Boolean = NewChildEstimate.GetAllColumnsFromTable("Usernames", False).Contains("UpperUserName")
                            ' Now write all of these extracted new users in Usernames table of child estimate
                            For Each ss As String In addedUserNames.Keys
                                ' Each value is the folder path from UserNames, or empty for the
                                ' parent's own entry.
                                UserPath = addedUserNames(ss)
                                ' Names the child path already ends with are skipped, so the child
                                ' never lists itself: child A\B\ with key C\ inserts A\B\C\, key
                                ' B\ inserts nothing, and the empty key is always skipped because
                                ' every string ends with an empty string.
                                If Not NewChildEstimate.UserPath.EndsWith(ss) Then
                                    ' UpperUserName is filled only when the child's Usernames
                                    ' table has that column; INSERT OR IGNORE leaves rows that
                                    ' already exist untouched.
                                    If bAddLastUpperUsername = True Then
                                        cmd.CommandText = "Insert Or Ignore Into UserNames (UserName, UserPath, UpperUserName) Values('" & (NewChildEstimate.UserPath & ss).Replace("'", "''") & "','" & UserPath.Replace("'", "''") & "', UPPER('" & (NewChildEstimate.UserPath & ss).Replace("'", "''") & "'))"
                                    Else
                                        cmd.CommandText = "Insert Or Ignore Into UserNames (UserName, UserPath) Values('" & (NewChildEstimate.UserPath & ss).Replace("'", "''") & "','" & UserPath.Replace("'", "''") & "')"
                                    End If
                                    TotalOfRows = cmd.ExecuteNonQuery()
                                End If
                            Next
                        End If

                        'Delete all not owned aminutes
                        If sharingOptions.RemoveOtherOwnerTasks Then
                            ' Removes tasks outside CurrentChildUser; the zero-row check further
                            ' down depends on this having run.
                            NewChildEstimate.DeleteNotOwnedTasks(CurrentChildUser, sharingOptions.Transparency)
                        End If
                        'Code added to clean up redundant DBOfEstimate tasks. These cause .net crash when user tries to expand them.
                        If SourceEstimate.DatabaseOfEstimate AndAlso Not sharingOptions.FullDbOfEstimate AndAlso sharingOptions.Transparency Then
                            ' Only a transparent child of a parent with a database of estimate,
                            ' shared without the full database, is trimmed; cmd is passed ByRef
                            ' and ends up bound to the child connection.
                            CleanupDbOfEstimateInChild(cmd, NewChildEstimate)
                        End If

                        'Tag the shared tasks
                        cmd = New SQLiteCommand("Update BoQ Set BoQIsShared = 1 Where ProgressStatementItBelongs = " & NewChildEstimate.ProgressStatement, NewChildEstimate.EstimateConnection)
                        ' Every remaining BoQ row of the child's progress statement is marked
                        ' shared first; the branch option below then clears the flag on some rows.
                        cmd.ExecuteNonQuery()
                        ' For each non-minute task owned under the child path, every row whose hex
                        ' index starts with that task's significant part, except the task itself,
                        ' gets BoQIsShared = 0; e.g. significant part 001002 clears the flag on
                        ' 001002001… and deeper rows while the branch row keeps it.
                        If sharingOptions.GiveRightsToFullBranches Then
                            ' Give editing rights on successor tasks as well if full
                            ' 20160420 added the restriction of minutes
                            cmd.CommandText = "Select BoQHexIndex From BoQ Where ProgressStatementItBelongs = " & NewChildEstimate.ProgressStatement & " AND BoQIsAminute = 0 AND BoQTheTaskOwner like '" & CurrentChildUser.Replace("'", "''") & "%'"
                            ' The owned branch rows are read into a table first, so the UPDATEs
                            ' run on the same command without an open reader.
                            Dim da As New SQLiteDataAdapter(cmd)
                            Dim dt As New DataTable
                            da.Fill(dt)
                            For Each dr As DataRow In dt.Rows
                                Dim workString As String = QDAPI.CommonFunctions.GetSignificantPart(CStr(dr(0)))
                                cmd.CommandText = "Update BoQ Set BoQIsShared = 0 Where ProgressStatementItBelongs = " & NewChildEstimate.ProgressStatement & " AND BoQHexIndex Like '" & workString & "%' AND BoQHexIndex <> '" & CStr(dr(0)) & "'"
                                cmd.ExecuteNonQuery()
                            Next
                        End If

                        'check whether the child has got sharing tasks also after the treatment of invalid links and ToDos
                        If sharingOptions.RemoveOtherOwnerTasks Then
                            ' Runs only when other owners' tasks were removed, since only then can
                            ' the child end up empty.
                            cmd.CommandText = "Select count(*) from BoQ where ProgressStatementItBelongs = " & NewChildEstimate.ProgressStatement
                            TotalOfRows = CType(cmd.ExecuteScalar, Integer)
                            ' An empty child is abandoned: it is detached and closed, its
                            ' registration removed, and the owner recorded with
                            ' SharingHasReturned0Tasks.
                            If TotalOfRows = 0 Then
                                If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                MdlCommonQDV.MsgBox(String.Format(My.Resources.EstimateForUserCannotBeCreated, Prefix), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                ' Detaches and closes before recording; setting NewChildEstimate
                                ' to Nothing keeps the Finally block from closing it again.
                                SourceEstimate.AttachEstimate(NewChildEstimate.FullPathInCache, "ChildEstimate", False)
                                NewChildEstimate.CloseEstimate()
                                NewChildEstimate = Nothing

                                'Remove the parent (?not the child) from the progress management database
                                If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))

                                Dim actionResult As New CreateChildEstimateResult
                                actionResult.Owner = Prefix
                                actionResult.Message = String.Format(My.Resources.EstimateForUserCannotBeCreated, Prefix)
                                actionResult.ErrorID = ErrorIDs.SharingHasReturned0Tasks
                                results.Add(actionResult)

                                Continue For
                            End If
                        End If
                        ' Merge bookkeeping free fields inherited from the parent are removed;
                        ' ImportSharedEstimate writes fresh _MergingDate, _MergingVersion and
                        ' _SourceFile values on the parent side after each merge.
                        cmd.CommandText = "Delete From DataBoQFreeCols Where ColumnID IN('_MergingDate','_SourceFile','_MergingVersion')"
                        cmd.ExecuteNonQuery()

                        'add info for automatic change management in the child estimate
                        NewChildEstimate.SetInformation("SharingDate", Common.JulianDayFromDateTime(utcNow), "")
                        'Separate buffer file must not be synchronized
                        If Not NewChildEstimate Is Nothing Then SourceEstimate.AttachEstimate(NewChildEstimate.FullPathInCache, "ChildEstimate", False)
                        ' The child is detached just above, before the commit and VACUUM run on
                        ' the child connection.
                        If sharingOptions.Transparency Then NewChildEstimate.CommitTransaction(False)
                        ' SQLite refuses VACUUM inside an open transaction, so the commit comes
                        ' first; cmd still points at the child connection because every
                        ' reassignment since the tagging UPDATE, including the ByRef one in
                        ' CleanupDbOfEstimateInChild, used that connection.
                        cmd.CommandText = "VACUUM"
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = "ANALYZE"
                        cmd.ExecuteNonQuery()

                        ' A TargetPath that already exists needs confirmation; the numbering loop
                        ' normally yields a new name, so this covers files created in between.
                        Dim bSaveEstimate As Boolean = True
                        If System.IO.File.Exists(TargetPath) Then
                            If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                            If MdlCommonQDV.MsgBox(String.Format(My.Resources.FileAlreadyExistsOverwrite, TargetPath), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                                bSaveEstimate = False
                            End If
                        End If


                        If bSaveEstimate Then
                            ' The reduced child is saved from its temp copy to the numbered
                            ' TargetPath.
                            NewChildEstimate.SaveEstimate(TargetPath, True)
                            NewIndex += 1

                            ' The registered child's locked flag follows the owner's Protected
                            ' value from UserNames.
                            If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.SetLockedStatusInProMo(newEstimatePathsByOwner(Prefix), usersWithTasks(Prefix).IsProtected)

                            Dim actionResult As New CreateChildEstimateResult
                            actionResult.Owner = Prefix
                            actionResult.Message = ""
                            actionResult.ErrorID = ErrorIDs.Success
                            results.Add(actionResult)
                        Else
                            'Remove the parent (?not the child) from the progress management database
                            If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))

                            Dim actionResult As New CreateChildEstimateResult
                            actionResult.Owner = Prefix
                            actionResult.Message = String.Format("Overwriting of an existing child estimate for {0} was denied by the user.", Prefix)
                            actionResult.ErrorID = ErrorIDs.UserCanceledOperation
                            results.Add(actionResult)
                            Continue For
                        End If

                    Catch PriorError As QdvApiException
                        ' A QdvApiException is rethrown unchanged without unregistering; other API
                        ' errors first remove the owner's registration and are wrapped with error
                        ' ID -1. Any exception leaves the owner loop.
                        Throw
                    Catch ex1 As QDAPIException
                        If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        ' Error number 30030 adds a message from the CheckIfFileIsNotInUse
                        ' resource naming TargetPath before the exception is wrapped.
                        If ex1.ContainsErrorNumber(30030) Then MdlCommonQDV.MsgBox(String.Format(My.Resources.CheckIfFileIsNotInUse, Prefix, TargetPath), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(ex1.Message, -1, ex1)
                    Catch ex As Exception
                        ' Any other exception unregisters the owner, reports the error and a
                        ' per-owner message, then propagates unchanged.
                        If sharingOptions.RegisterToProMoPlus Then parentFrmEstimate.EstimateCalc.DeleteChildInProMo(newEstimatePathsByOwner(Prefix))
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MyError(ex, True)
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.EstimateCouldNotBeMadeBecausePreviousError, Prefix), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw
                    Finally
                        ' Runs for every outcome, including Continue For: a child still open is
                        ' detached from the parent connection and closed.
                        If Not NewChildEstimate Is Nothing Then
                            SourceEstimate.AttachEstimate(NewChildEstimate.FullPathInCache, "ChildEstimate", False)
                            NewChildEstimate.CloseEstimate()
                            NewChildEstimate = Nothing
                        End If
                        ' Closes the per-owner progress step started at the top of the loop.
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopProcess()
                    End Try 'whether child exists
                Next
                ' Clears any progress steps left after the last owner.
                If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()

            Finally
                ' Restores the flag saved on entry for every exit path of this method.
                Common.MustBeSilent = savedPWD
            End Try
            Return results
        End Function

        Private Shared Sub CleanupDbOfEstimateInChild(ByRef cmd As System.Data.SQLite.SQLiteCommand, ByRef ChildEstimate As Estimate)

            Dim ListOfDBOfEstimateAuxTasksInNonSharedTasks As New List(Of String)

            'Delete redundant DBOfEstimate tasks. These cause .net crash when user tries to expand them.
            cmd = New System.Data.SQLite.SQLiteCommand("Select Distinct ReferenceToInternalArticle From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement, ChildEstimate.EstimateConnection)
            ' Collects the distinct, trimmed, non-empty references used anywhere in the child's
            ' minutes of the current progress statement.
            Dim dr As SQLiteDataReader = cmd.ExecuteReader
            If dr.HasRows Then
                Dim TaskPart As String
                While dr.Read
                    TaskPart = CType(dr(0), String)
                    ' Values are compared after Trim, so names differing only by surrounding
                    ' spaces count as one.
                    If (TaskPart.Trim <> "") AndAlso (ListOfDBOfEstimateAuxTasksInNonSharedTasks.Contains(TaskPart.Trim) = False) Then
                        ListOfDBOfEstimateAuxTasksInNonSharedTasks.Add(TaskPart.Trim)
                    End If
                End While
                dr.Close()
            Else
                dr.Close()
            End If
            ' With no reference left, the whole task is emptied and its default rows recreated,
            ' and nothing else runs.
            If ListOfDBOfEstimateAuxTasksInNonSharedTasks.Count = 0 Then
                ' Deletes every line of the task, including lines at or beyond 10000.
                cmd = New System.Data.SQLite.SQLiteCommand("Delete From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY'", ChildEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                ChildEstimate.CheckAndCreateDefaultRows("YYYYYYYYYYYYYYYYYYYYYYYY")
                Exit Sub
            End If
            cmd = New System.Data.SQLite.SQLiteCommand("Select InternalArticleName From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber > 0 And LineNumber < 10000 Order By LineNumber", ChildEstimate.EstimateConnection)
            dr = cmd.ExecuteReader
            Dim ListOfDBOfEstimateAuxCostTasks As New List(Of String)
            Dim Part As String
            If dr.HasRows Then
                While dr.Read
                    Part = CType(dr(0), String)
                    If (Part.Trim <> "") AndAlso (ListOfDBOfEstimateAuxCostTasks.Contains(Part.Trim) = False) Then
                        ListOfDBOfEstimateAuxCostTasks.Add(Part.Trim)
                    End If
                End While
                dr.Close()
            Else
                dr.Close()
            End If
            ' ListOfLinesToBeKept gathers line numbers; CorrespondingDepth maps RowID to the new
            ' SetDepth, keyed by RowID because line numbers change during renumbering.
            Dim ListOfLinesToBeKept As New List(Of Integer)
            Dim CorrespondingDepth As New Dictionary(Of Long, Integer)
            ' Names never referenced are skipped here and thus deleted below, unless they lie
            ' inside a kept branch.
            For Each Part In ListOfDBOfEstimateAuxCostTasks
                If ListOfDBOfEstimateAuxTasksInNonSharedTasks.Contains(Part) Then
                    Dim TempLineNumber As Integer
                    Dim SetDepth As Integer
                    Dim Difference As Integer
                    Dim TempRowID As Long
                    ' Only the first matching row is read; a later row with the same name is kept
                    ' only if it falls inside a kept branch.
                    cmd = New System.Data.SQLite.SQLiteCommand("Select LineNumber, SetDepth, RowID From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And InternalArticleName = '" & Part.Replace("'", "''") & "' And LineNumber > 0 And LineNumber < 10000", ChildEstimate.EstimateConnection)
                    dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        ' The reader is closed before the next command runs on the same
                        ' connection.
                        dr.Read()
                        TempLineNumber = CType(dr(0), Integer)
                        SetDepth = CType(dr(1), Integer)
                        TempRowID = CType(dr(2), Long)
                        ' Difference moves the header to depth 1 and its branch by the same
                        ' amount: a header at depth 3 gives -2, so a row at depth 4 is stored with
                        ' 2.
                        Difference = 1 - SetDepth
                        dr.Close()
                        If ListOfLinesToBeKept.Contains(TempLineNumber) = False Then ListOfLinesToBeKept.Add(TempLineNumber)
                        ' Depths outside 1..9 are handled as a single row: it is kept and, unless
                        ' already 0, its depth is set to 0, and no sub-rows are scanned.
                        If (SetDepth <= 0) Or (SetDepth > 9) Then
                            If SetDepth <> 0 Then
                                CorrespondingDepth.Add(TempRowID, 0)
                            End If
                            Continue For 'last part of the set
                        End If
                        ' Reads every following line in order; the loop below decides where the
                        ' header's branch ends.
                        cmd = New System.Data.SQLite.SQLiteCommand("Select LineNumber, SetDepth, ReferenceToInternalArticle, RowID From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber > " & TempLineNumber.ToString & " And LineNumber < 10000 Order By LineNumber", ChildEstimate.EstimateConnection)
                        Dim dr2 As SQLiteDataReader = cmd.ExecuteReader
                        Dim CurrentDepth As Integer = SetDepth
                        ' BranchStopped is set after a row with a reference; TaskExisits records
                        ' whether at least one sub-row was found.
                        Dim BranchStopped As Boolean = False 'shows whether we went through the whole branch of the template
                        Dim TaskExisits As Boolean = False 'shows whether estimate has tasks with more than 9 parts
                        If dr2.HasRows Then
                            Dim TempLineNum As Integer
                            Dim SetDepth1 As Integer
                            Dim TempReferenceToInternalArticle As String
                            Dim TempRowID1 As Long
                            While dr2.Read
                                TempLineNum = CType(dr2(0), Integer)
                                SetDepth1 = CType(dr2(1), Integer)
                                TempReferenceToInternalArticle = CType(dr2(2), String).Trim
                                TempRowID1 = CType(dr2(3), Long)
                                If (SetDepth1 <= SetDepth) OrElse (SetDepth1 > CurrentDepth + 1) OrElse ((SetDepth1 > CurrentDepth) AndAlso (BranchStopped = True)) Then Exit While
                                ' A row that references another article ends the descent below it,
                                ' though rows at the same depth still continue the branch.
                                If TempReferenceToInternalArticle <> "" Then
                                    BranchStopped = True
                                Else
                                    BranchStopped = False
                                End If
                                CurrentDepth = SetDepth1
                                TaskExisits = True
                                ' A line is kept and re-depthed only once, even when it lies
                                ' inside the branches of several referenced names.
                                If ListOfLinesToBeKept.Contains(TempLineNum) = False Then
                                    ListOfLinesToBeKept.Add(TempLineNum)
                                    If Difference <> 0 Then
                                        CorrespondingDepth.Add(TempRowID1, SetDepth1 + Difference)
                                    End If
                                End If
                            End While
                        End If
                        dr2.Close()
                        ' A header with sub-rows goes to depth 1 (SetDepth + Difference); one
                        ' without any goes to depth 0.
                        If TaskExisits = True Then
                            If Difference <> 0 Then
                                CorrespondingDepth.Add(TempRowID, SetDepth + Difference)
                            End If
                        Else
                            CorrespondingDepth.Add(TempRowID, 0)
                        End If
                    Else
                        dr.Close()
                    End If
                End If
            Next
            ' Every line from 1 to 9999 not marked for keeping is deleted, whether or not a row
            ' with that number exists.
            Dim ptToDelete As String = ""
            Dim NumberOfLines As Integer = 0
            Dim ListOfLines As New List(Of String)
            Dim FirstRowDeleted As Boolean = False
            ' Deleted numbers are joined into lists for IN (...); a list is closed once it holds
            ' 101 numbers, so 250 deleted lines give lists of 101, 101 and 48.
            For i2 As Integer = 1 To 9999
                If ListOfLinesToBeKept.Contains(i2) = False Then
                    If i2 = 1 Then FirstRowDeleted = True
                    If ptToDelete = "" Then
                        ptToDelete = i2.ToString
                    Else
                        ptToDelete = ptToDelete & ", " & i2.ToString
                    End If
                    NumberOfLines = NumberOfLines + 1
                    ' The counter is tested after incrementing, which is why each full batch holds
                    ' 101 numbers.
                    If NumberOfLines > 100 Then
                        ListOfLines.Add(ptToDelete)
                        ptToDelete = ""
                        NumberOfLines = 0
                    End If
                End If
            Next
            ' The last, partial list is added after the loop.
            If ptToDelete <> "" Then ListOfLines.Add(ptToDelete)
            Dim MinutesHaveBeenDeleted As Boolean = False
            For Each list1 As String In ListOfLines
                cmd = New System.Data.SQLite.SQLiteCommand("Delete From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber In (" & list1 & ")", ChildEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                MinutesHaveBeenDeleted = True
            Next
            If FirstRowDeleted = True Then
                ChildEstimate.CheckAndCreateDefaultRows("YYYYYYYYYYYYYYYYYYYYYYYY")
                MinutesHaveBeenDeleted = True
            End If
            ' Renumbering runs only when something was deleted or default rows were recreated.
            If MinutesHaveBeenDeleted = True Then
                ' Rows at 10000 and above are removed first so that, after the shift below, only
                ' the shifted rows satisfy LineNumber > 10000.
                cmd = New System.Data.SQLite.SQLiteCommand("Delete From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber > 9999", ChildEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                cmd = New System.Data.SQLite.SQLiteCommand("Update Minutes Set LineNumber = LineNumber + 10000 Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber > 0", ChildEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                ' The shifted rows are numbered 1, 2, 3 … in the order this reader returns them.
                cmd = New System.Data.SQLite.SQLiteCommand("Select RowID, LineNumber, SetDepth From Minutes Where ProgressStatementItBelongs = " & ChildEstimate.ProgressStatement & " And TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' And LineNumber > 10000", ChildEstimate.EstimateConnection)
                dr = cmd.ExecuteReader
                Dim LineNumber As Integer = 1
                Dim CorrespondingLineNumberOfRowID As New Dictionary(Of Long, Integer)
                Dim LineNumberTemp As Integer
                Dim SetDepthTemp As Integer
                Dim RowIDTemp As Long
                If dr.HasRows Then
                    While dr.Read
                        RowIDTemp = CType(dr(0), Long)
                        LineNumberTemp = CType(dr(1), Integer)
                        SetDepthTemp = CType(dr(2), Integer)
                        CorrespondingLineNumberOfRowID.Add(RowIDTemp, LineNumber)
                        LineNumber = LineNumber + 1
                    End While
                End If
                dr.Close()
                ' New line numbers are written row by row through RowID, which the renumbering
                ' does not change.
                For Each d As KeyValuePair(Of Long, Integer) In CorrespondingLineNumberOfRowID
                    cmd = New System.Data.SQLite.SQLiteCommand("UPDATE Minutes SET LineNumber = " & d.Value.ToString & " WHERE RowID = " & d.Key.ToString, ChildEstimate.EstimateConnection)
                    cmd.ExecuteNonQuery()
                Next
                ' Depths collected during the scan are applied last, also by RowID.
                For Each d As KeyValuePair(Of Long, Integer) In CorrespondingDepth
                    cmd = New System.Data.SQLite.SQLiteCommand("UPDATE Minutes SET SetDepth = " & d.Value.ToString & " WHERE RowID = " & d.Key.ToString, ChildEstimate.EstimateConnection)
                    cmd.ExecuteNonQuery()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the direct sub-owners of estimate.UserPath that own at least one task, keyed by
        ''' the last path part. With UserPath A\, row A\B\ gives key B when the A\B\ subtree owns a
        ''' BoQ row; A\B\C\ is skipped because its remainder B\C contains a backslash. An empty
        ''' UserPath makes the pattern % match every row except the empty name.
        ''' </summary>
        Public Shared Function GetUsersWithSomeTasks(ByVal estimate As QDAPI.Estimate) As IDictionary(Of String, QDAPI.Estimate.UserInfo)
            Dim res As New Dictionary(Of String, QDAPI.Estimate.UserInfo)
            ' Add users that exist in UserNames table with proper user path starting with Estimate.UserPath
            Dim cmd As New SQLiteCommand("Select UserName, UserPath, Protected from UserNames Where UserName like '" & estimate.UserPath.Replace("'", "''") & "%' AND Username <> '" & estimate.UserPath.Replace("'", "''") & "' ORDER BY UserName", estimate.EstimateConnection)
            ' Rows come sorted by UserName, so the dictionary is filled in that order.
            Dim da As New SQLiteDataAdapter(cmd)
            Dim dt As New DataTable
            da.Fill(dt)
            For Each dr As DataRow In dt.Rows
                ' The remainder after the estimate's path, trailing backslashes trimmed, e.g. A\B\
                ' becomes B.
                Dim UN As String = dr(0).ToString.Substring(estimate.UserPath.Length).TrimEnd("\"c)
                Dim UPath As String = dr(1).ToString
                ' Only a Protected value of exactly 1 marks the owner as protected.
                Dim locked As Boolean = CInt(dr(2)) = 1
                ' Deeper owners are skipped; their tasks still count for their direct ancestor
                ' because of the prefix match below.
                If Not UN.Contains("\") Then
                    If Not res.ContainsKey(dr(0).ToString) Then
                        ' The prefix match counts tasks of the owner and of all its sub-owners in
                        ' the current progress statement.
                        cmd.CommandText = "Select Count(*) from BOQ Where ProgressStatementItBelongs = " & CStr(estimate.ProgressStatement) & " AND BOQTheTaskOwner Like '" & dr(0).ToString.Replace("'", "''") & "%'"
                        If CInt(cmd.ExecuteScalar) > 0 Then
                            Dim ui As New QDAPI.Estimate.UserInfo
                            ui.UserName = UN
                            ui.UserPath = UPath
                            ui.IsProtected = locked
                            res.Add(UN, ui)
                        End If
                    End If
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Precondition: DestinationEstimate must be attached to SourceEstimate's connection under
        ''' the alias Childestimate, because the column copies run as INSERT … SELECT on the source
        ''' connection. Every caller attaches it first. forParent skips building SharingList.
        ''' </summary>
        Public Shared Sub MakeNonTransparent(ByVal SourceEstimate As Estimate, ByVal DestinationEstimate As Estimate, Optional ByVal forParent As Boolean = False)
            ' Delete all user names to start with a clean file
            Dim cmd As New SQLiteCommand("Delete from UserNames", DestinationEstimate.EstimateConnection)
            ' User names, variables, free-column data, user profiles and macro entries in Environ
            ' are emptied, so no parent-specific settings survive in the destination.
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete from GlobalVars"
            cmd.ExecuteNonQuery()
            ' Called right after GlobalVars is emptied, before the next table is cleared.
            DestinationEstimate.GlobalVarsChanged()
            cmd.CommandText = "Delete from VarsUsage"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete from DataBoQFreeCols"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete from LocalVars"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete from UserProfileCols"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete from UserProfileNames"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "Delete From Environ Where ID Like '#MACRO#_%'"
            cmd.ExecuteNonQuery()

            ' Remove outline and overhead
            DestinationEstimate.RemoveAllProgressStatements()
            ' Progress statements, overhead datasheet, WBS workbook, Gantt and WBS feature are all
            ' removed before the column definitions are rebuilt.
            DestinationEstimate.RemoveOverheadDatasheet()
            DestinationEstimate.RemoveWbsWorkbook()
            DestinationEstimate.RemoveGanttFeature()
            DestinationEstimate.RemoveWBSFeature()
            ' Resetting the column definitions runs in its own transaction, which the Finally
            ' commits even when the reset throws.
            DestinationEstimate.BeginTransaction("frmShareEstimate2")
            ' The commit in Finally keeps the transaction from staying open when
            ' SetColumnDefinitionToDefault fails.
            Try
                DestinationEstimate.SetColumnDefinitionToDefault(Estimate.View.AllColumns)
            Finally
                DestinationEstimate.CommitTransaction(False)
            End Try
            ' Copy Sharing Columns Definition to make file non-transparent
            Dim strAllColumns As String
            Dim strAllColumns2 As String
            ' The same column list is used twice: unchanged as the target list, and with formula,
            ' min/max id, replacement id and group formula replaced by '' and cost, price and
            ' group-sum flags replaced by 0 as the select list. A list ColumnID, ColumnXLFormula
            ' becomes ColumnID, '' on the select side.
            strAllColumns = SourceEstimate.GetAllColumnsFromTable("MinColsDefinition")
            strAllColumns2 = strAllColumns
            strAllColumns2 = strAllColumns2.Replace("ColumnXLFormula", "''")
            strAllColumns2 = strAllColumns2.Replace("MinMaxID", "''")
            strAllColumns2 = strAllColumns2.Replace("ReplacementColumnId", "''")
            strAllColumns2 = strAllColumns2.Replace("FormulaOnGroups", "''")
            strAllColumns2 = strAllColumns2.Replace("IsPartOfCostPerUnit", "0")
            strAllColumns2 = strAllColumns2.Replace("IsPartOfSellingPricePerUnit", "0")
            strAllColumns2 = strAllColumns2.Replace("SumGroupsKind", "0")
            ' Only shared columns are copied, and they arrive without formulas or pricing roles.
            cmd = New SQLiteCommand("Insert Into Childestimate.Mincolsdefinition (" & strAllColumns & ") Select " & strAllColumns2 & " from Mincolsdefinition Where SharedField = 1", SourceEstimate.EstimateConnection)
            cmd.ExecuteNonQuery()
            strAllColumns = SourceEstimate.GetAllColumnsFromTable("MinColsFormatting")
            strAllColumns2 = strAllColumns
            ' PositionOfField is selected as 0 for every copied formatting row.
            strAllColumns2 = strAllColumns2.Replace("PositionOfField", "0")

            ' Importing network columns will be treated with a XML file
            cmd = New SQLiteCommand("Insert Into Childestimate.MinColsFormatting (" & strAllColumns & ") Select " & strAllColumns2 & " from MinColsFormatting Where ColumnID IN (Select ColumnID From Mincolsdefinition Where SharedField = 1) AND User = '' AND ViewedWhere < 2", SourceEstimate.EstimateConnection)
            ' Copies formatting rows of shared columns that have an empty User and a ViewedWhere
            ' below 2.
            cmd.ExecuteNonQuery()

            ' Called after the shared definitions and formatting are copied into the destination.
            MdlCommonQDV.MakeSharingColsVisible(DestinationEstimate)

            ' Save Shared Fields information into SharingList table
            If Not forParent Then
                ' SharingList is rebuilt from scratch on every call, so rerunning does not
                ' duplicate rows.
                cmd = New SQLiteCommand("DROP TABLE IF EXISTS SharingList", DestinationEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "CREATE TABLE SharingList (ColumnID Nchar(80) DEFAULT '' NOT NULL, KindID Nchar(15) DEFAULT '' NOT NULL, Description Nvarchar(100) Default '' NOT NULL, OutlineLevel Integer Default 1 NOT NULL, OvhRow Integer Default 0 NOT NULL)"
                cmd.ExecuteNonQuery()
                ' Shared list-box columns (ListBox 2 or more) get their list entries copied from
                ' the source's overhead workbook.
                For Each Column As ColumnDefiner In SourceEstimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "").Values
                    ' The source is initialised and its overhead workbook fetched once for each
                    ' qualifying column.
                    If Column.SharedField = 1 AndAlso Column.ListBox >= 2 Then
                        SourceEstimate.Initialize(False)
                        Dim wb As SpreadsheetGear.IWorkbook = SourceEstimate.GetOverheadWorkbook
                        For Each ws As SpreadsheetGear.IWorksheet In wb.Worksheets
                            ' A worksheet is taken as the list for a column when the text of its
                            ' cell IV4 equals the column id.
                            If ws.Cells("IV4").Text = Column.ColumnId Then
                                cmd.CommandText = "Insert Into SharingList (ColumnID, KindID, Description, OutlineLevel, OvhRow) Values(@ColumnID, @KindID, @Description, @OutlineLevel, @OvhRow)"
                                Common.AddParameter2Cmd(cmd, "@ColumnID", DbType.String, 8, Column.ColumnId)
                                Common.AddParameter2Cmd(cmd, "@KindID", DbType.String, 8, "")
                                Common.AddParameter2Cmd(cmd, "@Description", DbType.String, 8, "")
                                Common.AddParameter2Cmd(cmd, "@OutlineLevel", DbType.Int32, 4, 1)
                                Common.AddParameter2Cmd(cmd, "@OvhRow", DbType.Int32, 4, 0)
                                ' Reads worksheet rows 12 up to GetNbOfRows(ws) + 10; if
                                ' GetNbOfRows returns 5, rows 12 to 15 are stored with kind,
                                ' description, outline level and row number.
                                For LocationOnList As Integer = 12 To SourceEstimate.GetNbOfRows(ws) + 12 - 2
                                    cmd.Parameters("@KindID").Value = ws.Cells(LocationOnList, 0).Text
                                    cmd.Parameters("@Description").Value = ws.Cells(LocationOnList, 1).Text
                                    cmd.Parameters("@OutlineLevel").Value = ws.Cells(LocationOnList, 1).EntireRow.OutlineLevel
                                    cmd.Parameters("@OvhRow").Value = LocationOnList
                                    cmd.ExecuteNonQuery()
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Boolean form for callers that only need success: any exception, including a user
        ''' cancellation, yields False; the messages shown inside are the only detail the user gets.
        ''' </summary>
        Public Function CreateFileForParent(ByVal SourceEstimate As QDAPI.Estimate, ByVal ParentFileName As String, ByVal InternalUsage As Boolean, ByVal silentMode As Boolean) As Boolean Implements QDAPI.Sharing.IEstimateSharing.CreateFileForParent
            Try
                CreateFileForParentWithExceptions(SourceEstimate, ParentFileName, InternalUsage, silentMode)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Instance entry point; the Shared overload uses the stored form for saving.
        ''' </summary>
        Public Sub CreateFileForParentWithExceptions(SourceEstimate As Estimate, ParentFileName As String, InternalUsage As Boolean, silentMode As Boolean) Implements QDAPI.Sharing.IEstimateSharing.CreateFileForParentWithExceptions
            CreateFileForParentWithExceptions(Me.frmEstimate, SourceEstimate, ParentFileName, InternalUsage, silentMode)
        End Sub

        ''' <summary>
        ''' Saves the form's estimate, copies SourceEstimate to a temp file, reduces the copy and
        ''' saves it as ParentFileName. InternalUsage True (used by ImportSharedEstimate) skips
        ''' MakeNonTransparent, ColumnDefinitionAdapted and ComputeBoQ and only runs the
        ''' consolidation of shared columns.
        ''' </summary>
        Private Shared Sub CreateFileForParentWithExceptions(frmEstimate As frmEstimate, SourceEstimate As Estimate, ParentFileName As String, InternalUsage As Boolean, silentMode As Boolean)
            Dim savedPWD As Boolean = Common.MustBeSilent
            Dim SourceEstimateFullPath As String
            Dim SourceEstimateUserPath As String
            Dim SourceCurrency As String

            Try
                'suspend pwd check for call to API functions
                Common.MustBeSilent = silentMode

                Dim TemporaryFolder As String = Path.GetTempPath
                SourceEstimateFullPath = SourceEstimate.FullPathOnDisk
                SourceEstimateUserPath = SourceEstimate.UserPath
                SourceCurrency = SourceEstimate.GetMasterCurrency

                Dim TemporaryConsolidatedFile As String
                ' Fixed temp name: parent Est.qdv gives <temp>Est_Consolidated
                ' {frmShareEstimate}.qdv, reused on every call.
                TemporaryConsolidatedFile = TemporaryFolder & System.IO.Path.GetFileNameWithoutExtension(SourceEstimateFullPath) & "_Consolidated" & " {" & "frmShareEstimate" & "}.qdv"
                Dim ParentFileNameFullPath As String
                ParentFileNameFullPath = ParentFileName

                ' Inconsistent overhead is refused before the estimate is saved or copied.
                If SourceEstimate.OverheadHasErrors Then
                    MdlCommonQDV.MsgBox(My.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.General_Error)
                    Throw New QdvApiException(My.Resources.OverheadHasErrors, ErrorIDs.OdhHasErrors)
                End If

                ' An estimate flagged for selling-price recalculation is refused; the message and
                ' error ID differ between the import case and a direct call.
                If SourceEstimate.GetMightNeedRecalcSellingPrices Then
                    If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                    If InternalUsage Then
                        MdlCommonQDV.MsgBox(My.Resources.ChildEstimateMustBeCalculatedBeforeImport, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.ChildEstimateMustBeCalculatedBeforeImport, ErrorIDs.ChildEstimateMustBeCalculated)
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.EstimateMustBeCalculatedBeforeCreationOfParentFile, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.EstimateMustBeCalculatedBeforeCreationOfParentFile, ErrorIDs.EstimateMustBeCalculatedBeforeCreatingOfParentFile)
                    End If
                End If

                ' Both save calls act on the estimate shown in frmEstimate, which differs from
                ' SourceEstimate when ImportSharedEstimate passes an opened child file.
                If Not frmEstimate.StoreBlobs(False) Then
                    Throw New QdvApiException("Cannot save the estimate with consistency errors in the overhead.", ErrorIDs.OdhHasErrors)
                End If
                If Not frmEstimate.SaveEstimate("") Then
                    Throw New QdvApiException("Cannot save the estimate.", ErrorIDs.UserCanceledOperation)
                End If
                ' The copy is taken from the file on disk, so it reflects whatever was saved.
                SourceEstimate.CopyEstimate(TemporaryConsolidatedFile)
                ' Opened with the source's password, which stays on the copy.
                Dim ConsolidatedEstimate As Estimate = frmEstimate.MyAPI.OpenEstimate(TemporaryConsolidatedFile, 1, False, 0, SourceEstimate.PassWord, "", False)
                Try
                    ' Attached as ChildEstimate on the source connection, as MakeNonTransparent's
                    ' INSERT … SELECT needs.
                    If System.IO.File.Exists(ConsolidatedEstimate.FullPathInCache) Then
                        SourceEstimate.AttachEstimate(ConsolidatedEstimate.FullPathInCache, "ChildEstimate", True)
                    End If
                    ' Only the non-internal path rebuilds the copy as non-transparent and adapts
                    ' its column definitions; both paths then run ConsolidateInSharingColumns,
                    ' which replaces the detail rows of the shared tasks with summed shared
                    ' columns.
                    If InternalUsage = False Then
                        ' Make consolidated estimate
                        ' Remove all progress statements except for 0.set ProgresStatementName to default
                        MakeNonTransparent(SourceEstimate, ConsolidatedEstimate, True)
                        ' Need the adaptation of the minmaxids of the non Sharing Columns
                        ConsolidatedEstimate.ColumnDefinitionAdapted()
                    End If
                    ' Add Shared Columns information in added generic shared minutes
                    ConsolidateInSharingColumns(frmEstimate, SourceEstimate, ConsolidatedEstimate)
                    ' To calculate the Quantity of the parent
                    If InternalUsage = False Then
                        ' Only the non-internal path recomputes the BoQ of the consolidated copy.
                        Dim OdhErrorInfo As New Estimate.OverheadErrorData
                        ConsolidatedEstimate.ComputeBoQ(True, False, True, False, OdhErrorInfo)
                    End If
                    ' ImportSharedEstimate compares this value with the parent's master currency
                    ' when the file is non-transparent.
                    ConsolidatedEstimate.CurrencyUsedByTheChildToCreateThisFile = SourceCurrency
                    If Not SourceEstimate Is Nothing Then
                        ' Detached before saving; the Finally detaches again and closes the copy.
                        SourceEstimate.AttachEstimate(ConsolidatedEstimate.FullPathInCache, "ChildEstimate", False)
                    End If
                    ' -1 marks the file as consolidated; ImportSharedEstimate reads it back with
                    ' CBool, where -1 is True.
                    ConsolidatedEstimate.SetInformation("ConsolidatedEstimate", -1, "")
                    ConsolidatedEstimate.SetInformation("SettingsLoadedInNonTransparentChild", -1, "")
                    ' The reduced copy is written to ParentFileName; the temp copy is left behind.
                    ConsolidatedEstimate.SaveEstimate(ParentFileNameFullPath, True)
                Catch PriorError As QdvApiException
                    ' QdvApiException passes unchanged; other API errors are reported unless they
                    ' carry error number 30030, which gets a save-failure message, and are wrapped
                    ' with ID -1.
                    Throw
                Catch ex1 As QDAPIException
                    If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                    If ex1.ContainsErrorNumber(30030) Then
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.TheEstimateCouldNotBeSaved, ParentFileNameFullPath), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Else
                        MdlCommonQDV.MyError(ex1, True)
                    End If
                    Throw New QdvApiException(ex1.Message, -1, ex1)
                Catch ex As Exception
                    If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                    MdlCommonQDV.MyError(ex, True)
                    Throw
                Finally
                    ' Detaches the copy from the source connection and closes it on every path.
                    If Not ConsolidatedEstimate Is Nothing Then
                        If Not SourceEstimate Is Nothing Then
                            SourceEstimate.AttachEstimate(ConsolidatedEstimate.FullPathInCache, "ChildEstimate", False)
                        End If
                        ConsolidatedEstimate.CloseEstimate()
                        ConsolidatedEstimate = Nothing
                    End If
                End Try
            Finally
                ' Restores the silent flag saved on entry.
                Common.MustBeSilent = savedPWD
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the detail of every shared task in DestinationEstimate from sums over
        ''' SourceEstimate: one detail row per combination of shared list-box values, holding the
        ''' sums of the shared numeric columns. Shared minutes (ShareByTotal) sum plain values;
        ''' shared branches whose next screen line is not shared (ShareByLine) multiply by each
        ''' minute's internal quantity and divide by the branch quantity. Runs in one destination
        ''' transaction that rolls back on any error.
        ''' </summary>
        Private Shared Sub ConsolidateInSharingColumns(frmEstimate As frmEstimate, SourceEstimate As Estimate, DestinationEstimate As Estimate)
            ' The Base table is built because the database-of-estimate query below joins it.
            If SourceEstimate.DatabaseOfEstimate Then SourceEstimate.CreateBaseTable()
            ' Get Shared 3 sums fields
            Dim ColumnQuery1 As New Dictionary(Of String, String)
            Dim ColumnQuery2 As New Dictionary(Of String, String)
            Dim SharedColumns As New Dictionary(Of String, Integer)
            ' Initialised before reading the column definitions and creating the minutes view.
            SourceEstimate.Initialize(False)
            Dim ColumnDefinition As Dictionary(Of String, ColumnDefiner)
            ColumnDefinition = SourceEstimate.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "")
            Dim SharedColumnsList As String = ""
            Dim SharedColumnsListPrefixed As String = ""
            Dim SharedTextColumnsList As New List(Of String)
            ' Shared list-box columns become grouping keys (plain and m.-prefixed lists) and text
            ' values; shared numeric columns become summed values in ColumnQuery1. Both kinds go
            ' into SharedColumns, which defines the view.
            For Each Column As ColumnDefiner In ColumnDefinition.Values
                If Column.SharedField = 1 Then
                    If Column.ListBox >= 2 Then
                        If SharedColumnsList = "" Then
                            SharedColumnsList = Column.ColumnId
                        Else
                            SharedColumnsList = SharedColumnsList & ", " & Column.ColumnId
                        End If
                        If SharedColumnsListPrefixed = "" Then
                            SharedColumnsListPrefixed = "m." & Column.ColumnId
                        Else
                            SharedColumnsListPrefixed = SharedColumnsListPrefixed & ", m." & Column.ColumnId
                        End If
                        If SharedTextColumnsList.Contains(Column.ColumnId) = False Then
                            SharedTextColumnsList.Add(Column.ColumnId)
                        End If
                        If SharedColumns.ContainsKey(Column.ColumnId) = False Then
                            SharedColumns.Add(Column.ColumnId, 0)
                        End If
                    End If
                    ' A shared column can be both a list box and numeric; it is then grouped and
                    ' summed.
                    If Column.FieldFormat = Ixdaza.CommonApi.FieldFormat.Number Then
                        Dim ColumnName As String = Column.ColumnId
                        If SharedColumns.ContainsKey(ColumnName) = False Then
                            SharedColumns.Add(ColumnName, 0)
                        End If
                        ColumnQuery1.Add(ColumnName, "")
                    End If
                End If
            Next


            ' All destination changes below are committed together or rolled back together.
            DestinationEstimate.BeginTransaction("frmShareEstimate1")
            Try

                ' Minutes children and grandkids task summation.

                DestinationEstimate.DeleteAllRowsFromDetail("", True)

                ' TaskIndex is needed for the view join, ReferenceToInternalArticle for its
                ' filter, Quantity as a view column.
                If Not SharedColumns.ContainsKey("TaskIndex") Then SharedColumns.Add("TaskIndex", 0)
                If Not SharedColumns.ContainsKey("ReferenceToInternalArticle") Then SharedColumns.Add("ReferenceToInternalArticle", 0)
                If Not SharedColumns.ContainsKey("Quantity") Then SharedColumns.Add("Quantity", 0)

#Region "Collect sharing tasks and their quantity"

                ' collect sharing tasks
                Dim ShareByTotal As New Dictionary(Of String, Double)
                ' ShareByTotal maps shared minutes to their quantity; ShareByLine maps qualifying
                ' shared branches to theirs.
                Dim ShareByLine As New Dictionary(Of String, Double)
                ' Every shared minute of the source's current progress statement goes into
                ' ShareByTotal.
                Dim cmd As New SQLiteCommand("Select BoQHexIndex, BoQQuantity From BoQ Where ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQIsShared = 1 AND BoQIsAMinute = 1", SourceEstimate.EstimateConnection)
                Dim da As New SQLiteDataAdapter(cmd)
                Dim dt As New DataTable
                da.Fill(dt)
                For Each dr As DataRow In dt.Rows
                    ShareByTotal.Add(dr(0).ToString, CDbl(dr(1)))
                Next
                ' Shared branch rows are tested one by one against the row at the next screen
                ' position.
                cmd.CommandText = "Select BoQHexindex, BoQPosOnScreen, BoQQuantity from BoQ Where ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BoQIsShared = 1 AND BoQIsAMinute = 0"
                dt = New DataTable
                da.Fill(dt)
                For Each dr As DataRow In dt.Rows
                    ' The row right below on screen; if none exists, ExecuteScalar returns
                    ' Nothing, CInt gives 0 and the branch counts as ShareByLine.
                    Dim CurrentLineOnScreen As Integer = CInt(dr(1)) + 1
                    cmd.CommandText = "Select BoQIsShared from BoQ Where ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND BOQPosOnScreen = " & CurrentLineOnScreen
                    ' A branch whose next line is also shared is left out of ShareByLine.
                    If CInt(cmd.ExecuteScalar) = 0 Then
                        ShareByLine.Add(dr(0).ToString, CDbl(dr(2)))
                    End If
                Next

                ' Modify linkedToParent
                If frmEstimate.QuantityEnabled Then
                    ' Each shared task in the destination links to itself and loses its GUID link;
                    ' with QuantityEnabled its quantity is also set from the source.
                    cmd = New SQLiteCommand("Update BoQ SET BOQLinkedToParent = BOQHexindex, BOQLinkedGuid = '', BOQQuantity = @BOQQuantity WHERE ProgressStatementItBelongs = " & DestinationEstimate.ProgressStatement & " AND BOQHexIndex = @BOQHexIndex", DestinationEstimate.EstimateConnection)
                Else
                    cmd = New SQLiteCommand("Update BoQ SET BOQLinkedToParent = BOQHexindex, BOQLinkedGuid = '' WHERE ProgressStatementItBelongs = " & DestinationEstimate.ProgressStatement & " AND BOQHexIndex = @BOQHexIndex", DestinationEstimate.EstimateConnection)
                End If
                ' Both parameters are added for both command texts; the quantity value is only
                ' used by the first.
                Common.AddParameter2Cmd(cmd, "@BOQHexIndex", DbType.String, 8, 0)
                Common.AddParameter2Cmd(cmd, "@BOQQuantity", DbType.Double, 8, 0)
                For Each s As String In ShareByTotal.Keys
                    Dim q As Double = ShareByTotal(s)
                    cmd.Parameters("@BOQHexIndex").Value = s
                    cmd.Parameters("@BOQQuantity").Value = q
                    cmd.ExecuteNonQuery()
                Next
                For Each s As String In ShareByLine.Keys
                    Dim q As Double = ShareByLine(s)
                    cmd.Parameters("@BOQHexIndex").Value = s
                    cmd.Parameters("@BOQQuantity").Value = q
                    cmd.ExecuteNonQuery()
                Next

#End Region

                ' Pass 0 handles ShareByTotal with multiplier 1; pass 1 handles ShareByLine with
                ' the minute's BOQInternalQuantityWithOptions as multiplier.
                For i As Integer = 0 To 1
                    Dim HowToMultiply As String
                    If i = 0 Then HowToMultiply = "1" Else HowToMultiply = "BOQInternalQuantityWithOptions"
                    Dim Hashtable As Dictionary(Of String, Double)
                    If i = 0 Then Hashtable = ShareByTotal Else Hashtable = ShareByLine
                    For Each s As String In Hashtable.Keys
                        DestinationEstimate.CheckAndCreateDefaultRows(s)
                        Dim SignificantPart As String
                        Dim ShareByQuantity As Double
                        Dim OwnerMinutesSummationQuery As String
                        Dim OwnerHeadSummationQuery As String
                        Dim MinutesSummationQuery As String
                        Dim FullOwnerHeadSummationQuery As String

                        ' Pass 0 divides by 1; pass 1 divides by the branch quantity, and a
                        ' quantity of 0 is treated as 1 to avoid dividing by zero.
                        ShareByQuantity = CDbl(If(i = 0, 1, Hashtable(s)))
                        If ShareByQuantity = 0 Then ShareByQuantity = 1
                        ' The significant part of the hex index selects the task and every row
                        ' below it through LIKE prefix matching.
                        SignificantPart = Common.SignificantPart(s)
                        '***************************************************************************************************************************************
                        ' Shared summation of minutes grandkids according to MyBoQView with ShareByLine or ShareByTotal**********************************************
                        If ColumnQuery1.Count > 0 Then

                            ' The view is recreated for each task; more than one returned entry
                            ' rolls back and fails with MaxTooManySharedFieldsSelected.
                            Dim defIndexesSharedCols As Integer = SourceEstimate.CreateMinutesView(Estimate.ViewType.TaskBuilder, SharedColumns, "MyBoQView", Estimate.KindAndNames.KindID, , False, Nothing, Nothing, Estimate.ViewUsage.AllColumns).Count
                            ' Checked only when there are numeric shared columns to sum.
                            If defIndexesSharedCols > 1 Then
                                MdlCommonQDV.MsgBox(My.Resources.NumberOfSharedFieldsLower60, MsgBoxStyle.Critical, My.Resources.General_Error)
                                DestinationEstimate.RollbackTransaction()
                                Throw New QdvApiException(My.Resources.NumberOfSharedFieldsLower60, ErrorIDs.MaxTooManySharedFieldsSelected)
                            End If

                            ' With list column Lot and numeric column Cost, pass 1 builds SELECT
                            ' Lot,SUM(BOQInternalQuantityWithOptions * Cost) AS Cost FROM … GROUP
                            ' BY Lot, giving one result row per Lot value.
                            OwnerMinutesSummationQuery = "SELECT "
                            If SharedColumnsList <> "" Then
                                OwnerMinutesSummationQuery = OwnerMinutesSummationQuery & SharedColumnsList & ","
                            End If
                            For Each sharedColumn As String In ColumnQuery1.Keys
                                OwnerMinutesSummationQuery = OwnerMinutesSummationQuery & "SUM(" & HowToMultiply & " * " & sharedColumn & ") AS " & sharedColumn & ","
                            Next
                            OwnerMinutesSummationQuery = OwnerMinutesSummationQuery.Trim(","c)
                            OwnerMinutesSummationQuery = OwnerMinutesSummationQuery & " FROM BoQ b INNER JOIN MyBoQView m ON m.TaskIndex = b.BOQLinkedToParent"
                            ' Only minute lines with a positive line number and no reference are
                            ' summed, restricted to tasks under the significant part.
                            OwnerMinutesSummationQuery = OwnerMinutesSummationQuery & " WHERE  b.BOQHexIndex like '" & SignificantPart & "%' and linenumber > 0 AND m.ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND b.ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND ReferenceToInternalArticle = ''"
                            If SharedColumnsList <> "" Then OwnerMinutesSummationQuery = OwnerMinutesSummationQuery & " Group By " & SharedColumnsList
                            MinutesSummationQuery = OwnerMinutesSummationQuery

                            'Shared summation of other grandkids in case of DB of estimate
                            '**********************************************************
                            If SourceEstimate.DatabaseOfEstimate Then
                                ' With a database of estimate, referenced rows reached through the
                                ' Base table are summed too, and both result sets are summed again
                                ' per key.
                                OwnerHeadSummationQuery = "SELECT "
                                If SharedColumnsList <> "" Then
                                    OwnerHeadSummationQuery = OwnerHeadSummationQuery & SharedColumnsList & ","
                                End If
                                FullOwnerHeadSummationQuery = "SELECT "
                                If SharedColumnsListPrefixed <> "" Then
                                    FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery & SharedColumnsListPrefixed & ","
                                End If
                                For Each sharedColumn As String In ColumnQuery1.Keys
                                    FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery & "SUM(" & HowToMultiply & " * " & sharedColumn & ") AS " & sharedColumn & ","
                                    OwnerHeadSummationQuery = OwnerHeadSummationQuery & "SUM(" & sharedColumn & ") AS " & sharedColumn & ","
                                Next
                                FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery.Trim(","c)
                                OwnerHeadSummationQuery = OwnerHeadSummationQuery.Trim(","c)
                                ' This branch joins through Base so referenced rows are included.
                                FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery & " FROM BoQ b INNER JOIN Base ba on b.BOQLinkedToParent = ba.Taskindex INNER JOIN MyBoQView m ON m.RowID = ba.IDInMinutes"
                                FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery & " WHERE  b.BOQHexIndex like '" & SignificantPart & "%' AND m.ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement & " AND b.ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement
                                If SharedColumnsListPrefixed <> "" Then FullOwnerHeadSummationQuery = FullOwnerHeadSummationQuery & " Group By " & SharedColumnsListPrefixed
                                ' ***************************
                                'Final summation of all contributions of owner sharing for DB of estimate
                                ' ********************************************************************
                                MinutesSummationQuery = OwnerHeadSummationQuery & " FROM (" & OwnerMinutesSummationQuery & " UNION ALL " & FullOwnerHeadSummationQuery & ")"
                                ' The outer query sums the UNION ALL of both parts per grouping
                                ' key, so a key present in both parts yields one row.
                                If SharedColumnsList <> "" Then MinutesSummationQuery = MinutesSummationQuery & " Group By " & SharedColumnsList
                            End If

                            ' execute query for summation of minutes of minutes
                            da = New SQLiteDataAdapter(MinutesSummationQuery, SourceEstimate.EstimateConnection)
                            ' Each result row becomes one detail row of the task in the
                            ' destination.
                            dt = New DataTable
                            da.Fill(dt)

                            ' Define new row data content for all children(DBOfEstimate) and grandkids(DBOfEstimate) tasks
                            Dim nRowContent As New Dictionary(Of String, Object)
                            ' The row template starts with quantity 1, empty description, empty
                            ' text columns and empty numeric columns.
                            nRowContent.Add("Quantity", 1)
                            nRowContent.Add("Description", "")
                            For Each s1 As String In SharedTextColumnsList
                                If s1 <> "" Then nRowContent.Add(s1, "")
                            Next
                            For Each s1 As String In ColumnQuery1.Keys
                                nRowContent.Add(s1, "")
                            Next
                            ' No result rows only shows a message and writes nothing; one row
                            ' reuses the default row created by CheckAndCreateDefaultRows; n rows
                            ' insert n - 1 more empty rows.
                            Select Case dt.Rows.Count
                                Case 0
                                    MdlCommonQDV.MsgBox("Info for Development: On consolidation a task without Minutes was found", MsgBoxStyle.Critical, My.Resources.General_Error)
                                Case 1
                                    'Add one empty line
                                Case Else
                                    ' Rows are inserted below the first, so writing can go to rows
                                    ' 1..n.
                                    DestinationEstimate.InsertRowsIntoDetail(s, 1, dt.Rows.Count - 1, Estimate.InsertRowMode.CollapsedAtLast, Common.RowType.Empty)
                            End Select
                            ' Detail rows are written from 1 upward in result order.
                            Dim UsedRows As Integer = 1
                            For rowIndex As Integer = 0 To dt.Rows.Count - 1
                                ' Set row data content for each DBOfEstimate aminute task
                                Dim dr As DataRow = dt.Rows(rowIndex)
                                For Each s1 As String In SharedTextColumnsList
                                    If s1 <> "" Then
                                        nRowContent.Item(s1) = dr.Item(s1)
                                        ' With exactly one shared text column the description
                                        ' repeats its value; with several it stays empty.
                                        nRowContent("Description") = If(SharedTextColumnsList.Count > 1, "", dr.Item(s1))
                                    End If
                                Next
                                For Each s1 As String In ColumnQuery1.Keys
                                    ' Example: branch quantity 4 with minutes of internal quantity
                                    ' 2 and 3 and Cost 10 and 20 gives 2*10+3*20 = 80, written as
                                    ' 80/4 = 20 per unit.
                                    nRowContent.Item(s1) = CDbl(dr.Item(s1)) / ShareByQuantity
                                Next
                                ' The same dictionary object is reused for every row, with its
                                ' values overwritten each time.
                                DestinationEstimate.WriteRowInfo(nRowContent, s, UsedRows)
                                UsedRows += 1
                            Next
                        End If
                    Next
                Next

                ' Delete all non quantity tasks not concerned by merging
                cmd = New SQLiteCommand("Delete From BoQ Where BoQIsShared = 0 and ProgressStatementItBelongs = " & DestinationEstimate.ProgressStatement, DestinationEstimate.EstimateConnection)
                ' Tasks not flagged shared are removed, so only tasks the consolidation wrote
                ' remain.
                cmd.ExecuteNonQuery()
                ' ShareByLine branches now carry their own detail rows and are turned into
                ' minutes.
                For Each s As String In ShareByLine.Keys
                    cmd.CommandText = "Update BoQ Set BoQIsAMinute = 1 Where ProgressStatementItBelongs = " & DestinationEstimate.ProgressStatement & " AND BoQHexindex = '" & s & "'"
                    cmd.ExecuteNonQuery()
                Next
                ' Sort and renumber tasks from 1 to number of lines
                cmd.CommandText = "Select RowID, BoQPosOnScreen From BoQ Where ProgressStatementItBelongs = " & DestinationEstimate.ProgressStatement & " Order by BoQPosOnScreen"
                ' Screen positions are renumbered 1..n in their current order after the deletions
                ' left gaps.
                da = New SQLiteDataAdapter(cmd)
                dt = New DataTable
                da.Fill(dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    dt.Rows(i).Item(1) = i + 1
                Next
                ' The command builder supplies the UPDATE statement that da.Update uses to write
                ' the new positions back.
                Dim cb As New SQLiteCommandBuilder(da)
                da.Update(dt)

                ' Cleanup runs inside the transaction, before the commit.
                DestinationEstimate.CleanUp(True)
                DestinationEstimate.CommitTransaction(False)
            Catch ex As Exception
                ' Any error, including the too-many-fields case that already rolled back, rolls
                ' back and propagates.
                DestinationEstimate.RollbackTransaction()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Instance entry point. Transparency and Name are ByRef: Name is used in the temporary
        ''' file name on entry and replaced with the owner name derived from the child's UserPath.
        ''' </summary>
        Public Sub ImportSharedEstimate(childEstimateFile As String, syncMode As Estimate.ESynchroMode, silentImportOptions As ChildEstimateImportOptions, promptForSyncMode As Estimate.PromptSynchroMode, silentMode As Boolean, ByRef Transparency As Boolean, ByRef Name As String) Implements QDAPI.Sharing.IEstimateSharing.ImportSharedEstimate
            ImportSharedEstimate(Me.frmEstimate, childEstimateFile, syncMode, silentImportOptions, promptForSyncMode, silentMode, Transparency, Name)
        End Sub

        ''' <summary>
        ''' Opens the child file, turns a non-transparent plain child into a consolidated file
        ''' first, checks currency, lock, SharingDate, owner path and links, then pastes every
        ''' shared GUID into the parent inside one transaction. The LastShared/SharingDate pair
        ''' written by CreateChildEstimates decides whether the child is outdated.
        ''' </summary>
        Private Shared Sub ImportSharedEstimate(frmestimate As frmEstimate, childEstimateFile As String, syncMode As Estimate.ESynchroMode, silentImportOptions As ChildEstimateImportOptions, promptForSyncMode As Estimate.PromptSynchroMode, silentMode As Boolean, ByRef Transparency As Boolean, ByRef Name As String)
            Dim savedPWD As Boolean = Common.MustBeSilent
            Try
                Common.MustBeSilent = silentMode

                Dim OriginalEstimate As Estimate = frmestimate.MatchingEstimate
                ' The child is opened through the parent's API; it is closed in the Finally
                ' further down.
                Dim ChildEstimate As Estimate = OriginalEstimate.MyAPI.OpenEstimate(childEstimateFile, True)

                ' CreateChildEstimates writes 0 here and CreateFileForParentWithExceptions writes
                ' -1.
                Dim CHildEstimateIsConsolidatedEstimate As Boolean = CBool(ChildEstimate.GetInformationValue("ConsolidatedEstimate", False))
                ' get type of child sharing provided for a transparent     next sharing
                Transparency = ChildEstimate.Transparency
                Dim ChildEstimateAbsPath As String
                ChildEstimateAbsPath = childEstimateFile

                ' A non-transparent child that is not yet consolidated is converted to a temp
                ' consolidated file and reopened, so the merge always works on consolidated data
                ' in that mode.
                If (Transparency = False) And (CHildEstimateIsConsolidatedEstimate = False) Then
                    Dim SourceEstimateFullPath As String
                    Dim TemporaryFolder As String = Path.GetTempPath
                    SourceEstimateFullPath = ChildEstimate.FullPathOnDisk
                    Dim ConsolidatedEstimateName As String
                    ' The temp name uses the Name value passed in by the caller, e.g. <temp>Est
                    ' {B}_Consolidated1 {caller name}.qdv.
                    ConsolidatedEstimateName = TemporaryFolder & System.IO.Path.GetFileNameWithoutExtension(SourceEstimateFullPath) & "_Consolidated1" & " {" & Name & "}.qdv"
                    Try
                        ' Internal usage: the form's estimate is saved, then the child is copied
                        ' and consolidated without the non-transparent rebuild.
                        frmestimate.Sharing.CreateFileForParentWithExceptions(ChildEstimate, ConsolidatedEstimateName, True, False)
                    Catch ex As Exception
                        ChildEstimate.CloseEstimate()
                        Throw
                    End Try
                    ChildEstimate.CloseEstimate()
                    ChildEstimateAbsPath = ConsolidatedEstimateName
                    ' The password argument is read from the child object closed just above,
                    ' before the variable is replaced by the reopened file.
                    ChildEstimate = OriginalEstimate.MyAPI.OpenEstimate(ChildEstimateAbsPath, 1, False, 0, ChildEstimate.PassWord)
                    CHildEstimateIsConsolidatedEstimate = CBool(ChildEstimate.GetInformationValue("ConsolidatedEstimate", False))
                    Transparency = ChildEstimate.Transparency
                End If

                Dim SharingDateParent As Double = 0
                Dim cmd As SQLiteCommand
                Dim SharingPath As String
                Dim Q As Boolean
                Dim F As Boolean
                Dim L As Boolean
                Dim D As Boolean
                Dim P As Boolean
                Dim W As Boolean
                Dim ShareBranches As Boolean
                Dim AreSubtasksOK As Boolean
                Dim MergingWholeBranch As Boolean
                Dim T As Long
                Dim ParentNumberOfTasks As Integer
                Dim ChildNumberOfTasks As Integer
                Dim AlreadyMovedChild As Boolean
                Dim MovedLevels As Integer
                Dim ScreenString As String = ""
                Dim WChildEstimate As Boolean
                Dim CanExportToAllOwners As Boolean
                Dim NonTransparentColumns As Boolean
                Dim proMoPlusIsActivated As Boolean

                ' The owner path stored in the child, e.g. A\B\.
                SharingPath = ChildEstimate.UserPath
                proMoPlusIsActivated = ChildEstimate.WorkFlowControlled
                ' Option flags written by CreateChildEstimates, each converted with CBool; -1
                ' becomes True.
                Q = CBool(ChildEstimate.GetInformationValue("QuantityEnabled", False))
                F = CBool(ChildEstimate.GetInformationValue("ForcedEnabled", False))
                L = CBool(ChildEstimate.GetInformationValue("OnlyOwned", False))
                ShareBranches = CBool(ChildEstimate.GetInformationValue("ShareBranches", False))
                AreSubtasksOK = CBool(ChildEstimate.GetInformationValue("SubtasksEnabled", False))
                D = CBool(ChildEstimate.GetInformationValue("CanEditDbOfEstimate", False))
                W = CBool(ChildEstimate.GetInformationValue("WordDocumentEnabled", False))
                P = CBool(ChildEstimate.GetInformationValue("WorkbookEnabled", False))

                WChildEstimate = False
                ' These three flags default to False when the key cannot be read.
                Try
                    WChildEstimate = CBool(ChildEstimate.GetInformationValue("ChildEstimateIsProtected", False))
                Catch ex As Exception
                End Try
                CanExportToAllOwners = False
                Try
                    CanExportToAllOwners = CBool(ChildEstimate.GetInformationValue("AllOwnersExported", False))
                Catch ex As Exception
                End Try
                NonTransparentColumns = False
                Try
                    NonTransparentColumns = CBool(ChildEstimate.GetInformationValue("AllInParentEnabled", False))
                Catch ex As Exception
                End Try

                Try
                    ' A transparent child must have exactly the parent's master currency; a
                    ' non-transparent one is compared case-insensitively with the currency
                    ' recorded in the consolidated file, and a mismatch needs a Yes, preset by
                    ' ContinueOnCurrencyMismatchInNonTransparent.
                    If Transparency = True Then
                        If (OriginalEstimate.GetMasterCurrency <> ChildEstimate.GetMasterCurrency) Then
                            If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                            MdlCommonQDV.MsgBox(String.Format(My.Resources.CurrenciesAreDifferent, OriginalEstimate.GetMasterCurrency, ChildEstimate.GetMasterCurrency), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Throw New QdvApiException(String.Format(My.Resources.CurrenciesAreDifferent, OriginalEstimate.GetMasterCurrency, ChildEstimate.GetMasterCurrency), ErrorIDs.ErrorCurrenciesAreDifferent)
                        End If
                    Else
                        Dim ChildCurrency As String = ""
                        ChildCurrency = ChildEstimate.CurrencyUsedByTheChildToCreateThisFile
                        ' ToUpper on both sides makes the currency comparison case-insensitive.
                        If (OriginalEstimate.GetMasterCurrency.ToUpper <> ChildCurrency.ToUpper) Then
                            Dim maybemergebutDontprompt As MsgBoxResult = MsgBoxResult.No
                            If silentImportOptions.ContinueOnCurrencyMismatchInNonTransparent Then maybemergebutDontprompt = MsgBoxResult.Yes
                            If MdlCommonQDV.MsgBox(String.Format(My.Resources.CurrencyMismatchNonTransparent, ChildCurrency.ToUpper, OriginalEstimate.GetMasterCurrency.ToUpper, vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.CurrenciesMismatch, maybemergebutDontprompt) <> MsgBoxResult.Yes Then
                                If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                Throw New QdvApiException(String.Format(My.Resources.CurrenciesAreDifferent, OriginalEstimate.GetMasterCurrency, ChildEstimate.GetMasterCurrency), ErrorIDs.ErrorCurrenciesAreDifferent)
                            End If
                        End If
                    End If

                    ' A protected child cannot be merged in transparent mode.
                    If WChildEstimate And Transparency = True Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(My.Resources.ChildEstimateIsLocked, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.ChildEstimateIsLocked, ErrorIDs.SharingImportingFromLockedFile)
                    End If

                    Dim PlannerEditingEnabled As Boolean = False
                    Try
                        PlannerEditingEnabled = CBool(ChildEstimate.GetInformationValue("PlannerEditingEnabled", False))
                    Catch ex As Exception
                    End Try
                    ' Test if this file is created for parent sharing
                    Try
                        ' A file without SharingDate was not made by CreateChildEstimates and is
                        ' refused as not shared.
                        SharingDateParent = CDbl(ChildEstimate.GetInformationValue("SharingDate", False))
                    Catch ex As Exception
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(My.Resources.NotASharedEstimate, MsgBoxStyle.Critical, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.NotASharedEstimate, ErrorIDs.SharingMergingNotValidChildFile)
                    End Try

                    ' Name is the part of the child path below the parent path: parent A\ and
                    ' child A\B\ give B; mergeUsrPath rebuilds A\B\ and must equal SharingPath.
                    Name = SharingPath.Substring(OriginalEstimate.UserPath.Length).TrimEnd("\"c)
                    Dim mergeUsrPath As String = OriginalEstimate.UserPath & Name & "\"

                    ' An empty owner path, or one that differs from parent path + name, is
                    ' refused.
                    If SharingPath = "" Then
                        'The source tasks was not owned by the current user
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(My.Resources.NotASharedEstimate, MsgBoxStyle.Critical, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.NotASharedEstimate, ErrorIDs.SharingMergingNotValidChildFile)
                    ElseIf mergeUsrPath <> SharingPath Then
                        'The source tasks has been moved out of the user
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(My.Resources.ChildEstimateInvalid, MsgBoxStyle.Critical, My.Resources.General_Warning)
                        Throw New QdvApiException(My.Resources.ChildEstimateInvalid, ErrorIDs.ErrorChildEstimateInvalid)
                    End If

                    '****************************************************************************
                    'Check whether there has been movings or copyings of tasks in the child estimate
                    'The number of levels path of the child that has moved since sharing has to be divisible by 3
                    ParentNumberOfTasks = Split(OriginalEstimate.UserPath, "\").Count
                    ' Path depth is counted by splitting on backslashes: A\ gives 2 parts and A\B\
                    ' gives 3, so a direct child has exactly one more part than the parent; an
                    ' empty parent path counts as 1.
                    ChildNumberOfTasks = Split(SharingPath, "\").Count
                    ScreenString = SharingPath
                    AlreadyMovedChild = False
                    ' A child not deeper than the parent belongs to the wrong user.
                    If ChildNumberOfTasks <= ParentNumberOfTasks Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.SelectedFileIsFromWrongUser, Name), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.SelectedFileIsFromWrongUser, Name), ErrorIDs.SharingUserNotAChild)
                    ElseIf ChildNumberOfTasks - ParentNumberOfTasks > 1 Then
                        ' The importing child is a successor of one of the user's childs but not a direct one-> import reserved only to direct childs
                        AlreadyMovedChild = True
                        ' For a deeper child, ScreenString is cut back to the parent's direct
                        ' sub-owner: parent A\ and child A\B\C\ give A\B\, which is shown in the
                        ' message before the import is refused.
                        ScreenString = ScreenString.TrimEnd("\"c)
                        For MovedLevels = 0 To ChildNumberOfTasks - (ParentNumberOfTasks + 1) - 1
                            ScreenString = ScreenString.Substring(0, ScreenString.LastIndexOf("\"))
                        Next
                        ScreenString = ScreenString & "\"
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.OnlyImportFromDirectChildsAllowed, ScreenString, SharingPath, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.OnlyImportFromDirectChildsAllowed, ScreenString, SharingPath, vbCrLf & vbCrLf), ErrorIDs.SharingOnlyDirectChildrenAllowed)
                    End If

                    'Get the latest sharing date of the source user's tasks from the parent estimate
                    cmd = New SQLiteCommand("", OriginalEstimate.EstimateConnection)
                    ' da wraps cmd, so each later da.Fill runs whatever CommandText and parameters
                    ' cmd holds at that moment.
                    Dim da As New SQLiteDataAdapter(cmd)

                    '********************************************************************************
                    'Check whether the current estimate has already merged the present version of a successor of the current user
                    cmd.CommandText = "Select LastShared from UserNames Where UserName = '" & ScreenString.Replace("'", "''") & "'"
                    ' The owner row's LastShared in the parent; a missing row or a NULL value
                    ' means the file belongs to the wrong user.
                    Dim SharingData As Object = cmd.ExecuteScalar
                    If (SharingData Is Nothing) OrElse (IsDBNull(SharingData)) Then
                        'No sharing user was found in the source estimate file
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.SelectedFileIsFromWrongUser, Name), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.SelectedFileIsFromWrongUser, Name), ErrorIDs.SharingUserNotAChild)
                    End If
                    'the last time a merge was done with the successor
                    Dim LastMergingLevel As Double = CDbl(cmd.ExecuteScalar)
                    If IsDBNull(LastMergingLevel) Then
                        'No sharing info was found in the actual sharing row
                        ' this should not happen
                        Throw New QdvApiException(String.Format(My.Resources.CannotImportFromUser, Name), 26036)
                    End If
                    ' The stored Julian value is converted back; a value that converts to the year
                    ' 1900 is refused.
                    Dim lastMergingDate As Date = Common.DateTimeFromJulianDay(LastMergingLevel)
                    If lastMergingDate.Year = 1900 Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.CannotImportFromUser, Name), MsgBoxStyle.Exclamation, "")
                        Throw New QdvApiException(String.Format(My.Resources.CannotImportFromUser, Name), 26036)
                    End If

                    If (ChildNumberOfTasks - ParentNumberOfTasks) > 1 Then
                        'Ask whether to continue
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        Dim maybecontinueButDontPrompt As MsgBoxResult = MsgBoxResult.No
                        If silentImportOptions.ImportFromGrandchild Then maybecontinueButDontPrompt = MsgBoxResult.Yes
                        If MdlCommonQDV.MsgBox(String.Format(My.Resources.DoYouWantToImportMatchingTasks, ScreenString, SharingPath, vbCrLf & vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question, maybecontinueButDontPrompt) = MsgBoxResult.No Then
                            Throw New QdvApiException("Importing matching tasks from non direct child user is not allowed.", ErrorIDs.SharingImportingFromNonDirectChildrenUserNotAllowed)
                        End If
                    ElseIf SharingDateParent <> LastMergingLevel Then
                        ' SharingDate in the child and LastShared in the parent come from the same
                        ' timestamp in CreateChildEstimates, and only sharing rewrites LastShared,
                        ' so a difference means this owner was shared again after the file was
                        ' made; a Yes, preset by ImportOutdatedChild, is needed to go on.
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        Dim maybecontinueButDontPrompt As MsgBoxResult = MsgBoxResult.No
                        If silentImportOptions.ImportOutdatedChild Then maybecontinueButDontPrompt = MsgBoxResult.Yes
                        Dim localizedUtcDateOfChildSharing As Date = Common.DateTimeFromJulianDay(SharingDateParent).ToLocalTime
                        Dim localizedUtcDateOfParentSharing As Date = Common.DateTimeFromJulianDay(LastMergingLevel).ToLocalTime
                        If MdlCommonQDV.MsgBox(String.Format(My.Resources.DoYouWantToImportOutdatedChild, Name, localizedUtcDateOfChildSharing, localizedUtcDateOfParentSharing), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question, maybecontinueButDontPrompt) = MsgBoxResult.No Then
                            Throw New QdvApiException("The child estimate was issued earlier than the last issuing.", ErrorIDs.SharingSourceIssuedEarlierThanSynchronized)
                        End If
                    End If

                    ' Test whether this synchronization might be problematic due to shared tasks with links fully owned by a different user
                    'LINKS TO SHARED TASKS OWNED BY DIFFERENT USER ARE NOT REALLY PROBLEMETIC, BUT THE PARENT USER CANNOT CHANGE THE QUANTITY IF THE LINKED TASK ISN'T OWNED BY HIM
                    cmd.CommandText = "Select count(*) from BoQ Where BoQGuid IN (Select Distinct BoQLinkedGuid from BoQ Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQIsAminute = 1 AND BoQLinkedGuid <> '' AND BoQTheTaskOwner like '" & SharingPath.Replace("'", "''") & "%') AND ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQTheTaskOwner NOT like '" & SharingPath.Replace("'", "''") & "%'"
                    ' In the parent, a minute owned by the child that links to a task owned by
                    ' someone else blocks the merge with SharingMustShareLinkedTask.
                    If CType(cmd.ExecuteScalar, Integer) > 0 Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.InvalidLinksInParent, Name), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.InvalidLinksInParent, Name), ErrorIDs.SharingMustShareLinkedTask)
                    End If
                    ' The reverse case, a task of the child that is the link target of another
                    ' owner's minute, blocks the merge the same way.
                    cmd.CommandText = "Select count(*) from BoQ Where BoQGuid IN (Select Distinct BoQLinkedGuid from BoQ Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQIsAminute = 1 AND BoQLinkedGuid <> '' AND BoQTheTaskOwner NOT like '" & SharingPath.Replace("'", "''") & "%') AND ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQTheTaskOwner like '" & SharingPath.Replace("'", "''") & "%'"
                    If CType(cmd.ExecuteScalar, Integer) > 0 Then
                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.InvalidLinksInParent, Name), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Throw New QdvApiException(String.Format(My.Resources.InvalidLinksInParent, Name), ErrorIDs.SharingMustShareLinkedTask)
                    End If

                    'creation of a calc object if Promo+ must be updated
                    Dim calcEstimate As New EstimateCalculation(ChildEstimate, Nothing, Nothing, Nothing, Nothing)
                    ' Only a workflow-controlled child needs the management bridge; without it the
                    ' merge is refused with ErrorWithMgmtBridge.
                    If proMoPlusIsActivated = True Then
                        'Check whether a mgmt bridge instance is available
                        calcEstimate.InitializeMgmtBridge(False)
                        If calcEstimate.Mgmt Is Nothing Then
                            MdlCommonQDV.MsgBox(My.Resources.MergeNotPossible, MsgBoxStyle.Critical, My.Resources.General_Error)
                            Throw New QdvApiException(My.Resources.MergeNotPossible, ErrorIDs.ErrorWithMgmtBridge)
                        End If
                        Try
                            ' A missing workflow entry silently turns workflow handling off; an
                            ' entry registered under another path needs a Yes, preset by
                            ' ImportChildNotRegisteredInProMo. Any exception here is reported as a
                            ' bridge error.
                            Dim pmEstimate As PMEstimate = calcEstimate.GetPMEstimate
                            If pmEstimate Is Nothing Then
                                proMoPlusIsActivated = False
                            Else
                                ' The registered path is compared exactly with the file name
                                ' passed in, not with the consolidated temp file.
                                If pmEstimate.EstimatePath <> childEstimateFile Then
                                    Dim maybeImportButDontPrompt As MsgBoxResult = MsgBoxResult.No
                                    If silentImportOptions.ImportChildNotRegisteredInProMo Then maybeImportButDontPrompt = MsgBoxResult.Yes
                                    If MdlCommonQDV.MsgBox(String.Format(My.Resources.ChildIsNotRegistered, pmEstimate.EstimatePath, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, maybeImportButDontPrompt) = MsgBoxResult.No Then
                                        Throw New QdvApiException("The child estimate is work-flow controlled via ProMo+ but its file " & pmEstimate.EstimatePath & " is not registered to ProMo+.", ErrorIDs.SharingChildFileNotRegistered)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            MdlCommonQDV.MsgBox(My.Resources.MergeNotPossible, MsgBoxStyle.Critical, My.Resources.General_Error)
                            Throw New QdvApiException(My.Resources.MergeNotPossible, ErrorIDs.ErrorWithMgmtBridge, ex)
                        End Try
                    End If

                    ' Without a cache file for the child the whole merge block is skipped and only
                    ' the cleanup in Finally runs.
                    If System.IO.File.Exists(ChildEstimate.FullPathInCache) Then
                        OriginalEstimate.AttachEstimate(ChildEstimate.FullPathInCache, "ChildEstimate", True)
                        Try
                            OriginalEstimate.BeginTransaction("frmImportSharedEstimate")

                            ' The planner is merged first, inside the same transaction as the task
                            ' merge.
                            If PlannerEditingEnabled Then
                                OriginalEstimate.MergeGantt(ChildEstimate)
                            End If

                            ' Get a list of SharedGuids paste all tasks in the order of original sharing
                            Dim SharedGuids As List(Of String)
                            ' ScreenString equals SharingPath for a direct child; the GUIDs come
                            ' from the attached child file.
                            SharedGuids = GetSharedGuids(OriginalEstimate, ScreenString, ShareBranches)

                            ' Local time goes into the history text of the paste; UTC goes into
                            ' the _MergingDate free field and LastMerged.
                            Dim MergingDatePrevious As DateTime = Now
                            Dim MergingDate As DateTime = DateTime.UtcNow
                            Dim MergingDateForApp As Double = Common.JulianDayFromDateTime(MergingDate)
                            Dim MergingVersionOfChildSharing As String = ChildEstimate.GetVersionID
                            Dim FirstRowToPaste As Boolean = True
                            ' Collects the significant part of every pasted target; unique fields
                            ' are synchronised for each after the loop.
                            Dim ownersWithLockedChild As New List(Of String)

                            ' GUIDs are handled in the order GetSharedGuids returns them, and a
                            ' duplicate GUID is handled again.
                            For Each gst As String In SharedGuids
                                'loop over all pasted shared tasks
                                ' SharedGuids contains all shared tasks of the child estimate 
                                Dim ParentUserPath As String
                                Dim ChildUserPath As String
                                'Find out whether owner of one parent task with same GUID as the child
                                'So there can only be one task of a GUID per owner(not parent branch, but whole branch)
                                cmd.CommandText = "Select BOQHexIndex, BOQTheTaskOwner, BOQIsAMinute, RowID From BoQ Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQGuid = @SharedBoQGuid"
                                ' The parameter is added on each pass and its value set explicitly
                                ' on the next line, so the lookup always uses the current GUID.
                                Common.AddParameter2Cmd(cmd, "@SharedBoQGuid", DbType.String, 8, gst)
                                cmd.Parameters("@SharedBoQGuid").Value = gst

                                Dim dt1 As New DataTable
                                da.Fill(dt1)
                                ' A GUID the parent no longer has needs a Yes, preset by
                                ' ContinueOnSharedGuidNoLongerExists; otherwise the whole merge
                                ' rolls back.
                                If dt1.Rows.Count = 0 Then
                                    If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                    Dim maybeMergeButDontPrompt As MsgBoxResult = MsgBoxResult.No
                                    If silentImportOptions.ContinueOnSharedGuidNoLongerExists Then maybeMergeButDontPrompt = MsgBoxResult.Yes
                                    If MdlCommonQDV.MsgBox(String.Format(My.Resources.SharedGuidDoesNotLongerExist, gst, vbCrLf), MsgBoxStyle.YesNo, My.Resources.General_Warning, maybeMergeButDontPrompt) <> MsgBoxResult.Yes Then
                                        OriginalEstimate.RollbackTransaction()
                                        Throw New QdvApiException("The child estimate owns a shared GUID " & gst & " that does not longer exist in the parent estimate and therefore the task cannot be merged.", ErrorIDs.SharingGuidNoLongerExistsOrOwnerHasChanged)
                                    End If
                                Else

                                    ' Only the first parent row with this GUID is used;
                                    ' ParentUserPath holds its BOQHexIndex, ChildUserPath its
                                    ' owner, MergingWholeBranch whether it is a minute, T its
                                    ' RowID.
                                    Dim dr1 As DataRow = dt1.Rows(0)
                                    ParentUserPath = CStr(dr1(0))
                                    ChildUserPath = CStr(dr1(1))
                                    MergingWholeBranch = CBool(dr1(2))
                                    T = CLng(dr1(3))
                                    ' The parent task's owner must still start with the child's
                                    ' owner path, compared case-insensitively; otherwise a Yes,
                                    ' preset by ContinueOnSharedGuidOwnerChanged, is needed.
                                    If Not ChildUserPath.ToUpper.StartsWith(ScreenString.ToUpper) Then
                                        If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                        Dim maybeMergeButDontPrompt As MsgBoxResult = MsgBoxResult.No
                                        If silentImportOptions.ContinueOnSharedGuidOwnerChanged Then maybeMergeButDontPrompt = MsgBoxResult.Yes
                                        If MdlCommonQDV.MsgBox(String.Format(My.Resources.OwnerOfGuidHasBeenChanged, gst, vbCrLf), MsgBoxStyle.YesNo, My.Resources.General_Warning, maybeMergeButDontPrompt) <> MsgBoxResult.Yes Then
                                            OriginalEstimate.RollbackTransaction()
                                            Throw New QdvApiException("The owner of a shared GUID " & gst & " has been changed in the parent estimate since the child estimate was created and therefore the task cannot be merged.", 26048)
                                        End If
                                    Else
                                        'Find now out whether there exists the corresponding GUID in the child
                                        cmd.CommandText = "Select BOQHexindex, BOQIsAMinute, BOQTheTaskOwner, RowID From Childestimate.BoQ Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BOQGuid = @SharedBoQGuid"
                                        ' The child row is looked up in the attached file under
                                        ' the parent's progress statement number.
                                        cmd.Parameters("@SharedBoQGuid").Value = gst
                                        Dim dt2 As New DataTable
                                        da.Fill(dt2)
                                        ' A GUID missing in the child needs a Yes, preset by
                                        ' ContinueIfNoTaskWithGuidInChild; for a child flagged as
                                        ' moved no question is asked and the GUID is skipped.
                                        If dt2.Rows.Count = 0 Then
                                            If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                            Dim maybeMergeButDontPrompt As MsgBoxResult = MsgBoxResult.No
                                            If silentImportOptions.ContinueIfNoTaskWithGuidInChild Then maybeMergeButDontPrompt = MsgBoxResult.Yes
                                            If Not AlreadyMovedChild AndAlso MdlCommonQDV.MsgBox(String.Format(My.Resources.TaskWithGuidDoesNotExist, gst, ChildEstimateAbsPath, vbCrLf), MsgBoxStyle.YesNo, "", maybeMergeButDontPrompt) <> MsgBoxResult.Yes Then
                                                OriginalEstimate.RollbackTransaction()
                                                Throw New QdvApiException("A task with GUID " & gst & " does not exist in the child estimate " & ChildEstimateAbsPath & ".", ErrorIDs.SharingNoTaskForGuidInChild)
                                            End If
                                        Else
                                            Dim dr2 As DataRow = dt2.Rows(0)
                                            ' Get HexID and types in needed variables
                                            Dim ChildEstimateIndex = CStr(dr2(0))
                                            Dim IsAMinuteInChildEstimate = CBool(dr2(1))
                                            Dim UserPathOfChildEstimate = CStr(dr2(2))
                                            ' Two structure changes abort and roll back: a parent
                                            ' minute that became a branch in the child while
                                            ' subtasks are not allowed, and a parent branch merged
                                            ' in non-transparent mode.
                                            Dim RowID As Long = CLng(dr2(3))
                                            ' Check if there are shared branch in child planner and editing granted -> update status
                                            If Not IsAMinuteInChildEstimate And MergingWholeBranch And Not AreSubtasksOK Then
                                                If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                                MdlCommonQDV.MsgBox(My.Resources.SubtasksWhereCreatedAndNotAllowed, MsgBoxStyle.Critical, My.Resources.General_Warning)
                                                OriginalEstimate.RollbackTransaction()
                                                Throw New QdvApiException(My.Resources.SubtasksWhereCreatedAndNotAllowed, ErrorIDs.SharingInvalidSubTasksCreated)
                                            ElseIf Not MergingWholeBranch And Not Transparency Then
                                                If Not silentMode Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                                                MdlCommonQDV.MsgBox(My.Resources.TheParentHasChangedATaskToABranch, MsgBoxStyle.Critical, My.Resources.General_Warning)
                                                OriginalEstimate.RollbackTransaction()
                                                Throw New QdvApiException(My.Resources.TheParentHasChangedATaskToABranch, ErrorIDs.SharingSourceHasChangedATaskIntoABranch)
                                            End If
                                            ' Now it is clear that one GUID of the child corresponds to the GUID of 
                                            Dim mergeWholeBranch As Boolean
                                            ' Whole-branch synchronisation needs a minute on both
                                            ' sides and AllInParentEnabled off; every other case
                                            ' goes through paste and deletion of the old parent
                                            ' task.
                                            mergeWholeBranch = MergingWholeBranch And IsAMinuteInChildEstimate And Not NonTransparentColumns
                                            Dim PasteTarget As String = ""
                                            ' PasteFromShared receives PasteTarget empty;
                                            ' afterwards it is used as the hex index of the pasted
                                            ' task, and the history text combines Name with the
                                            ' local date formatted for the application culture.
                                            Dim formatter As New CultureInfo(My.Application.Culture.Name)

                                            'Possibility to inject any field into synchro here
                                            OriginalEstimate.PasteFromShared(ChildEstimateIndex, ParentUserPath, FirstRowToPaste, mergeWholeBranch, PasteTarget, Transparency, String.Format(My.Resources.ImportedFromUserOnDate, Name, MergingDatePrevious.ToString("d", formatter)))

                                            ' Without whole-branch synchronisation the merge
                                            ' fields are written right after the paste.
                                            If mergeWholeBranch = False Then
                                                ' In the case of an abort no database manipulation to be performed
                                                OriginalEstimate.PerformEditFreeField(MergingDate.ToString, "_MergingDate", PasteTarget, Estimate.ChildOptions.All, True)
                                                OriginalEstimate.PerformEditFreeField(MergingVersionOfChildSharing, "_MergingVersion", PasteTarget, Estimate.ChildOptions.All, True)
                                                OriginalEstimate.PerformEditFreeField(Path.GetFileName(childEstimateFile) & " [" & Name & "]", "_SourceFile", PasteTarget, Estimate.ChildOptions.All, True)
                                            End If
                                            ' Only the first pasted GUID is passed with
                                            ' FirstRowToPaste True.
                                            FirstRowToPaste = False
                                            'KID calculation has to be performed in mckey of GUID complete material
                                            If mergeWholeBranch = True Then 'Only allow GUID complete syncrhronization for minutes

                                                'Synchronize with all paste fields here
                                                cmd.CommandText = "Select BOQHexIndex, BOQByTotal, BOQQuantity, BOQForcedMode, BOQForcedPrice, BoQForcedCoeff, BoQTheTaskOwner, BoQKeyInGantt, BoQGanttMode, BoQLinkedToParent, BoQLinkedGuid From ChildEstimate.BoQ WHERE ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQHexIndex = @ChildBoQHexIndex"
                                                ' Reads the child row's BoQ fields that the UPDATE
                                                ' below copies onto the pasted target.
                                                Common.AddParameter2Cmd(cmd, "@ChildBoQHexIndex", DbType.String, 8, ChildEstimateIndex)
                                                cmd.Parameters("@ChildBoQHexIndex").Value = ChildEstimateIndex
                                                Dim DataOfChildBoq As New DataTable
                                                da.Fill(DataOfChildBoq)
                                                ' Transparent merges copy owner, Gantt key and mode,
                                                ' links, by-total flag and, per option, quantity and
                                                ' forced price data; non-transparent merges copy
                                                ' only the quantity when allowed and make the task
                                                ' link to itself.
                                                If Transparency Then
                                                    cmd.CommandText = "Update BoQ SET BoQTheTaskOwner = @BoQTheTaskOwner, BoQKeyInGantt = @BoQKeyInGantt, BoQGanttMode = @BoQGanttMode, BoQLinkedToParent = @BoQLinkedToParent, BoQLinkedGuid = @BoQLinkedGuid"
                                                    If Q Then cmd.CommandText = cmd.CommandText & ", BOQQuantity = @BOQQuantity"
                                                    If F Then cmd.CommandText = cmd.CommandText & ", BOQForcedMode = @BOQForcedMode, BOQForcedPrice = @BOQForcedPrice, BoQForcedCoeff = @BoQForcedCoeff"
                                                    If Transparency Then cmd.CommandText = cmd.CommandText & ", BOQByTotal = @BOQByTotal"
                                                ElseIf Q Then
                                                    cmd.CommandText = "Update BoQ SET BOQQuantity = @BOQQuantity, BOQLinkedToParent = BOQHexIndex, BOQLinkedGuid = ''"
                                                Else
                                                    cmd.CommandText = "Update BoQ SET BOQLinkedToParent = BOQHexIndex, BOQLinkedGuid = ''"
                                                End If
                                                ' Every variant updates the single pasted row
                                                ' identified by PasteTarget.
                                                cmd.CommandText = cmd.CommandText & " WHERE ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BOQHexIndex = @BOQHexIndex"
                                                Common.AddParameter2Cmd(cmd, "@BOQHexIndex", DbType.String, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BOQByTotal", DbType.Boolean, 4, 0)
                                                Common.AddParameter2Cmd(cmd, "@BOQQuantity", DbType.Double, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BOQForcedMode", DbType.Int32, 4, 0)
                                                Common.AddParameter2Cmd(cmd, "@BOQForcedPrice", DbType.Double, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQForcedCoeff", DbType.Double, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQTheTaskOwner", DbType.String, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQKeyInGantt", DbType.String, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQGanttMode", DbType.Int32, 4, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQLinkedToParent", DbType.String, 8, 0)
                                                Common.AddParameter2Cmd(cmd, "@BoQLinkedGuid", DbType.String, 8, 0)
                                                ' For each child row the pasted target gets its
                                                ' values; the owner, Gantt and link parameters are
                                                ' set whatever the mode.
                                                For Each dr As DataRow In DataOfChildBoq.Rows
                                                    cmd.Parameters("@BOQHexIndex").Value = PasteTarget
                                                    If Transparency Then cmd.Parameters("@BOQByTotal").Value = dr.Item(1)
                                                    If Q Then cmd.Parameters("@BOQQuantity").Value = dr.Item(2)
                                                    If F Then cmd.Parameters("@BOQForcedMode").Value = dr.Item(3)
                                                    If F Then cmd.Parameters("@BOQForcedPrice").Value = dr.Item(4)
                                                    If F Then cmd.Parameters("@BoQForcedCoeff").Value = dr.Item(5)
                                                    cmd.Parameters("@BoQTheTaskOwner").Value = dr.Item(6)
                                                    cmd.Parameters("@BoQKeyInGantt").Value = dr.Item(7)
                                                    cmd.Parameters("@BoQGanttMode").Value = dr.Item(8)
                                                    ' A child row with a GUID link marks the target with
                                                    ' X, which FillLinkedToParentFromLinkedGuid resolves
                                                    ' after the loop; without a link the target points
                                                    ' to itself.
                                                    If CStr(dr.Item(10)) <> "" Then
                                                        cmd.Parameters("@BoQLinkedToParent").Value = "X"
                                                    Else
                                                        cmd.Parameters("@BoQLinkedToParent").Value = PasteTarget
                                                    End If
                                                    cmd.Parameters("@BoQLinkedGuid").Value = dr.Item(10)
                                                    cmd.ExecuteNonQuery()
                                                Next
                                                ' If it is transparent from the parent with Tag QDV7Versions.Edition40 then LocalVars and DataBoQFreeCols have to be synchronised
                                                If Transparency Then
                                                    ' The parent row's free-column data (RowID T) is
                                                    ' replaced by the child's; e.g. a column list
                                                    ' IDInBoQ, ColumnID, … is selected from the child as
                                                    ' 42, ColumnID, … when T is 42.
                                                    cmd.CommandText = "Delete From DataBoQFreeCols Where IDInBoQ = " & T
                                                    cmd.ExecuteNonQuery()
                                                    Dim DataBoQFreeColsCols As String
                                                    DataBoQFreeColsCols = OriginalEstimate.GetAllColumnsFromTable("DataBoQFreeCols")
                                                    Dim DatabaseFreeColsColsFromChild As String
                                                    DatabaseFreeColsColsFromChild = DataBoQFreeColsCols
                                                    DatabaseFreeColsColsFromChild = DatabaseFreeColsColsFromChild.Replace("IDInBoQ", T.ToString)
                                                    cmd.CommandText = "INSERT INTO DataBoQFreeCols (" & DataBoQFreeColsCols & ") SELECT " & DatabaseFreeColsColsFromChild & " FROM ChildEstimate.DataBoQFreeCols Where IdInBoQ = " & RowID

                                                    cmd.ExecuteNonQuery()

                                                    OriginalEstimate.CopyFromParentBranch(ParentUserPath, "", True)

                                                    ' LocalVars are replaced the same way, but only when
                                                    ' the main form reports the Edition40 version.
                                                    If OriginalEstimate.MyAPI.Mainform.Version = LorsaTro.Common.LicenseVersion.QDV7Versions.Edition40 Then
                                                        cmd.CommandText = "Delete From LocalVars Where IDInWBS = " & T
                                                        cmd.ExecuteNonQuery()
                                                        Dim LocalVarsCols As String
                                                        LocalVarsCols = OriginalEstimate.GetAllColumnsFromTable("LocalVars")
                                                        Dim LocalVarColsFromChild As String
                                                        LocalVarColsFromChild = LocalVarsCols
                                                        LocalVarColsFromChild = LocalVarColsFromChild.Replace("IDInWBS", T.ToString)
                                                        cmd.CommandText = "INSERT INTO LocalVars (" & LocalVarsCols & ") SELECT " & LocalVarColsFromChild & " FROM ChildEstimate.LocalVars Where IdInWBS = " & RowID
                                                        cmd.ExecuteNonQuery()
                                                    End If

                                                End If
                                                ' Merge fields are written after the field copy so
                                                ' they are not overwritten.
                                                OriginalEstimate.PerformEditFreeField(MergingDate.ToString, "_MergingDate", PasteTarget, Estimate.ChildOptions.All, True)
                                                OriginalEstimate.PerformEditFreeField(MergingVersionOfChildSharing, "_MergingVersion", PasteTarget, Estimate.ChildOptions.All, True)
                                                OriginalEstimate.PerformEditFreeField(Path.GetFileName(childEstimateFile) & " [" & Name & "]", "_SourceFile", PasteTarget, Estimate.ChildOptions.All, True)
                                            Else
                                                ' Otherwise the old parent task at its original hex
                                                ' index is deleted after the paste.
                                                OriginalEstimate.DeleteTask(ParentUserPath)
                                            End If

                                            ' Recorded for both branches, so
                                            ' SynchronizeUniqueFields covers every pasted target.
                                            Dim DependantPartOfMerge As String
                                            DependantPartOfMerge = Common.SignificantPart(PasteTarget)
                                            ownersWithLockedChild.Add(DependantPartOfMerge)
                                        End If
                                    End If
                                End If

                            Next


                            ' Whether the parent's Usernames table has an UpperUserName column
                            ' decides which of the INSERT variants below is used.
                            Dim isPreferredUserNameColumn = OriginalEstimate.GetAllColumnsFromTable("Usernames", False).Contains("UpperUserName")
                            ' Sub-owner rows below the child's owner path are copied into the
                            ' parent with INSERT OR REPLACE; with CanExportToAllOwners, rows whose
                            ' LastShared equals 2415020.5 are left out. The owner row itself is
                            ' never copied, so its LastShared stays as written by sharing.
                            If CanExportToAllOwners = True Then
                                'All user names have to be modified and inserted into the host estimate
                                If isPreferredUserNameColumn Then
                                    cmd.CommandText = "Insert Or Replace Into UserNames(UserName, UpperUserName, LastMerged, LastShared, UserPath, Protected, MergingVersion) Select UserName, UPPER(UserName), LastMerged, LastShared, UserPath, Protected, MergingVersion from ChildEstimate.UserNames Where UserName Like '" & ScreenString.Replace("'", "''") & "%' AND UserName <> '" & ScreenString.Replace("'", "''") & "' AND LastShared <> 2415020.5"
                                Else

                                    cmd.CommandText = "Insert Or Replace Into UserNames(UserName, LastMerged, LastShared, UserPath, Protected, MergingVersion) Select UserName, LastMerged, LastShared, UserPath, Protected, MergingVersion from ChildEstimate.UserNames Where UserName Like '" & ScreenString.Replace("'", "''") & "%' AND UserName <> '" & ScreenString.Replace("'", "''") & "' AND LastShared <> 2415020.5"
                                End If
                            Else
                                If isPreferredUserNameColumn Then

                                    cmd.CommandText = "Insert Or Replace Into UserNames(UserName, UpperUserName, LastMerged, LastShared, UserPath, Protected, MergingVersion) Select UserName, UPPER(UserName), LastMerged, LastShared, UserPath, Protected, MergingVersion from ChildEstimate.UserNames Where UserName Like '" & ScreenString.Replace("'", "''") & "%' AND UserName <> '" & ScreenString.Replace("'", "''") & "'"
                                Else
                                    cmd.CommandText = "Insert Or Replace Into UserNames(UserName, LastMerged, LastShared, UserPath, Protected, MergingVersion) Select UserName, LastMerged, LastShared, UserPath, Protected, MergingVersion from ChildEstimate.UserNames Where UserName Like '" & ScreenString.Replace("'", "''") & "%' AND UserName <> '" & ScreenString.Replace("'", "''") & "'"

                                End If
                            End If

                            ' Runs whichever of the four statements was chosen.
                            cmd.ExecuteNonQuery()

                            ' For the direct child the owner row gets the merge time as LastMerged
                            ' and the child's version as MergingVersion; LastShared is left
                            ' unchanged.
                            If Not AlreadyMovedChild Then
                                'update last merged + sharing date of current user file
                                cmd.CommandText = "Update UserNames Set LastMerged = @LastMerged Where UserName Like '" & SharingPath.Replace("'", "''") & "'"
                                ' MergingDateForApp is the Julian form of the same UTC time
                                ' written to the _MergingDate free field.
                                Common.AddParameter2Cmd(cmd, "@LastMerged", DbType.Double, 8, MergingDateForApp)
                                cmd.ExecuteNonQuery()

                                cmd.CommandText = "Update UserNames Set MergingVersion = @MergingVersion Where UserName Like '" & SharingPath.Replace("'", "''") & "'"
                                Common.AddParameter2Cmd(cmd, "@MergingVersion", DbType.String, 8, MergingVersionOfChildSharing)
                                cmd.ExecuteNonQuery()
                            End If
                            'Needed for GUID since tasks in the child can be moved without losing their GUID 
                            cmd.CommandText = "Update BoQ Set BOQLinkedToParent = 'Y' Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoQTheTaskOwner Like '" & SharingPath.Replace("'", "''") & "%' AND BoQLinkedToParent <> 'X' AND BoqLinkedGuid <> ''"
                            ' Linked rows of this owner not marked X are marked Y, so the two
                            ' groups can be resolved one after the other.
                            cmd.ExecuteNonQuery()

                            ' X targets are resolved from their GUID first.
                            OriginalEstimate.FillLinkedToParentFromLinkedGuid("AND BOQLinkedToParent = 'X'")
                            'Transform all minutes that are not linked to a GUID to themselves
                            cmd.CommandText = "Update BoQ set BoqLinkedToParent = BoQHexindex Where ProgressStatementItBelongs = " & OriginalEstimate.ProgressStatement & " AND BoqLinkedToParent IN ('X')"
                            ' Any X still left after resolution falls back to the row's own hex
                            ' index.
                            cmd.ExecuteNonQuery()

                            ' The Y rows are resolved last, with False as second argument.
                            OriginalEstimate.FillLinkedToParentFromLinkedGuid("AND BOQLinkedToParent = 'Y'", False)

                            'Create the unique fields in the branch newly created in the current merging process
                            For Each ownerPath As String In ownersWithLockedChild
                                ' Unique fields are synchronised per pasted target, restricted to
                                ' its significant part, using the caller's sync mode and prompt
                                ' mode.
                                OriginalEstimate.SynchronizeUniqueFields("Taskindex Like '" & ownerPath & "%'", "", syncMode, promptForSyncMode)
                            Next


                            'Renumber
                            If OriginalEstimate.AutoNumbering = True Then OriginalEstimate.RenumberBoq(OriginalEstimate.NumberingArray, "")
                            OriginalEstimate.CleanUp(True)
                            ' The workflow merge runs before the commit, so a failure there rolls
                            ' the whole merge back.
                            If proMoPlusIsActivated = True Then
                                CType(calcEstimate.Mgmt, IPMEstimateWorkflow).MergeEstimate(New Guid(calcEstimate.ProjectID))
                            End If
                            ' Everything from MergeGantt on becomes permanent only here.
                            OriginalEstimate.CommitTransaction(False)

                        Catch ex1 As QDAPIException
                            ' Any failure rolls back the merge transaction.
                            OriginalEstimate.RollbackTransaction()
                            ' API errors are reported unless they carry error number 30206, then
                            ' wrapped with ID -1.
                            If Not ex1.ContainsErrorNumber(30206) Then MelneRia.Utility.MyError(ex1, True)
                            Throw New QdvApiException(ex1.Message, -1, ex1)
                        Catch ex As Exception
                            OriginalEstimate.RollbackTransaction()
                            MelneRia.Utility.MyError(ex, True)
                            Throw
                        End Try
                    End If
                Catch PriorError As QdvApiException
                    ' QdvApiException passes unchanged; others are reported and rethrown.
                    Throw
                Catch ex As Exception
                    MelneRia.Utility.MyError(ex, True)
                    Throw
                Finally
                    ' The child is detached and closed on every exit path after it was opened.
                    If Not ChildEstimate Is Nothing Then
                        OriginalEstimate.AttachEstimate(ChildEstimate.FullPathInCache, "ChildEstimate", False)
                        ChildEstimate.CloseEstimate()
                    End If
                End Try
            Finally
                ' Restores the silent flag saved on entry.
                Common.MustBeSilent = savedPWD
            End Try
        End Sub

        ''' <summary>
        ''' Collects the BoQ GUIDs of the attached child that the merge pastes back. With
        ''' ShareBranches it returns every shared row owned under FirstChild; otherwise it returns
        ''' shared minutes plus, for each unshared minute of the owner, the GUID of the nearest
        ''' shared ancestor reached by walking up its hex index.
        ''' </summary>
        Private Shared Function GetSharedGuids(ByVal estimate As Estimate, ByVal FirstChild As String, ByVal ShareBranches As Boolean) As List(Of String)
            'Find all GUIDs of BoQ in the expanded or ToDo state and the last line
            Dim res As New List(Of String)
            ' Both objects are disposed at End Using; da runs whatever text cmd holds.
            Using cmd As New SQLiteCommand("", estimate.EstimateConnection),
                  da As New System.Data.SQLite.SQLiteDataAdapter(cmd)
                Dim dt As Data.DataTable
                Dim dr As DataRow

                ' ShareBranches takes every shared row of the owner, branches included.
                If ShareBranches Then
                    'Read the GUIDs from the child estimate file
                    'Collect the GUID for all tasks shared in the parent task owned by the child owner (master of the estimate and all the child estimate children preceding users)
                    cmd.CommandText = "Select BOQGuid From Childestimate.BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQTheTaskOwner like '" & FirstChild.Replace("'", "''") & "%' AND BOQIsShared = 1"
                    dt = New Data.DataTable
                    da.Fill(dt)
                    For Each dr In dt.Rows
                        res.Add(dr(0).ToString)
                    Next

                Else

                    'Read the GUIDs from the child estimate file
                    'Collect the GUID for all tasks shared in the parent task owned by the child owner (master of the estimate and all the child estimate children preceding users)

                    cmd.CommandText = "Select BOQGuid From Childestimate.BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQTheTaskOwner like '" & FirstChild.Replace("'", "''") & "%' AND BOQIsAMinute = 1 AND BOQIsShared = 1"
                    ' Only shared minutes are taken directly in this mode.
                    dt = New Data.DataTable
                    da.Fill(dt)
                    For Each dr In dt.Rows
                        res.Add(dr(0).ToString)
                    Next

                    'Find now all the group tasks in the parent task owned by the child and the highest pass number that hosts them.
                    Dim BranchToBePartlyShared As String
                    'Collect the tasks that may be quantity partly shared with another user
                    cmd.CommandText = "Select BoQHexIndex From Childestimate.BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQTheTaskOwner like '" & FirstChild.Replace("'", "''") & "%' AND BOQIsAMinute = 1 AND BOQIsShared = 0"
                    ' Unshared minutes of the owner are the starting points for the ancestor walk.
                    Dim dt4 As New System.Data.DataTable
                    da.Fill(dt4)
                    Dim dvr4 As DataRow
                    Dim strParentList As New List(Of String)
                    For Each dvr4 In dt4.Rows
                        BranchToBePartlyShared = dvr4.Item(0).ToString
                        ' The loop runs until it finds a shared ancestor, meets an unknown row,
                        ' reaches the top or revisits an ancestor.
                        Do
                            Dim TempBranchToTreat As String
                            ' Each step starts from the significant part of the current hex index.
                            TempBranchToTreat = QDAPI.CommonFunctions.GetSignificantPart(BranchToBePartlyShared)
                            ' A significant part of 001 means the top level; the walk stops there.
                            If TempBranchToTreat = "001" Then Exit Do
                            ' Drops the last three-character level: 001002003 becomes 001002,
                            ' padded with zeros to 24 characters.
                            TempBranchToTreat = TempBranchToTreat.Substring(0, TempBranchToTreat.Length - 3)
                            BranchToBePartlyShared = TempBranchToTreat.PadRight(24, "0"c)
                            ' An ancestor already visited from another minute ends the walk, so
                            ' its GUID is added at most once.
                            If strParentList.Contains(BranchToBePartlyShared) = True Then Exit Do
                            strParentList.Add(BranchToBePartlyShared)
                            cmd.CommandText = "Select BOQIsShared,BoQGuid From Childestimate.BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @BranchHexIndex"
                            Common.AddParameter2Cmd(cmd, "@BranchHexIndex", DbType.String, 8, BranchToBePartlyShared)
                            cmd.Parameters("@BranchHexIndex").Value = BranchToBePartlyShared
                            Dim dt5 As New System.Data.DataTable
                            da.Fill(dt5)

                            ' No row for the ancestor ends the walk with nothing added.
                            If dt5.Rows.Count > 0 Then
                                ' An unshared ancestor continues one level higher; a shared one
                                ' adds its GUID and ends the walk.
                                If CInt(dt5.Rows(0).Item(0)) <> 1 Then Continue Do
                                res.Add(dt5.Rows(0).Item(1).ToString)
                            End If
                            Exit Do
                        Loop
                    Next
                End If
            End Using
            ' GUIDs come back in query order, direct ones first, then ancestors found by the walk.
            Return res
        End Function
#End Region

    End Class
End Namespace
