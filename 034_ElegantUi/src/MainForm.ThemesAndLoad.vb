' Applies the form's visual themes, blinks the refresh buttons, saves window settings on close,
' prepares the form on load and writes the ribbon layout into a worksheet. GetThemeFromName turns
' a stored theme name into an EmbeddedTheme value. The theme-based ChangeVisualTheme picks fixed
' colors for each theme and passes them to the color-based overload, which can also load the skin
' and then repaints the form. OnLoad applies a theme without loading its skin, then fills the
' update choices and the edition label before calling the base class. FillInfoFromTabPage writes
' one worksheet row per ribbon group, dialog launcher and child control, using a row counter
' passed by reference, and adds each group and child control to a dictionary keyed by name.
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Implements QDV.IProgressStatus
    Implements QDAPI.ImacrosMDIMenus
    Implements QDAPI.IGuiInterface

    Implements IMyWWMainform

#Region "Variables"
#End Region



    ''' <summary>
    ''' The closing code saves this ribbon's ApplicationButtonAnimationEnabled setting, and each
    ''' handled theme case assigns it SampleBackstageView.
    ''' </summary>
    Private WithEvents MainRibbon As Ribbon

    ''' <summary>
    ''' OnLoad gives this picker Red as its RecentColor.
    ''' </summary>
    Public WithEvents DropDownFontColor As DropDownColorPicker
    ''' <summary>
    ''' OnLoad gives this picker Yellow as its RecentColor.
    ''' </summary>
    Public WithEvents DropDownPaintBackGround As DropDownColorPicker

    ''' <summary>
    ''' The timer is turned off while the handler runs and turned back on at the end. There is no
    ''' Try/Finally, so an exception in between leaves the timer off. Each tick while the refresh
    ''' button is enabled swaps the two images: on the first tick ShownBlinker is False, so the
    ''' refresh button turns white, the panel button turns red and the flag becomes True; the next
    ''' tick reverses this.
    ''' </summary>
    Private Sub BlinkingTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlinkingTimer.Tick

        BlinkingTimer.Enabled = False
        If ButtonRefreshData.Enabled Then
            PanelRefreshButton.Enabled = True
            If ShownBlinker = False Then
                ButtonRefreshData.SmallImages.SetImage(ButtonState.Normal, My.Resources.Refresh_White)
                PanelRefreshButton.SmallImages.SetImage(ButtonState.Normal, My.Resources.Refresh_Red)
                ShownBlinker = True
            Else
                ButtonRefreshData.SmallImages.SetImage(ButtonState.Normal, My.Resources.Refresh_Red)
                PanelRefreshButton.SmallImages.SetImage(ButtonState.Normal, My.Resources.Refresh_White)
                ShownBlinker = False
            End If
        Else
            ' When the refresh button is disabled the images are left alone, so the panel button
            ' keeps whichever image the last blink set.
            PanelRefreshButton.Enabled = False
        End If
        BlinkingTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' WindowState is saved before it is reset below, so the saved value is still the state the
    ''' user left the form in.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        QDVModuleSettings.MainWindowState = Me.WindowState
        QDVModuleSettings.ApplicationButtonAnimationEnabled = MainRibbon.ApplicationButtonAnimationEnabled

        ' The form returns to Normal before Location and Size are read, so the saved bounds are
        ' the normal-window bounds and not the maximized or minimized ones. The base call comes
        ' last, after all settings are saved.
        Me.WindowState = FormWindowState.Normal
        QDVModuleSettings.MainLocation = Me.Location
        QDVModuleSettings.MainSize = Me.Size
        MyBase.OnClosed(e)
    End Sub

    ''' <summary>
    ''' Compares the name with each theme object's Name. Any name that matches none of them, such as
    ''' a misspelling or an empty string, falls back to Office2010Blue. Office2010Blue and the
    ''' Office2007 themes have no case of their own, so Office2010Blue can only come from this
    ''' fallback.
    ''' </summary>
    Private Shared Function GetThemeFromName(ByVal ThemeName As String) As EmbeddedTheme
        Select Case ThemeName
            Case Office2010BlackTheme.Name : Return EmbeddedTheme.Office2010Black
            Case Office2010SilverTheme.Name : Return EmbeddedTheme.Office2010Silver
            Case Office2013AzureWhiteTheme.Name : Return EmbeddedTheme.Office2013AzureWhite
            Case Office2013AzureLightGreyTheme.Name : Return EmbeddedTheme.Office2013AzureLightGrey
            Case Office2013AzureDarkGreyTheme.Name : Return EmbeddedTheme.Office2013AzureDarkGrey
            Case Office2013GreenWhiteTheme.Name : Return EmbeddedTheme.Office2013GreenWhite
            Case Office2013GreenLightGreyTheme.Name : Return EmbeddedTheme.Office2013GreenLightGrey
            Case Office2013GreenDarkGreyTheme.Name : Return EmbeddedTheme.Office2013GreenDarkGrey
            Case Office2013OrangeWhiteTheme.Name : Return EmbeddedTheme.Office2013OrangeWhite
            Case Office2013OrangeLightGreyTheme.Name : Return EmbeddedTheme.Office2013OrangeLightGrey
            Case Office2013OrangeDarkGreyTheme.Name : Return EmbeddedTheme.Office2013OrangeDarkGrey
            Case Office2013RedWhiteTheme.Name : Return EmbeddedTheme.Office2013RedWhite
            Case Office2013RedLightGreyTheme.Name : Return EmbeddedTheme.Office2013RedLightGrey
            Case Office2013RedDarkGreyTheme.Name : Return EmbeddedTheme.Office2013RedDarkGrey
            Case Else : Return EmbeddedTheme.Office2010Blue
        End Select
    End Function

    ' Change the visual theme of this form
    Private Sub ChangeVisualTheme(theme As EmbeddedTheme, surroundOnly As Boolean)
        ' Each theme case with a body turns off the themed background on the layout panel, gives
        ' the panel a fixed color, passes fore and back colors to the color overload, and then
        ' sets the backstage view. For example, Office2010Black gives the panel gray 167 and the
        ' form a black foreground on gray 115. An enum value with no case here changes nothing.
        Select Case theme
            Case EmbeddedTheme.Office2010Black
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(167, 167, 167)

                ChangeVisualTheme(Color.FromArgb(0, 0, 0), Color.FromArgb(115, 115, 115), EmbeddedTheme.Office2010Black, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2010Blue
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(183, 204, 228)

                ChangeVisualTheme(Color.FromArgb(30, 57, 91), Color.FromArgb(216, 229, 244), EmbeddedTheme.Office2010Blue, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2010Silver
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(196, 200, 205)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(227, 230, 232), EmbeddedTheme.Office2010Silver, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013AzureWhite
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(255, 255, 255)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(255, 255, 255), EmbeddedTheme.Office2013AzureWhite, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013AzureLightGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(246, 246, 246)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(246, 246, 246), EmbeddedTheme.Office2013AzureLightGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013AzureDarkGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(229, 229, 229)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(229, 229, 229), EmbeddedTheme.Office2013AzureDarkGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013GreenWhite
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(255, 255, 255)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(255, 255, 255), EmbeddedTheme.Office2013GreenWhite, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013GreenLightGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(246, 246, 246)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(246, 246, 246), EmbeddedTheme.Office2013GreenLightGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013GreenDarkGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(229, 229, 229)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(229, 229, 229), EmbeddedTheme.Office2013GreenDarkGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013OrangeWhite
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(255, 255, 255)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(255, 255, 255), EmbeddedTheme.Office2013OrangeWhite, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013OrangeLightGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(246, 246, 246)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(246, 246, 246), EmbeddedTheme.Office2013OrangeLightGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013OrangeDarkGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(229, 229, 229)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(229, 229, 229), EmbeddedTheme.Office2013OrangeDarkGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013RedWhite
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(255, 255, 255)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(255, 255, 255), EmbeddedTheme.Office2013RedWhite, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013RedLightGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(246, 246, 246)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(246, 246, 246), EmbeddedTheme.Office2013RedLightGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2013RedDarkGrey
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(229, 229, 229)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(229, 229, 229), EmbeddedTheme.Office2013RedDarkGrey, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            Case EmbeddedTheme.Office2007Blue
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(196, 200, 205)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(227, 230, 232), EmbeddedTheme.Office2007Blue, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
            ' Office2007Black matches this empty case, so the form keeps its current colors and
            ' skin.
            Case EmbeddedTheme.Office2007Black
            ' Uses the same panel and form colors as Office2010Silver and Office2007Blue, but
            ' loads the Office2007Silver skin.
            Case EmbeddedTheme.Office2007Silver
                ' Asign a fixed theme
                FormControlsHorizontalLayoutPanel.UseVisualThemeForBackground = False
                FormControlsHorizontalLayoutPanel.BackColor = Color.FromArgb(196, 200, 205)

                ChangeVisualTheme(Color.FromArgb(59, 59, 59), Color.FromArgb(227, 230, 232), EmbeddedTheme.Office2007Silver, surroundOnly)

                MainRibbon.BackstageView = SampleBackstageView
        End Select
    End Sub

    ''' <summary>
    ''' The combo box's selected item is cast straight to QDV.Theme, with no type check first.
    ''' </summary>
    Public ReadOnly Property CurrentTheme As QDV.Theme
        Get
            Return CType(VisualThemeComboBox.SelectedItem, QDV.Theme)
        End Get
    End Property


    ' Change the visual theme of this form
    Private Sub ChangeVisualTheme(formForeColor As System.Drawing.Color, formBackColor As System.Drawing.Color, theme As EmbeddedTheme, surroundOnly As Boolean)
        ' The wait cursor stays on while the skin may be loading. The Finally block puts back the
        ' earlier cursor and repaints even if LoadEmbeddedTheme throws, and the exception still
        ' reaches the caller.
        Dim prevCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Try
            ' When surroundOnly is True, no skin is loaded and only the form's own colors change.
            If Not surroundOnly Then

                SkinManager.LoadEmbeddedTheme(theme, Product.Spreadsheet)
            End If

            Me.ForeColor = formForeColor
            Me.BackColor = formBackColor

            ' The applied background is stored in _formBackColor as well as set on the form
            ' itself.
            Me._formBackColor = formBackColor

        Finally
            ' Passing True also invalidates the child controls, so they repaint with the new
            ' colors.
            Me.Invalidate(True)
            Me.Cursor = prevCursor
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Runs before anything else in OnLoad, with surroundOnly True. The panel becomes gray 229
        ' and the form gets fore color 59 on back color 229, without loading the RedDarkGrey skin.
        ChangeVisualTheme(EmbeddedTheme.Office2013RedDarkGrey, True)

        _contentPanel = New QDV.ContentPanel()
        _contentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        _contentPanel.BringToFront()


        ' Must be done into code
        DropDownPaintBackGround.RecentColor = Color.Yellow
        ' The pickers get their recent colors here, in code, and not in the designer.
        DropDownFontColor.RecentColor = Color.Red

        ' Set for Greyed Buttons
        If IsGreyButton() Then
            ' Only one of the two favorite-database buttons is handled, depending on IsGreyButton:
            ' the grey one leaves the disable list or the normal one joins it.
            RemoveFromDisableList("ButtonOpenFavoriteDatabaseGrey")
        Else
            AddToDisableList("ButtonOpenFavoriteDatabase")
        End If

        ' Set Combobox Update
        ComboBoxUpdate.Items.Clear()

        ' Each choice's position comes from the order it is added: 0 official, 1 official beta, 2
        ' manual install only, 3 updates disabled. The list is cleared first, so these four are
        ' the only entries.
        ComboBoxUpdate.Items.Add(My.Resources.DownloadPromptOfficial)
        ComboBoxUpdate.Items.Add(My.Resources.DownloadPromptOfficialBeta)
        ComboBoxUpdate.Items.Add(My.Resources.AllowOnlyManualInstall)
        ComboBoxUpdate.Items.Add(My.Resources.DisableUpdates)

        ' Do we show the button used to purchase the edition?
        VersionLabel.Text = My.Resources.LblVersion & " " & LicenseVersion.FullVersionAsText()

        ' Free, Small Business and Enterprise show the button for getting an extended edition. Any
        ' other value, even one not named here, is labeled Ultimate Edition and hides that button.
        Version = LicenseVersion.WhichVersion()
        Select Case Version
            Case LicenseVersion.QDV7Versions.Free : SeparatorVersion.Text = "Free Edition" : ButtonGetExtendedEdition.Visible = True
            Case LicenseVersion.QDV7Versions.Small : SeparatorVersion.Text = "Small Business Edition" : ButtonGetExtendedEdition.Visible = True
            Case LicenseVersion.QDV7Versions.Enterprise : SeparatorVersion.Text = "Enterprise Edition" : ButtonGetExtendedEdition.Visible = True
            Case Else : SeparatorVersion.Text = "Ultimate Edition" : ButtonGetExtendedEdition.Visible = False
        End Select

        ' The base call raises Load, so handlers see the theme colors, update entries and
        ' edition already set. An exception from it propagates to the caller.
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Because row is passed ByRef, the caller's counter ends on the first row after everything
    ''' written here. Column 0 holds the tab text, 1 the group text, 2 the child name, 7 the command
    ''' name, 8 the type, 9 the name and 10 the depth level; columns 3 to 6 are not written here.
    ''' Dictionary.Add throws ArgumentException on a name already present, so group and child names
    ''' must be unique across all calls that share CtrlOverview. Example: starting at row 5, a group
    ''' with a visible launcher and two non-separator children writes rows 5 to 8, plus any rows
    ''' FillNextLevel adds.
    ''' </summary>
    Private Sub FillInfoFromTabPage(ByVal sheet As SpreadsheetGear.IWorksheet, ByRef row As Integer, ByVal tab As RibbonTabPage, ByVal CtrlOverview As Dictionary(Of String, Control))
        ' Only RibbonGroup controls on the tab are processed; any other control on the tab is
        ' skipped.
        For Each ctrl As Control In tab.Controls
            If TypeOf (ctrl) Is RibbonGroup Then

                sheet.Cells(row, 0).Value = tab.Text
                sheet.Cells(row, 1).Value = ctrl.Text
                sheet.Cells(row, 7).Value = ctrl.CommandName
                sheet.Cells(row, 8).Value = ctrl.GetType.ToString
                sheet.Cells(row, 9).Value = ctrl.Name
                sheet.Cells(row, 10).Value = 1
                row = row + 1

                CtrlOverview.Add(ctrl.Name, ctrl)

                Dim group As RibbonGroup = CType(ctrl, RibbonGroup)
                ' A launcher row is written only when the launcher is visible and has a non-empty
                ' command name. Its name is built from the group's name plus "LauncherButton", and
                ' it is not added to the dictionary.
                If group.DialogLauncherButtonVisible = True And group.DialogLauncherButtonCommandName <> "" Then
                    sheet.Cells(row, 0).Value = tab.Text
                    sheet.Cells(row, 1).Value = ctrl.Text
                    sheet.Cells(row, 2).Value = "DialogLauncherButton"
                    sheet.Cells(row, 7).Value = group.DialogLauncherButtonCommandName
                    sheet.Cells(row, 8).Value = "DialogLauncherButton"
                    sheet.Cells(row, 9).Value = ctrl.Name & "LauncherButton"
                    sheet.Cells(row, 10).Value = 2
                    row = row + 1
                End If

                For Each ctrl2 As Control In group.Controls
                    ' IsSeparator receives the sheet, the current row and level 1. When it returns
                    ' True, this loop writes no row for that child and does not add it to the
                    ' dictionary.
                    If Not IsSeparator(sheet, row, ctrl2, 1) Then
                        sheet.Cells(row, 0).Value = tab.Text
                        sheet.Cells(row, 1).Value = ctrl.Text
                        sheet.Cells(row, 2).Value = ctrl2.Name
                        sheet.Cells(row, 7).Value = ctrl2.CommandName
                        sheet.Cells(row, 8).Value = ctrl2.GetType.ToString
                        sheet.Cells(row, 9).Value = ctrl2.Name
                        sheet.Cells(row, 10).Value = 2
                        row = row + 1
                        CtrlOverview.Add(ctrl2.Name, ctrl2)
                        ' Called after the row counter moves past this child and after the child
                        ' is added to the dictionary. Rows for its nested controls therefore
                        ' appear right below it at level 3.
                        FillNextLevel(sheet, row, ctrl2, 3, CtrlOverview)
                    End If
                Next

            End If
        Next
    End Sub

End Class
