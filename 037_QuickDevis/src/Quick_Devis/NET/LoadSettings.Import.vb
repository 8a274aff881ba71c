' Copies chosen groups of settings and contents from another estimate file, picked in ListBox1,
' into the open estimate when the import button is clicked. The handler first rejects combinations
' the current estimate cannot accept and asks about list or set-of-fields definitions the overhead
' sheets need. It then opens the source file, checks profile access, attaches its database under
' the schema name "SourceEstimate" and copies each checked group inside one transaction, including
' SpreadsheetGear sheet copies into the overhead workbook. Must* flags raised during the
' transaction drive the refreshes that run only after commit, and any rollback leaves the method
' before them.
Namespace Quick_Devis.NET
Partial Public Class LoadSettings
    Inherits System.Windows.Forms.Form

    Private Sub ImportButton_Click(sender As Object, e As EventArgs) Handles ImportButton.Click
        ' Starts as Nothing so the inner Finally and the outer Catch can tell whether a source
        ' estimate was opened and still has to be closed.
        Dim SourceEstimate As QDAPI.Estimate = Nothing

        ' Raised only when a shared-field column takes its Excel formula from the source. At the
        ' end it selects the double reindex-and-compute pass instead of ComputeAllIfNeeded.
        Dim ColDefAdapted As Boolean = False
        ' Set before any check, so it stays raised even when the import is abandoned by one of the
        ' Exit Try statements below.
        estimate.namesInBottomViewOfMinutesMightBeWrong = True
        ' Each validation failure uses Exit Try, which skips everything down to Me.Close. The
        ' dialog stays open, _LoadSettingsSucceeded is not set, and only the outer Finally runs to
        ' restore the cursor.
        Try
            ' The list item text is turned into a real path. With no item selected, SelectedItem
            ' is Nothing, ToString throws, and the outer Catch reports the error through MyError.
            AddToUserProfile(GetTrueFilePathFromItem(ListBox1.SelectedItem.ToString))
            ' Importing the whole BoQ needs the WBS feature in the current estimate. When called
            ' from a non-transparent child, the option is unchecked silently and the rest
            ' continues; otherwise the user is warned and nothing is imported.
            If WholeBOQ.Checked AndAlso Not estimate.WBSFeature Then
                If _fromNonTransparentChild Then
                    WholeBOQ.Checked = False
                Else
                    MsgBox(My.Resources.Resources.BOQCannotBeLoaded, vbOKOnly + vbExclamation, My.Resources.Resources.General_Warning, 0)
                    Exit Try
                End If
            End If
            ' For a non-transparent child, the current Gantt feature is first set to the value
            ' chosen for the source. The planner checks just below then see the updated
            ' GanttFeature.
            If _fromNonTransparentChild AndAlso estimate.GanttFeature <> _ganttInSourceSelected Then
                estimate.CreateGanttFeature(_ganttInSourceSelected)
            End If
            ' Planner data or resources are refused in two cases: a shared estimate (non-empty
            ' UserPath) that has transparency, or an estimate whose GanttFeature is 0.
            If PlannerData.Checked OrElse PlannerResources.Checked Then
                If estimate.UserPath <> "" AndAlso estimate.Transparency Then
                    MsgBox(My.Resources.Resources.PlannerDataNotInSharedEstimate, vbOKOnly + vbExclamation, My.Resources.Resources.General_Warning, 0)
                    Exit Try
                End If
                If estimate.GanttFeature = 0 Then
                    MsgBox(My.Resources.Resources.PlannerDataCannotBeLoaded, vbOKOnly + vbExclamation, My.Resources.Resources.General_Warning, 0)
                    Exit Try
                End If
            End If
            ' Uses the non-short-circuit Or and And, so every operand is evaluated. Either
            ' contents option is refused whenever UserPath is not empty, whatever the
            ' transparency.
            If (WBSTasksAndStructure.Checked Or MinutesContents.Checked) And estimate.UserPath <> "" Then
                MsgBox(My.Resources.Resources.ContentsNotAllowedForSharedEstimates, vbOKOnly + vbExclamation, My.Resources.Resources.General_Warning, 0)
                Exit Try
            End If
            ' Only needed when the minutes column layout is not already being imported, because
            ' that import brings every list and set-of-fields definition with it.
            If Not MinutesColumnLayout.Checked Then
                ' Controls are late-bound here (name and checked are read through Object), so
                ' every control in PanelOverhead must expose both members or the call fails at run
                ' time.
                For Each cntr In PanelOverhead.Controls
                    ' Padding with 17 spaces keeps Left safe for names shorter than the prefix.
                    ' Mid(name, 18) is 1-based and returns what follows the 17-character prefix.
                    ' Example: "OVERHEAD_XTENDED_$Colors" gives FieldName "$Colors" and
                    ' FieldNameWithoutSymbol "Colors".
                    If Strings.Left(cntr.name & Space(17), 17) = "OVERHEAD_XTENDED_" AndAlso cntr.checked = True Then
                        Dim FieldName As String = Mid(cntr.name, 18)
                        Dim FieldNameWithoutSymbol As String = FieldName.Substring(1)
                        ' A set of fields counts as defined when varcols already has the key
                        ' "<name>_KindID"; with the example above, "Colors_KindID". In that case
                        ' no question is asked.
                        If FieldName.StartsWith("$") Then
                            'this is a setoffields
                            If varcols.ContainsKey(FieldNameWithoutSymbol & "_KindID") Then Continue For
                            ' The default button is Yes. The Integer result is compared with
                            ' DialogResult values, which share their numbers with MsgBoxResult for
                            ' Yes, No and Cancel. The format arguments are the source's display
                            ' text for the field, the bare name and a line break.
                            Dim resp As DialogResult = MsgBox(String.Format(My.Resources.Resources.DefinitionsForSetOfField, SetOfFieldsInSource(FieldName), FieldNameWithoutSymbol, vbCrLf), vbQuestion + vbYesNoCancel, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                            Select Case resp
                                Case DialogResult.No
                                    'nothing to do
                                Case DialogResult.Cancel
                                    ' Return still runs the outer Finally, so the cursor is reset.
                                    ' The source is not open yet, so nothing needs closing.
                                    Return
                                Case DialogResult.Yes
                                    ' Checking the column layout makes the column-layout block
                                    ' further down copy all definitions from the source. Further
                                    ' prompts would add nothing, so the scan stops here.
                                    MinutesColumnLayout.Checked = True
                                    Exit For
                                Case Else
                                    'DialogResult.None
                            End Select
                        ElseIf FieldName.StartsWith("#") Then
                            'this is a list
                            If varcols.ContainsKey(FieldNameWithoutSymbol) Then Continue For
                            Dim resp As DialogResult = MsgBox(String.Format(My.Resources.Resources.DefinitionsForList, SetOfFieldsInSource(FieldName), FieldNameWithoutSymbol, vbCrLf), vbQuestion + vbYesNoCancel, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                            Select Case resp
                                Case DialogResult.No
                                    'nothing to do
                                Case DialogResult.Cancel
                                    Return
                                Case DialogResult.Yes
                                    MinutesColumnLayout.Checked = True
                                    Exit For
                                Case Else
                                    'DialogResult.None
                            End Select
                        ElseIf FieldName.StartsWith("!") Then
                            'this is a list limited to the minutes
                            'nothing to do
                        End If

                    End If
                Next
            End If

            AddToUserProfile(GetTrueFilePathFromItem(ListBox1.SelectedItem.ToString))

            ' The same path that was recorded in the user profile is resolved again and used to
            ' open the source.
            Dim Filename As String = GetTrueFilePathFromItem(ListBox1.SelectedItem.ToString)
            ' DoEvents lets the wait cursor paint before the long open and copy begin.
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            ' These flags are set inside the transaction and read only after commit. A rollback
            ' path leaves with Exit Sub first, so no refresh ever runs on data that was rolled
            ' back.
            Dim MustReconstructWBS As Boolean = False
            Dim MustReinitializePlan As Boolean = False
            Dim MustReinitSpreadsheets As Boolean = False
            Dim MustResetEstimate As Boolean = False
            Dim MustReinitBoq As Boolean = False
            Dim MustUpdateOverhead As Boolean = False
            Dim MustReinitGlobalOptions As Boolean = False
            Dim MustRecalcDetailWhatIfBuy As Boolean = False
            Dim MustRecalcDetailWhatIfProd As Boolean = False
            ' Read-only files are opened with the short overload while DoNotUpgradeEstimate is
            ' raised. The Finally lowers the flag even if OpenEstimate throws, so later opens are
            ' not affected.
            If QDAPI.Common.IsReadonly(Filename) Then
                Try
                    frmestimate.EstimateHandler.DoNotUpgradeEstimate = True
                    SourceEstimate = estimate.MyAPI.OpenEstimate(Filename, True, StoredPassword)
                Finally
                    frmestimate.EstimateHandler.DoNotUpgradeEstimate = False
                End Try
            Else
                SourceEstimate = estimate.MyAPI.OpenEstimate(Filename, 1, False, 0, StoredPassword, "", False)
            End If
            ' The source gets the current user profile before the profile checks below use it.
            SourceEstimate.UserProfile = frmestimate.clUserProfile
            ' A non-transparent child skips all profile checks. Otherwise, options that copy
            ' layouts, the overhead workbook or permissions need the admin profile of the source.
            ' Any other option needs a user-profile selection only when the source has the
            ' Transparency flag.
            If Not _fromNonTransparentChild Then 'need to check for transparencies
                If WBSColumnLayout.Checked OrElse MinutesColumnLayout.Checked OrElse NomenclaturesColumnLayout.Checked OrElse EntireOverheadWorkbook.Checked _
                        OrElse PermissionsAdmin.Checked OrElse PermissionsOtherUsers.Checked Then
                    ' need to check transparency
                    If frmestimate.EstimateHandler.EnterAdminProfileID(SourceEstimate) = False Then 'can be in non transparent mode
                        ' On refusal the source is closed and Exit Try skips the import.
                        ' SourceEstimate keeps its reference, but no later code touches it on this
                        ' path.
                        SourceEstimate.CloseEstimate()
                        Exit Try
                    End If
                Else
                    If SourceEstimate.SecurityOptions.GetFlag(QDAPI.clSecurityOptions.FL.Transparency) Then
                        If clEstimateHandler.SelectUserProfile(SourceEstimate, False, True) Is Nothing Then
                            SourceEstimate.CloseEstimate()
                            Exit Try
                        End If
                    End If
                End If
            End If

            ' A single command on the current connection carries every statement of the import and
            ' the post-commit update of Minutes. Parameters are added only around the whole-BoQ
            ' copy and cleared right after it, so no other statement carries leftovers.
            Dim cmd As New SQLite.SQLiteCommand("", estimate.EstimateConnection)
            ' Every "SourceEstimate.<table>" in the SQL below resolves through this attachment.
            ' The matching call with False in the inner Finally runs before the source is closed.
            estimate.AttachEstimate(SourceEstimate.FullPathInCache, "SourceEstimate", True)
            Try
                ' Every copy below shares this transaction. An exception rolls it back in the
                ' Catch, and each cancel choice in the overhead copy rolls it back and leaves with
                ' Exit Sub.
                estimate.BeginTransaction("frmLoadSettings1", True)
                If PlannerData.Checked Then
                    ' The two What-If flags are read from the source before anything changes. They
                    ' are applied to the current estimate only in the planner-data block, just
                    ' before Initialize(False).
                    MustRecalcDetailWhatIfBuy = SourceEstimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.WhatIfBuy)
                    MustRecalcDetailWhatIfProd = SourceEstimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.WhatIfProductivity)
                End If
                If WBSColumnLayout.Checked Then
                    frmestimate.clBoq.ReIndexWbs(SourceEstimate)
                    MustReconstructWBS = True
                End If
                If WBSListOfUsers.Checked Then
                    ' Insert Or Ignore keeps a current user row when a conflicting one comes from
                    ' the source. UpperUserName is filled with UPPER(UserName) only when the
                    ' current table has that column, so older table layouts still accept the copy.
                    If estimate.GetAllColumnsFromTable("Usernames", False).Contains("UpperUserName") Then
                        SQLiteExecNonQuery("Insert Or Ignore Into UserNames(UserName, UserPath, Protected, UpperUserName) Select UserName, UserPath, Protected, UPPER(UserName) From SourceEstimate.UserNames", cmd)
                    Else
                        SQLiteExecNonQuery("Insert Or Ignore Into UserNames(UserName, UserPath, Protected) Select UserName, UserPath, Protected From SourceEstimate.UserNames", cmd)
                    End If
                End If
                ' Despite the names, bufimagelevels holds the source's BoQ font image, while
                ' bufimagelevelsSource is decoded from the current estimate's BoQFonts text. Slots
                ' 1 to 8 are then taken from the source.
                If WBSFontsByLevels.Checked Then
                    Dim bufimagelevels As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    Dim bufimagelevelsSource As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    ' GetFontImage is called with False here for the task-font image. The second
                    ' pass below uses True together with BoQFontsRows.
                    bufimagelevels = GetFontImage(SourceEstimate, False)
                    bufimagelevelsSource = New Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    ' A decode failure is swallowed and leaves the freshly created, empty image.
                    ' An empty blob does the same, because GetBoqTaskImage is skipped when buf has
                    ' no bytes.
                    Try
                        Dim buf As Byte() = QDAPI.BlobManager.StrToByteArray(frmestimate.BoQFonts)
                        If buf.Length > 0 Then
                            bufimagelevelsSource = QDAPI.BlobManager.GetBoqTaskImage(buf)
                        End If
                    Catch ex As Exception

                    End Try
                    ' With a source buffer, an empty current image is sized by SetSize(15) before
                    ' slots 1 to 8 are copied. Without a source buffer, slots 1 to 8 of the
                    ' current image are all set to its slot 0, which makes every level look like
                    ' the base font.
                    If Not bufimagelevels.BoQTaskBuffer Is Nothing Then
                        If bufimagelevelsSource.BoQTaskBuffer Is Nothing Then bufimagelevelsSource.SetSize(15)
                        For i As Integer = 1 To 8
                            bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevels.BoQTaskBuffer(i)
                        Next
                    Else
                        If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                            For i As Integer = 1 To 8
                                bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevelsSource.BoQTaskBuffer(0)
                            Next
                        End If
                    End If
                    ' SetFontImage runs only when some buffer exists. With neither image decoded,
                    ' the current fonts stay untouched.
                    If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                        frmestimate.clBoq.SetFontImage(bufimagelevelsSource, False)
                    End If
                    ' The same merge is repeated for the rows image: GetFontImage with True, the
                    ' BoQFontsRows text and SetFontImage with True.
                    bufimagelevels = GetFontImage(SourceEstimate, True)
                    bufimagelevelsSource = New Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    Try
                        Dim buf As Byte() = QDAPI.BlobManager.StrToByteArray(frmestimate.BoQFontsRows)
                        If buf.Length > 0 Then
                            bufimagelevelsSource = QDAPI.BlobManager.GetBoqTaskImage(buf)
                        End If
                    Catch ex As Exception

                    End Try
                    If Not bufimagelevels.BoQTaskBuffer Is Nothing Then
                        If bufimagelevelsSource.BoQTaskBuffer Is Nothing Then bufimagelevelsSource.SetSize(15)
                        For i As Integer = 1 To 8
                            bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevels.BoQTaskBuffer(i)
                        Next
                    Else
                        If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                            For i As Integer = 1 To 8
                                bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevelsSource.BoQTaskBuffer(0)
                            Next
                        End If
                    End If
                    If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                        frmestimate.clBoq.SetFontImage(bufimagelevelsSource, True)
                    End If
                End If
                ' General fonts use the same merge on slots 10 to 14 of the task-font image. Slots
                ' 1 to 8 are left alone, so this and the level-font option can be combined.
                If WBSDefGeneralFonts.Checked Then
                    Dim bufimagelevels As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    Dim bufimagelevelsSource As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    bufimagelevels = GetFontImage(SourceEstimate, False)
                    bufimagelevelsSource = New Ixdaza.CommonApi.BlobManagement.BoQTaskImage
                    Try
                        Dim buf As Byte() = QDAPI.BlobManager.StrToByteArray(frmestimate.BoQFonts)
                        If buf.Length > 0 Then
                            bufimagelevelsSource = QDAPI.BlobManager.GetBoqTaskImage(buf)
                        End If
                    Catch ex As Exception

                    End Try
                    If Not bufimagelevels.BoQTaskBuffer Is Nothing Then
                        If bufimagelevelsSource.BoQTaskBuffer Is Nothing Then bufimagelevelsSource.SetSize(15)
                        For i As Integer = 10 To 14
                            bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevels.BoQTaskBuffer(i)
                        Next
                    Else
                        If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                            For i As Integer = 10 To 14
                                bufimagelevelsSource.BoQTaskBuffer(i) = bufimagelevelsSource.BoQTaskBuffer(0)
                            Next
                        End If
                    End If
                    If Not bufimagelevelsSource.BoQTaskBuffer Is Nothing Then
                        ' The BoQ sheet is unprotected around SetFontImage and FormatAllTotalRows
                        ' and protected again afterwards.
                        frmestimate.UnprotectBOQ()
                        frmestimate.clBoq.SetFontImage(bufimagelevelsSource, False)
                        frmestimate.clBoq.FormatAllTotalRows()
                        frmestimate.ProtectBOQ()
                    End If
                End If
                If WBSTasksAndStructure.Checked Then
                    ' The DatabaseOfEstimate and Hat features are aligned with the source before
                    ' any rows are copied, so the copied rows find the same structures they had in
                    ' the source.
                    If SourceEstimate.DatabaseOfEstimate <> estimate.DatabaseOfEstimate Then
                        If SourceEstimate.DatabaseOfEstimate Then
                            estimate.CreateDataBaseOfEstimate()
                        Else
                            estimate.RemoveDataBaseOfEstimate()
                        End If
                    End If
                    If SourceEstimate.Hat <> estimate.Hat Then
                        If SourceEstimate.Hat Then
                            estimate.CreateHat()
                        Else
                            estimate.RemoveHat()
                        End If
                    End If
                    ' Child rows are deleted before their parents. Each subquery reads RowIDs from
                    ' Minutes or BoQ, so those parent rows must still exist when the child deletes
                    ' run. Only rows of the current progress statement are touched.
                    SQLiteExecNonQuery("Delete From DataMinutesMT Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From DataMinutesWF Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From DataMinutesPL Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From DataMinutesPLDetail Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From DataMinutesExtended Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From DataMinutesGantt Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From VarsUsage Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    SQLiteExecNonQuery("Delete From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From LocalVars Where IDInWBS IN (Select RowID From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                    SQLiteExecNonQuery("Delete From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    ' The source rows are filtered with the current estimate's progress statement
                    ' number, not the source's own. They pass through the temp BoQ tables before
                    ' being inserted into the current tables.
                    estimate.InsertIntoTempBoQTables("SourceEstimate", "Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    estimate.InsertFromTempBoQTables("", "", cmd, True, True)
                    ' The detail rows are cleared unless the minutes contents are being imported
                    ' in the same run; in that case the contents block below refills them.
                    If Not MinutesContents.Checked Then estimate.DeleteAllRowsFromDetail("", True)
                    MustReconstructWBS = True
                    MustReinitBoq = True
                    estimate.mustrecord = True
                    ' MustReFreshGantt is raised only when the estimate has a Gantt feature, since
                    ' there is nothing to refresh otherwise.
                    If estimate.GanttFeature <> QDAPI.Estimate.EGantt.None Then
                        estimate.MustReFreshGantt = True
                    End If


                End If
                If WBSRoundingsSP.Checked Then
                    Dim RoundStrucSource As QDAPI.Estimate.RoundingsStruc = SourceEstimate.GetRoundingLevels
                    Dim RoundStrucCurrent As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels
                    ' Uses the non-short-circuit Or, so every field is compared: the BoQ rounding
                    ' and shown decimals, the ten proportional rounding entries and the
                    ' ProportionalRounding value. SetRoundingLevels runs only when at least one of
                    ' them differs.
                    If (RoundStrucSource.RoundingDecimalsInBoQ <> RoundStrucCurrent.RoundingDecimalsInBoQ) Or
                            (RoundStrucSource.ShownDecimalsInBoQ <> RoundStrucCurrent.ShownDecimalsInBoQ) Or
                            (RoundStrucSource.ProportionalRoundings(0) <> RoundStrucCurrent.ProportionalRoundings(0)) Or
                            (RoundStrucSource.ProportionalRoundings(1) <> RoundStrucCurrent.ProportionalRoundings(1)) Or
                            (RoundStrucSource.ProportionalRoundings(2) <> RoundStrucCurrent.ProportionalRoundings(2)) Or
                            (RoundStrucSource.ProportionalRoundings(3) <> RoundStrucCurrent.ProportionalRoundings(3)) Or
                            (RoundStrucSource.ProportionalRoundings(4) <> RoundStrucCurrent.ProportionalRoundings(4)) Or
                            (RoundStrucSource.ProportionalRoundings(5) <> RoundStrucCurrent.ProportionalRoundings(5)) Or
                            (RoundStrucSource.ProportionalRoundings(6) <> RoundStrucCurrent.ProportionalRoundings(6)) Or
                            (RoundStrucSource.ProportionalRoundings(7) <> RoundStrucCurrent.ProportionalRoundings(7)) Or
                            (RoundStrucSource.ProportionalRoundings(8) <> RoundStrucCurrent.ProportionalRoundings(8)) Or
                            (RoundStrucSource.ProportionalRoundings(9) <> RoundStrucCurrent.ProportionalRoundings(9)) Or
                            (RoundStrucSource.ProportionalRounding <> RoundStrucCurrent.ProportionalRounding) Then
                        ' Only the BoQ-related fields are taken from the source. The detail fields
                        ' keep their current values unless the minutes roundings option also runs.
                        RoundStrucCurrent.RoundingDecimalsInBoQ = RoundStrucSource.RoundingDecimalsInBoQ
                        RoundStrucCurrent.ShownDecimalsInBoQ = RoundStrucSource.ShownDecimalsInBoQ
                        RoundStrucCurrent.ProportionalRoundings = RoundStrucSource.ProportionalRoundings
                        RoundStrucCurrent.ProportionalRounding = RoundStrucSource.ProportionalRounding
                        estimate.SetRoundingLevels(RoundStrucCurrent)
                    End If
                End If
                ' The two BoQ blobs are restamped with this estimate's progress statement. The WBS
                ' rows of the current progress statement are then cleared and the WBS sheet is
                ' rebuilt.
                If WholeBOQ.Checked Then
                    ' The parameter appears in the SELECT list, so each copied blob row is stamped
                    ' with the current progress statement. Unlike the BoQ-row copy above, the
                    ' source is filtered by its own progress statement. Insert Or Replace
                    ' overwrites a conflicting current blob.
                    cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    SQLiteExecNonQuery("Insert Or Replace Into Environ (ProgressStatementItBelongs, ID, BinaryData, FileName) Select @ProgressStatement, ID, BinaryData, FileName From SourceEstimate.Environ Where ID = '#WBSBOQ_Formatted#' AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement, cmd)
                    SQLiteExecNonQuery("Insert Or Replace Into Environ (ProgressStatementItBelongs, ID, BinaryData, FileName) Select @ProgressStatement, ID, BinaryData, FileName From SourceEstimate.Environ Where ID = '#ORIGINALBOQ#' AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement, cmd)
                    ' Cleared so that no later statement on the shared command carries this
                    ' parameter.
                    cmd.Parameters.Clear()
                    SQLiteExecNonQuery("Delete From WBS Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    frmestimate.clWBS.Initialize(True)
                    estimate.AdaptWBSEntries()
                    frmestimate.clWBS.FormatWorkingSheet()
                    estimate.MustReFreshCustomerBoQ = True
                    estimate.mustrecord = True
                    Select Case frmestimate.WhereAmI(True, False)
                        Case "C1" 'BoQ
                        Case "C2" 'WBS
                    End Select

                End If
                If MinutesColumnLayout.Checked Then
                    ' The column lists come from the current tables. The INSERT…SELECT statements
                    ' therefore name only current columns, and the source must have each of them
                    ' or the statement fails and the import is rolled back.
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("MinColsDefinition", True)
                    Dim listOfColumnsFormat As String = estimate.GetAllColumnsFromTable("MinColsFormatting", True)
                    ' Removes these three names only where they appear as "Name, " with a trailing
                    ' comma and space. Those columns are then left out of the copy, so the copied
                    ' rows take whatever values the current table gives them.
                    listOfColumnsFormat = listOfColumnsFormat.Replace("AllowEntry, ", "").Replace("Allowed, ", "").Replace("AllowFormat, ", "")
                    Dim listOfSetOfFieldInfo As String = estimate.GetAllColumnsFromTable("SetOfFieldInfo", True)
                    ' A shared estimate without transparency keeps the rows whose ColumnID starts
                    ' with an underscore. ESCAPE '\' makes "_" literal instead of the
                    ' one-character wildcard. Example: "_Qty" is kept, while "Price" is replaced
                    ' from the source.
                    If estimate.UserPath <> "" AndAlso Not estimate.Transparency Then
                        SQLiteExecNonQuery("DELETE FROM MinColsDefinition Where ColumnID Not Like '\_%' Escape '\'", cmd)
                        SQLiteExecNonQuery("DELETE FROM MinColsFormatting Where ColumnID Not Like '\_%' Escape '\'", cmd)
                        ' Per-user formatting is dropped unless both permission options are
                        ' checked. The insert below follows the same rule: all users' rows are
                        ' copied with both options, otherwise only rows with User = ''.
                        If Not PermissionsAdmin.Checked OrElse Not PermissionsOtherUsers.Checked Then
                            SQLiteExecNonQuery("DELETE FROM MinColsFormatting Where User <> ''", cmd)
                        End If
                        SQLiteExecNonQuery("DELETE FROM SetOfFieldInfo", cmd)
                        ' All positions are reset to 0. Shared-field columns get their positions
                        ' back in the loop below, so any other row keeps position 0.
                        SQLiteExecNonQuery("Update MincolsFormatting Set PositionOfField = 0", cmd)
                        SQLiteExecNonQuery("INSERT INTO MinColsDefinition (" & listOfColumns & ") SELECT " & listOfColumns & " FROM SourceEstimate.MinColsDefinition Where ColumnID Not Like '\_%' Escape '\'", cmd)
                        If PermissionsAdmin.Checked AndAlso PermissionsOtherUsers.Checked Then
                            SQLiteExecNonQuery("INSERT INTO MinColsFormatting (" & listOfColumnsFormat & ") SELECT " & listOfColumnsFormat & " FROM SourceEstimate.MinColsFormatting Where ColumnID Not Like '\_%' Escape '\'", cmd)
                        Else
                            SQLiteExecNonQuery("INSERT INTO MinColsFormatting (" & listOfColumnsFormat & ") SELECT " & listOfColumnsFormat & " FROM SourceEstimate.MinColsFormatting Where User = '' AND ColumnID Not Like '\_%' Escape '\'", cmd)
                        End If
                        'update columns that are SharedFields
                        'first copy the XLFormula
                        Dim ColDefMap As Dictionary(Of String, QDAPI.ColumnDefiner) = estimate.GetColumnDefinitionMap(-1, False, "")
                        Dim ColDefMap2 As Dictionary(Of String, QDAPI.ColumnDefiner) = SourceEstimate.GetColumnDefinitionMap(-1, False, "")
                        For Each coldef As QDAPI.ColumnDefiner In ColDefMap.Values
                            If coldef.SharedField = 1 AndAlso ColDefMap2.ContainsKey(coldef.ColumnId) Then
                                coldef.ColumnXLFormula = ColDefMap2(coldef.ColumnId).ColumnXLFormula
                                ColDefAdapted = True
                                estimate.SetColumnDefinition(-1, coldef, False, True, "", True)
                            End If
                        Next
                        'now update formatting for columns that are shared fields in all views
                        cmd.CommandText = "Select distinct User From MincolsFormatting"
                        ' The adapter is bound to cmd, so each Fill runs whatever CommandText
                        ' holds at that moment. The inner query below reuses it this way.
                        Dim adp As New SQLite.SQLiteDataAdapter(cmd)
                        Dim dt As New DataTable
                        adp.Fill(dt)
                        For Each row As DataRow In dt.Rows
                            Dim user As String = row(0)
                            If user = "" OrElse (PermissionsAdmin.Checked AndAlso PermissionsOtherUsers.Checked) Then
                                ' Views 0 to 3 are handled one by one. A view the source has no
                                ' rows for, for this user, is removed here too.
                                For i As Integer = 0 To 3
                                    cmd.CommandText = "Select Count(*) from SourceEstimate.Mincolsformatting Where User = '" & user.Replace("'", "''") & "' AND ViewedWhere = " & i
                                    If CInt(cmd.ExecuteScalar) = 0 Then
                                        SQLiteExecNonQuery("DELETE FROM MinColsFormatting Where User = '" & user.Replace("'", "''") & "' AND ViewedWhere = " & i, cmd)
                                    Else
                                        Dim maxposition As Integer
                                        ' A named user first receives copies of the default user's
                                        ' rows for this view. Insert Or Ignore keeps rows the user
                                        ' already has.
                                        If user <> "" Then
                                            Dim allcols As String = estimate.GetAllColumnsFromTable("MincolsFormatting", True)
                                            ' Builds the SELECT list by putting the quoted user
                                            ' name in place of "User" in the column list, so the
                                            ' default rows are copied under that user. Single
                                            ' quotes in the name are doubled.
                                            Dim allcolsWithUserName As String = allcols.Replace("User", "'" & user.Replace("'", "''") & "'")
                                            cmd.CommandText = "Insert Or Ignore Into MincolsFormatting (" & allcols & ") Select " & allcolsWithUserName & " From MincolsFormatting WHERE ViewedWhere = " & Format(i, "0") & " AND User = ''"
                                            cmd.ExecuteNonQuery()
                                        End If
                                        ' Shared-field columns missing from the source view are
                                        ' placed after the highest source position. Example: max
                                        ' 7, column A at 3 in the source, B and C absent, gives A
                                        ' = 3, B = 8, C = 9.
                                        cmd.CommandText = "Select Max(PositionOfField) From SourceEstimate.MinColsFormatting Where User = '" & user.Replace("'", "''") & "' AND ViewedWhere = " & i
                                        maxposition = cmd.ExecuteScalar
                                        cmd.CommandText = "Select ColumnID From MincolsDefinition Where SharedField = 1"
                                        ' Reassigning dt does not disturb the outer loop, which
                                        ' keeps enumerating the row collection it started with.
                                        dt = New DataTable
                                        adp.Fill(dt)
                                        For Each row1 As DataRow In dt.Rows
                                            Dim ColumnID As String = row1(0)
                                            cmd.CommandText = "Select PositionOfField From SourceEstimate.MincolsFormatting Where User = '" & user.Replace("'", "''") & "' AND ViewedWhere = " & i & " AND ColumnID = '" & ColumnID.Replace("'", "''") & "'"
                                            Dim position As Object = cmd.ExecuteScalar
                                            ' ExecuteScalar returns Nothing when no row matches,
                                            ' and DBNull when the matching row holds NULL. Both
                                            ' cases count as absent.
                                            If position Is Nothing OrElse IsDBNull(position) Then
                                                maxposition += 1
                                                position = maxposition
                                            End If
                                            cmd.CommandText = "Update MincolsFormatting Set PositionOfField = " & position & " Where User = '" & user.Replace("'", "''") & "' AND ViewedWhere = " & i & " AND ColumnID = '" & ColumnID.Replace("'", "''") & "'"
                                            cmd.ExecuteNonQuery()
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    Else
                        ' Without a shared, non-transparent estimate, every definition and
                        ' formatting row is replaced. Only default-user formatting is taken from
                        ' the source.
                        SQLiteExecNonQuery("DELETE FROM MinColsDefinition", cmd)
                        SQLiteExecNonQuery("DELETE FROM MinColsFormatting", cmd)
                        SQLiteExecNonQuery("DELETE FROM SetOfFieldInfo", cmd)
                        SQLiteExecNonQuery("INSERT INTO MinColsDefinition (" & listOfColumns & ") Select " & listOfColumns & " FROM SourceEstimate.MinColsDefinition", cmd)
                        SQLiteExecNonQuery("INSERT INTO MinColsFormatting (" & listOfColumnsFormat & ") Select " & listOfColumnsFormat & " FROM SourceEstimate.MinColsFormatting Where User = ''", cmd) 'setoffields users can still be different here
                    End If
                    'adapt formatting to what source estimate contains, and not to what this estimate is providing.
                    If (estimate.WBSFeature AndAlso Not SourceEstimate.WBSFeature) OrElse (estimate.GanttFeature <> QDAPI.Estimate.EGantt.None AndAlso SourceEstimate.GanttFeature = QDAPI.Estimate.EGantt.None) Then
                        Dim listOfColumns1 As String = estimate.GetAllColumnsFromTable("MinColsFormatting", True)
                        ' Dropped first so that a temp table left by an earlier import cannot make
                        ' Create fail.
                        SQLiteExecNonQuery("Drop Table if exists Formatting", cmd)
                        SQLiteExecNonQuery("Create Temp Table Formatting as Select * from MinColsFormatting Where User = '' AND ViewedWhere = " & 1, cmd)
                        If estimate.WBSFeature AndAlso Not SourceEstimate.WBSFeature Then
                            SQLiteExecNonQuery("Update Formatting Set ViewedWhere = " & 3, cmd)
                            SQLiteExecNonQuery("Delete From MinColsFormatting Where ViewedWhere = " & 3, cmd)
                            SQLiteExecNonQuery("Insert Into MinColsFormatting (" & listOfColumns1 & ") Select " & listOfColumns1 & " From Formatting", cmd)
                        End If
                        If estimate.GanttFeature <> QDAPI.Estimate.EGantt.None AndAlso SourceEstimate.GanttFeature = QDAPI.Estimate.EGantt.None Then
                            ' The same temp rows are reused. They were already relabelled 3 if the
                            ' WBS step ran, and are now relabelled 2 before the second insert.
                            SQLiteExecNonQuery("Update Formatting Set ViewedWhere = " & 2, cmd)
                            SQLiteExecNonQuery("Delete From MinColsFormatting Where ViewedWhere = " & 2, cmd)
                            SQLiteExecNonQuery("Insert Into MinColsFormatting (" & listOfColumns1 & ") Select " & listOfColumns1 & " From Formatting", cmd)
                        End If
                    End If
                    ' SetOfFieldInfo was emptied in both branches above, so this insert refills it
                    ' from the source without conflicts.
                    SQLiteExecNonQuery("INSERT INTO SetOfFieldInfo (" & listOfSetOfFieldInfo & ") SELECT " & listOfSetOfFieldInfo & " FROM SourceEstimate.SetOfFieldInfo", cmd)
                    estimate.CleanUpRow0()
                    estimate.ColumnDefinitionAdapted()
                    estimate.CalcInit(False, True)
                    estimate.ConformOverheadSheetsToEstimate()
                    ' Called here only when the contents are not imported, while the contents
                    ' block calls it only when the column layout is not imported. With both
                    ' options checked, neither call runs.
                    If Not MinutesContents.Checked Then
                        estimate.SynchronizeUniqueFields(Nothing)
                    End If
                    MustReinitializePlan = True
                    MustReinitBoq = True
                    estimate.mustrecord = True
                End If
                If MinutesBottomPanel.Checked Then
                    'should not happen, only in version 1
                End If
                If MinutesHeaderRows.Checked Then
                    ' The UpdateValue and UpdateText calls copy single option entries from the
                    ' source by key. MustReinitGlobalOptions makes the options reload after
                    ' commit.
                    UpdateValue(SourceEstimate, "MinutesTaskColor", True)
                    MustReinitGlobalOptions = True
                End If
                If MinutesRoundingsSP.Checked Then
                    Dim RoundStrucSource As QDAPI.Estimate.RoundingsStruc = SourceEstimate.GetRoundingLevels
                    Dim RoundStrucCurrent As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels
                    ' Uses the non-short-circuit Or. Only the detail rounding fields and
                    ' NoRoundInMinutes are compared and copied; the BoQ fields stay as they are.
                    If (RoundStrucSource.RoundingDecimalsInDetail <> RoundStrucCurrent.RoundingDecimalsInDetail) Or
                            (RoundStrucSource.ShownDecimalsInDetail <> RoundStrucCurrent.ShownDecimalsInDetail) Or
                            (RoundStrucSource.NoRoundInMinutes <> RoundStrucCurrent.NoRoundInMinutes) Then
                        RoundStrucCurrent.RoundingDecimalsInDetail = RoundStrucSource.RoundingDecimalsInDetail
                        RoundStrucCurrent.ShownDecimalsInDetail = RoundStrucSource.ShownDecimalsInDetail
                        RoundStrucCurrent.NoRoundInMinutes = RoundStrucSource.NoRoundInMinutes
                        estimate.SetRoundingLevels(RoundStrucCurrent)
                    End If
                End If
                If MinutesContents.Checked Then
                    ' Source minutes are read with the current progress statement number and
                    ' passed through the temp minutes tables. PlannerData.Checked is passed on, so
                    ' planner data comes along only when that option is also selected.
                    estimate.InsertIntoTempMinutesTables("SourceEstimate", "Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd, PlannerData.Checked)
                    estimate.InsertFromTempMinutesTables("", "", cmd, PlannerData.Checked, True, True)
                    If estimate.GanttFeature <> QDAPI.Estimate.EGantt.None Then
                        estimate.MustReFreshGantt = True
                    End If
                    If Not MinutesColumnLayout.Checked Then
                        estimate.SynchronizeUniqueFields(Nothing)
                    End If
                    ' Both detail recalculation flags are raised so that cost and selling values
                    ' are recomputed from the imported rows.
                    estimate.MustRecalcDetailRows = True
                    estimate.MustRecalcDetailRowsSelling = True
                End If
                If NomenclaturesColumnLayout.Checked Then
                    'should not happen, only in version 1
                End If
                If NomenclaturesBottomPanel.Checked Then
                    'should not happen, only in version 1
                End If
                If NomenclaturesHeaderRows.Checked Then
                    UpdateValue(SourceEstimate, "NomenclaturesTaskColor", True)
                    MustReinitGlobalOptions = True
                End If
                If NomenclaturesSortSettings.Checked Then
                    UpdateValue(SourceEstimate, "NomenclaturesFilter1", True)
                    UpdateValue(SourceEstimate, "NomenclaturesMode", True)
                    UpdateText(SourceEstimate, "NomenclaturesGroupBy", True)
                    UpdateText(SourceEstimate, "NomenclaturesSortBy", True)
                    MustReinitGlobalOptions = True
                End If
                If PlannerData.Checked Then
                    Dim columns As String
                    columns = estimate.GetAllColumnsFromTable("Gantt", True)
                    ' The Gantt blob is restamped with the current progress statement, while the
                    ' source is filtered by its own. The Gantt rows, however, are read with the
                    ' current progress statement number.
                    SQLiteExecNonQuery("Insert Or Replace Into Environ (ProgressStatementItBelongs, ID, BinaryData) Select " & estimate.ProgressStatement & ",ID, BinaryData From SourceEstimate.Environ Where ID = '#GANTT#' AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement, cmd)
                    SQLiteExecNonQuery("Delete From GANTT Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    SQLiteExecNonQuery("INSERT INTO Gantt (" & columns & ") Select " & columns & " From SourceEstimate.Gantt Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    ' Without imported minutes, the links of the existing minutes point to Gantt
                    ' rows that were just replaced. Their DataMinutesGantt rows and TaskInGantt
                    ' values are therefore cleared.
                    If Not MinutesContents.Checked Then
                        SQLiteExecNonQuery("Delete From DataMinutesGantt Where IDInMinutes IN (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")", cmd)
                        SQLiteExecNonQuery("Update Minutes Set TaskInGantt = '' Where ProgressStatementItBelongs = " & estimate.ProgressStatement, cmd)
                    End If
                    estimate.mustrecord = True
                    estimate.MustReloadOverheadCosts = True
                    ' The in-memory Gantt object is disposed and dropped so that nothing built
                    ' from the replaced rows remains. The What-If flags read from the source at
                    ' the start are applied before Initialize(False).
                    If estimate.Gantt1 IsNot Nothing Then estimate.Gantt1.Dispose()
                    estimate.Gantt1 = Nothing
                    estimate.DisplayOptions.SetFlag(QDAPI.clDisplayOptions.FL.WhatIfBuy, MustRecalcDetailWhatIfBuy, False)
                    estimate.EditingOptions.SetFlag(QDAPI.clEditingOptions.FL.WhatIfProductivity, MustRecalcDetailWhatIfProd, False)
                    estimate.Initialize(False)
                    If estimate.GanttFeature <> QDAPI.Estimate.EGantt.None Then
                        estimate.MustReFreshGantt = True
                    End If
                    ' The grid loses its reference, since the Gantt object it pointed to has just
                    ' been disposed.
                    frmestimate.GanttDataGrid1.GanttControl = Nothing
                ElseIf PlannerResources.Checked Then
                    ' Resources only: both Gantt1 objects must exist. Skills are cleared after
                    ' resources but loaded before them, and SaveGantt stores the result.
                    estimate.Gantt1.Resources.Clear()
                    estimate.Gantt1.Skills.Clear()
                    estimate.Gantt1.Skills.AddRangeCloned(SourceEstimate.Gantt1.Skills)
                    estimate.Gantt1.Resources.AddRangeCloned(SourceEstimate.Gantt1.Resources)
                    estimate.mustrecord = True
                    estimate.SaveGantt(False)
                End If
                If EntireOverheadWorkbook.Checked Then
                    ' The whole overhead blob is replaced and its sheets are read again. Without
                    ' the whole BoQ import, references from the overhead to the BoQ are removed.
                    ' MustResetEstimate triggers ConformOverheadSheetsToEstimate after commit.
                    SQLiteExecNonQuery("Insert Or Replace Into Environ (ProgressStatementItBelongs, ID, BinaryData) Select " & estimate.ProgressStatement & ",ID, BinaryData From SourceEstimate.Environ Where ID = '#OVERHEAD#' AND ProgressStatementItBelongs = " & SourceEstimate.ProgressStatement, cmd)
                    estimate.OpenAndReadOverheadSheets(True, 0)
                    estimate.ShowHideOverheadTaskRows(Nothing)
                    If Not WholeBOQ.Checked Then estimate.RemoveAllOverheadToBoQRefs()
                    MustUpdateOverhead = True
                    MustResetEstimate = True
                Else
                    ' Updates are suspended and the calculation mode is replaced while sheets are
                    ' copied. The saved mode and EndUpdate are applied in the Finally below.
                    Dim targetWBk As SpreadsheetGear.IWorkbook = estimate.GetOverheadWorkbook
                    targetWBk.WorkbookSet.BeginUpdate()
                    Dim calcMode As SpreadsheetGear.Calculation = targetWBk.WorkbookSet.Calculation
                    Dim wbkSourceCopyWithOriginalData As SpreadsheetGear.IWorkbook = Nothing
                    Try
                    targetWBk.WorkbookSet.Calculation = CType(0, SpreadsheetGear.Calculation)
                    Dim sourceWbk As SpreadsheetGear.IWorkbook = SourceEstimate.GetOverheadWorkbook
                    ' Naming the source workbook "Source" makes cross-workbook references
                    ' recognisable by the "[Source]" marker, which the shape loop below strips.
                    ' The name is set back to the target's before the cell recopy.
                    sourceWbk.FullName = "Source"
                    'create copies of the worksheets with localized names
                    LocalizeOverheadSheetNames(estimate, targetWBk)
                    LocalizeOverheadSheetNames(SourceEstimate, sourceWbk)
                    ' Snapshot of the target before any change. It is reopened as a workbook only
                    ' when an existing target sheet gets replaced, and then serves as the original
                    ' data for the comparisons.
                    Dim ms As Byte() = targetWBk.SaveToMemory(CType(0, SpreadsheetGear.FileFormat))
                    Dim newSheetsFormSource As List(Of SpreadsheetGear.IWorksheet)
                    Dim invalidrefCountCopied As Integer
                    Dim CellToCompareLinks As Dictionary(Of SpreadsheetGear.IRange, SpreadsheetGear.IWorksheet)
                    Dim CellsToPromptCheck As List(Of SpreadsheetGear.IRange)
                    Dim newSourceWb As List(Of SpreadsheetGear.IWorksheet)
                    Dim nameOfNewSheetsFormSource As List(Of String)
                    Dim nbOfRowsInSourceSheet As Integer
                    Dim nbOfRowsInTargetSheet As Integer

                    If OverheadCurrencies.Checked Then
                        Dim ws As SpreadsheetGear.IWorksheet = Nothing
                        Dim ws2 As SpreadsheetGear.IWorksheet = Nothing
                        Dim nbOfRowsInSource As Integer
                        Dim nbOfRowsInTarget As Integer
                        ' The currencies sheet is found by the text "CURRENCIES" in IV2. The loops
                        ' do not stop at a match, so the last matching sheet of each workbook is
                        ' used.
                        For Each ws1 As SpreadsheetGear.IWorksheet In sourceWbk.Worksheets
                            If ws1.Cells("IV2").Text = "CURRENCIES" Then
                                ws = ws1
                                nbOfRowsInSource = SourceEstimate.GetNbOfRows(ws1)
                            End If
                        Next
                        For Each ws1 As SpreadsheetGear.IWorksheet In targetWBk.Worksheets
                            If ws1.Cells("IV2").Text = "CURRENCIES" Then
                                ws2 = ws1
                                nbOfRowsInTarget = estimate.GetNbOfRows(ws1)
                            End If
                        Next
                        ' Nothing is copied unless both workbooks have a currencies sheet.
                        ' MustUpdateOverhead is raised anyway.
                        If ws Is Nothing = False And ws2 Is Nothing = False Then
                            If nbOfRowsInSource <> nbOfRowsInTarget Then
                                estimate.SetNbOfRows(ws2, nbOfRowsInSource)
                            End If
                        ws2.Unprotect("")
                        ' Indices are zero-based. With 5 source rows, row indices 11 to 15 are
                        ' copied in columns 0 to 1 and column 247, and F3 is copied as well.
                        ws.Cells(11, 0, 11 + nbOfRowsInSource - 1, 1).Copy(ws2.Cells(11, 0, 11 + nbOfRowsInSource - 1, 1), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                        ws.Cells(11, 247, 11 + nbOfRowsInSource - 1, 247).Copy(ws2.Cells(11, 247, 11 + nbOfRowsInSource - 1, 247), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                        ws.Cells("$F$3").Copy(ws2.Cells("$F$3"), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                        ws2.Protect("")
                        End If
                        MustUpdateOverhead = True
                    End If
                    newSheetsFormSource = New List(Of SpreadsheetGear.IWorksheet)
                    For Each cntr In PanelOverhead.Controls
                        If Strings.Left(cntr.name & Space(17), 17) = "OVERHEAD_XTENDED_" AndAlso cntr.checked = True Then
                            ' The overhead view is flagged as not initialized as soon as any
                            ' extended sheet is imported.
                            If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialized = False
                            Dim OverheadExtendedName As String = Mid(cntr.name, 18)
                            Dim wsTask As SpreadsheetGear.IWorksheet = Nothing
                            Dim wsSourceTask As SpreadsheetGear.IWorksheet = Nothing
                            ' Source sheets are matched by the name in IV4 and the type in IV2. A
                            ' "$" set of fields excludes "LIST BOX" in IV2 and "TEMPLATE" in IV3,
                            ' while a "#" list requires "LIST BOX". A "!" sheet is taken directly
                            ' by name.
                            For Each wk As SpreadsheetGear.IWorksheet In sourceWbk.Worksheets
                                If OverheadExtendedName.StartsWith("$") Then
                                    If (wk.Cells("IV4").Text <> OverheadExtendedName.Substring(1) OrElse
                                        wk.Cells("IV2").Text = "LIST BOX" OrElse wk.Cells("IV3").Text = "TEMPLATE") Then Continue For
                                    wsSourceTask = wk
                                    nbOfRowsInSourceSheet = SourceEstimate.GetNbOfRows(wk)
                                    Exit For
                                ElseIf OverheadExtendedName.StartsWith("#") Then
                                    If (wk.Cells("IV4").Text <> OverheadExtendedName.Substring(1) OrElse
                                        wk.Cells("IV2").Text <> "LIST BOX") Then Continue For
                                    wsSourceTask = wk
                                    nbOfRowsInSourceSheet = SourceEstimate.GetNbOfRows(wk)
                                    Exit For
                                ElseIf OverheadExtendedName.StartsWith("!") Then
                                    'actually the minutes lists are not shared between estimates so we copy here the whole list in the overhead workbook
                                    wsSourceTask = sourceWbk.Worksheets(OverheadExtendedName.Substring(1))
                                    Exit For
                                End If
                            Next
                            For Each wk As SpreadsheetGear.IWorksheet In targetWBk.Worksheets
                                If OverheadExtendedName.StartsWith("$") Then
                                    If (wk.Cells("IV4").Text <> OverheadExtendedName.Substring(1) OrElse
                                        wk.Cells("IV2").Text = "LIST BOX" OrElse wk.Cells("IV3").Text = "TEMPLATE") Then Continue For
                                    wsTask = wk
                                    nbOfRowsInTargetSheet = estimate.GetNbOfRows(wk)
                                    Exit For
                                ElseIf OverheadExtendedName.StartsWith("#") Then
                                    If (wk.Cells("IV4").Text <> OverheadExtendedName.Substring(1) OrElse
                                        wk.Cells("IV2").Text <> "LIST BOX") Then Continue For
                                    wsTask = wk
                                    nbOfRowsInTargetSheet = estimate.GetNbOfRows(wk)
                                    Exit For
                                ElseIf OverheadExtendedName.StartsWith("!") Then
                                    ' A "!" sheet is never matched in the target. wsTask stays
                                    ' Nothing, so the source sheet is always added or used to
                                    ' replace a same-named sheet.
                                    Exit For 'it means the worksheet wsSourceTask is unknown, and must be created and filled
                                End If
                            Next
                            ' Both sheets found: the target is resized to the source row count,
                            ' and the data rows are copied from row index 12 onward. Then row 0,
                            ' columns 245 to 252, is copied whatever the type.
                            If wsSourceTask Is Nothing = False AndAlso wsTask Is Nothing = False Then
                                If nbOfRowsInSourceSheet <> nbOfRowsInTargetSheet Then
                                    estimate.SetNbOfRows(wsTask, nbOfRowsInSourceSheet)
                                End If
                                wsTask.Unprotect("")
                                ' The source type picks the columns: 0 to 1 for MATERIAL,
                                ' TIMEFRAMEM and LIST BOX, 0 to 5 for WORKFORCE, 0 to 4 for
                                ' TIMEFRAMEW. When the target type differs, Exit Select skips the
                                ' data copy, but the row-0 copy below still runs.
                                Select Case wsSourceTask.Cells("IV2").Text
                                    Case "MATERIAL"
                                        If wsTask.Cells("IV2").Text <> "MATERIAL" Then Exit Select
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        'if it is a material then copy the formatting
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        wsTask.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                                        ' Outline levels are copied row by row. With 3 source
                                        ' rows, k runs over row indices 12, 13 and 14.
                                        For k As Integer = 12 To 12 + nbOfRowsInSourceSheet - 1
                                            wsTask.Cells(k, 0).EntireRow.OutlineLevel = wsSourceTask.Cells(k, 0).EntireRow.OutlineLevel
                                        Next
                                        ' Header cells are copied only for a Model profile or when
                                        ' the column profile marks the named column ("Defaults" or
                                        ' "UnitOfTheList") as editable. $IK$1 is copied only for a
                                        ' Model profile.
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "Defaults", "", "").Editable Then
                                            wsSourceTask.Cells("$E$3").MergeArea.Copy(wsTask.Cells("$E$3").MergeArea, CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        If frmestimate.clUserProfile.Model Then
                                            wsSourceTask.Cells("$IK$1").Copy(wsTask.Cells("$IK$1"), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        wsTask.WindowInfo.DisplayOutline = True
                                        ' Runs after the outline levels are set, so the
                                        ' nested-outline formulas follow the copied grouping.
                                        estimate.ImplementFormulasForNestedOutlines(wsTask)

                                    Case "TIMEFRAMEM"
                                        'cell type
                                        If wsTask.Cells("IV2").Text <> "TIMEFRAMEM" Then Exit Select
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        'if it is a material then copy the formatting
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        wsTask.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                                        For k As Integer = 12 To 12 + nbOfRowsInSourceSheet - 1
                                            wsTask.Cells(k, 0).EntireRow.OutlineLevel = wsSourceTask.Cells(k, 0).EntireRow.OutlineLevel
                                        Next
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "Defaults", "", "").Editable Then
                                            wsSourceTask.Cells("$J$3").MergeArea.Copy(wsTask.Cells("$J$3").MergeArea, CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        wsTask.WindowInfo.DisplayOutline = True
                                        estimate.ImplementFormulasForNestedOutlines(wsTask)

                                    Case "WORKFORCE"
                                        'cell type
                                        If wsTask.Cells("IV2").Text <> "WORKFORCE" Then Exit Select
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 5).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 5), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        'if it is a material then copy the formatting
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 5).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 5), CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        wsTask.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                                        For k As Integer = 12 To 12 + nbOfRowsInSourceSheet - 1
                                            wsTask.Cells(k, 0).EntireRow.OutlineLevel = wsSourceTask.Cells(k, 0).EntireRow.OutlineLevel
                                        Next
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "Defaults", "", "").Editable Then
                                            wsSourceTask.Cells("$E$3").MergeArea.Copy(wsTask.Cells("$E$3").MergeArea, CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "UnitOfTheList", "", "").Editable Then
                                            wsSourceTask.Cells("$I$3").Copy(wsTask.Cells("$I$3"), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        If frmestimate.clUserProfile.Model Then
                                            wsSourceTask.Cells("$IK$1").Copy(wsTask.Cells("$IK$1"), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        wsTask.WindowInfo.DisplayOutline = True
                                        estimate.ImplementFormulasForNestedOutlines(wsTask)

                                    Case "TIMEFRAMEW"
                                        If wsTask.Cells("IV2").Text <> "TIMEFRAMEW" Then Exit Select
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 4).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 4), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        'if it is a material then copy the formatting
                                        wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 4).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 4), CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        wsTask.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                                        For k As Integer = 12 To 12 + nbOfRowsInSourceSheet - 1
                                            wsTask.Cells(k, 0).EntireRow.OutlineLevel = wsSourceTask.Cells(k, 0).EntireRow.OutlineLevel
                                        Next
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "Defaults", "", "").Editable Then
                                            wsSourceTask.Cells("$E$3").MergeArea.Copy(wsTask.Cells("$E$3").MergeArea, CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        If frmestimate.clUserProfile.Model OrElse frmestimate.clUserProfile.GetColumnProfile("O", wsSourceTask.Cells("IV2").Text, wsSourceTask.Cells("IV4").Text, "", "UnitOfTheList", "", "").Editable Then
                                            wsSourceTask.Cells("$J$3").Copy(wsTask.Cells("$J$3"), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                        End If
                                        wsTask.WindowInfo.DisplayOutline = True
                                        estimate.ImplementFormulasForNestedOutlines(wsTask)

                                    Case "LIST BOX"
                                        If wsTask.Cells("IV2").Text = "LIST BOX" Then
                                            wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(8, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                            'if it is a material then copy the formatting
                                            wsSourceTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1).Copy(wsTask.Cells(12, 0, 12 + nbOfRowsInSourceSheet - 1, 1), CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                            wsTask.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                                            For k As Integer = 12 To 12 + nbOfRowsInSourceSheet - 1
                                                wsTask.Cells(k, 0).EntireRow.OutlineLevel = wsSourceTask.Cells(k, 0).EntireRow.OutlineLevel
                                            Next
                                            wsTask.WindowInfo.DisplayOutline = True
                                            estimate.ImplementFormulasForNestedOutlines(wsTask)
                                        End If
                                End Select
                                ' The plain Copy overload is used here for the cells in row 0,
                                ' columns 245 to 252.
                                wsSourceTask.Cells(0, 245, 0, 252).Copy(wsTask.Cells(0, 245, 0, 252))
                                wsTask.Protect("")
                                MustUpdateOverhead = True
                            ElseIf wsSourceTask Is Nothing = False AndAlso wsTask Is Nothing Then
                                'add a worksheet in the overhead workbook
                                wsTask = targetWBk.Worksheets(OverheadExtendedName.Substring(1))
                                Dim newWsTask As SpreadsheetGear.IWorksheet = Nothing
                                If wsTask Is Nothing = False Then
                                    ' The snapshot is opened once, on the first replacement, and
                                    ' from then on marks this run as one that replaced existing
                                    ' sheets.
                                    If wbkSourceCopyWithOriginalData Is Nothing Then wbkSourceCopyWithOriginalData = targetWBk.WorkbookSet.Workbooks.OpenFromMemory(ms)
                                    newWsTask = wsSourceTask.CopyAfter(wsTask)
                                    wsTask.Delete()
                                Else
                                    newWsTask = wsSourceTask.CopyAfter(targetWBk.Worksheets(targetWBk.Worksheets.Count - 1))
                                End If
                                ' The copy is given the source sheet's name explicitly so that
                                ' later lookups by name find it.
                                newWsTask.Name = wsSourceTask.Name
                                newSheetsFormSource.Add(newWsTask)
                                MustUpdateOverhead = True
                            End If
                        End If
                    Next
                    For Each wsTarget In newSheetsFormSource
                        wsTarget.Protect("")
                        wsTarget.Unprotect("")
                        ' In the shapes whose ControlFormat is read, "[Source]" is removed from
                        ' LinkedCell and ListFillRange. Reading either property can throw for some
                        ' shapes; the value then stays "" and nothing happens.
                        For Each shp As SpreadsheetGear.Shapes.IShape In wsTarget.Shapes
                            If shp.Type = CType(7, SpreadsheetGear.Shapes.ShapeType) Then
                                Dim shapeDeleted As Boolean = False
                                Dim linkedCell As String = ""
                                Try
                                    linkedCell = shp.ControlFormat.LinkedCell
                                Catch ex As Exception

                                End Try
                                If linkedCell.Contains("[Source]") Then
                                    linkedCell = linkedCell.Replace("[Source]", "")
                                    Try
                                        shp.ControlFormat.LinkedCell = linkedCell
                                    Catch ex As Exception
                                        ' When the corrected link is rejected, Yes deletes the
                                        ' shape and No cancels the whole import. The rollback
                                        ' reinitializes the overhead view, and Exit Sub still runs
                                        ' every enclosing Finally.
                                        If MsgBox(String.Format(My.Resources.Resources.LinkedCellDoesNotExist, shp.TopLeftCell.GetAddress(False, False, CType(1, SpreadsheetGear.ReferenceStyle), True, Nothing), linkedCell, vbCrLf), vbYesNo + vbQuestion, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                                            shp.Delete()
                                            shapeDeleted = True
                                        Else
                                            estimate.RollbackTransaction(True)
                                            If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialize(False)
                                            Exit Sub
                                        End If
                                    End Try
                                End If
                                If Not shapeDeleted Then
                                    Dim listFillRange As String = ""
                                    Try
                                        listFillRange = shp.ControlFormat.ListFillRange
                                    Catch ex As Exception

                                    End Try
                                    If listFillRange.Contains("[Source]") Then
                                        listFillRange = listFillRange.Replace("[Source]", "")
                                        Try
                                            shp.ControlFormat.ListFillRange = listFillRange
                                        Catch ex As Exception
                                            If MsgBox(String.Format(My.Resources.Resources.LinkedListDoesNotExist, shp.TopLeftCell.GetAddress(False, False, CType(1, SpreadsheetGear.ReferenceStyle), True, Nothing), listFillRange, vbCrLf), vbYesNo + vbQuestion, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                                                shp.Delete()
                                            Else
                                                estimate.RollbackTransaction(True)
                                                If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialize(False)
                                                Exit Sub
                                            End If
                                        End Try
                                    End If
                                End If
                            ElseIf shp.Type = CType(3, SpreadsheetGear.Shapes.ShapeType) Then
                                ' In chart shapes, each series whose Values is a string has
                                ' "[Source]" removed. Deleting the shape ends the series loop for
                                ' that chart.
                                For k As Integer = 0 To shp.Chart.SeriesCollection.Count - 1
                                    Dim serie As SpreadsheetGear.Charts.ISeries = shp.Chart.SeriesCollection(k)
                                    If TypeOf serie.Values Is String Then
                                        Dim serieValues As String = CStr(serie.Values)
                                        If serieValues.Contains("[Source]") Then
                                            serieValues = serieValues.Replace("[Source]", "")
                                            Try
                                                serie.Values = serieValues
                                            Catch ex As Exception
                                                If MsgBox(String.Format(My.Resources.Resources.LinkedDataSerieDoesNotExist, shp.TopLeftCell.GetAddress(False, False, CType(1, SpreadsheetGear.ReferenceStyle), True, Nothing), serieValues, vbCrLf), vbYesNo + vbQuestion, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                                                    shp.Delete()
                                                    Exit For
                                                End If
                                                estimate.RollbackTransaction(True)
                                                If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialize(False)
                                                Exit Sub
                                            End Try
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    ' The source takes the target's name back, so cells recopied from it no longer
                    ' carry the "[Source]" marker.
                    sourceWbk.FullName = targetWBk.FullName
                    For Each wsTarget In newSheetsFormSource
                        wsTarget.Protect("")
                        wsTarget.Unprotect("")
                        ' Each new sheet is emptied before its names are sorted out and its cells
                        ' are copied back from the source sheet.
                        wsTarget.Cells.Clear()
                        For Each nametarget As SpreadsheetGear.IName In wsTarget.Names
                            ' A sheet-scoped name that the source sheet lacks is removed. If it
                            ' referred to this sheet, it is re-added at workbook scope. Example:
                            ' "Prices!Rate" becomes workbook name "Rate", created or overwritten
                            ' with the same RefersTo.
                            If sourceWbk.Worksheets(wsTarget.Name).Names(nametarget.Name) Is Nothing Then 'name does not exist in source
                                If nametarget.RefersToRange Is Nothing = False AndAlso nametarget.RefersToRange.Worksheet Is wsTarget Then 'name existing on sheet in copy then needs to be moved to the saved workbook
                                    Dim tmpname As String = nametarget.Name.Substring(nametarget.Name.IndexOf("!") + 1)
                                    Dim refersTo As String = nametarget.RefersTo
                                    nametarget.Delete()
                                    If targetWBk.Names(tmpname) Is Nothing Then
                                        targetWBk.Names.Add(tmpname, refersTo)
                                    Else
                                        targetWBk.Names(tmpname).RefersTo = refersTo
                                    End If
                                Else
                                    nametarget.Delete()
                                End If
                            End If
                        Next
                        'copy source back to target initial state, so that formulas can take effect
                        sourceWbk.Worksheets(wsTarget.Name).Cells.Copy(wsTarget.Cells("A1"))

                    Next
                    'do we have a sheet which formula is changed or deleted?
                    targetWBk.WorkbookSet.Calculate()
                    invalidrefCountCopied = 0
                    CellToCompareLinks = New Dictionary(Of SpreadsheetGear.IRange, SpreadsheetGear.IWorksheet)
                    CellsToPromptCheck = New List(Of SpreadsheetGear.IRange)
                    newSourceWb = New List(Of SpreadsheetGear.IWorksheet)(newSheetsFormSource)
                    nameOfNewSheetsFormSource = New List(Of String)
                    ' After a replacement, every other target sheet is scanned as well, against
                    ' the snapshot. Despite its name, nameOfNewSheetsFormSource then holds the
                    ' names of those pre-existing sheets.
                    If wbkSourceCopyWithOriginalData IsNot Nothing Then
                        For Each sheet As SpreadsheetGear.IWorksheet In targetWBk.Worksheets
                            If newSourceWb.Contains(sheet) = False Then
                                newSourceWb.Add(sheet)
                                nameOfNewSheetsFormSource.Add(sheet.Name)
                            End If
                        Next
                    End If
                    For Each wsTarget In newSourceWb
                        Dim wsSource As SpreadsheetGear.IWorksheet
                        If newSheetsFormSource.Contains(wsTarget) Then
                            wsSource = sourceWbk.Worksheets(wsTarget.Name)
                        Else
                            wsSource = wbkSourceCopyWithOriginalData.Worksheets(wsTarget.Name)
                        End If
                        For Each cell As SpreadsheetGear.IRange In wsTarget.UsedRange.Cells
                            If cell.ValueType = SpreadsheetGear.ValueType.Error Then
                                ' A cell that is an error now, although its source counterpart is
                                ' not, and whose formula contains "REF!" counts as a broken
                                ' reference. In new sheets it is turned into text "[InvalidRef]"
                                ' plus the source formula, where the leading apostrophe stores it
                                ' as text. In other sheets it is queued for restoration.
                                If wsSource.Cells(cell.Address).ValueType <> SpreadsheetGear.ValueType.Error AndAlso cell.Formula.Contains("REF!") Then
                                    If wsTarget.ProtectContents Then wsTarget.Unprotect("")
                                    If newSheetsFormSource.Contains(wsTarget) Then
                                        cell.Value = "'[InvalidRef]" & wsSource.Cells(cell.Address).Formula
                                        invalidrefCountCopied += 1
                                    Else
                                        CellToCompareLinks.Add(cell, wsSource)
                                    End If
                                End If
                            Else 'cells with invalid references
                                ' A valid formula in a new sheet that mentions a pre-existing
                                ' sheet's name is queued for the check prompt. Example:
                                ' "=Labour!B4" with an existing sheet named "Labour".
                                If nameOfNewSheetsFormSource.Count > 0 AndAlso newSheetsFormSource.Contains(wsTarget) AndAlso cell.HasFormula Then
                                    For Each name As String In nameOfNewSheetsFormSource
                                        If cell.Formula.Contains(name) Then
                                            CellsToPromptCheck.Add(cell)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        wsTarget.Protect("")
                    Next
                    ' The dialog appears only when something was found. Cancel rolls back. Yes
                    ' restores the queued other-sheet cells from the snapshot, ignoring failures
                    ' cell by cell. No stores every queued formula as text prefixed with
                    ' "[CheckRef]".
                    If invalidrefCountCopied > 0 OrElse CellsToPromptCheck.Count > 0 OrElse CellToCompareLinks.Count > 0 Then
                        Dim ui As New frmPromptForUserSheets(invalidrefCountCopied, CellToCompareLinks.Count, CellsToPromptCheck.Count)
                        Dim answer As DialogResult = ui.ShowDialog
                        ui.Dispose()

                        Select Case answer
                            Case DialogResult.Cancel
                                estimate.RollbackTransaction(True)
                                If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialize(False)
                                Exit Sub
                            Case DialogResult.Yes
                                For Each cell In CellToCompareLinks.Keys
                                    Try
                                        Dim wsSource As SpreadsheetGear.IWorksheet = CellToCompareLinks(cell)
                                        cell.Worksheet.Unprotect("")
                                        cell.Formula = wsSource.Cells(cell.Address).Formula
                                        cell.Worksheet.Protect("")

                                    Catch ex As Exception

                                    End Try
                                Next
                            Case DialogResult.No
                                For Each cell In CellsToPromptCheck
                                    cell.Worksheet.Unprotect("")
                                    cell.Value = "'[CheckRef]" & cell.Formula
                                    cell.Worksheet.Protect("")
                                Next
                                For Each cell In CellToCompareLinks.Keys
                                    Dim wsSource As SpreadsheetGear.IWorksheet = CellToCompareLinks(cell)
                                    cell.Worksheet.Unprotect("")
                                    cell.Value = "'[CheckRef]" & wsSource.Cells(cell.Address).Formula
                                    cell.Worksheet.Protect("")
                                Next
                        End Select

                    End If
                    ' Closed here only on the normal path. The Finally closes the snapshot and
                    ' restores the saved calculation mode and EndUpdate on every path.
                    sourceWbk.Close()
                    Finally
                    If wbkSourceCopyWithOriginalData IsNot Nothing Then wbkSourceCopyWithOriginalData.Close()
                    targetWBk.WorkbookSet.Calculation = calcMode
                    targetWBk.WorkbookSet.EndUpdate()
                    End Try
                End If
                ' The VAT entries are copied from the source. Global options and the BoQ are
                ' reloaded after commit.
                If MiscellaneousVATRate.Checked Then
                    UpdateValue(SourceEstimate, "VATEnabled", False)
                    UpdateValue(SourceEstimate, "VATRate", False)
                    MustReinitGlobalOptions = True
                    MustReinitBoq = True
                End If
                If MiscellaneousGlobalVariables.Checked OrElse MiscellaneousGlobalVarsKeep.Checked Then
                    ' Only variables named like 'GLV_%' are touched. The keep option deletes only
                    ' the current ones the source also has, so the source wins for shared names
                    ' and other current ones survive. Otherwise every current one is deleted
                    ' before the source's are inserted.
                    Dim listOfcols As String = estimate.GetAllColumnsFromTable("GlobalVars", True)
                    If MiscellaneousGlobalVarsKeep.Checked Then
                        SQLiteExecNonQuery("Delete From GlobalVars Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND VarName IN (Select VarName From SourceEstimate.GlobalVars Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND VarName Like 'GLV_%')", cmd)
                    Else
                        SQLiteExecNonQuery("Delete From GlobalVars Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND VarName Like 'GLV_%'", cmd)
                    End If
                    SQLiteExecNonQuery("Insert Into GlobalVars (" & listOfcols & ") Select " & listOfcols & " From SourceEstimate.GlobalVars Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND VarName Like 'GLV_%'", cmd)
                    estimate.GlobalVarsChanged()
                    MustReinitializePlan = True
                End If
                ' The admin profile and the other profiles are replaced separately, each in both
                ' UserProfileNames and UserProfileCols, so either option can be imported without
                ' the other.
                If PermissionsAdmin.Checked Then
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("UserProfileNames", True)
                    SQLiteExecNonQuery("Delete From UserProfileNames Where ProfileID = 'Admin'", cmd)
                    SQLiteExecNonQuery("Insert Into UserProfileNames (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.UserProfileNames Where ProfileID = 'Admin'", cmd)
                    listOfColumns = estimate.GetAllColumnsFromTable("UserProfileCols", True)
                    SQLiteExecNonQuery("Delete From UserProfileCols Where ProfileID = 'Admin'", cmd)
                    SQLiteExecNonQuery("Insert Into UserProfileCols (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.UserProfileCols Where ProfileID = 'Admin'", cmd)
                End If
                If PermissionsOtherUsers.Checked Then
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("UserProfileNames", True)
                    SQLiteExecNonQuery("Delete From UserProfileNames Where ProfileID <> 'Admin'", cmd)
                    SQLiteExecNonQuery("Insert Into UserProfileNames (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.UserProfileNames Where ProfileID <> 'Admin'", cmd)
                    listOfColumns = estimate.GetAllColumnsFromTable("UserProfileCols", True)
                    SQLiteExecNonQuery("Delete From UserProfileCols Where ProfileID <> 'Admin'", cmd)
                    SQLiteExecNonQuery("Insert Into UserProfileCols (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.UserProfileCols Where ProfileID <> 'Admin'", cmd)
                End If
                If MiscellaneousMacros.Checked Then
                    ' Each macro group is selected by its Environ ID prefix. The current rows of
                    ' the group are deleted, and Insert Or Ignore adds the source's rows.
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("Environ", True)
                    SQLiteExecNonQuery("Delete From Environ Where ID Like '#MACRO#_#NORMAL#%'", cmd)
                    SQLiteExecNonQuery("Insert or Ignore Into Environ (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.Environ Where ID Like '#MACRO#_#NORMAL#%'", cmd)
                End If
                If MiscellaneousRequests.Checked Then
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("Environ", True)
                    SQLiteExecNonQuery("Delete From Environ Where ID Like '#MACRO#_#MINI#%'", cmd)
                    SQLiteExecNonQuery("Insert or Ignore Into Environ (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.Environ Where ID Like '#MACRO#_#MINI#%'", cmd)
                End If
                If MiscellaneousEventMacro.Checked Then
                    Dim listOfColumns As String = estimate.GetAllColumnsFromTable("Environ", True)
                    SQLiteExecNonQuery("Delete From Environ Where ID Like '#MACRO#_#EVENTS#%'", cmd)
                    SQLiteExecNonQuery("Insert or Ignore Into Environ (" & listOfColumns & ") Select " & listOfColumns & " From SourceEstimate.Environ Where ID Like '#MACRO#_#EVENTS#%'", cmd)
                End If
                ' Only reached when every checked group was copied without an exception or a
                ' cancel.
                estimate.CommitTransaction(True, False)
            Catch ex As Exception
                ' The overhead workbook edits are in memory, outside the database transaction, so
                ' the overhead view is reinitialized after the rollback.
                estimate.RollbackTransaction(True)
                If frmestimate.clOverhead IsNot Nothing Then frmestimate.clOverhead.Initialize(False)
                MyError(ex, True)
                Exit Sub
            Finally
                ' Detaches and closes the source on every exit of the transaction, Exit Sub
                ' included. SourceEstimate is then Nothing, so the outer Catch does not close it
                ' twice.
                If SourceEstimate IsNot Nothing Then
                    estimate.AttachEstimate(SourceEstimate.FullPathInCache, "SourceEstimate", False)
                    SourceEstimate.CloseEstimate()
                    SourceEstimate = Nothing
                End If
            End Try
            ' Post-commit refreshes run in a fixed order: overhead conformance, analysis, plan
            ' reinit, Gantt consistency, global options, then the WBS reindex or BoQ value
            ' adaptation.
            If MustResetEstimate Then
                estimate.ConformOverheadSheetsToEstimate()
            End If
            estimate.AnalyzeEstimate()
            If MustReinitializePlan Then
                estimate.Initialize(True)
            End If
            estimate.AdaptGanttConsistencyWithDelete(False, "", 0, 0)
            If MustReinitGlobalOptions Then
                frmestimate.InitializeGlobalOptions()
            End If
            If MustReconstructWBS Then
                frmestimate.Reindex(True)
            ElseIf MustReinitSpreadsheets Then
                frmestimate.clBoq.AdaptValues("")
            End If
            If MustUpdateOverhead Then
                frmestimate.clOverhead.OverheadIsPartiallyLoaded()
                ' The overhead is stored and its referenced areas checked. The global variables
                ' are then written, with a first argument of False only for a non-transparent
                ' child.
                estimate.OverheadVerifyAndStore(estimate.GetOverheadWorkbook, Nothing, False, False)
                estimate.OverheadVerifyReferencedAreas(True)
                If _fromNonTransparentChild Then
                    frmestimate.WriteGlobalVars(False, True)
                Else
                    frmestimate.WriteGlobalVars(True, True)
                End If

                estimate.MustReloadOverheadCosts = True
                ' The shared command runs again after the source was detached. Every minutes row
                ' that uses the variable OVH_Overhead is flagged for embedded recalculation.
                cmd.CommandText = "Update Minutes Set EmbeddedExcelNeedsCalc = 1 Where RowID IN (Select m.RowID from Minutes m Inner Join VarsUsage v ON m.RowID = v.IDInMinutes Where v.VarName = 'OVH_Overhead')"
                cmd.ExecuteNonQuery()
            End If
            If MustReinitBoq Then
                frmestimate.clBoq.ReInit()
            End If
            ' Each view is marked for initialization. The Gantt, WBS-minutes and planner views are
            ' marked only when they exist.
            frmestimate.clMinutes.MustInitialize()
            frmestimate.clNomen.MustInitialize()
            If frmestimate.clGantt IsNot Nothing Then frmestimate.clGantt.MustInitialize()
            If frmestimate.clWBSMinutes IsNot Nothing Then frmestimate.clWBSMinutes.MustInitialize()
            If frmestimate.clPlanner IsNot Nothing Then frmestimate.clPlanner.MustInitialize()
            frmestimate.RepaintCurrentView(True, True, True)


            Cursor = Cursors.Default
            Application.DoEvents()

            ' When shared-field formulas changed, mismatch checking is suppressed, and reindex
            ' plus compute run twice with any exception swallowed. The Finally lowers the flag
            ' again even if those calls throw.
            If ColDefAdapted Then
                estimate.doNotCheckForMismatch = True
                Try
                    Try
                        frmestimate.JustReindex()
                        frmestimate.ComputeAll(False, False, True, Nothing)
                        frmestimate.JustReindex()
                        frmestimate.ComputeAll(False, False, True, Nothing)
                    Catch
                    End Try
                Finally
                    estimate.doNotCheckForMismatch = False
                End Try
            ElseIf Not frmestimate.isChildInAjustableTransparencyAndNeedsSettings Then
                frmestimate.ComputeAllIfNeeded()

            End If
            ' A child that still needs its settings is marked as loaded only when the entire
            ' overhead workbook was imported.
            If frmestimate.isChildInAjustableTransparencyAndNeedsSettings AndAlso EntireOverheadWorkbook.Checked Then
                frmestimate.flagSettingsAsLoadedInNonTransparentChild()
            End If
            ' Success is recorded and the form closed only here. Every earlier Exit Try, Return or
            ' Exit Sub leaves the dialog open.
            Me._LoadSettingsSucceeded = True
            Me.Close()

        Catch ex As Exception
            MyError(ex, True)
            ' Closes a source opened before the inner Try when a later step threw, for example
            ' during the profile checks or the attach. After the inner Finally, SourceEstimate is
            ' already Nothing.
            If SourceEstimate IsNot Nothing Then
                SourceEstimate.CloseEstimate()
                SourceEstimate = Nothing
            End If
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
End Namespace
