' Keeps the ribbon's command states in step with the selected cell's formatting and the current
' settings. AdaptFontControlsData reads one cell range and writes its alignment, font, lock,
' colours and worksheet window options into ApplicationCommands and the two colour pickers.
' AdaptControlData handles one control per call and picks a source by control type and
' CommandName: toggle buttons read from the cell, the Spreading mode, the View or settings; check
' boxes read from settings as CheckState values; then font name, font size and colour pickers read
' from settings. The small Toggle and Set helpers set Pressed on specific named buttons and are
' reached from AdaptControlData or the IGuiInterface members.
Imports QDAPI.Common
Imports SpreadsheetGear

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements Ui.QDV.IProgressStatus, LorsaTro.Common.IMyWWMainform, QDAPI.ImacrosMDIMenus, QDAPI.IGuiInterface

    ''' <summary>
    ''' Reads formatting straight from the cell, unlike AdaptControlData, which takes colours and
    ''' font from settings. At most one of the four alignment commands ends True; for an alignment
    ''' such as General, all four are False.
    ''' </summary>
    Public Sub AdaptFontControlsData(CellTocheck As SpreadsheetGear.IRange)
        ApplicationCommands.AlignCenter.Data = (CellTocheck.HorizontalAlignment = HAlign.Center)
        ApplicationCommands.AlignJustify.Data = (CellTocheck.HorizontalAlignment = HAlign.Justify)
        ApplicationCommands.AlignLeft.Data = (CellTocheck.HorizontalAlignment = HAlign.Left)
        ApplicationCommands.AlignRight.Data = (CellTocheck.HorizontalAlignment = HAlign.Right)
        ApplicationCommands.Bold.Data = CellTocheck.Font.Bold
        ApplicationCommands.Italic.Data = CellTocheck.Font.Italic
        ApplicationCommands.StrikeThrough.Data = CellTocheck.Font.Strikethrough
        ' Only a single underline counts, so a cell with UnderlineStyle.Double leaves the
        ' Underline command off.
        ApplicationCommands.Underline.Data = (CellTocheck.Font.Underline = UnderlineStyle.Single)
        ApplicationCommands.LockUnlockCells.Data = CellTocheck.Locked

        ' FontFamily receives the font name string and FontSize receives the numeric size, both
        ' taken as they are with no empty or zero check here.
        ApplicationCommands.FontFamily.Data = CellTocheck.Font.Name
        ApplicationCommands.FontSize.Data = CellTocheck.Font.Size
        ' When a picker is enabled, its image mask is restored and its colour is converted from
        ' the SpreadsheetGear colour to a drawing colour. When it is disabled, only the mask is
        ' cleared and SelectedColor keeps its previous value.
        If DropDownPaintBackGround.Enabled Then
            DropDownPaintBackGround.SmallImageColorMask = DropDownPaintBackGround.DefaultSmallImage
            DropDownPaintBackGround.SelectedColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CellTocheck.Interior.Color)
        Else
            DropDownPaintBackGround.SmallImageColorMask = Nothing
        End If
        If DropDownFontColor.Enabled Then
            DropDownFontColor.SmallImageColorMask = DropDownFontColor.DefaultSmallImage
            DropDownFontColor.SelectedColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CellTocheck.Font.Color)
        Else
            DropDownFontColor.SmallImageColorMask = Nothing
        End If

        ' Gridlines and the freeze-pane caption come from the worksheet's window settings, not
        ' from the cell itself.
        ApplicationCommands.Gridlines.Data = CellTocheck.Worksheet.WindowInfo.DisplayGridlines
        AdaptFreezePanesData(CellTocheck.Worksheet.WindowInfo.FreezePanes)
    End Sub

    ''' <summary>
    ''' The caption names the action the button will take, so it is the opposite of the current
    ''' state. When frozen is True, the text comes from the UnfreezePanes resource.
    ''' </summary>
    Public Sub AdaptFreezePanesData(frozen As Boolean)
        If frozen Then
            ButtonFreezePanes.Text = My.Resources.UnfreezePanes
        Else
            ButtonFreezePanes.Text = My.Resources.FreezePanes
        End If
    End Sub

    ''' <summary>
    ''' Spreading is compared with the exact uppercase strings MANUAL, AIDED, FORMULA and AUTOMATIC.
    ''' With the default empty string, none matches, so all four spreading toggles end unpressed.
    ''' View only drives the report-section toggles.
    ''' </summary>
    Private Sub AdaptControlData(View As QDAPI.Common.QDVView, control As Control, info As QDAPI.Common.ControlInfo, CellToCheck As SpreadsheetGear.IRange, settings As QDAPI.Common.CurrentSettings, Optional Spreading As String = "")
        If TypeOf control Is ToggleButton Then
            ' Every toggle first resets to False. A toggle whose name matches no case, or that is
            ' disabled, or that has no cell to check, therefore ends unpressed.
            control.Command.Data = False
            ' Cell-based and spreading cases run only when both conditions hold. The second Select
            ' below is separate, and it also needs the control to be enabled.
            If control.Enabled AndAlso CellToCheck IsNot Nothing Then
                Select Case control.CommandName
                    Case "AlignCenter"
                        control.Command.Data = CellToCheck.HorizontalAlignment = HAlign.Center
                    Case "AlignJustify"
                        control.Command.Data = CellToCheck.HorizontalAlignment = HAlign.Justify
                    Case "AlignLeft"
                        control.Command.Data = CellToCheck.HorizontalAlignment = HAlign.Left
                    Case "AlignRight"
                        control.Command.Data = CellToCheck.HorizontalAlignment = HAlign.Right
                    Case "Bold"
                        control.Command.Data = CellToCheck.Font.Bold
                    Case "Italic"
                        control.Command.Data = CellToCheck.Font.Italic
                    Case "StrikeThrough"
                        control.Command.Data = CellToCheck.Font.Strikethrough
                    Case "Underline"
                        control.Command.Data = CellToCheck.Font.Underline = UnderlineStyle.Single
                    Case "LockUnlockCells"
                        control.Command.Data = CellToCheck.Locked
                    Case "Manual"
                        control.Command.Data = (Spreading = "MANUAL")
                    Case "ManualAided"
                        control.Command.Data = (Spreading = "AIDED")
                    Case "PropagateFormula"
                        control.Command.Data = (Spreading = "FORMULA")
                    Case "AutomaticWithCurve"
                        control.Command.Data = (Spreading = "AUTOMATIC")
                End Select
            End If
            ' The names in this Select are distinct from those in the first, so neither block
            ' overwrites the other. A disabled toggle keeps the False set above.
            If control.Enabled Then
                Select Case control.CommandName
                    Case "Gridlines"
                        control.Command.Data = settings.Gridlines
                    Case "GroupDetails"
                        control.Command.Data = settings.GroupDetails
                    Case "NullQuantityRows"
                        control.Command.Data = settings.NullQuantityRows
                    Case "OverheadRows"
                        control.Command.Data = settings.OverheadRows
                    Case "SetDetails"
                        control.Command.Data = settings.SetDetails
                    Case "ShowAllRows"

                        control.Command.Data = settings.ShowAllRows
                    Case "ShowFirstRows"
                        control.Command.Data = settings.ShowFirstRow
                    Case "ShowTotalRows"
                        control.Command.Data = settings.ShowTotalRow
                    Case "ReportGlobalTotalRows"
                        control.Command.Data = settings.ReportGlobalTotalRows
                    Case "ReportShowTotalsInBranch"
                        control.Command.Data = settings.ReportShowTotalsInBranch
                    Case "EditMode"
                        control.Command.Data = settings.EditMode
                    Case "SetZoomToGranularity"
                        control.Command.Data = settings.ZoomToGranularity
                    ' SetZoomToGranularity and SetZoomToMinute always take opposite values. For
                    ' example, ZoomToGranularity = False leaves Minute pressed and Granularity
                    ' unpressed.
                    Case "SetZoomToMinute"
                        control.Command.Data = Not settings.ZoomToGranularity
                    Case "ShowSharingColumns"
                        control.Command.Data = settings.ShowSharing
                    ' The next cases don't assign control.Command.Data, so that stays False from
                    ' the reset. Instead they call helpers that set Pressed on fixed named
                    ' buttons, whichever control triggered the case.
                    Case "UseExternalRebates"
                        ToggleUseExternalRebates(settings.UseExternalRebates)
                    Case "CentralizedStorage"
                        SetToggleButtonCentralizedStorage(settings.CentralizedStorage)
                    Case "QueryForeignProgram"
                        ToggleButtonQueryForeign(settings.QueryForeignChecked)
                    ' Both names go to one helper, which presses exactly one of the two
                    ' article-manager identification buttons based on
                    ' IdentificationReferenceChecked.
                    Case "IdentifyReferenceOnly", "IdentifyAllFields"
                        ToggleButtonArtMgrIdent(settings.IdentificationReferenceChecked)
                    ' Besides pressing the reference or five-field button, this case also sets the
                    ' tree-field identification toggle.
                    Case "IdentificationReference", "Identification5fields"
                        ToggleButtonBuildIdent(settings.IdentificationReferenceChecked)

                        ToggleButtonTreeFieldIdentification(settings.TreeFieldIdentification)
                    ' These cases match against a command's Name property rather than a literal
                    ' string. For the article database, both the button's pressed state and the
                    ' command's Enabled flag come from settings.
                    Case ApplicationCommands.ManageArticleDatabase.Name
                        ToggleButtonManageArticleDatabase.Pressed = settings.ManageDatabase
                        ApplicationCommands.ManageArticleDatabase.Enabled = settings.ManageDatabaseEnabled
                    Case ApplicationCommands.MapNegotiationOnMaterial.Name
                        ToggleButtonMapNegotiation.Pressed = settings.MapNegotiationOnMaterial
                    Case ApplicationCommands.MapEfficiencyOnWorkforce.Name
                        ToggleButtonMapEfficiency.Pressed = settings.MapEfficiencyOnWorkforce
                    ' A control named Test is always shown pressed when enabled.
                    Case "Test"
                        control.Command.Data = True
                    ' Each report-section toggle is pressed only when View equals its view.
                    ' Because View holds one value, at most one of these five is pressed.
                    Case "ReportHeader"
                        control.Command.Data = (View = QDVView.QDVReportHeaderView)
                    Case "ReportPageHeader"
                        control.Command.Data = (View = QDVView.QDVReportPageHeaderView)
                    Case "ReportOptionPage"
                        control.Command.Data = (View = QDVView.QDVReportOptionsView)
                    Case "ReportFooter"
                        control.Command.Data = (View = QDVView.QDVReportFooterView)
                    Case "ReportWBSBottom"
                        control.Command.Data = (View = QDVView.QDVReportWbsBottomView)
                    Case "ReportDetailedRows"
                        control.Command.Data = settings.ReportDetailedRows
                    Case "ReportDatabaseOfEstimate"
                        control.Command.Data = settings.ReportDatabaseOfEstimate
                    Case "ReportOverheadCostsMinute"
                        control.Command.Data = settings.ReportOverheadCostsMinute
                    Case "ReportPricesOnDetailedRows"
                        control.Command.Data = settings.ReportPricesOnDetailedRows
                    Case "ReportDetailsOfOptions"
                        control.Command.Data = settings.ReportDetailsOfOptions
                    Case "ReportGroupsContents"
                        control.Command.Data = settings.ReportGroupsContents
                    Case "ReportExpandAllSets"
                        control.Command.Data = settings.ReportExpandAllSets
                    Case "ReportHideGroupDetailPrices"
                        control.Command.Data = settings.ReportHideGroupDetailPrices
                    Case "ReportContractingFactors"
                        control.Command.Data = settings.ReportContractingFactors
                    ' The VAT rows toggle reads ReportTotalIncludingVAT, and the grand total
                    ' toggle reads ReportTotalExcludingVAT.
                    Case "ReportValueAddedTaxRows"
                        control.Command.Data = settings.ReportTotalIncludingVAT
                    Case "ReportGrandTotalRow"
                        control.Command.Data = settings.ReportTotalExcludingVAT
                    Case "ReportCoreEstimate"
                        control.Command.Data = settings.ReportCoreEstimate
                    Case "ReportBottomAreaOfWBS"
                        control.Command.Data = settings.ReportBottomAreaOfWBS
                    Case "ReportOptionalArea"
                        control.Command.Data = settings.ReportOptionalArea
                    Case "ReportCurrenciesOnTotals"
                        control.Command.Data = settings.ReportCurrenciesOnTotals
                    Case "ReportPricesPerUnit"
                        control.Command.Data = settings.ReportPricesPerUnit
                    Case "ReportReferencesInColumnItem"
                        control.Command.Data = settings.ReportReferencesInColumnItem
                    Case "TakeAllRowsRegardlessTheirQuantities"
                        control.Command.Data = settings.TakeAllRowsRegardlessTheirQuantities
                    Case "ReportNonSignificantZerosInReferences"
                        control.Command.Data = settings.ReportNonSignificantZerosInReferences
                    Case "ReportGridLines"
                        control.Command.Data = settings.ReportGridLines
                    Case "ReportColorMakers"
                        control.Command.Data = settings.ReportColorMakers
                    Case "ReportColorGroups"
                        control.Command.Data = settings.ReportColorGroups
                    Case "ReportColorBase"
                        control.Command.Data = settings.ReportColorBase
                    Case "ReportShowAllRows"
                        control.Command.Data = settings.ReportShowAllRows
                    Case "ReportNoHeadersInExport"
                        control.Command.Data = settings.ReportNoHeadersInExport
                    Case "ReportSubTotalsTitleColor"
                        control.Command.Data = settings.ReportSubTotalsTitleColor
                    Case "ReportDescriptionsOnSubTotals"
                        control.Command.Data = settings.ReportDescriptionsOnSubTotals
                    Case "ReportItemsOnSubTotals"
                        control.Command.Data = settings.ReportItemsOnSubTotals
                    Case "ReportIgnoreBOQStructure"
                        control.Command.Data = settings.ReportIgnoreBOQStructure
                    Case "ReportAccurateSellingPrices"
                        control.Command.Data = settings.ReportAccurateSellingPrices
                    ' The lock and unlock report toggles always take opposite values of
                    ' ReportLocked.
                    Case "ReportLockReport"
                        control.Command.Data = settings.ReportLocked
                    Case "ReportUnlockReport"
                        control.Command.Data = Not settings.ReportLocked
                    Case "ReportSortAndGroupRows"
                        control.Command.Data = settings.ReportSortAndGroupRows
                    Case "ReportCoCWithDatabase"
                        control.Command.Data = settings.ReportCoCWithDatabase
                    Case "ReportCoCWithTable"
                        control.Command.Data = settings.ReportCoCWithTable
                    Case "ReportPageBreakBeforeOptions"
                        control.Command.Data = settings.ReportPageBreakBeforeOptions
                    Case "CreateStandardLink"
                        control.Command.Data = settings.StandardLinkOn
                    Case "AssignParent"
                        control.Command.Data = settings.AssignParentLinkOn
                    Case "Headers"
                        control.Command.Data = settings.ShowHeader
                    Case "FormulaBar"
                        control.Command.Data = settings.ShowFormulaBar
                    Case "ShowVAT"
                        control.Command.Data = settings.VatEnabled
                    Case "HatInNomenclatures"
                        control.Command.Data = settings.IncludeHat
                    Case "ShowBottomView"
                        control.Command.Data = settings.ShowBottomView
                    Case "ShowColorMarks"
                        control.Command.Data = settings.ShowColorMarks
                    Case "ShowDescription"
                        control.Command.Data = settings.ShowDescription
                    ' Besides the pressed state, the caption switches to the action that reverses
                    ' the current state. A file locked for the parent shows the unlock text.
                    Case "UnLockFile"
                        control.Command.Data = settings.FileLockedForParent
                        If settings.FileLockedForParent Then
                            control.Text = My.Resources.UnlockFileForParent
                        Else
                            control.Text = My.Resources.LockFileForParent
                        End If
                    Case "Encrypt"
                        control.Command.Data = settings.Encrypted
                    Case "FormatPainter"
                        ' Format painter state comes from the form's own FormatPainterActive
                        ' value, not from settings.
                        control.Command.Data = FormatPainterActive
                End Select
            End If
        ElseIf TypeOf control Is CheckBox Then
            control.Command.Data = System.Windows.Forms.CheckState.Unchecked
            Select Case control.CommandName
                Case "SetResetOption"
                    ' If() maps the Boolean setting to Checked or Unchecked. No case here produces
                    ' Indeterminate.
                    control.Command.Data = If(settings.SetResetOption, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "SetUnitTotal"
                    control.Command.Data = If(settings.SetUnitTotal, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "SetResetForced"
                    control.Command.Data = If(settings.SetResetForced, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "ShowNullQuantityRows"
                    control.Command.Data = If(settings.NullQuantityRows, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "ShowOverheadRows"
                    control.Command.Data = If(settings.OverheadRows, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "FreezePanes"
                    control.Command.Data = If(settings.FreezePanes, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            End Select
        End If
        ' The font and colour section runs only when settings is not Nothing, and it applies to
        ' any control type, not only toggles and check boxes.
        If settings IsNot Nothing Then
            Select Case control.CommandName
                Case "FontFamily"
                    ' An empty FontName leaves the control's current value in place. Likewise, a
                    ' FontSize of 0 is treated as no value.
                    If settings.FontName <> "" Then
                        control.Command.Data = settings.FontName
                    End If
                Case "FontSize"
                    If settings.FontSize <> 0 Then
                        control.Command.Data = settings.FontSize
                    End If
                ' These two names, and any other name, are deliberately left unchanged in this
                ' block.
                Case "NomenclaturesGroupBy", "NomenclaturesFilter"
                Case Else
            End Select

            ' Enabled colour pickers get their default image mask back and a colour from settings.
            ' Disabled ones get a cleared mask, the same as in DisableIfColorpicker.
            If TypeOf control Is DropDownColorPicker Then
                Dim ddcontrol As DropDownColorPicker = DirectCast(control, DropDownColorPicker)
                If control.Enabled Then
                    ddcontrol.SmallImageColorMask = ddcontrol.DefaultSmallImage
                    ' The match uses the control's Name property against the field identifier from
                    ' NameOf. A picker whose Name differs from both field names keeps its mask but
                    ' not a new colour.
                    Select Case control.Name
                        Case NameOf(DropDownPaintBackGround)
                            ddcontrol.SelectedColor = settings.BackColor

                        Case NameOf(DropDownFontColor)
                            ddcontrol.SelectedColor = settings.ForeColor
                        Case Else
                    End Select
                Else
                    ddcontrol.SmallImageColorMask = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the colour swatch mask only when the control is a colour picker. Any other control
    ''' passes through unchanged.
    ''' </summary>
    Private Sub DisableIfColorpicker(control As Control)
        If TypeOf control Is DropDownColorPicker Then
            Dim ddcontrol As DropDownColorPicker = DirectCast(control, DropDownColorPicker)
            ddcontrol.SmallImageColorMask = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fulfils the IGuiInterface member by mirroring the flag straight onto the external rebates
    ''' button.
    ''' </summary>
    Public Sub ToggleUseExternalRebates(checked As Boolean) Implements QDAPI.IGuiInterface.ToggleUseExternalRebates
        ToggleButtonUseExternalRebates.Pressed = checked
    End Sub

    ''' <summary>
    ''' Pressed simply follows checked, True or False.
    ''' </summary>
    Public Sub ToggleButtonQueryForeign(checked As Boolean)
        If checked Then
            ToggleButtonQueryForeignProgram.Pressed = True

        Else
            ToggleButtonQueryForeignProgram.Pressed = False
        End If
    End Sub

    ''' <summary>
    ''' Pressed simply follows checked, just as for the query-foreign button.
    ''' </summary>
    Public Sub SetToggleButtonCentralizedStorage(checked As Boolean)
        If checked Then
            ToggleButtonCentralizedStorage.Pressed = True
        Else
            ToggleButtonCentralizedStorage.Pressed = False
        End If
    End Sub

    ''' <summary>
    ''' Only the chosen button is set to True. This code never sets the other identification button
    ''' to False.
    ''' </summary>
    Public Sub ToggleButtonBuildIdent(checked As Boolean) Implements QDAPI.IGuiInterface.ToggleButtonBuildIdent
        If checked Then
            ToggleButtonIdentReference.Pressed = True
        Else
            ToggleButtonIdent5fields.Pressed = True
        End If
    End Sub

    ''' <summary>
    ''' As with the build identification buttons, only one of the two is pressed. Neither is
    ''' explicitly released here.
    ''' </summary>
    Public Sub ToggleButtonArtMgrIdent(checked As Boolean) Implements QDAPI.IGuiInterface.ToggleButtonArtMgrIdent
        If checked Then
            ToggleButtonIdentifyReferenceOnly.Pressed = True
        Else
            ToggleButtonIdentifyAllFields.Pressed = True
        End If
    End Sub

End Class
