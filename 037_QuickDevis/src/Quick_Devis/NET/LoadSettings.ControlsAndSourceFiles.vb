' Backs the dialog that imports settings from other estimate files. The user adds or removes
' source files in ListBox1. ReadDataFromSource opens the chosen source through QDAPI and fills the
' SetOfFieldsInSource and SetOfFields dictionaries from its column definitions and overhead
' worksheets. It then calls DisableEnableControls with that source, records its Gantt feature,
' closes it and rebuilds the overhead checkboxes. If the read fails, PostReadSourceMessage offers
' to drop the entry through RemoveFromList. UpdateValue and UpdateText copy single information
' entries from a source into the current estimate, falling back to the global defaults.
Imports Ixdaza.CommonApi
Imports LorsaTro.Data
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class LoadSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets every import checkbox in three steps. In the child mode it first forces a fixed
    ''' selection. It then derives Enabled from the user profile rights and, when a source is
    ''' passed, from that source's features. Finally it either locks most boxes (child mode) or
    ''' unchecks any box that ended up disabled. With sourceEstimate Nothing, only the profile
    ''' rights decide.
    ''' </summary>
    Private Sub DisableEnableControls(Optional sourceEstimate As QDAPI.Estimate = Nothing)
        ' These checked states are set before Enabled is computed, so the last step below can
        ' still clear some of them in the normal mode; in child mode they stay as forced.
        If _fromNonTransparentChild Then
            WBSColumnLayout.Checked = True
            WBSListOfUsers.Checked = True
            WBSFontsByLevels.Checked = True
            WBSDefGeneralFonts.Checked = True
            WBSTasksAndStructure.Checked = False
            WBSRoundingsSP.Checked = True
            WholeBOQ.Checked = False
            MinutesColumnLayout.Checked = True
            MinutesBottomPanel.Checked = True
            MinutesHeaderRows.Checked = True
            MinutesRoundingsSP.Checked = True
            MinutesContents.Checked = False
            NomenclaturesColumnLayout.Checked = True
            NomenclaturesBottomPanel.Checked = True
            NomenclaturesHeaderRows.Checked = True
            NomenclaturesSortSettings.Checked = True
            PlannerData.Checked = False
            PlannerResources.Checked = False
            EntireOverheadWorkbook.Checked = True
            OverheadCurrencies.Checked = True
            MiscellaneousVATRate.Checked = True
            MiscellaneousGlobalVariables.Checked = True
            MiscellaneousGlobalVarsKeep.Checked = False
            PermissionsAdmin.Checked = True
            PermissionsOtherUsers.Checked = True
            MiscellaneousMacros.Checked = True
            MiscellaneousRequests.Checked = True
            MiscellaneousEventMacro.Checked = True
        End If
        WBSColumnLayout.Enabled = frmestimate.clUserProfile.Model
        WBSListOfUsers.Enabled = frmestimate.clUserProfile.Sharing
        WBSFontsByLevels.Enabled = frmestimate.clUserProfile.GetTabProfile("B").Formatting
        WBSDefGeneralFonts.Enabled = frmestimate.clUserProfile.GetTabProfile("B").Formatting
        ' Tasks-and-structure and minutes contents both need row rights on the "B" and the "M" tab
        ' profiles together.
        WBSTasksAndStructure.Enabled = frmestimate.clUserProfile.GetTabProfile("B").RowsAllowed AndAlso frmestimate.clUserProfile.GetTabProfile("M").RowsAllowed
        WBSRoundingsSP.Enabled = frmestimate.clUserProfile.Model
        ' The whole BoQ needs edit rights on the "C" sheet profile plus a source that has the WBS
        ' feature; with no source, the edit right alone decides.
        WholeBOQ.Enabled = frmestimate.clUserProfile.GetSheetProfile("C", "C", "", "", False).EditAllowed And (sourceEstimate Is Nothing OrElse sourceEstimate.WBSFeature)
        MinutesColumnLayout.Enabled = frmestimate.clUserProfile.Model
        MinutesBottomPanel.Enabled = frmestimate.clUserProfile.Model
        MinutesHeaderRows.Enabled = frmestimate.clUserProfile.Model
        MinutesRoundingsSP.Enabled = frmestimate.clUserProfile.Model
        MinutesContents.Enabled = frmestimate.clUserProfile.GetTabProfile("B").RowsAllowed AndAlso frmestimate.clUserProfile.GetTabProfile("M").RowsAllowed
        NomenclaturesColumnLayout.Enabled = frmestimate.clUserProfile.Model
        NomenclaturesBottomPanel.Enabled = frmestimate.clUserProfile.Model
        NomenclaturesHeaderRows.Enabled = frmestimate.clUserProfile.Model
        NomenclaturesSortSettings.Enabled = frmestimate.clUserProfile.GetTabProfile("N").Visible
        ' Both planner boxes need edit rights on the "P" sheet and a source whose Gantt feature is
        ' anything other than NoGantt.
        PlannerData.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).EditAllowed And (sourceEstimate Is Nothing OrElse sourceEstimate.GanttFeature <> QDAPI.Estimate.EGantt.NoGantt)
        PlannerResources.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).EditAllowed And (sourceEstimate Is Nothing OrElse sourceEstimate.GanttFeature <> QDAPI.Estimate.EGantt.NoGantt)
        EntireOverheadWorkbook.Enabled = frmestimate.clUserProfile.Model
        OverheadCurrencies.Enabled = frmestimate.clUserProfile.Model
        MiscellaneousVATRate.Enabled = frmestimate.clUserProfile.GetTabProfile("B").Editable
        MiscellaneousGlobalVariables.Enabled = frmestimate.clUserProfile.GlobalVars
        MiscellaneousGlobalVarsKeep.Enabled = frmestimate.clUserProfile.GlobalVars
        PermissionsAdmin.Enabled = frmestimate.clUserProfile.Admin
        PermissionsOtherUsers.Enabled = frmestimate.clUserProfile.Permissions
        ' The macros box stays usable if the user may run, edit or use Excel macros; it is
        ' disabled only when all three rights are missing.
        If Not frmestimate.clUserProfile.RunMacros AndAlso Not frmestimate.clUserProfile.EditMacros AndAlso Not frmestimate.clUserProfile.ExcelMacros Then
            MiscellaneousMacros.Enabled = False
        Else
            MiscellaneousMacros.Enabled = True
        End If

        If Not frmestimate.clUserProfile.RunRequests AndAlso Not frmestimate.clUserProfile.EditRequests Then
            MiscellaneousRequests.Enabled = False
        Else
            MiscellaneousRequests.Enabled = True
        End If

        MiscellaneousEventMacro.Enabled = frmestimate.clUserProfile.EditEvents
        ' In child mode, most boxes are locked in their forced state. WBSFontsByLevels,
        ' WBSDefGeneralFonts, WBSRoundingsSP, WholeBOQ, MinutesRoundingsSP, the two planner boxes
        ' and MiscellaneousVATRate keep their profile-driven Enabled value.
        If _fromNonTransparentChild Then
            PermissionsAdmin.Checked = True
            PermissionsOtherUsers.Checked = True
            WBSColumnLayout.Enabled = False
            WBSListOfUsers.Enabled = False
            WBSTasksAndStructure.Enabled = False
            MinutesColumnLayout.Enabled = False
            MinutesBottomPanel.Enabled = False
            MinutesHeaderRows.Enabled = False
            MinutesContents.Enabled = False
            NomenclaturesColumnLayout.Enabled = False
            NomenclaturesBottomPanel.Enabled = False
            NomenclaturesHeaderRows.Enabled = False
            NomenclaturesSortSettings.Enabled = False
            EntireOverheadWorkbook.Enabled = False
            OverheadCurrencies.Enabled = False
            MiscellaneousGlobalVariables.Enabled = False
            MiscellaneousGlobalVarsKeep.Enabled = False
            PermissionsAdmin.Enabled = False
            PermissionsOtherUsers.Enabled = False
            MiscellaneousMacros.Enabled = False
            MiscellaneousRequests.Enabled = False
            MiscellaneousEventMacro.Enabled = False
        Else
            ' Outside child mode, a box the user has no right to change is also unchecked, so a
            ' forbidden category can never stay selected for import.
            If Not WBSColumnLayout.Enabled Then WBSColumnLayout.Checked = False
            If Not WBSListOfUsers.Enabled Then WBSListOfUsers.Checked = False
            If Not WBSFontsByLevels.Enabled Then WBSFontsByLevels.Checked = False
            If Not WBSDefGeneralFonts.Enabled Then WBSDefGeneralFonts.Checked = False
            If Not WBSTasksAndStructure.Enabled Then WBSTasksAndStructure.Checked = False
            If Not WBSRoundingsSP.Enabled Then WBSRoundingsSP.Checked = False
            If Not WholeBOQ.Enabled Then WholeBOQ.Checked = False
            If Not MinutesColumnLayout.Enabled Then MinutesColumnLayout.Checked = False
            If Not MinutesBottomPanel.Enabled Then MinutesBottomPanel.Checked = False
            If Not MinutesHeaderRows.Enabled Then MinutesHeaderRows.Checked = False
            If Not MinutesRoundingsSP.Enabled Then MinutesRoundingsSP.Checked = False
            If Not MinutesContents.Enabled Then MinutesContents.Checked = False
            If Not NomenclaturesColumnLayout.Enabled Then NomenclaturesColumnLayout.Checked = False
            If Not NomenclaturesBottomPanel.Enabled Then NomenclaturesBottomPanel.Checked = False
            If Not NomenclaturesHeaderRows.Enabled Then NomenclaturesHeaderRows.Checked = False
            If Not NomenclaturesSortSettings.Enabled Then NomenclaturesSortSettings.Checked = False
            If Not PlannerData.Enabled Then PlannerData.Checked = False
            If Not PlannerResources.Enabled Then PlannerResources.Checked = False
            If Not EntireOverheadWorkbook.Enabled Then EntireOverheadWorkbook.Checked = False
            If Not OverheadCurrencies.Enabled Then OverheadCurrencies.Checked = False
            If Not MiscellaneousVATRate.Enabled Then MiscellaneousVATRate.Checked = False
            If Not MiscellaneousGlobalVariables.Enabled Then MiscellaneousGlobalVariables.Checked = False
            If Not MiscellaneousGlobalVarsKeep.Enabled Then MiscellaneousGlobalVarsKeep.Checked = False
            If Not PermissionsAdmin.Enabled Then PermissionsAdmin.Checked = False
            If Not PermissionsOtherUsers.Enabled Then PermissionsOtherUsers.Checked = False
            If Not MiscellaneousMacros.Enabled Then MiscellaneousMacros.Checked = False
            If Not MiscellaneousRequests.Enabled Then MiscellaneousRequests.Checked = False
            If Not MiscellaneousEventMacro.Enabled Then MiscellaneousEventMacro.Checked = False

        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and is opened and scanned without an exception. Every
    ''' failure shows PostReadSourceMessage and returns False. The list and navigation are hidden or
    ''' disabled during the read, and DoEvents repaints the wait message before the potentially slow
    ''' open.
    ''' </summary>
    Private Function ReadDataFromSource(FullPathToSource As String) As Boolean
        If System.IO.File.Exists(FullPathToSource) Then
            ListBox1.Visible = False
            WaitMessage.Visible = True
            AddFile.Visible = False
            RemoveFile.Visible = False
            NavigationBar.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Dim SourceEstimate As QDAPI.Estimate = Nothing
            Try
                ' Reset first, so a failed read leaves NoGantt rather than the previous source's
                ' value.
                _ganttInSourceSelected = QDAPI.Estimate.EGantt.NoGantt
                ' A read-only source is opened with DoNotUpgradeEstimate raised so the handler
                ' does not upgrade it. The flag is lowered again in Finally on every path.
                If QDAPI.Common.IsReadonly(FullPathToSource) Then
                    frmestimate.EstimateHandler.DoNotUpgradeEstimate = True
                    SourceEstimate = estimate.MyAPI.OpenEstimate(FullPathToSource, True,
                                                        "")
                    StoredPassword = SourceEstimate.PassWord
                Else
                    SourceEstimate = estimate.MyAPI.OpenEstimate(FullPathToSource, 1, False, 0, "", "", False)
                    StoredPassword = SourceEstimate.PassWord
                End If

                ' Each column definer falls into at most one of two cases. Columns belonging to a
                ' set of fields are keyed "$" plus the set. List-box columns (ListBox of 2 or
                ' more) that are not shared are keyed "#" plus the column id. When keys repeat,
                ' the first entry wins.
                Dim ColumnDefinerMap = SourceEstimate.GetColumnDefinitionMap(CType(-1, QDAPI.Estimate.View), False, "")
                ' Both dictionaries are recreated on every read, so nothing from a previously read
                ' source survives.
                SetOfFieldsInSource = New Dictionary(Of String, String)
                SetOfFields = New Dictionary(Of String, String)
                For Each cc As QDAPI.ColumnDefiner In ColumnDefinerMap.Values
                    If cc.SetOfFields <> "" Then
                        Dim key As String = "$" & cc.SetOfFields
                        If Not SetOfFieldsInSource.ContainsKey(key) Then
                            SetOfFieldsInSource.Add(key, cc.SetOfFieldNameL)
                        End If
                    ElseIf cc.ListBox >= 2 And cc.SharedField = 0 Then
                        Dim parentName As String = cc.ParentNameL
                        If parentName <> "" Then
                            ' Example: parent "Cost" with shown name "Unit" gives "Cost_Unit";
                            ' with an empty parent the value is just "Unit".
                            parentName = parentName & "_" & cc.ShownFieldNameL
                        Else
                            parentName = cc.ShownFieldNameL
                        End If
                        Dim key As String = "#" & cc.ColumnId
                        If Not SetOfFieldsInSource.ContainsKey(key) Then
                            SetOfFieldsInSource.Add(key, parentName)
                        End If
                    End If
                Next
                Dim sourceWorkbook = SourceEstimate.GetOverheadWorkbook
                Dim myItemWorkbook = estimate.GetOverheadWorkbook
                ' A source user sheet is offered under key "!" plus its name only when the current
                ' estimate has no sheet of that name or its sheet is also a user sheet. This keeps
                ' a source sheet from clashing with a built-in sheet of the same name.
                For Each ws As SpreadsheetGear.IWorksheet In sourceWorkbook.Worksheets
                    If QDAPI.Estimate.IsUserSheet(ws) Then
                        Dim ws2 = myItemWorkbook.Worksheets(ws.Name)
                        If ws2 Is Nothing OrElse QDAPI.Estimate.IsUserSheet(ws2) Then
                            Dim key As String = "!" & ws.Name
                            If Not SetOfFieldsInSource.ContainsKey(key) Then
                                SetOfFieldsInSource.Add(key, ws.Name)
                            End If
                        End If
                    End If
                    ' Non-template sheets marked MATERIAL, WORKFORCE, TIMEFRAMEM or TIMEFRAMEW in
                    ' IV2 are mapped from their IV4 text to that kind. Add throws on a repeated
                    ' IV4 value, and the generic Catch then makes the whole read return False.
                    If ws.Cells("IV3").Text <> "TEMPLATE" Then
                        Select Case ws.Cells("IV2").Text
                            Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                                SetOfFields.Add(ws.Cells("IV4").Text, ws.Cells("IV2").Text)
                        End Select

                    End If
                Next
                ' Enable states must be computed while the source is still open, because they read
                ' its WBS and Gantt features.
                DisableEnableControls(SourceEstimate)
                _ganttInSourceSelected = SourceEstimate.GanttFeature

                ' Setting the reference to Nothing stops Finally from closing the same estimate a
                ' second time.
                SourceEstimate.CloseEstimate()
                SourceEstimate = Nothing

                ' Runs only after the dictionaries are filled and the source is closed.
                CreateProperCheckBoxesInOverhead()
                Return True
            Catch ex As QDAPI.QDAPIException
                ' When a read-only open raises error 30111, no message is shown, but the read
                ' still counts as failed.
                If Not frmestimate.EstimateHandler.DoNotUpgradeEstimate OrElse Not ex.ContainsErrorNumber(30111) Then
                    PostReadSourceMessage(FullPathToSource, ex.Message)
                End If
                Return False
            Catch ex As Exception
                PostReadSourceMessage(FullPathToSource, ex.Message)
                Return False
            Finally
                ' Closes a source left open by an exception and restores the UI and cursor,
                ' whatever the outcome.
                If SourceEstimate IsNot Nothing Then SourceEstimate.CloseEstimate()
                frmestimate.EstimateHandler.DoNotUpgradeEstimate = False
                WaitMessage.Visible = False
                ListBox1.Visible = True
                AddFile.Visible = True
                RemoveFile.Visible = True
                NavigationBar.Enabled = True
                Me.Cursor = Cursors.Default
                Application.DoEvents()
            End Try
        Else
            ' A missing file gets the same remove-from-list prompt, using the file-does-not-exist
            ' text as the reason.
            PostReadSourceMessage(FullPathToSource, My.Resources.Resources.FileDoesNotExist)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the path and the error separated by two blank lines, with No as the default button.
    ''' Answering Yes removes the currently selected list entry, so it relies on the failing source
    ''' being the selected one.
    ''' </summary>
    Private Sub PostReadSourceMessage(FullPathToSouce As String, Message As String)
        If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.DoYouWishToRemoveTheSourceFromTheList, FullPathToSouce,
                                             vbCrLf & vbCrLf, Message), vbYesNo + vbCritical + vbQuestion,
                               My.Resources.Resources.CannotReadFromSource,
                               MsgBoxResult.No) = MsgBoxResult.Yes Then
            RemoveFromList()
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Disposing closes the dialog directly.
        Me.Dispose()
    End Sub


    ''' <summary>
    ''' Lets the user pick an estimate file, opened through a filtered dialog that requires the file
    ''' to exist. A path already in the list, compared case-insensitively with the real path stored
    ''' in each item, is just selected again instead of being added twice.
    ''' </summary>
    Private Sub AddFile_Click(sender As Object, e As EventArgs) Handles AddFile.Click
        Using browse As New OpenFileDialog()
        browse.Title = My.Resources.Resources.MDI_OpenEstimate
        browse.Filter = My.Resources.Resources.EstimateSettings_Dlg_Filter1

        'limit the extensions
        browse.CheckFileExists = True
        Dim FullPathToSource As String = ""
        If browse.ShowDialog() = DialogResult.OK Then
            FullPathToSource = browse.FileName
            Dim LocateIndex As Boolean = False
            For iIndex As Integer = 0 To ListBox1.Items.Count - 1
                If String.Compare(FullPathToSource, GetTrueFilePathFromItem(ListBox1.Items.Item(iIndex).ToString), True) = 0 Then
                    'we found it, do not add it again
                    ListBox1.SelectedIndex = iIndex
                    LocateIndex = True
                    Exit For
                End If
            Next

            If LocateIndex = False Then 'the file was not found
                ' Each item holds the width-fitted display text, 500 spaces, a "|" and the full
                ' path. The padding pushes the real path out of view, while
                ' GetTrueFilePathFromItem can still recover it for comparisons and removal.
                Dim lBox As Integer = ListBox1.Items.Add(FitInCrontrolWith(FullPathToSource, ListBox1) & Space(500) & "|" & FullPathToSource)
                ' Default checkbox states are applied before the new item becomes the selection.
                SetDefaultCheckBoxes()
                ListBox1.SelectedIndex = lBox
            End If
        End If
        End Using
    End Sub


    Private Sub RemoveFile_Click(sender As Object, e As EventArgs) Handles RemoveFile.Click
        RemoveFromList()
    End Sub


    ''' <summary>
    ''' Removes the selected source from the user profile as well as from the list; does nothing
    ''' when no item is selected.
    ''' </summary>
    Private Sub RemoveFromList()
        If (ListBox1.SelectedIndex >= 0) Then
            RemoveFromUserProfile(GetTrueFilePathFromItem(ListBox1.SelectedItem.ToString))
            ListBox1.Items.Remove(ListBox1.SelectedItem)
        End If
    End Sub


    Private Sub EntireOverheadWorkbook_CheckedChanged(sender As Object, e As EventArgs) Handles EntireOverheadWorkbook.CheckedChanged
        CheckedChangedForEntireOverheadWorkbook()
    End Sub

    ''' <summary>
    ''' Checking the entire workbook checks and locks every other CheckBox in PanelOverhead.
    ''' Unchecking it clears them all and re-enables them, except OverheadCurrencies, which follows
    ''' CurrenciesEnabled. Controls are matched by exact type name "CheckBox" and handled late-bound
    ''' as Object, and the box's own name is compared case-insensitively.
    ''' </summary>
    Private Sub CheckedChangedForEntireOverheadWorkbook()
        If EntireOverheadWorkbook.Checked Then
            For Each ctr As Object In PanelOverhead.Controls
                If ctr.name.ToString.ToUpper <> "EntireOverheadWorkbook".ToUpper AndAlso ctr.GetType.Name = "CheckBox" Then
                    ctr.checked = True
                    ctr.enabled = False
                End If
            Next
        Else
            For Each ctr As Object In PanelOverhead.Controls
                If ctr.name.ToString.ToUpper <> "EntireOverheadWorkbook".ToUpper AndAlso ctr.GetType.Name = "CheckBox" Then
                    ctr.checked = False
                    If ctr.name.ToString = "OverheadCurrencies" Then
                        ctr.enabled = CurrenciesEnabled()
                    Else
                        ctr.enabled = True
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Model users can always import currencies; others need the currencies overhead sheet to be
    ''' editable in their profile.
    ''' </summary>
    Private Function CurrenciesEnabled() As Boolean
        If frmestimate.clUserProfile.Model Then
            Return True
        Else
            Return frmestimate.clUserProfile.GetSheetProfile("O", "CURRENCIES", "", "NATIVE", True).Editable
        End If
    End Function

    ''' <summary>
    ''' Reads the font image text for added rows ("BoQFontsRows") or for the BoQ ("BoQFonts"). Any
    ''' read error is ignored and the text keeps its initial value. Returns Nothing when the
    ''' converted byte array is empty, otherwise the decoded task image.
    ''' </summary>
    Private Function GetFontImage(estimate As QDAPI.Estimate, ForAddedRows As Boolean) As Ixdaza.CommonApi.BlobManagement.BoQTaskImage
        Dim BoQFontImage = ""
        Try
            If ForAddedRows Then
                BoQFontImage = estimate.GetInformationText("BoQFontsRows")
            Else
                BoQFontImage = estimate.GetInformationText("BoQFonts")
            End If

        Catch ex As Exception
        End Try
        Dim ImagetoUpdate As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = Nothing
        Dim byteToStore As Byte() = QDAPI.BlobManager.StrToByteArray(BoQFontImage)
        If byteToStore.Length > 0 Then ImagetoUpdate = QDAPI.BlobManager.GetBoqTaskImage(byteToStore)
        Return ImagetoUpdate
    End Function

    ''' <summary>
    ''' Copies one numeric information entry into the current estimate under the upper-cased label,
    ''' which is also the form used to look up the defaults. If the source read throws, it uses the
    ''' global default value; if there is no default either, the target is left unchanged.
    ''' </summary>
    Private Sub UpdateValue(SourceEstimate As QDAPI.Estimate, Label As String, UseProfile As Boolean)
        Dim val As Double = 0.0
        Try
            val = SourceEstimate.GetInformationValue(UCase(Label), UseProfile)
        Catch ex As Exception
            If frmestimate.DefaultGlobalOptionValues.ContainsKey(UCase(Label)) Then
                val = frmestimate.DefaultGlobalOptionValues.Item(UCase(Label))
            Else
                Exit Sub
            End If
        End Try
        estimate.SetInformation(UCase(Label), val, "", UseProfile, True)
    End Sub

    ''' <summary>
    ''' Same as UpdateValue for text entries; the numeric argument is passed as 0 because only the
    ''' text is being set.
    ''' </summary>
    Private Sub UpdateText(SourceEstimate As QDAPI.Estimate, Label As String, UseProfile As Boolean)
        Dim val As String = ""
        Try
            val = SourceEstimate.GetInformationText(UCase(Label), UseProfile)
        Catch ex As Exception
            If frmestimate.DefaultGlobalOptionText.ContainsKey(UCase(Label)) Then
                val = frmestimate.DefaultGlobalOptionText.Item(UCase(Label))
            Else
                Exit Sub
            End If
        End Try
        estimate.SetInformation(UCase(Label), 0, val, UseProfile, True)
    End Sub


End Class
End Namespace
