' Lets the user edit application-wide settings and, when an estimate window is open, the options
' of that estimate, then applies only what changed. Load fills the controls from the settings and
' the estimate and keeps a snapshot of the old values in the Old* fields. The handlers keep the
' check lists, rounding combos and tax label consistent while the user edits, guarded by the Busy
' and AdaptControlsBusy flags. OK validates the input, compares each edited value with its
' snapshot, calls the matching create, remove or set methods, and then either closes the estimate
' window or recomputes it before saving the settings.
Imports System.ComponentModel
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class frmOptions

#Region "Declarations"

    ''' <summary>
    ''' Application object that supplies MainSettings, CommonSettings and the main form version, and
    ''' performs the final SaveQDVSettings call.
    ''' </summary>
    Dim myAPI As QDAPI.Common
    ''' <summary>
    ''' Estimate window the options apply to; when Nothing, Load disables every estimate-related
    ''' group and OK skips the whole estimate block.
    ''' </summary>
    Dim frmEstimate As frmEstimate = Nothing

    ' @@Temp
    Dim estimate As QDAPI.Estimate = Nothing

    ''' <summary>
    ''' Index of the tab to select on Load; it is applied only when it is lower than the tab count.
    ''' </summary>
    Public TabToShow As Integer = 0
    ''' <summary>
    ''' Colors picked in the color dialogs. They stay Nothing (an empty Color) until the user
    ''' confirms a dialog, and OK writes a color back only when it is no longer Nothing.
    ''' </summary>
    Dim ColorPrice As System.Drawing.Color = Nothing, ColorHeader As System.Drawing.Color = Nothing
    ''' <summary>
    ''' Re-entrancy guard. It is True during Load and while an ItemCheck handler runs, so check-list
    ''' cascades and the call-off-contract message do not fire while the code itself sets checks.
    ''' </summary>
    Dim Busy As Boolean = False

    ''' <summary>
    ''' OldRoundings is the rounding state read on Load; NewRoundings is the working copy edited by
    ''' the rounding combos. OK compares the two field by field to decide whether SetRoundingLevels
    ''' is needed.
    ''' </summary>
    Dim OldRoundings, NewRoundings As QDAPI.Estimate.RoundingsStruc

    ''' <summary>
    ''' The Old* fields are the snapshot taken on Load. OK applies a feature change only when the
    ''' control value differs from its snapshot, so an unchanged option never re-creates or removes
    ''' anything.
    ''' </summary>
    Dim OldVatRate As Double = 21
    Dim OldVatEnabled As Boolean = False
    Dim OldTaxLabel As String = My.Resources.BoQXLS_VAT
    Dim OldFreeArea As Integer = 0 ' Obsolete !!!!
    Dim OldDataBaseOfEstimate As Boolean = False
    Dim OldGanttFeature As QDAPI.Estimate.EGantt = QDAPI.Estimate.EGantt.Nogantt
    Dim OldWBSFeature As Boolean = False
    Dim OldHat As Boolean = False
    Dim OldWBSSheet As Boolean = False
    Dim OldPlannerAsWBS As Boolean = False
    Dim OldHammockTasksAllowed As Boolean = False
    Dim OldBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks As Boolean = False
    Dim OldCocMode As QDAPI.Estimate.IdiqModeKind = QDAPI.Estimate.IdiqModeKind.None
    Dim OldShowListOfReferences As Boolean = False
    Dim OldShowListOfReferencesWithCheck As Boolean = False
    Dim OldShowListOfDescriptions As Boolean = False

    ''' <summary>
    ''' Maps each calculation flag shown in lbProgramming to its item index. Some flags are skipped
    ''' on Load, so an item's position in the list is not the flag value and every lookup must go
    ''' through this dictionary.
    ''' </summary>
    Dim ProgrammingDir As Dictionary(Of QDAPI.clCalculationFlags.FL, Integer)

    ''' <summary>
    ''' While True, the rounding combo and chkBoQIsEqual handlers do nothing. This lets
    ''' AdaptControls set SelectedIndex and Checked without each change calling back into
    ''' AdaptControls.
    ''' </summary>
    Dim AdaptControlsBusy As Boolean = False


#End Region

    ''' <summary>
    ''' Opens the folder browser on the current text of txtDirEstimates and copies the chosen path
    ''' back only when the dialog returns OK; nothing is saved until OK on this form.
    ''' </summary>
    Private Sub btnDirEstimates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDirEstimates.Click
        '
        ' Get the selected path from the folder browser dialog control.
        '
        FolderBrowserDialog1.SelectedPath = Me.txtDirEstimates.Text
        ' Cancelling the dialog leaves the text box unchanged.
        If (FolderBrowserDialog1.ShowDialog() = DialogResult.OK) Then
            Me.txtDirEstimates.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the estimate window after a change that alters the values shown. OK calls it after
    ''' rounding, Gantt, compatibility display flag and list-editing flag changes.
    ''' </summary>
    Private Sub AdaptViews()
        frmEstimate.clBoq.AdaptValues("")
        frmEstimate.RepaintCurrentView(False, True, True)
    End Sub

    ''' <summary>
    ''' Commits the form. Application-wide settings are always written, the estimate options only
    ''' when an estimate window is open, and then the settings are saved and the form closed. Any
    ''' change that sets ProgrammingChanged makes the estimate window close instead of
    ''' recalculating.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

        ' OrElse stops at the first failing test, so CInt never runs on non-numeric text. Only 10
        ' to 120 inclusive passes: "5" and "121" are rejected, "60" is accepted.
        If Not IsNumeric(txtSavingTime.Text) OrElse CInt(txtSavingTime.Text) < 10 OrElse CInt(txtSavingTime.Text) > 120 Then
            ' Exit Sub leaves the form open so the user can correct the value; nothing has been
            ' written yet.
            MsgBox(My.Resources.SavingTimeInvalid, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If

        ' The language list is single-select, so at most one item can be read here.
        If ListView1.SelectedItems.Count = 1 Then
            Dim ItmSelected = ListView1.SelectedItems(0)
            ' A change is recorded only for a language other than the current one whose item is
            ' not gray. Load colors unavailable languages gray, so choosing one of them is
            ' silently ignored.
            If myAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper <> ItmSelected.Text.ToUpper AndAlso ItmSelected.ForeColor <> Color.Gray Then
                ' The code is stored as the new language rather than replacing
                ' UserInterfaceLanguageCode; the message tells the user about the change.
                myAPI.CommonSettings.NewUserInterfaceLanguageCode = ItmSelected.Text.ToUpper
                MsgBox(My.Resources.YouHaveChangedTheUserInterfaceLanguage, MsgBoxStyle.Information, My.Resources.General_Information)
            End If
        End If

        ' Dir Estimates
        myAPI.MainSettings.DirEstimates = txtDirEstimates.Text
        ' The same folder is written to both the main and the common settings.
        myAPI.CommonSettings.DirEstimatesCommon = txtDirEstimates.Text

        ' Defaults
        myAPI.CommonSettings.DefaultQtyIs1 = chkDefaultQty.Checked

        ' Register Children
        myAPI.CommonSettings.RegisterChildrenToProMo = chkSyncChildsToProMo.Checked
        ' Register Children
        myAPI.CommonSettings.RegisterChildProtec = chkChildProtec.Checked

        ' saving interval
        myAPI.CommonSettings.SavingIntervalTime = CInt(txtSavingTime.Text)
        
        ' All vars about estimates
        If Me.frmEstimate IsNot Nothing Then

            ' Collects every change that needs the estimate to be reopened. When True at the end,
            ' the estimate window is closed instead of recomputed.
            Dim ProgrammingChanged As Boolean = False
            
            ' Rounding parameters ??????????????????????????????????????????????????????????????
            NewRoundings.NoRoundInMinutes = IIf(cbSPM.SelectedIndex = 0, True, False)

            ' BottomOfBoQ ...
            If Not IsNumeric(txtVATRate.Text) Then
                ' This exit comes after the common settings above were assigned in memory, but
                ' SaveQDVSettings runs only on the full path, and the form stays open.
                MsgBox(String.Format(My.Resources.Options_Msg_VatrateMustBeNumeric, Me.frmEstimate.TaxLabelSmall), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Exit Sub
            End If

            ' Definitely disallowed for CoC
            If chkCallOffContracts.Checked Then
                ' These three flags are unchecked in the list before the calculation flag loop
                ' below reads CheckedIndices, so a call-off contract estimate is never saved with
                ' them set. The ItemCheck handler refuses to check them for the same reason.
                lbProgramming.SetItemChecked(ProgrammingDir(QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInWBS), False)
                lbProgramming.SetItemChecked(ProgrammingDir(QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInMT), False)
                lbProgramming.SetItemChecked(ProgrammingDir(QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesInWBS), False)
            End If
            ' VAT management
            If OldVatRate <> CDbl(txtVATRate.Text) Or _
            OldVatEnabled <> chkVAT.Checked Or _
            OldTaxLabel <> TxtTaxLabelSaved.Text Then
                ' VAT rate, VAT enabled and tax label are written together when any one of them
                ' differs from its snapshot. The rate goes to the window, to the estimate
                ' information and to the SYS_VAT_Rate global variable.
                frmEstimate.VATRate = CDbl(txtVATRate.Text)
                estimate.SetInformation("VATRate", CDbl(txtVATRate.Text), "", False, True)
                estimate.WriteGlobalVariable("SYS_VAT_Rate", QDAPI.Estimate.EGlobalVarType.clNumber, Me.frmEstimate.VATRate, QDAPI.Estimate.EGlobalVarAccess.clGlobalEvread, False, True, False, False)
                frmEstimate.VATEnabled = chkVAT.Checked
                estimate.SetInformation("VATEnabled", CInt(chkVAT.Checked), "", False, True)
                frmEstimate.TaxLabel = TxtTaxLabelSaved.Text
                ' The window keeps the multi-language string as TaxLabel and the text for the
                ' current language as TaxLabelSmall.
                frmEstimate.TaxLabelSmall = TxtTaxLabel.Text
                estimate.SetInformation("TaxLabel", 0, TxtTaxLabelSaved.Text, False, True)
                ' OldFreeArea is the value read on Load and is passed back unchanged.
                frmEstimate.clBoq.SetCalculationOptions(OldFreeArea) ' Obsolete !!!
            End If

            ' BoQ colors
            If ColorHeader <> Nothing Then
                ' Colors are stored as ARGB integers both on the window and in the estimate
                ' information, then the BoQ is repainted with the new background.
                Me.frmEstimate.BoQHeaderColor = ColorHeader.ToArgb()
                estimate.SetInformation("BoQHeaderColor", ColorHeader.ToArgb(), "", False, True)
                Me.frmEstimate.clBoq.SetHeaderBackgroundColor()
            End If
            If ColorPrice <> Nothing Then
                Me.frmEstimate.BoQPriceColor = ColorPrice.ToArgb()
                estimate.SetInformation("BoQPriceColor", ColorPrice.ToArgb(), "", False, True)
                Me.frmEstimate.clBoq.SetPriceBackgroundColor()
            End If

            '
            ' Activated features
            '
            If OldDataBaseOfEstimate <> chkDatabaseOfEstimate.Checked Then
                If chkDatabaseOfEstimate.Checked Then
                    estimate.CreateDataBaseOfEstimate()
                Else
                    estimate.RemoveDataBaseOfEstimate()
                End If
                ProgrammingChanged = True
            End If
            ' The hat is created or removed without setting ProgrammingChanged; the overhead view,
            ' when present, is refreshed after creation.
            If OldHat <> chkHat.Checked Then
                If chkHat.Checked Then
                    estimate.CreateHat()
                    If Me.frmEstimate.clOverhead IsNot Nothing Then
                        Me.frmEstimate.clOverhead.HideShowDependingOnValues(Nothing, False, True)
                    End If
                Else
                    estimate.RemoveHat()
                End If
            End If
            ' Only creating the WBS sheet in the overhead sets ProgrammingChanged; removing it
            ' does not.
            If OldWBSSheet <> chkWBSInOverhead.Checked Then
                If chkWBSInOverhead.Checked Then
                    estimate.CreateWBSSheetInOverhead()
                    ProgrammingChanged = True
                Else
                    estimate.RemoveWBSSheetInOverhead()
                End If
            End If

            ' NoRoundInMinutes was refreshed from cbSPM just above, so this comparison sees the
            ' current combo choice. All ten proportional entries are compared, and the array copy
            ' made on Load keeps them from sharing one array with OldRoundings.
            If NewRoundings.RoundingDecimalsInBoQ <> OldRoundings.RoundingDecimalsInBoQ Or _
               NewRoundings.RoundingDecimalsInDetail <> OldRoundings.RoundingDecimalsInDetail Or _
                NewRoundings.ShownDecimalsInBoQ <> OldRoundings.ShownDecimalsInBoQ Or _
               NewRoundings.ShownDecimalsInDetail <> OldRoundings.ShownDecimalsInDetail Or _
               NewRoundings.NoRoundInMinutes <> OldRoundings.NoRoundInMinutes Or _
               NewRoundings.ProportionalRoundings(0) <> OldRoundings.ProportionalRoundings(0) Or _
               NewRoundings.ProportionalRoundings(1) <> OldRoundings.ProportionalRoundings(1) Or _
               NewRoundings.ProportionalRoundings(2) <> OldRoundings.ProportionalRoundings(2) Or _
               NewRoundings.ProportionalRoundings(3) <> OldRoundings.ProportionalRoundings(3) Or _
               NewRoundings.ProportionalRoundings(4) <> OldRoundings.ProportionalRoundings(4) Or _
                NewRoundings.ProportionalRoundings(5) <> OldRoundings.ProportionalRoundings(5) Or _
                NewRoundings.ProportionalRoundings(6) <> OldRoundings.ProportionalRoundings(6) Or _
                NewRoundings.ProportionalRoundings(7) <> OldRoundings.ProportionalRoundings(7) Or _
                NewRoundings.ProportionalRoundings(8) <> OldRoundings.ProportionalRoundings(8) Or _
                NewRoundings.ProportionalRoundings(9) <> OldRoundings.ProportionalRoundings(9) Or _
                NewRoundings.ProportionalRounding <> OldRoundings.ProportionalRounding Then
                ' No need to set the whole table, only those dealing with roundings
                estimate.SetRoundingLevels(NewRoundings)
                ' call this to insure new value used
                frmEstimate.clBoq.SetRoundingsForSellingPrices()
                AdaptViews()
            End If

            ' local functionalities
            FeatureHandling()

            ' WBS Feature
            If OldWBSFeature <> chkWBSFeature.Checked Then
                If chkWBSFeature.Checked Then
                    frmEstimate.CreateWBSFeature()
                    ProgrammingChanged = True
                Else
                    frmEstimate.RemoveWBSFeature()
                    ProgrammingChanged = True
                End If
            End If

            ' Gantt Feature
            Dim NewGantt As QDAPI.Estimate.EGantt = QDAPI.Estimate.EGantt.Nogantt
            ' Maps the selected text back to a Gantt mode. Both the "no host" and the "or formula"
            ' label give ByMinutesNoHost; Localize and the database checkbox handler list only one
            ' of the two, depending on whether the database of the estimate is on.
            Select Case cmbGantt.SelectedItem
                Case My.Resources.GanttNoGantt
                    NewGantt = QDAPI.Estimate.EGantt.Nogantt
                Case My.Resources.GanttControlledByMinutes
                    NewGantt = QDAPI.Estimate.EGantt.ByMinutes
                Case My.Resources.GanttControlledByMinutesNoHost
                    NewGantt = QDAPI.Estimate.EGantt.ByMinutesNoHost
                Case My.Resources.GanttControlledByMinutesOrFormula
                    NewGantt = QDAPI.Estimate.EGantt.ByMinutesNoHost
                Case My.Resources.GanttControlledByWBS
                    NewGantt = QDAPI.Estimate.EGantt.ByWBS
                Case My.Resources.GanttControlledByWBSAndMinutes
                    NewGantt = QDAPI.Estimate.EGantt.ByWBSAndMinutes
            End Select
            ' Any switch to or between Gantt modes re-creates the feature; switching to Nogantt
            ' removes it. Both need the estimate reopened.
            If OldGanttFeature <> NewGantt Then
                Select Case NewGantt
                    Case QDAPI.Estimate.EGantt.ByMinutes, QDAPI.Estimate.EGantt.ByMinutesNoHost, QDAPI.Estimate.EGantt.ByWBS, QDAPI.Estimate.EGantt.ByWBSAndMinutes
                        frmEstimate.CreateGanttFeature(NewGantt)
                        ' idem ci-dessin
                        AdaptViews()
                        ProgrammingChanged = True
                    Case QDAPI.Estimate.EGantt.Nogantt
                        frmEstimate.RemoveGanttFeature()
                        ProgrammingChanged = True
                End Select
            End If

            ' Global Variable for ReferenceField
            If cmbRefField.SelectedItem = "" Then
                If Not estimate.ReferenceField = "" Then
                    estimate.ReferenceField = "<CleanUp>"
                End If
            Else
                estimate.ReferenceField = cmbRefField.SelectedItem
            End If

            ' Calculation Flags
            For iFlag As Integer = 0 To 18
                If ProgrammingDir.ContainsKey(iFlag) AndAlso estimate.CalculationFlags.SetFlag(iFlag, lbProgramming.CheckedIndices.Contains(ProgrammingDir(iFlag)), False) Then
                    ProgrammingChanged = True
                End If
            Next

            ' Display flags
            For iFlag As Integer = 0 To 7
                ' Display flags use the item index as the flag value. Only the compatibility flag
                ' needs the views adapted, and only when its value actually changes.
                If iFlag = QDAPI.clDisplayOptions.FL.clNomFilenameSplit Then   ' Asks an adaption of values shown
                    Dim Old As Boolean = estimate.DisplayOptions.GetFlag(iFlag)
                    estimate.DisplayOptions.SetFlag(iFlag, lbDisplayOptions.CheckedIndices.Contains(iFlag), False)
                    If Old <> lbDisplayOptions.CheckedIndices.Contains(iFlag) Then
                        AdaptViews()
                    End If
                Else
                    estimate.DisplayOptions.SetFlag(iFlag, lbDisplayOptions.CheckedIndices.Contains(iFlag), False)
                End If
            Next

            ' Editing flags
            For iFlag As Integer = 0 To 19
                estimate.EditingOptions.SetFlag(iFlag, lbEditingOptions.CheckedIndices.Contains(iFlag), False)
                If estimate.MustReindex Then
                    ProgrammingChanged = True
                End If
            Next
            For iFlag As Integer = 0 To 1
                estimate.SecurityOptions.SetFlag(iFlag, lbSecurityOptions.CheckedIndices.Contains(iFlag), False)
                If estimate.MustReindex Then
                    ProgrammingChanged = True
                End If
            Next

            ' can be set in No Editing mode, so debug here...
            If OldShowListOfReferences <> estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowListOfReferences) OrElse _
               OldShowListOfReferencesWithCheck <> estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowListOfReferencesWithCheck) OrElse _
               OldShowListOfDescriptions <> estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowDescriptionsList) Then
                AdaptViews()
            End If

            ' these two options do not take effect from estimates coming after, unless we apply here  
            If NewGantt <> QDAPI.Estimate.EGantt.Nogantt Then
                If OldGanttFeature = QDAPI.Estimate.EGantt.Nogantt Or _
                    OldPlannerAsWBS <> estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.clNOMPlanAsWBS) Or _
                    OldHammockTasksAllowed <> estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clFydHammockedTaskAllowed) Then
                    If Not IsNothing(frmEstimate.clPlanner) Then
                        frmEstimate.clPlanner.SetPlannerBehaviorFromOptions()
                    End If
                End If

                ' As for WBS201 view, PLANNER shows all hammocks duration depending on selection of its children rows, but if option for editing hammock tasks is relieved
                ' we no longer can keep with the former duration value given by the user, as he is loosing modifcation rights. Supposedly when user wants to edit a hammock task,
                ' he reduces selection to a single row, so we re-adapt all hammock tasks to this single row selection case.
                If OldHammockTasksAllowed And Not estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clFydHammockedTaskAllowed) AndAlso Not IsNothing(frmEstimate.clPlanner) Then
                    frmEstimate.clPlanner.ResetAllHammockTasks()
                End If

            End If
            ' BUT ...
            If Not OldBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks And estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.clBoqBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks) Then
                MsgBox(My.Resources.YouHaveSelectedNoWarningMessage1 & vbCrLf & vbCrLf & My.Resources.YouHaveSelectedNoWarningMessage2, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            End If

            ' CoC mode

            Dim NewCocMode As QDAPI.Estimate.IdiqModeKind = QDAPI.Estimate.IdiqModeKind.None
            ' The mode comes from the checkbox and the radio buttons. With the box checked but no
            ' radio button selected, the mode stays None, so an active contract would be removed.
            If chkCallOffContracts.Checked Then
                If rbCoCWholeEstimate.Checked Then
                    NewCocMode = QDAPI.Estimate.IdiqModeKind.WholeEstimate
                ElseIf rbCoCTask.Checked Then
                    NewCocMode = QDAPI.Estimate.IdiqModeKind.Tasks
                ElseIf rbCoCFamily.Checked Then
                    NewCocMode = QDAPI.Estimate.IdiqModeKind.ResourceGroups
                End If
            Else
                NewCocMode = QDAPI.Estimate.IdiqModeKind.None
            End If
            If OldCocMode <> NewCocMode Then
                If Not NewCocMode = QDAPI.Estimate.IdiqModeKind.None Then
                    frmEstimate.CreateCallOffContract(NewCocMode)
                Else
                    frmEstimate.RemoveCallOffContract()
                End If
                ProgrammingChanged = True
            End If

            ' When ProgrammingChanged is set, the estimate window is closed after the warning;
            ' otherwise only ComputeAllIfNeeded runs on it.
            If ProgrammingChanged Then
                MsgBox(My.Resources.EstimateNeedsToBeClosed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                frmEstimate.Close()
            Else
                frmEstimate.ComputeAllIfNeeded()
            End If
        End If

        ' save

        myAPI.SaveQDVSettings(True)

        ' Close form
        Me.Close()

    End Sub

    Private Sub FeatureHandling()

    End Sub

    ''' <summary>
    ''' Closes without applying anything; the form's fields and the Old* snapshot are simply
    ''' dropped.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the color dialog for price cells, seeded with the window's custom colors and with the
    ''' current price color. A confirmed choice is kept in ColorPrice and on the button, and is
    ''' applied only by OK.
    ''' </summary>
    Private Sub btnColorPriceCells_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnColorPriceCells.Click
        '
        ' Show the color dialog.
        '
        Try
            Dim Custom As System.Drawing.Color()
            Custom = frmEstimate.GetCustomColorBackground
            ' Custom colors are passed to the dialog only when more than one is stored.
            If Custom.Count > 1 Then
                ColorDialog1.CustomColors = Custom
            End If
            ' Until the user confirms a choice, the dialog starts from the color the BoQ currently
            ' uses.
            If ColorPrice = Nothing Then
                ColorDialog1.Color = frmEstimate.clBoq.GetPriceBackgroundColor
            Else
                ColorDialog1.Color = ColorPrice
            End If

            If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                '
                ' Set color of form and close color dialog.
                '
                Dim newColor As System.Drawing.Color = ColorDialog1.Color
                ' The custom colors from the dialog are stored on the window at once, unlike the
                ' chosen color, which waits for OK.
                Custom = ColorDialog1.CustomColors
                ColorPrice = ColorDialog1.Color
                btnColorPriceCells.BackColor = ColorPrice
                ColorDialog1.Dispose()
                frmEstimate.SetCustomColorBackground(Custom)
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the price color handler, for the header background color kept in ColorHeader.
    ''' </summary>
    Private Sub btnColorHeader_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnColorHeader.Click
        Try
            '
            ' Show the color dialog.
            '
            Dim Custom As System.Drawing.Color()
            Custom = frmEstimate.GetCustomColorBackground
            If Custom.Count > 1 Then
                ColorDialog1.CustomColors = Custom
            End If
            If ColorHeader = Nothing Then
                ColorDialog1.Color = frmEstimate.clBoq.GetHeaderBackgroundColor
            Else
                ColorDialog1.Color = ColorHeader
            End If
            If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                '
                ' Set color of form and close color dialog.
                '
                Dim newColor As System.Drawing.Color = ColorDialog1.Color
                Custom = ColorDialog1.CustomColors
                ColorHeader = ColorDialog1.Color
                btnColorHeader.BackColor = ColorHeader
                ColorDialog1.Dispose()
                frmEstimate.SetCustomColorBackground(Custom)
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the form caption, tab titles, buttons and group titles from resources, and fills the
    ''' Gantt combo when an estimate is present.
    ''' </summary>
    Private Sub Localize()
        '
        ' Localize this form.
        '
        Me.Text = My.Resources.Options_Caption
        Me.TabCalculations.Text = My.Resources.Options_Tab_Calculations
        Me.TabDisplay.Text = My.Resources.Options_Tab_Display
        Me.TabRounding.Text = My.Resources.Options_Tab_Rounding
        Me.TabSettings.Text = My.Resources.Options_Tab_Settings
        Me.btnOK.Text = My.Resources.General_OK
        Me.btnCancel.Text = My.Resources.General_Cancel

        Me.grpBottomOfBoq.Text = My.Resources.Options_BottomOfBoQ

        Me.grpColorsOfBoq.Text = My.Resources.Options_ColorOfBoQ
        Me.lblColorOfPrices.Text = My.Resources.Options_ColorOfPrices
        Me.lblColorOfHeader.Text = My.Resources.Options_ColorOfHeader

        Me.grpDirectories.Text = My.Resources.Options_SuggestedDirectories
        Me.btnDirEstimates.Text = My.Resources.Options_SetUp
        ' All vars about estimates
        If estimate IsNot Nothing Then
            ' The third Gantt entry depends on the database of the estimate. The database checkbox
            ' handler rebuilds the list the same way, so btnOK can map either label back to
            ' ByMinutesNoHost.
            Me.cmbGantt.Items.Clear()
            Me.cmbGantt.Items.Add(My.Resources.GanttNoGantt)
            Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutes)
            If estimate.DatabaseOfEstimate Then
                Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutesNoHost)
            Else
                Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutesOrFormula)
            End If
            Me.cmbGantt.Items.Add(My.Resources.GanttControlledByWBS)
            Me.cmbGantt.Items.Add(My.Resources.GanttControlledByWBSAndMinutes)
        End If


    End Sub

    ''' <summary>
    ''' Fills every control and takes the Old* snapshot. Busy stays True for the whole method and is
    ''' reset in Finally, also on the early Exit Sub taken when no estimate window is open.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Busy = True

        Try

            ' Localize this form.
            Localize()

            Dim Coldefs As Dictionary(Of String, QDAPI.ColumnDefiner) = Nothing

            If estimate IsNot Nothing Then
                ' Column definitions are read only with an estimate. When estimate is Nothing,
                ' frmEstimate is Nothing too, so the method exits before Coldefs is used.
                Coldefs = estimate.GetColumnDefinitionMap(-1, False, "")
            End If

            If TabToShow < Me.TabControl1.TabCount Then
                Me.TabControl1.SelectedIndex = TabToShow
            End If

            ' estimates directory
            txtDirEstimates.Text = myAPI.MainSettings.DirEstimates

            ' Defaults
            chkDefaultQty.Checked = myAPI.CommonSettings.DefaultQtyIs1

            ' Register Children
            chkSyncChildsToProMo.Checked = myAPI.CommonSettings.RegisterChildrenToProMo

            ' Register Children
            chkChildProtec.Checked = myAPI.CommonSettings.RegisterChildProtec

            ' saving interval
            txtSavingTime.Text = CStr(myAPI.CommonSettings.SavingIntervalTime)

            ' display the user interface language settings
            LoadLanguageSettings()

            ' replace
            Dim Size As Size = Me.lblWarningTime.Size
            ' When the warning label is taller than 15 pixels, the saving time box is moved 6
            ' pixels down.
            If Size.Height > 15 Then
                ' replace
                Dim ptLoc As Point
                ptLoc.Y = Me.txtSavingTime.Location.Y + 6
                ptLoc.X = Me.txtSavingTime.Location.X
                Me.txtSavingTime.Location = ptLoc
            End If

            '
            ' Verify if some features are enabled or not.
            '
            If myAPI.Mainform.Version < 30 Then
                chkDatabaseOfEstimate.Enabled = False
                chkHat.Enabled = False
                chkWBSInOverhead.Enabled = False
                cmbGantt.Enabled = False
            End If

            ' With no estimate window only the application-wide settings stay editable, so every
            ' estimate group is disabled before leaving.
            If frmEstimate Is Nothing Then
                ' 0 estimate opened : can only set ColorOfSellers
                grpCalculations.Enabled = False
                grpDisplayOptions.Enabled = False
                grpEditingOptions.Enabled = False
                grpSecurityOptions.Enabled = False
                grpBottomOfBoq.Enabled = False
                grpActivatedFeatures.Enabled = False
                grpColorsOfBoq.Enabled = False

                grpRoundingMinutes.Enabled = False
                grpRoundingWBS.Enabled = False
                grpCoC.Enabled = False
                Exit Sub
            End If

            ' A user whose profile is not Model keeps only the WBS feature checkbox among the
            ' activated features and loses calculations, call-off contracts and security options.
            If Not frmEstimate.clUserProfile.Model Then
                grpCalculations.Enabled = False
                grpActivatedFeatures.Enabled = True
                chkWBSFeature.Enabled = True
                chkDatabaseOfEstimate.Enabled = False
                chkHat.Enabled = False
                chkWBSInOverhead.Enabled = False
                cmbGantt.Enabled = False
                grpCoC.Enabled = False
                grpSecurityOptions.Enabled = False
            Else
                grpActivatedFeatures.Enabled = True
                chkWBSFeature.Enabled = True
                chkDatabaseOfEstimate.Enabled = True
                chkHat.Enabled = True
                chkWBSInOverhead.Enabled = True
                cmbGantt.Enabled = True
            End If
            If Not frmEstimate.clUserProfile.Roundings Then
                grpRoundingMinutes.Enabled = False
                grpRoundingWBS.Enabled = False
            End If
            If Not frmEstimate.clUserProfile.DisplayOptions Then
                grpDisplayOptions.Enabled = False
            End If
            If Not frmEstimate.clUserProfile.EditingOptions Then
                grpEditingOptions.Enabled = False
            End If
            If Not frmEstimate.clUserProfile.VAT Then
                grpBottomOfBoq.Enabled = False
            End If
            ' The BoQ tab profile controls two groups: without formatting rights the colors are
            ' locked, without edit rights the VAT group is locked.
            If Not (frmEstimate.clUserProfile.GetTabProfile("B", False).Formatting) Then     ' Global Settings not accessible in compact mode
                grpColorsOfBoq.Enabled = False
            End If
            If Not (frmEstimate.clUserProfile.GetTabProfile("B", False).Editable) Then     ' Global Settings not accessible in compact mode
                grpBottomOfBoq.Enabled = False
            End If

            chkVAT.Text = String.Format(My.Resources.Options_ShowVATAmounts, Me.frmEstimate.TaxLabelSmall)
            lblVATRate.Text = String.Format(My.Resources.Options_VATRate, Me.frmEstimate.TaxLabelSmall)

            ' BoQ colors
            btnColorHeader.BackColor = Me.frmEstimate.clBoq.GetHeaderBackgroundColor
            btnColorPriceCells.BackColor = Me.frmEstimate.clBoq.GetPriceBackgroundColor

            ' VAT
            OldVatRate = Me.frmEstimate.VATRate
            OldVatEnabled = Me.frmEstimate.VATEnabled
            OldTaxLabel = Me.frmEstimate.TaxLabel
            OldFreeArea = Me.frmEstimate.FreeAreaSize
            OldDataBaseOfEstimate = estimate.DatabaseOfEstimate
            OldHat = estimate.Hat
            OldGanttFeature = estimate.GanttFeature
            OldCocMode = estimate.IdiqMode
            OldWBSFeature = estimate.WBSFeature

            OldWBSSheet = estimate.WBSInOverhead

            OldPlannerAsWBS = estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.clNOMPlanAsWBS)
            OldHammockTasksAllowed = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clFydHammockedTaskAllowed)

            OldBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks = estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.clBoqBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks)

            OldShowListOfReferences = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowListOfReferences)
            OldShowListOfReferencesWithCheck = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowListOfReferencesWithCheck)
            OldShowListOfDescriptions = estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.clBoqShowDescriptionsList)
            chkVAT.Checked = OldVatEnabled
            txtVATRate.Text = OldVatRate.ToString
            ' Tax Label
            TxtTaxLabelSaved.Text = OldTaxLabel.ToString
            ' The saved text holds the multi-language tax label; the visible box shows only the
            ' text for the current interface language, and both are pushed to the window right
            ' away.
            TxtTaxLabel.Text = QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(TxtTaxLabelSaved.Text, myAPI.CommonSettings.UserInterfaceLanguageCode, False)
            frmEstimate.TaxLabel = TxtTaxLabelSaved.Text
            frmEstimate.TaxLabelSmall = TxtTaxLabel.Text

            '
            ' Activated Menus
            '
            ' Activated Features
            chkDatabaseOfEstimate.Checked = estimate.DatabaseOfEstimate
            ' In a progress statement the database of the estimate cannot be toggled.
            If estimate.IsProgressStatement Then
                chkDatabaseOfEstimate.Enabled = False
            End If
            chkHat.Checked = estimate.Hat
            ' ByMinutesNoHost is shown under whichever of its two labels Localize listed for the
            ' current database state.
            Select Case estimate.GanttFeature
                Case QDAPI.Estimate.EGantt.ByMinutes
                    Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutes
                Case QDAPI.Estimate.EGantt.ByWBS
                    Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByWBS
                Case QDAPI.Estimate.EGantt.ByWBSAndMinutes
                    Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByWBSAndMinutes
                Case QDAPI.Estimate.EGantt.Nogantt
                    Me.cmbGantt.SelectedItem = My.Resources.GanttNoGantt
                Case QDAPI.Estimate.EGantt.ByMinutesNoHost

                    If estimate.DatabaseOfEstimate Then
                        Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutesNoHost
                    Else
                        Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutesOrFormula
                    End If
            End Select
            chkWBSFeature.Checked = estimate.WBSFeature

            chkWBSInOverhead.Checked = estimate.WBSInOverhead


            '
            ' Rounding paramters
            '
            OldRoundings = estimate.GetRoundingLevels
            ' The structure copy shares the ProportionalRoundings array, so Clone gives
            ' NewRoundings its own array; without it, editing a proportional combo would also
            ' change OldRoundings and OK would see no difference.
            NewRoundings = OldRoundings
            NewRoundings.ProportionalRoundings = OldRoundings.ProportionalRoundings.Clone

            ' cbSPM index 0 means no rounding and index i means 5 - i decimals, so index 1 is 4
            ' decimals and index 5 is 0.
            cbSPM.Items.Add(My.Resources.Options_NoRound)
            cbSPM.Items.Add(My.Resources.Options_1of10000)
            cbSPM.Items.Add(My.Resources.Options_1of1000)
            cbSPM.Items.Add(My.Resources.Options_1of100)
            cbSPM.Items.Add(My.Resources.Options_1of10)
            cbSPM.Items.Add(My.Resources.Options_1of1)

            ' cbSPB index 0 means proportional rounding and index i means 5 - i decimals; indexes
            ' 6 to 11 give -1 to -6, that is rounding to tens up to millions.
            cbSPB.Items.Add(My.Resources.Proportional)
            cbSPB.Items.Add(My.Resources.Options_1of10000)
            cbSPB.Items.Add(My.Resources.Options_1of1000)
            cbSPB.Items.Add(My.Resources.Options_1of100)
            cbSPB.Items.Add(My.Resources.Options_1of10)
            cbSPB.Items.Add(My.Resources.Options_1of1)
            cbSPB.Items.Add(My.Resources.Options_10)
            cbSPB.Items.Add(My.Resources.Options_100)
            cbSPB.Items.Add(My.Resources.Options_1000)
            cbSPB.Items.Add(My.Resources.Options_10000)
            cbSPB.Items.Add(My.Resources.Options_100000)
            cbSPB.Items.Add(My.Resources.Options_1000000)

            ' The proportional combos use the same scale without the first entry, so index j means
            ' 4 - j decimals: index 0 is 4 and index 10 is -6.
            Dim AList As New List(Of String)
            AList.Add(My.Resources.Options_1of10000)
            AList.Add(My.Resources.Options_1of1000)
            AList.Add(My.Resources.Options_1of100)
            AList.Add(My.Resources.Options_1of10)
            AList.Add(My.Resources.Options_1of1)
            AList.Add(My.Resources.Options_10)
            AList.Add(My.Resources.Options_100)
            AList.Add(My.Resources.Options_1000)
            AList.Add(My.Resources.Options_10000)
            AList.Add(My.Resources.Options_100000)
            AList.Add(My.Resources.Options_1000000)

            cbProportionalE0.Items.AddRange(AList.ToArray)
            cbProportionalE1.Items.AddRange(AList.ToArray)
            cbProportionalE2.Items.AddRange(AList.ToArray)
            cbProportionalE3.Items.AddRange(AList.ToArray)
            cbProportionalE4.Items.AddRange(AList.ToArray)
            cbProportionalE5.Items.AddRange(AList.ToArray)
            cbProportionalE6.Items.AddRange(AList.ToArray)
            cbProportionalE7.Items.AddRange(AList.ToArray)
            cbProportionalE8.Items.AddRange(AList.ToArray)
            cbProportionalE9.Items.AddRange(AList.ToArray)

            ' Set before chkBoQIsEqual is checked so its handler ignores the change; AdaptControls
            ' resets the flag in its Finally.
            AdaptControlsBusy = True
            ' The box starts checked only when rounded and shown decimals match between BoQ and
            ' detail and proportional rounding is off.
            If (NewRoundings.RoundingDecimalsInBoQ = NewRoundings.RoundingDecimalsInDetail) _
            And (NewRoundings.ShownDecimalsInBoQ = NewRoundings.ShownDecimalsInDetail) _
            And (Not NewRoundings.ProportionalRounding) Then
                chkBoQIsEqual.Checked = True
                chkBoQIsEqual.Enabled = True
            End If

            AdaptControls()


            '
            ' Calculations Flags
            '
            Me.lbProgramming.Items.Clear()
            ' Items are added in flag order, and Ind counts only the flags actually shown, giving
            ' the list position stored in ProgrammingDir.
            ProgrammingDir = New Dictionary(Of QDAPI.clCalculationFlags.FL, Integer)
            Dim Ind As Integer = 0
            For iFlag As QDAPI.clCalculationFlags.FL = 0 To QDAPI.clCalculationFlags.FL.clBoqBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks
                ' skip flags which are non-locally relevant ?????????????????????????????????????????????????????????????????
                If Not (iFlag = QDAPI.clCalculationFlags.FL.clBoqLoadWBS And Not estimate.WBSInOverhead) Then
                    Dim Value As Boolean = estimate.CalculationFlags.GetFlag(iFlag)
                    Select Case iFlag
                        Case QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInWBS
                            Me.lbProgramming.Items.Add(My.Resources.AutoCompensateWhenForcedPricesInWBS, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInMT
                            Me.lbProgramming.Items.Add(My.Resources.AutoCompensateWhenForcedPricesInMinutes, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesInWBS
                            ' The families update flag is shown checked only when the immediate
                            ' WBS compensation flag is also set, matching the rule the ItemCheck
                            ' handler enforces.
                            Me.lbProgramming.Items.Add(My.Resources.CompensateImmediatelyInWBS, Value AndAlso estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInWBS))
                        Case QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesInMT
                            Me.lbProgramming.Items.Add(My.Resources.CalculateAfterEditingInMinutes, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesAfterAddDeleteIn_MT
                            Me.lbProgramming.Items.Add(My.Resources.CalculateAfterInsertDeleteRowsInMinutes, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqCalculateAllInBoq
                            Me.lbProgramming.Items.Add(My.Resources.CalculateAllAfterEveryChange, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqCalculateBoQ
                            Me.lbProgramming.Items.Add(My.Resources.AlwaysCalculateBoQ, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqLoadWBS
                            Me.lbProgramming.Items.Add(My.Resources.AlwaysLoadWBSSheet, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqNoCheckOfSum
                            Me.lbProgramming.Items.Add(My.Resources.CheckForSumOfGroups, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqRefreshNomenclatures
                            Me.lbProgramming.Items.Add(My.Resources.AutomaticallyRefreshOverhead, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqNoAutoRefreshForNom
                            Me.lbProgramming.Items.Add(My.Resources.NoAutomaticRefreshOfNomenclatures, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqNoDeleteOfKinds
                            Me.lbProgramming.Items.Add(My.Resources.AllowDeletionOfMissingKinds, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqPropagateAllocatedValueMadeMT
                            Me.lbProgramming.Items.Add(My.Resources.PropagateToGroupOnCostCalculation, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqPropagateAllocatedBillingValue
                            Me.lbProgramming.Items.Add(My.Resources.PropagateToGroupOnSellingCalculation, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqAutoReopenWorkbooks
                            Me.lbProgramming.Items.Add(My.Resources.AlwaysCalculateEmbeddedWorkbooks, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqCalculateFTctCostInMTFromBoabf
                            Me.lbProgramming.Items.Add(My.Resources.CostAndTimeDetailsForTimeframes, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqNoCalculationWhenEditingInMT
                            Me.lbProgramming.Items.Add(My.Resources.NoCalculationWhenEditingInNomenclatures, Value)
                        Case QDAPI.clCalculationFlags.FL.clBoqBrngNoMessageWhenFormulasAndDbOfEstimateOrLinks
                            Me.lbProgramming.Items.Add(My.Resources.DontBringMessageWhenFormulaIsNotCompatibleWithLinksOfDb, Value)
                        ' Flags without a label are skipped, so they get no ProgrammingDir entry
                        ' and Ind does not advance.
                        Case Else
                            Continue For
                    End Select
                    ProgrammingDir.Add(iFlag, Ind)
                    Ind += 1
                End If
            Next

            ' dependance by Reference csms
            Dim ReferenceList As List(Of String) = New List(Of String)
            ' Reference candidates are the columns formatted as estimate numbers and not reserved
            ' for the system, except the six combined name columns.
            For Each Col As QDAPI.ColumnDefiner In Coldefs.Values
                Select Case Col.HardColumnName
                    Case "FullNameMT", "FullNameWF", "KindAndNameMT", "KindAndNameWF", "NameAndKindMT", "NameAndKindWF"
                        ' skip
                    Case Else
                        If Col.FieldFormat = Ixdaza.CommonApi.FieldFormat.qdvEstimateNumbers AndAlso Not Col.ReservedForSystem Then
                            ReferenceList.Add(Col.ColumnId)
                        End If
                End Select
            Next
            ' The empty entry lets the user clear the reference field; after sorting it comes
            ' first.
            ReferenceList.Add("")
            ReferenceList.Sort()
            ' End of new block
            cmbRefField.Items.AddRange(ReferenceList.ToArray)
            Dim CurrentRef As String = estimate.ReferenceField
            ' The clean-up marker, or a field no longer among the candidates, shows as the empty
            ' choice.
            If CurrentRef = "<CleanUp>" Then
                CurrentRef = ""
            End If
            If Not ReferenceList.Contains(CurrentRef) Then
                CurrentRef = ""
            End If
            cmbRefField.SelectedItem = CurrentRef
            ' End of dependance on Reference CSMS ?????????????????????????????????????????????????????????????????????????????

            '
            ' Display Flags
            '
            lbDisplayOptions.Items.Clear()
            ' Items are added in flag order, so the ItemCheck handler and OK treat an item index
            ' as the display flag value.
            For iFlag As QDAPI.clDisplayOptions.FL = 0 To 7
                Dim Value As Boolean = estimate.DisplayOptions.GetFlag(iFlag)
                Select Case iFlag
                    Case QDAPI.clDisplayOptions.FL.clNegoAsPercent
                        Me.lbDisplayOptions.Items.Add(My.Resources.NegotiationAsPercent, Value)
                    Case QDAPI.clDisplayOptions.FL.clLearningAsPercent
                        Me.lbDisplayOptions.Items.Add(My.Resources.EfficiencyAsPercent, Value)
                    Case QDAPI.clDisplayOptions.FL.clExpandChapter
                        Me.lbDisplayOptions.Items.Add(My.Resources.ImportSetsCollapsed, Value)
                    Case QDAPI.clDisplayOptions.FL.clExpandWorkFromDB
                        Me.lbDisplayOptions.Items.Add(My.Resources.TakeCollapsedFromDatabase, Value)
                    Case QDAPI.clDisplayOptions.FL.clExpandChapterFromBase
                        Me.lbDisplayOptions.Items.Add(My.Resources.InsertSetsFromBaseCollapsed, Value)
                    Case QDAPI.clDisplayOptions.FL.clNOMPlanAsWBS
                        Me.lbDisplayOptions.Items.Add(My.Resources.DisplayPlannerAsWBS, Value)
                    Case QDAPI.clDisplayOptions.FL.clNomFilenameSplit
                        Me.lbDisplayOptions.Items.Add(My.Resources.CompatibleWithVersion7_11, Value)
                    Case QDAPI.clDisplayOptions.FL.clNomWorkTime
                        Me.lbDisplayOptions.Items.Add(My.Resources.AllowUsersToSeeAllFieldsInReports, Value)
                End Select
            Next

            ' editing flags
            lbEditingOptions.Items.Clear()
            ' The same index-equals-flag rule holds for the editing flags 0 to 19, as long as
            ' every flag in the range adds one item.
            For iFlag As QDAPI.clEditingOptions.FL = 0 To 19
                Dim Value As Boolean = estimate.EditingOptions.GetFlag(iFlag)
                Select Case iFlag
                    Case QDAPI.clEditingOptions.FL.clEditX1Branches
                        lbEditingOptions.Items.Add(My.Resources.ForceQtyTo1ForBranches, Value)
                    Case QDAPI.clEditingOptions.FL.clEditX1Tasks
                        lbEditingOptions.Items.Add(My.Resources.ForceQtyTo1ForTasks, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqNoCheckFirstInEstimate
                        lbEditingOptions.Items.Add(My.Resources.CheckFirstInEstimate, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqNoMessageWhenEditingNegoAndLearning
                        lbEditingOptions.Items.Add(My.Resources.NoMsgWhenEditingNegoAndEfficiency, Value)
                    Case QDAPI.clEditingOptions.FL.clUsePredefinedMt
                        lbEditingOptions.Items.Add(My.Resources.UsePredefinedMinuteWorkbooks, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqRepFieldsForcedNormal
                        lbEditingOptions.Items.Add(My.Resources.HandleRepFieldsOfForcedPricesAsNative, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqCentralizedMode
                        lbEditingOptions.Items.Add(My.Resources.CentralizedStorage, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqAutomaticUpdateOfChapterSynthesis
                        lbEditingOptions.Items.Add(My.Resources.EditDatabaseOfEstimatesInMinutes, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqSynchronizeUniqueElements
                        lbEditingOptions.Items.Add(My.Resources.SynchronizeUniqueFieldsForAllRows, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqAdvancedSelectionDownKeyInMT
                        lbEditingOptions.Items.Add(My.Resources.MoveCursorDown, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqAdvancedSelectionRightKeyInMT
                        lbEditingOptions.Items.Add(My.Resources.MoveCursorRight, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqAdvancedSelectionDownKeyInWF
                        lbEditingOptions.Items.Add(My.Resources.MoveCursorDownWBS, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqAdvancedSelectionRightKeyInWF
                        lbEditingOptions.Items.Add(My.Resources.MoveCursorRightWBS, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqDeleteMTWhenMovingToWBS
                        lbEditingOptions.Items.Add(My.Resources.DeleteMinutesWhenDraggingToWBS, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqShowEditingWarningMessages
                        lbEditingOptions.Items.Add(My.Resources.ShowWarningMessagesWhenEditing, Value)
                    Case QDAPI.clEditingOptions.FL.clFydHammockedTaskAllowed
                        lbEditingOptions.Items.Add(My.Resources.AllowHammockTasksInGantt, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqShowListOfReferences
                        lbEditingOptions.Items.Add(My.Resources.ShowListOfReferences, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqShowListOfReferencesWithCheck
                        lbEditingOptions.Items.Add(My.Resources.ShowListOfReferencesWithCheck, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqShowDescriptionsList
                        lbEditingOptions.Items.Add(My.Resources.ShowListOfDescriptions, Value)
                    Case QDAPI.clEditingOptions.FL.clBoqDefaultInTotalMode
                        lbEditingOptions.Items.Add(My.Resources.UseTotalModeByDefaultInWBS, Value)
                End Select
            Next


            lbSecurityOptions.Items.Clear()
            For iFlag As QDAPI.clSecurityOptions.FL = 0 To 1
                Dim Value As Boolean = estimate.SecurityOptions.GetFlag(iFlag)
                Select Case iFlag
                    Case QDAPI.clSecurityOptions.FL.clSecurityRequireMan_pwdWhenImportingSettings
                        lbSecurityOptions.Items.Add(My.Resources.RequireIdentificationWhenImportingSettings, Value)
                    Case QDAPI.clSecurityOptions.FL.clSecurityNoRefToHiddenInOverheadReports
                        lbSecurityOptions.Items.Add(My.Resources.ReferencesToHiddenSheetsAndFieldsNotAllowedInOverHeadReportsForUsers, Value)
                End Select
            Next


            ' CoC options
            Select Case estimate.IdiqMode
                Case QDAPI.Estimate.IdiqModeKind.None
                    chkCallOffContracts.Checked = False
                    rbCoCFamily.Enabled = False
                    rbCoCTask.Enabled = False
                    rbCoCWholeEstimate.Enabled = False
                Case Else
                    chkCallOffContracts.Checked = True
                    rbCoCFamily.Enabled = True
                    rbCoCTask.Enabled = True
                    rbCoCWholeEstimate.Enabled = True
                    Select Case estimate.IdiqMode
                        Case QDAPI.Estimate.IdiqModeKind.WholeEstimate
                            rbCoCWholeEstimate.Checked = True
                        Case QDAPI.Estimate.IdiqModeKind.Tasks
                            rbCoCTask.Checked = True
                        Case QDAPI.Estimate.IdiqModeKind.ResourceGroups
                            rbCoCFamily.Checked = True
                    End Select
            End Select

        Finally

            Busy = False
        End Try

    End Sub


    ''' <summary>
    ''' Recomputes the derived rounding values from NewRoundings and sets every rounding control to
    ''' match, then refreshes the samples. AdaptControlsBusy is True throughout, so the
    ''' SelectedIndex and Checked changes made here do not re-enter the handlers.
    ''' </summary>
    Private Sub AdaptControls()
        '
        ' Adapts controls after user has changed something that has sens to be changed.
        '
        Try
            AdaptControlsBusy = True

            ' With no rounding in minutes, detail values show 2 decimals; otherwise they show the
            ' rounding decimals, never fewer than 0, so -2 shows 0.
            If NewRoundings.NoRoundInMinutes Then
                NewRoundings.ShownDecimalsInDetail = 2
            Else
                NewRoundings.ShownDecimalsInDetail = Math.Max(0, NewRoundings.RoundingDecimalsInDetail)
            End If

            If NewRoundings.ProportionalRounding Then
                ' The BoQ shows as many decimals as the finest proportional entry, floored at 0.
                ' Entries 2, 1, 0 and -3 give 2; if every entry is negative it gives 0.
                Dim MaxDecimals As Integer = -10
                For i As Integer = 0 To UBound(NewRoundings.ProportionalRoundings)
                    MaxDecimals = Math.Max(MaxDecimals, NewRoundings.ProportionalRoundings(i))
                Next
                NewRoundings.ShownDecimalsInBoQ = Math.Max(0, MaxDecimals)

                cbProportionalE0.Enabled = True
                cbProportionalE1.Enabled = True
                cbProportionalE2.Enabled = True
                cbProportionalE3.Enabled = True
                cbProportionalE4.Enabled = True
                cbProportionalE5.Enabled = True
                cbProportionalE6.Enabled = True
                cbProportionalE7.Enabled = True
                cbProportionalE8.Enabled = True
                cbProportionalE9.Enabled = True
                ' The inverse of the handler's 4 - index mapping: 2 decimals select index 2, -1
                ' selects index 5.
                cbProportionalE0.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(0)
                cbProportionalE1.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(1)
                cbProportionalE2.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(2)
                cbProportionalE3.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(3)
                cbProportionalE4.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(4)
                cbProportionalE5.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(5)
                cbProportionalE6.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(6)
                cbProportionalE7.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(7)
                cbProportionalE8.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(8)
                cbProportionalE9.SelectedIndex = 4 - NewRoundings.ProportionalRoundings(9)
            Else
                NewRoundings.ShownDecimalsInBoQ = Math.Max(0, NewRoundings.RoundingDecimalsInBoQ)
                ' Without proportional rounding the ten combos are cleared and disabled;
                ' AdaptSamples blanks their samples too.
                cbProportionalE0.SelectedIndex = -1
                cbProportionalE1.SelectedIndex = -1
                cbProportionalE2.SelectedIndex = -1
                cbProportionalE3.SelectedIndex = -1
                cbProportionalE4.SelectedIndex = -1
                cbProportionalE5.SelectedIndex = -1
                cbProportionalE6.SelectedIndex = -1
                cbProportionalE7.SelectedIndex = -1
                cbProportionalE8.SelectedIndex = -1
                cbProportionalE9.SelectedIndex = -1

                cbProportionalE0.Enabled = False
                cbProportionalE1.Enabled = False
                cbProportionalE2.Enabled = False
                cbProportionalE3.Enabled = False
                cbProportionalE4.Enabled = False
                cbProportionalE5.Enabled = False
                cbProportionalE6.Enabled = False
                cbProportionalE7.Enabled = False
                cbProportionalE8.Enabled = False
                cbProportionalE9.Enabled = False
            End If

            ' Equal BoQ rounding cannot coexist with no rounding in minutes or with proportional
            ' rounding, so the box is unchecked, and it is disabled while minutes are not rounded.
            If NewRoundings.NoRoundInMinutes Or NewRoundings.ProportionalRounding Then
                chkBoQIsEqual.Checked = False
            End If
            chkBoQIsEqual.Enabled = Not NewRoundings.NoRoundInMinutes

            ' While BoQ equals detail, the BoQ combo is locked because its value follows cbSPM.
            cbSPB.Enabled = Not chkBoQIsEqual.Checked


            ' The inverse of 5 - index: 2 decimals select index 3; no rounding selects index 0.
            cbSPM.SelectedIndex = If(NewRoundings.NoRoundInMinutes, 0, 5 - NewRoundings.RoundingDecimalsInDetail)

            cbSPB.SelectedIndex = If(NewRoundings.ProportionalRounding, 0, 5 - NewRoundings.RoundingDecimalsInBoQ)

            AdaptSamples()

        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            AdaptControlsBusy = False
        End Try

    End Sub

    ''' <summary>
    ''' Shows the current rounding on fixed sample numbers: each is passed to RoundNumber with the
    ''' rounding decimals, then formatted by FormatNumber with the shown decimals and digit
    ''' grouping.
    ''' </summary>
    Private Sub AdaptSamples()

        Dim Number As Double

        Number = 1234567.8912
        Number = QDAPI.Common.RoundNumber(Number, NewRoundings.RoundingDecimalsInDetail)
        txtSampleSPM.Text = FormatNumber(Number, NewRoundings.ShownDecimalsInDetail, GroupDigits:=TriState.True)

        ' In proportional mode the single BoQ sample is blank and each of the ten samples, from
        ' 0.123456 up to 123456789.12345, uses its own entry but the common shown decimals.
        If NewRoundings.ProportionalRounding Then
            txtSampleSPB.Text = ""
            txtSampleE0.Text = FormatNumber(QDAPI.Common.RoundNumber(0.123456, NewRoundings.ProportionalRoundings(0)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE1.Text = FormatNumber(QDAPI.Common.RoundNumber(1.23456, NewRoundings.ProportionalRoundings(1)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE2.Text = FormatNumber(QDAPI.Common.RoundNumber(12.34567, NewRoundings.ProportionalRoundings(2)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE3.Text = FormatNumber(QDAPI.Common.RoundNumber(123.45678, NewRoundings.ProportionalRoundings(3)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE4.Text = FormatNumber(QDAPI.Common.RoundNumber(1234.56789, NewRoundings.ProportionalRoundings(4)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE5.Text = FormatNumber(QDAPI.Common.RoundNumber(12345.67891, NewRoundings.ProportionalRoundings(5)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE6.Text = FormatNumber(QDAPI.Common.RoundNumber(123456.78912, NewRoundings.ProportionalRoundings(6)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE7.Text = FormatNumber(QDAPI.Common.RoundNumber(1234567.89123, NewRoundings.ProportionalRoundings(7)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE8.Text = FormatNumber(QDAPI.Common.RoundNumber(12345678.91234, NewRoundings.ProportionalRoundings(8)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True) ' shows 10-12-13
            txtSampleE9.Text = FormatNumber(QDAPI.Common.RoundNumber(123456789.12345, NewRoundings.ProportionalRoundings(9)), NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)  ' shows 12-30
        Else
            ' In fixed mode the BoQ sample uses the same source number as the minutes sample, so
            ' the two can be compared directly.
            Number = 1234567.8912
            Number = QDAPI.Common.RoundNumber(Number, NewRoundings.RoundingDecimalsInBoQ)
            txtSampleSPB.Text = FormatNumber(Number, NewRoundings.ShownDecimalsInBoQ, GroupDigits:=TriState.True)
            txtSampleE0.Text = ""
            txtSampleE1.Text = ""
            txtSampleE2.Text = ""
            txtSampleE3.Text = ""
            txtSampleE4.Text = ""
            txtSampleE5.Text = ""
            txtSampleE6.Text = ""
            txtSampleE7.Text = ""
            txtSampleE8.Text = ""
            txtSampleE9.Text = ""
        End If


    End Sub


    ''' <summary>
    ''' Keeps the application object and the estimate window. The estimate is taken from the window,
    ''' so both are Nothing together when no estimate is open.
    ''' </summary>
    Public Sub New(ByVal api As QDAPI.Common, ByVal estimateForm As frmEstimate)
        MyBase.New()

        '
        ' Add any initialization after the InitializeComponent() call.
        '
        InitializeComponent()
        myAPI = api

        ' Add any initialization after the InitializeComponent() call.
        Me.frmEstimate = estimateForm

        ' @@Temp
        If estimateForm IsNot Nothing Then
            estimate = estimateForm.MatchingEstimate
        End If


    End Sub


    ''' <summary>
    ''' Handles both the database checkbox and the WBS sheet checkbox. Unchecking the database is
    ''' refused while minutes still hold internal article references, and checking it is refused in
    ''' a child estimate; then the Gantt list is rebuilt for the new state.
    ''' </summary>
    Private Sub chkDatabaseOfEstimate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDatabaseOfEstimate.CheckedChanged, chkWBSInOverhead.CheckedChanged
        ' The handler sets the checkbox itself, which raises this event again; the static flag
        ' makes that nested call do nothing. Finally resets it, also after the Exit Sub inside
        ' Using.
        Static InProgress As Boolean = False
        If Not InProgress Then
            Try
                InProgress = True
                If Not chkDatabaseOfEstimate.Checked Then     ' trying to desactivate it
                    ' verify that no longer a progress statement
                    Using Sqlcmd As New SQLite.SQLiteCommand("Select Count(*) from Minutes Where ProgressStatementItBelongs > 0 and ReferenceToInternalArticle <> ''", estimate.EstimateConnection)
                    ' Any minutes row that belongs to a progress statement and refers to an
                    ' internal article blocks removal, and the box is checked again.
                    If CInt(Sqlcmd.ExecuteScalar()) > 0 Then
                        MsgBox(My.Resources.DatabaseOfEstimateHasBeenUsedForOldProgress, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        chkDatabaseOfEstimate.Checked = True
                        Exit Sub
                    End If
                    ' Rows outside progress statements whose task index starts with 001 and that
                    ' refer to an internal article also block removal, until those references are
                    ' removed.
                    Sqlcmd.CommandText = "Select Count(*) from Minutes Where ProgressStatementItBelongs = 0 AND ReferenceToInternalArticle <> '' AND Taskindex Like '001%'"
                    If CInt(Sqlcmd.ExecuteScalar()) > 0 Then
                        MsgBox(My.Resources.AllReferencesToInternalArticlesMustBeRemoved, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        chkDatabaseOfEstimate.Checked = True
                        Exit Sub
                    End If
                    End Using
                ElseIf Not estimate.UserPath = "" AndAlso estimate.Transparency Then
                    MsgBox(My.Resources.FeatureCannotBeActivatedInChildEstimate, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    chkDatabaseOfEstimate.Checked = False
                End If
                Me.cmbGantt.Items.Clear()
                Me.cmbGantt.Items.Add(My.Resources.GanttNoGantt)
                Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutes)
                If chkDatabaseOfEstimate.Checked Then
                    Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutesNoHost)
                Else
                    Me.cmbGantt.Items.Add(My.Resources.GanttControlledByMinutesOrFormula)
                End If
                Me.cmbGantt.Items.Add(My.Resources.GanttControlledByWBS)
                Me.cmbGantt.Items.Add(My.Resources.GanttControlledByWBSAndMinutes)
                ' The selection is restored from the estimate's stored Gantt mode, not from the
                ' user's current combo choice, because Items.Clear drops the selection.
                Select Case estimate.GanttFeature
                    Case QDAPI.Estimate.EGantt.ByMinutes
                        Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutes
                    Case QDAPI.Estimate.EGantt.ByWBS
                        Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByWBS
                    Case QDAPI.Estimate.EGantt.ByWBSAndMinutes
                        Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByWBSAndMinutes
                    Case QDAPI.Estimate.EGantt.Nogantt
                        Me.cmbGantt.SelectedItem = My.Resources.GanttNoGantt
                    Case QDAPI.Estimate.EGantt.ByMinutesNoHost
                        If chkDatabaseOfEstimate.Checked Then
                            Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutesNoHost
                        Else
                            Me.cmbGantt.SelectedItem = My.Resources.GanttControlledByMinutesOrFormula
                        End If
                End Select

            Finally
                InProgress = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts the cbSPM choice into NewRoundings and re-derives the other controls. Index 2, for
    ''' example, gives 3 detail decimals, which are also copied to the BoQ while the equal box is
    ''' checked.
    ''' </summary>
    Private Sub cbSPM_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbSPM.SelectedIndexChanged
        '
        ' Change 'Number of Decimals'.
        '
        If Not (AdaptControlsBusy) Then
            Try
                If cbSPM.SelectedIndex = 0 Then
                    NewRoundings.NoRoundInMinutes = True
                    ' With no rounding in minutes the detail decimals are set to 2, the same value
                    ' AdaptControls uses for the shown decimals.
                    NewRoundings.RoundingDecimalsInDetail = 2
                Else
                    NewRoundings.NoRoundInMinutes = False
                    NewRoundings.RoundingDecimalsInDetail = 5 - cbSPM.SelectedIndex
                    If chkBoQIsEqual.Checked Then
                        NewRoundings.RoundingDecimalsInBoQ = NewRoundings.RoundingDecimalsInDetail
                    End If
                End If
                AdaptControls()
            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Index 0 turns on proportional rounding, other indexes give 5 - index BoQ decimals: index 7
    ''' gives -2, rounding to hundreds.
    ''' </summary>
    Private Sub cbSPB_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbSPB.SelectedIndexChanged
        '
        ' Change 'Number of Decimals'.
        '
        If Not AdaptControlsBusy Then
            Try
                If cbSPB.SelectedIndex = 0 Then
                    NewRoundings.ProportionalRounding = True
                    ' Controls are adapted before the message, so the user already sees the
                    ' derived decimal count while reading it.
                    AdaptControls()
                    ' user must have some indication, message box with OK button to get rid of, 
                    ' or treat it at lost focus event to avoid oher of user clicking OK instantly, since both events combined
                    MsgBox(My.Resources.NumberOfDecimalsIsAutomaticallyAdapted,
                            MsgBoxStyle.Information, My.Resources.General_Information)

                Else
                    NewRoundings.ProportionalRounding = False
                    NewRoundings.RoundingDecimalsInBoQ = 5 - cbSPB.SelectedIndex
                    AdaptControls()

                End If
            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checking the box copies the detail rounding and shown decimals to the BoQ and turns
    ''' proportional rounding off; unchecking keeps the current values and only unlocks cbSPB
    ''' through AdaptControls.
    ''' </summary>
    Private Sub chkBoQIsEqual_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkBoQIsEqual.CheckedChanged
        '
        ' chkBoQIsEqual.
        '
        If Not AdaptControlsBusy Then
            Try
                If chkBoQIsEqual.Checked Then
                    NewRoundings.RoundingDecimalsInBoQ = NewRoundings.RoundingDecimalsInDetail
                    NewRoundings.ShownDecimalsInBoQ = NewRoundings.ShownDecimalsInDetail
                    NewRoundings.ProportionalRounding = False
                End If
                AdaptControls()
            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shared by the ten proportional combos. Each combo's Tag must hold its entry index 0 to 9,
    ''' and index j stores 4 - j decimals, so index 6 stores -2.
    ''' </summary>
    Private Sub cbProportional_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbProportionalE0.SelectedIndexChanged, cbProportionalE1.SelectedIndexChanged, cbProportionalE2.SelectedIndexChanged,
                                                                                                           cbProportionalE3.SelectedIndexChanged, cbProportionalE4.SelectedIndexChanged, cbProportionalE5.SelectedIndexChanged, cbProportionalE6.SelectedIndexChanged, cbProportionalE7.SelectedIndexChanged, cbProportionalE8.SelectedIndexChanged, cbProportionalE9.SelectedIndexChanged
        '
        ' 'xxxx' Proportional to.
        '
        If Not AdaptControlsBusy Then
            Try
                Dim cb As ComboBox
                cb = CType(sender, ComboBox)
                NewRoundings.ProportionalRoundings(CInt(cb.Tag)) = 4 - cb.SelectedIndex
                AdaptControls()

            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Fills the language list with code and name for each language and preselects the current
    ''' interface language. Unavailable languages are shown gray, and OK refuses to switch to them.
    ''' </summary>
    Private Sub LoadLanguageSettings()

        ' Load language languages
        Dim lstLanguages() As MelneRia.LocaliseUserSettings.AvailaibleLanguages
        MelneRia.LocaliseUserSettings.GetAvailaibleLanguagesList()
        lstLanguages = MelneRia.LocaliseUserSettings.GetUserInterfaceLanguagesList()


        ' populate fields
        ListView1.View = View.Details
        ListView1.GridLines = True
        ListView1.FullRowSelect = True
        ListView1.HideSelection = False
        ListView1.MultiSelect = False

        ' Add the column heading.
        ListView1.Columns.Add("Code", 50)
        ' The name column fills the list width minus 72 pixels, leaving room for the 50-pixel code
        ' column.
        ListView1.Columns.Add("Language", ListView1.Width - 72)
        ListView1.HeaderStyle = ColumnHeaderStyle.Clickable
        ListView1.Items.Clear()
        Dim blnFound As Boolean = False
        Dim itmToSelect As ListViewItem = Nothing
        ' Populate the item list.
        For i As Integer = 0 To lstLanguages.Length - 1
            Dim Itm As ListViewItem = New ListViewItem
            Itm.Text = lstLanguages(i).LanguageID
            Itm.SubItems.Add(lstLanguages(i).LanguageName)
            If Not lstLanguages(i).IsAvailaible Then
                Itm.ForeColor = Color.Gray
            End If

            ' An exact code match sets blnFound and wins; before that, any item whose code starts
            ' the current code is kept as a fallback, so with a current code "FR-BE" an item "FR"
            ' is selected when no "FR-BE" item exists.
            If Itm.Text.ToUpper = myAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper Then
                blnFound = True
                itmToSelect = Itm
            ElseIf Not blnFound AndAlso Not Itm.Text = "" AndAlso myAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper.StartsWith(Itm.Text.ToUpper) Then
                itmToSelect = Itm
            End If

            ListView1.Items.Add(Itm)
        Next

        If itmToSelect IsNot Nothing Then
            itmToSelect.Selected = True
            itmToSelect.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Column currently sorted by ColumnClick; its header text carries a two-character "&gt; " or
    ''' "&lt; " prefix.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader

    ''' <summary>
    ''' Sorts the list by the clicked column. The first click on a column sorts ascending; a second
    ''' click on the same column reverses the order shown by its prefix. The old prefix is removed
    ''' with Substring(2) before the new one is added.
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal e As System.Windows.Forms.ColumnClickEventArgs)

        Dim new_sorting_column As ColumnHeader = Lv.Columns(e.Column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = System.Windows.Forms.SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith("> ") Then
                    sort_order = System.Windows.Forms.SortOrder.Descending
                Else
                    sort_order = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = System.Windows.Forms.SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Text = _
                m_SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        If sort_order = System.Windows.Forms.SortOrder.Ascending Then
            m_SortingColumn.Text = "> " & m_SortingColumn.Text
        Else
            m_SortingColumn.Text = "< " & m_SortingColumn.Text
        End If

        ' Create a comparer.
        Lv.ListViewItemSorter = New MelneRia.ListViewComparer(e.Column, sort_order)

        ' Sort.
        Lv.Sort()
    End Sub

    ''' <summary>
    ''' When the languages tab opens, the selected language is scrolled into view and the list takes
    ''' focus.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedTab Is TabLanguages Then
            If ListView1.SelectedItems.Count = 1 Then
                ListView1.SelectedItems(0).EnsureVisible()
            End If
            ' Make sure the control is focused.
            ListView1.Select()
        End If
    End Sub

    ''' <summary>
    ''' Picks the help topic from the selected tab; other tabs get the general help. Handled stops
    ''' the form-level handler from opening help a second time.
    ''' </summary>
    Private Sub TabDisplay_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles TabControl1.HelpRequested
        If TabControl1.SelectedTab Is TabCalculations Then
            clHelp.GetHelp(Me, "calculation_options", "")
        ElseIf TabControl1.SelectedTab Is TabDisplay Then
            clHelp.GetHelp(Me, "wbs_view", "")
        ElseIf TabControl1.SelectedTab Is Me.TabRounding Then
            clHelp.GetHelp(Me, "rounding_minutes", "")
        ElseIf TabControl1.SelectedTab Is Me.TabLanguages Then
            clHelp.GetHelp(Me, "mulltilinguism", "")
        Else
            clHelp.GetHelp(Me, "", "")
        End If
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' The equal-rounding checkbox has its own help topic; Handled keeps the event from reaching
    ''' the tab and form handlers.
    ''' </summary>
    Private Sub chkBoQIsEqual_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles chkBoQIsEqual.HelpRequested
        clHelp.GetHelp(Me, "rounding_wbs", "")
        hlpevent.Handled = True
    End Sub
    Private Sub frmOptions_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Enforces the links between calculation flags while the user clicks. The list index is mapped
    ''' back to its flag through ProgrammingDir. Because Busy is True during the handler, the
    ''' SetItemChecked calls it makes do not run this logic again, so each cascade goes only one
    ''' level deep.
    ''' </summary>
    Private Sub lbProgramming_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lbProgramming.ItemCheck
        If Not Busy Then
            Busy = True
            Try
                ' let's treat cross refereces
                For Each Flag As QDAPI.clCalculationFlags.FL In ProgrammingDir.Keys
                    If ProgrammingDir(Flag) = e.Index Then
                        Select Case Flag
                            ' With call-off contracts on, checking is refused; otherwise the
                            ' families update item follows this one. The CheckState passes as a
                            ' Boolean, so Checked gives True and Unchecked gives False.
                            Case QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInWBS
                                If chkCallOffContracts.Checked AndAlso e.NewValue = CheckState.Checked Then
                                    ' refuse checking im Immediate RtoP in WBS
                                    MsgBox(My.Resources.NotAllowedWhenCoCActivated, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    e.NewValue = CheckState.Unchecked
                                Else
                                    lbProgramming.SetItemChecked(ProgrammingDir(QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesInWBS), e.NewValue)
                                End If
                            ' The families update can be checked only while immediate compensation
                            ' in WBS is checked, and never with call-off contracts.
                            Case QDAPI.clCalculationFlags.FL.clBoqUpdateFamiliesInWBS
                                If chkCallOffContracts.Checked AndAlso e.NewValue = CheckState.Checked Then
                                    ' refuse checking im Immediate RtoP in WBS
                                    MsgBox(My.Resources.NotAllowedWhenCoCActivated, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    e.NewValue = CheckState.Unchecked
                                ElseIf e.NewValue = CheckState.Checked AndAlso _
                                    Not lbProgramming.GetItemChecked(ProgrammingDir(QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInWBS)) Then
                                    e.NewValue = CheckState.Unchecked
                                End If
                            Case QDAPI.clCalculationFlags.FL.clBoqCompensateImmediatelyInMT
                                If chkCallOffContracts.Checked AndAlso e.NewValue = CheckState.Checked Then
                                    ' refuse checking im Immediate RtoP in WBS
                                    MsgBox(My.Resources.NotAllowedWhenCoCActivated, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    e.NewValue = CheckState.Unchecked
                                End If
                        End Select

                        If e.NewValue = CheckState.Checked Then
                            ' Checking a flag also checks every flag listed for it in
                            ' SetOthersWhenSet.
                            If estimate.CalculationFlags.SetOthersWhenSet.ContainsKey(Flag) Then    ' ensure they become checked too
                                Dim MatchingList As List(Of QDAPI.clCalculationFlags.FL) = estimate.CalculationFlags.SetOthersWhenSet(Flag)
                                For Each Physic As QDAPI.clCalculationFlags.FL In MatchingList
                                    lbProgramming.SetItemChecked(ProgrammingDir(Physic), True) ' they become uncehcked when the flag is checked
                                Next
                            End If
                            ' Checking a flag clears the other members of its Only1Allowed group,
                            ' making the group exclusive.
                            If estimate.CalculationFlags.Only1Allowed.ContainsKey(Flag) Then    ' ensure others groups are cleared
                                Dim MatchingList As List(Of QDAPI.clCalculationFlags.FL) = estimate.CalculationFlags.Only1Allowed(Flag)
                                For Each Physic As QDAPI.clCalculationFlags.FL In MatchingList
                                    If Not Flag = Physic Then
                                        lbProgramming.SetItemChecked(ProgrammingDir(Physic), False) ' they become uncehcked when the flag is checked
                                    End If
                                Next
                            End If
                        ElseIf e.NewValue = CheckState.Unchecked Then
                            ' A flag cannot be unchecked while a checked flag lists it in
                            ' SetOthersWhenSet; the new value is forced back to Checked.
                            For Each Phys As QDAPI.clCalculationFlags.FL In estimate.CalculationFlags.SetOthersWhenSet.Keys    ' ensure they don't become unchecked
                                If estimate.CalculationFlags.SetOthersWhenSet(Phys).Contains(Flag) AndAlso lbProgramming.GetItemChecked(ProgrammingDir(Phys)) Then
                                    e.NewValue = CheckState.Checked
                                End If
                            Next
                        End If

                        ' The matching flag was found, so the rest of the keys need not be
                        ' scanned; Finally still resets Busy.
                        Exit Sub
                    End If
                Next
            Finally
                Busy = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same rules as the calculation flag handler, but the item index is used directly as the
    ''' display flag. Checking the compatibility flag also shows a warning.
    ''' </summary>
    Private Sub lbDisplayOptions_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lbDisplayOptions.ItemCheck
        If Not Busy Then
            Busy = True
            Try
                ' let's treat cross refereces

                Dim CheckedItem As QDAPI.clDisplayOptions.FL = CType(e.Index, QDAPI.clDisplayOptions.FL)

                If e.NewValue = CheckState.Checked Then
                    If estimate.DisplayOptions.SetOthersWhenSet.ContainsKey(CheckedItem) Then    ' ensure they become checked too
                        Dim MatchingList As List(Of QDAPI.clDisplayOptions.FL) = estimate.DisplayOptions.SetOthersWhenSet(CheckedItem)
                        For Each Physic As QDAPI.clDisplayOptions.FL In MatchingList
                            lbDisplayOptions.SetItemChecked(Physic, True) ' they become uncehcked whent the flag is checked
                        Next
                    End If
                    If estimate.DisplayOptions.Only1Allowed.ContainsKey(CheckedItem) Then    ' ensure others groups are cleared
                        Dim MatchingList As List(Of QDAPI.clDisplayOptions.FL) = estimate.DisplayOptions.Only1Allowed(CheckedItem)
                        For Each Physic As QDAPI.clDisplayOptions.FL In MatchingList
                            If Not CheckedItem = Physic Then
                                lbDisplayOptions.SetItemChecked(Physic, False) ' they become uncehcked whent the flag is checked
                            End If
                        Next
                    End If
                    If CheckedItem = QDAPI.clDisplayOptions.FL.clNomFilenameSplit Then
                        MsgBox(String.Format(My.Resources.WarningForCompatiblityFlag, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End If
                ElseIf e.NewValue = CheckState.Unchecked Then
                    For Each Phys As QDAPI.clDisplayOptions.FL In estimate.DisplayOptions.SetOthersWhenSet.Keys    ' ensure they don't become unchecked
                        If estimate.DisplayOptions.SetOthersWhenSet(Phys).Contains(CheckedItem) AndAlso lbDisplayOptions.GetItemChecked(Phys) Then
                            e.NewValue = CheckState.Checked
                        End If
                    Next
                End If

            Finally
                Busy = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same rules for the editing flags, again using the item index as the flag value.
    ''' </summary>
    Private Sub lbEditingOptions_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lbEditingOptions.ItemCheck
        If Not Busy Then
            Busy = True
            Try
                ' let's treat cross refereces

                Dim CheckedItem As QDAPI.clEditingOptions.FL = CType(e.Index, QDAPI.clEditingOptions.FL)

                If e.NewValue = CheckState.Checked Then
                    If estimate.EditingOptions.SetOthersWhenSet.ContainsKey(CheckedItem) Then    ' ensure they become checked too
                        Dim MatchingList As List(Of QDAPI.clEditingOptions.FL) = estimate.EditingOptions.SetOthersWhenSet(CheckedItem)
                        For Each Physic As QDAPI.clEditingOptions.FL In MatchingList
                            lbEditingOptions.SetItemChecked(Physic, True) ' they become uncehcked when the flag is checked
                        Next
                    End If
                    If estimate.EditingOptions.Only1Allowed.ContainsKey(CheckedItem) Then    ' ensure others groups are cleared
                        Dim MatchingList As List(Of QDAPI.clEditingOptions.FL) = estimate.EditingOptions.Only1Allowed(CheckedItem)
                        For Each Physic As QDAPI.clEditingOptions.FL In MatchingList
                            If Not CheckedItem = Physic Then
                                lbEditingOptions.SetItemChecked(Physic, False) ' they become uncehcked when the flag is checked
                            End If
                        Next
                    End If
                ElseIf e.NewValue = CheckState.Unchecked Then
                    For Each Phys As QDAPI.clEditingOptions.FL In estimate.EditingOptions.SetOthersWhenSet.Keys    ' ensure they don't become unchecked
                        If estimate.EditingOptions.SetOthersWhenSet(Phys).Contains(CheckedItem) AndAlso lbEditingOptions.GetItemChecked(Phys) Then
                            e.NewValue = CheckState.Checked
                        End If
                    Next
                End If

            Finally
                Busy = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' When the edited label differs from the window's current one, it is merged into the
    ''' multi-language string for the current interface language, and the VAT captions are updated.
    ''' OK applies the change later.
    ''' </summary>
    Private Sub TxtTaxLabel_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxtTaxLabel.LostFocus

        If TxtTaxLabel.Text <> Me.frmEstimate.TaxLabelSmall Then
            TxtTaxLabelSaved.Text = QDAPI.LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(TxtTaxLabel.Text, TxtTaxLabelSaved.Text, myAPI.CommonSettings.UserInterfaceLanguageCode, True)
            chkVAT.Text = String.Format(My.Resources.Options_ShowVATAmounts, TxtTaxLabel.Text)
            lblVATRate.Text = String.Format(My.Resources.Options_VATRate, TxtTaxLabel.Text)
        End If

    End Sub

    ''' <summary>
    ''' Before opening the multi-language editor, the visible label is merged into the saved string
    ''' so the editor shows the latest text. Only a result other than the "\CANCELED\" marker
    ''' updates the saved string, the visible label and the captions.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        Dim NewString As String = QDAPI.LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(TxtTaxLabel.Text, TxtTaxLabelSaved.Text, myAPI.CommonSettings.UserInterfaceLanguageCode, True)
        NewString = MelneRia.LocaliseUserSettings.EditMultiLanguageString(NewString, String.Format("{0} " & My.Resources.MultiLanguage_For & " [{1}]", "General", "VAT"), myAPI.CommonSettings.UserInterfaceLanguageCode)
        If NewString <> "\CANCELED\" Then
            TxtTaxLabelSaved.Text = NewString
            TxtTaxLabel.Text = QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(NewString, myAPI.CommonSettings.UserInterfaceLanguageCode, False)
            chkVAT.Text = String.Format(My.Resources.Options_ShowVATAmounts, TxtTaxLabel.Text)
            lblVATRate.Text = String.Format(My.Resources.Options_VATRate, TxtTaxLabel.Text)
        End If
    End Sub

    ''' <summary>
    ''' The radio buttons follow the checkbox. The activation message is shown only for a user
    ''' click, because Busy is True while Load sets the box.
    ''' </summary>
    Private Sub chkCallOffContracts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCallOffContracts.CheckedChanged
        If chkCallOffContracts.Checked Then
            rbCoCFamily.Enabled = True
            rbCoCTask.Enabled = True
            rbCoCWholeEstimate.Enabled = True
            If Not Busy Then
                MsgBox(String.Format(My.Resources.ActivatingCallOffContract, vbCrLf), MsgBoxStyle.Information, My.Resources.General_Information)
            End If
        Else
            rbCoCFamily.Enabled = False
            rbCoCTask.Enabled = False
            rbCoCWholeEstimate.Enabled = False
        End If
    End Sub
End Class
End Namespace
