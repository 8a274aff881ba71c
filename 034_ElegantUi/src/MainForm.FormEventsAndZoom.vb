' Handles the main window's life cycle and the ribbon's zoom slider. On load it prepares the
' ribbon, hides menus listed in an XML customization file, fills the theme list, and starts a
' background thread for the longer startup work. While the form is open, resize handlers keep the
' backstage pin lists and the print preview fitted to the window. The zoom slider is split at its
' midpoint: the lower half covers zoomMinimum to about 100 percent and the upper half covers 100
' to 400 percent, and SetZoomValue reverses this mapping. On close it saves settings, releases
' Office COM objects and temporary files, and adds the session's minutes to a per-module counter
' in the registry.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.IO.IsolatedStorage
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Xml.Serialization
Imports LorsaTro.Common.CommonUtility
Imports System.Threading.Thread
Imports QDAPI.Common
Imports QDAPI
Imports QDAPI.CommonFunctions
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus, ImacrosMDIMenus, IGuiInterface, IMyWWMainform

    Private Sub MainForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This cleanup runs in a fixed order: server keys, the license token (released only when
        ' no other module still uses it), settings, Office COM objects and processes, and then
        ' temporary files.
        WriteLastServerAccessKeys(True)
        If Not OtherModuleAreInUse() Then
            LicenseVersion.ReleaseMyCurrentToken()
        End If
        SaveQDVSettings()
        ReleaseComObjectsExcel()
        ReleaseComObjectsWord()
        ReleaseOfficeProcesses()
        MyAPI.CleanUpQdvTempFiles()
        CommonUtility.CleanUpQdvTempFiles("QDVtemp_*", "QDVTempFiles", 0)

        Dim UsedTime As TimeSpan
        ' SessionWasStartedAt must be a UTC time, because it is subtracted from UtcNow here.
        UsedTime = DateTime.UtcNow - SessionWasStartedAt

        Dim minutes As Integer
        ' Partial minutes are dropped. For example, a session of 59.9 minutes adds 59, and a
        ' session under one minute adds nothing.
        minutes = CInt(Math.Floor(UsedTime.TotalMinutes))

        Dim ReadValue As Object = Nothing
        ' Each module adds to its own DWORD counter: the stored value, or 0 when the key is
        ' missing, plus this session's minutes. Any other module value writes nothing.
        Select Case CurrentQDVModule
            Case EQDVModule.QDV_Main
                Dim CurrentValue As Integer = 0
                ReadValue = AccessRegistry.ReadAKey("tmain")
                If Not IsNothing(ReadValue) Then
                    CurrentValue = CInt(ReadValue)
                End If
                AccessRegistry.WriteAKey("tmain", CurrentValue + minutes, AccessRegistry.DataType.REG_DWORD)
            Case EQDVModule.QDV_Converter
                Dim CurrentValue As Integer = 0
                ReadValue = AccessRegistry.ReadAKey("tconv")
                If Not IsNothing(ReadValue) Then
                    CurrentValue = CInt(ReadValue)
                End If
                AccessRegistry.WriteAKey("tconv", CurrentValue + minutes, AccessRegistry.DataType.REG_DWORD)
            Case EQDVModule.QDV_Management
                Dim CurrentValue As Integer = 0
                ReadValue = AccessRegistry.ReadAKey("tmana")
                If Not IsNothing(ReadValue) Then
                    CurrentValue = CInt(ReadValue)
                End If
                AccessRegistry.WriteAKey("tmana", CurrentValue + minutes, AccessRegistry.DataType.REG_DWORD)
        End Select
        ' This flag is set last, after every other cleanup step has run.
        LicenseVersion.ApplicationISQuitting = True 'Notify that QDV is closing
    End Sub

    Private Sub MainForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeControlsInBackStageView()
    End Sub

    Private Sub ResizePreviewWindow()
        ' The preview is placed 340 pixels from the panel's left edge and fills the panel's full
        ' height and the rest of its width.
        PrintPreviewControl.Top = 0
        PrintPreviewControl.Left = 340
        PrintPreviewControl.Height = PanelPrintPage.Height
        PrintPreviewControl.Width = PanelPrintPage.Width - PrintPreviewControl.Left
        ' The control is added to the panel only on the first call. Later calls only move and
        ' resize it.
        If Not PrintPreviewControlWasAdded Then
            PrintPreviewControl.Name = "PreviewControl"
            PanelPrintPage.Controls.Add(PrintPreviewControl)
            PrintPreviewControlWasAdded = True
        End If
    End Sub

    Private Sub PanelPrintPage_Resize(sender As Object, e As EventArgs) Handles PanelPrintPage.Resize
        ' The print page gets its size when it is shown, after the window was sized: the preview follows it.
        If PrintPreviewControlWasAdded Then ResizePreviewWindow()
    End Sub

    Private Sub resizePinLists()
        Dim ResListdoc As Integer
        Dim ResListPl As Integer
        ' Both lists get the form height minus 120, with a floor of 100. For example, a form
        ' height of 700 gives 580, and a height of 180 gives 60, which is raised to 100.
        ResListdoc = Me.Height - 120
        If ResListdoc < 100 Then ResListdoc = 100

        ResListPl = Me.Height - 120
        If ResListPl < 100 Then ResListPl = 100

        PinListRecentDocuments.Height = ResListdoc
        PinListRecentPlaces.Height = ResListPl
    End Sub

    Private Sub MainForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' A Static local keeps its value between calls on this form, so RaiseLoadedEvent runs only
        ' on the first Shown event.
        Static DispatchOnce As Boolean = True
        If DispatchOnce Then
            DispatchOnce = False
            RaiseLoadedEvent()
        End If
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReleaseOfficeProcesses()
        ' Layout is suspended while the ribbon, the color pickers and the control states are set
        ' up, and it resumes before the delayed-load timer starts.
        SuspendLayout()

        'Always show the quick access toolbar
        MainRibbon.QuickAccessToolbarDropDownVisible = True

        ' The control info workbook is chosen by module name, for example
        ' "GUI_Controls_QDV_Main.xlsx" when the module is QDV_Main.
        ControlInfoMain = MyAPI.LoadControlInfo("GUI_Controls_" & CurrentQDVModule.ToString & ".xlsx")
        AllowDrop = True
        BackGroundColorPicker = New Elegant.Ui.UtilityColorPicker(Me.DropDownPaintBackGround, Nothing, Me.ToggleButtonBackgroundNoFill, False)
        ForeGroundColorPicker = New Elegant.Ui.UtilityColorPicker(Me.DropDownFontColor, Nothing, Me.ToggleButtonForegroundNoFill, False)

        ' Set pressed to False to track mouse down events as well as care of visual artifacts on the DropDown button
        ToggleButtonBackgroundNoFill.Pressed = False
        ToggleButtonForegroundNoFill.Pressed = False
        HiddeMenusFromDerogationFile()

        ' Puts the controls into their initial enabled state for the global action context, before
        ' any document exists.
        EnableDisableControls(Nothing, Nothing, QDVView.UIR, Context.GlobalAction, Nothing, Nothing, Context.GlobalAction, "", True, 0, Nothing, "")
        PagingLabel.Text = ""
        NumericUpDownPrintCopies.Value = 1

        ReadUpdateStatusFromRegistry()
        InitializeVisualThemeComboBox()
        ResumeLayout()
        ' The timer fires 200 ms after the load finishes, so its work runs once the form is
        ' already on screen.
        TimerDelayLoad.Interval = 200
        TimerDelayLoad.Enabled = True
        ' The state is captured before a PrintDocument is created and its printer settings are
        ' read, and restored afterwards if it changed.
        Dim oldVisualStyleState As VisualStyles.VisualStyleState = Application.VisualStyleState
        Dim pd As New PrintDocument()
        Dim DefaultPrinterName As String = pd.PrinterSettings.PrinterName

        'Resets the visual style state if it was changed - nothing will change on the next line if not set
        If Application.VisualStyleState <> oldVisualStyleState Then
            Application.VisualStyleState = oldVisualStyleState
        End If

        LoadingThread = New System.Threading.Thread(AddressOf LongTasksAtStartup)
        LoadingThread.Name = "LongTasksAtStartup"
        ' As a background thread, it does not keep the process alive when the form closes.
        LoadingThread.IsBackground = True
        LoadingThread.Start()
        ' The API gets its reference to this form only after the startup thread has started, and
        ' FormIsLoaded is set last.
        MyAPI._InterfaceMDIForm = Me
        FormIsLoaded = True
    End Sub

    Private Sub HiddeMenusFromDerogationFile()
        Dim DerogationMenus As New List(Of String)

        'To avoid hidding the handle ribbon
        DerogationMenus.Add("BackstageViewPageTools")
        DerogationMenus.Add("DropDownTools")
        DerogationMenus.Add("ButtonCustomizeRibbon")
        DerogationMenus.Add("ButtonOpenLogFiles")
        MenusDerogationWasSet = False
        ' The file names are built from the module suffix. For example, the Converter module reads
        ' DerogationMenus_Converter.xml from both the startup folder and the user profile.
        Dim DerogationFile As String = CommonUtility.ApplicationStartupPath() & "\DerogationMenus"
        Dim DerogationFileUser As String = MyAPI.GetUserProfilePath() & "DerogationMenus"
        Dim strCustomMenus As String = ""
        Select Case CurrentQDVModule
            Case EQDVModule.QDV_Main
                strCustomMenus = "_Main"
            Case EQDVModule.QDV_Converter
                strCustomMenus = "_Converter"
            Case EQDVModule.QDV_Management
                strCustomMenus = "_Management"
            Case Else
                strCustomMenus = "_Main"
        End Select
        DerogationFile = DerogationFile & strCustomMenus & ".xml"
        DerogationFileUser = DerogationFileUser & strCustomMenus & ".xml"
        OwnerCustomizedMenus = Nothing
        CustomizedMenusWereLoadedFromAdmin = False
        ' The file in the startup folder takes precedence. When it exists, the user's copy is
        ' deleted, and any failure to delete it is ignored. The user file is read only when there
        ' is no startup-folder file.
        If IO.File.Exists(DerogationFile) Then
            OwnerCustomizedMenus = DeserializeDerogationMenus(DerogationFile)
            If IO.File.Exists(DerogationFileUser) = True Then
                'Delete possibly the deleted file
                Try
                    File.Delete(DerogationFileUser)
                Catch
                End Try
            End If
            CustomizedMenusWereLoadedFromAdmin = True
        Else
            If IO.File.Exists(DerogationFileUser) Then
                OwnerCustomizedMenus = DeserializeDerogationMenus(DerogationFileUser)
            End If
        End If
        ' Tabs hidden by the previous call are made visible again before the new list is built, so
        ' a tab removed from the file reappears.
        If Not IsNothing(OldHiddenMenuTabsByDerogation) Then
            For Each RibbonPage As RibbonTabPage In MainRibbon.TabPages
                If OldHiddenMenuTabsByDerogation.Contains(RibbonPage.Name) Then
                    RibbonPage.Visible = True
                End If
            Next
        End If
        HiddenMenuTabsByDerogation.Clear()
        ResetDerogationMenus()
        MenusDerogationWasSet = False
        If Not IsNothing(OwnerCustomizedMenus) Then
            ' Listed tab names are collected for later hiding, and other names are set hidden one
            ' control at a time. For example, "DataTab" goes into the tab list and sets the flag,
            ' while "ButtonOpenLogFiles" is set visible and leaves the flag unchanged.
            For Each Derogation As String In OwnerCustomizedMenus.FullyHiddenMenus
                Select Case Derogation
                    Case "HomeTab", "DataTab", "ViewTab", "AutomationTab", "BuildTab", "AdministrationTab", "RibbonTabPlanner", "TabPageReport", "RibbonTabPage1", "TabPageCash"
                        HiddenMenuTabsByDerogation.Add(Derogation)
                        MenusDerogationWasSet = True
                    Case Else
                        If DerogationMenus.Contains(Derogation) Then
                            SetOverallVisibilityFlagForControl(Derogation, True)
                        Else
                            SetOverallVisibilityFlagForControl(Derogation, False)
                            MenusDerogationWasSet = True
                        End If
                End Select
            Next
        End If
        ' A copy is stored rather than a reference, because HiddenMenuTabsByDerogation is cleared
        ' at the start of the next call.
        OldHiddenMenuTabsByDerogation = New List(Of String)(HiddenMenuTabsByDerogation)
    End Sub
    ''' <summary>
    ''' Returns Nothing after showing a message if the file cannot be opened or parsed. The caller
    ''' then treats the menus as not customized.
    ''' </summary>
    Private Function DeserializeDerogationMenus(ByVal FullFileName As String) As CustomizedMenus
        Dim CustomizedMenusObj As New CustomizedMenus
        Try
            Dim Reader As StreamReader = New StreamReader(FullFileName)
            Dim Serialize As XmlSerializer = New XmlSerializer(CustomizedMenusObj.GetType)
            Try
                Dim ReaderSettings As New System.Xml.XmlReaderSettings()
                ' DTD processing is prohibited and no resolver is set, so the XML cannot pull in
                ' external entities or documents.
                ReaderSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                ReaderSettings.XmlResolver = Nothing
                Using SafeReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(Reader, ReaderSettings)
                    CustomizedMenusObj = CType(Serialize.Deserialize(SafeReader), CustomizedMenus)
                End Using
            Catch q As System.Exception
                Reader.Close()
                QDAPI.Common.MsgBox(My.Resources.CannotCustomizeMenus & " " & FullFileName & vbCrLf & vbCrLf & q.Message, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "", CType(0, MsgBoxResult))
                Return Nothing
            End Try
            Reader.Close()
        Catch x As System.Exception
            QDAPI.Common.MsgBox(My.Resources.CannotCustomizeMenus & " " & FullFileName & vbCrLf & vbCrLf & x.Message, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "", CType(0, MsgBoxResult))
            Return Nothing
        End Try
        Return CustomizedMenusObj
    End Function
    Private Sub InitializeVisualThemeComboBox()
        ComboBoxThemes.Items.Clear()
        ComboBoxThemes.Items.Add(Office2013AzureWhiteTheme.Name)
        ComboBoxThemes.Items.Add(Office2013AzureLightGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013AzureDarkGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013GreenWhiteTheme.Name)
        ComboBoxThemes.Items.Add(Office2013GreenLightGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013GreenDarkGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013OrangeWhiteTheme.Name)
        ComboBoxThemes.Items.Add(Office2013OrangeLightGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013OrangeDarkGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013RedWhiteTheme.Name)
        ComboBoxThemes.Items.Add(Office2013RedLightGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2013RedDarkGreyTheme.Name)
        ComboBoxThemes.Items.Add(Office2010BlueTheme.Name)
        ComboBoxThemes.Items.Add(Office2010SilverTheme.Name)
        ComboBoxThemes.Items.Add(Office2010BlackTheme.Name)

        ' Turning on Sorted puts the added names in alphabetical order. The Office 2010 blue theme
        ' is shown unless a name matches TheCurrentThemeName exactly.
        ComboBoxThemes.Sorted = True
        ComboBoxThemes.Text = Office2010BlueTheme.Name

        For i As Integer = 0 To ComboBoxThemes.Items.Count - 1
            If ComboBoxThemes.Items(i).ToString() = TheCurrentThemeName Then
                ComboBoxThemes.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Private Shared Function GetExcelVersion() As Integer
        ' Values of -1 or less mean the version is not yet known. A successful lookup is cached,
        ' so later calls return it straight away.
        If _ExcelVersion <= -1 Then
            Dim MyExcelVersion As Integer = LorsaTro.Common.CommonUtility.AccessRegistry.GetExcelVersionFromRegistry()
            If MyExcelVersion > 0 Then
                _ExcelVersion = MyExcelVersion
                Return _ExcelVersion
            End If
            Dim oExcel As Microsoft.Office.Interop.Excel.Application = Nothing
            Dim ReturnedValue As Integer = 0
            Try
                'Start Excel and get Application object.
                oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass()
                oExcel.Caption = "[Called by QDV]"
                ' The major version is the text before the first dot. For example, "16.0" gives
                ' 16.
                ReturnedValue = CInt(oExcel.Version.Substring(0, oExcel.Version.IndexOf("."c)))
                _ExcelVersion = ReturnedValue
            Catch ex As System.Exception

            Finally
                Try
                    'Quit Excel and release the ApplicationClass object.
                    If Not oExcel Is Nothing Then
                        oExcel.Quit()
                    End If
                    Marshal.ReleaseComObject(oExcel)
                Catch
                End Try
                'GC by force because automatic does not deal well with COM objects
                GC.Collect()
            End Try
            Return ReturnedValue
        Else
            Return CInt(_ExcelVersion)
        End If
    End Function
    Private Shared Function GetWordVersion() As Integer
        ' Works the same way as GetExcelVersion, but for Word: first the registry, then a
        ' temporary Word instance, with 0 returned and the cache left unset on failure.
        If _WordVersion <= -1 Then
            Dim MyWordVersion As Integer = LorsaTro.Common.CommonUtility.AccessRegistry.GetWordVersionFromRegistry()
            If MyWordVersion > 0 Then
                _WordVersion = MyWordVersion
                Return _WordVersion
            End If
            Dim oWord As Microsoft.Office.Interop.Word.Application = Nothing
            Dim ReturnedValue As Integer = 0
            Try
                'Start Word and get Application object.
                oWord = New Microsoft.Office.Interop.Word.ApplicationClass()
                oWord.Caption = "[Called by QDV]"
                ReturnedValue = CInt(oWord.Version.Substring(0, oWord.Version.IndexOf("."c)))
                _WordVersion = ReturnedValue
            Catch ex As System.Exception

            Finally
                Try
                    'Quit Word and release the ApplicationClass object.
                    If Not oWord Is Nothing Then
                        oWord.Quit()
                    End If
                    Marshal.ReleaseComObject(oWord)
                Catch
                End Try
                'GC by force because automatic does not deal well with COM objects
                GC.Collect()
            End Try
            Return ReturnedValue
        Else
            Return CInt(_WordVersion)
        End If
    End Function
    ' Create a "background" of solid color for MDI forms
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' The whole client area is filled with _formBackColor, and the base method is not called.
        Using BackBrush As New SolidBrush(_formBackColor)
            e.Graphics.FillRectangle(BackBrush, Me.ClientRectangle)
        End Using
    End Sub
    Private Sub MainForm_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' A size change starts the indicator timer, if one exists, and its Tick handler stops it
        ' again after one interval.
        If _indicatorUpdateTimer IsNot Nothing Then
            _indicatorUpdateTimer.Start()
        End If
    End Sub
    Private Sub IndicatorUpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _indicatorUpdateTimer.[Stop]()
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Isolated storage is written before the base method raises Closing, so it happens before
        ' MainForm_FormClosed runs.
        SaveToIsolatedStorage()
        MyBase.OnClosing(e)
    End Sub
    Private Sub CloseOfApplicationMenuButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles applicationMenu1.ExitButtonClick, CloseOfApplicationMenuButton.Click
        Me.Close()
    End Sub

#Region "Options UFO"
    Private Sub ApplicationMenu_OptionsButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles applicationMenu1.OptionsButtonClick
        ShowOptionsForm()
    End Sub
    Private Sub ShowOptionsForm()
        Using o As Elegant.Ui.QDV.OptionsForm = New Elegant.Ui.QDV.OptionsForm()
            o.Owner = Me
            o.ShowDialog(Me)
        End Using
    End Sub
#End Region

    Protected Overloads Overrides Sub OnShown(ByVal e As EventArgs)
        ' This (sometimes) prevents a brief rendering glitch when loading.
        MainRibbon.ApplicationButtonAnimationEnabled = QDVModuleSettings.ApplicationButtonAnimationEnabled
        MyBase.OnShown(e)
        Activate()
    End Sub

    Private Sub RtlCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RTLCheckBox.CheckedChanged
        If RTLCheckBox.Checked Then
            ' Layout direction is changed on both the form and the default for new popups, so
            ' menus opened later follow the same direction.
            RightToLeftLayout = True
            RightToLeft = RightToLeft.Yes
            Popup.DefaultRightToLeft = RightToLeft.Yes
        Else
            RightToLeftLayout = False
            RightToLeft = RightToLeft.No
            Popup.DefaultRightToLeft = RightToLeft.No
        End If
    End Sub
    Private Sub MainRibbon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MainRibbon.Click
    End Sub

    Private Sub MainRibbon_CurrentTabPageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MainRibbon.CurrentTabPageChanged
        ' OldTabPage is cleared only when the tab change did not come from code that set
        ' OwnChanging.
        If Not OwnChanging Then
            OldTabPage = Nothing
        End If
    End Sub
    ' Redraws the MainForm to handle minimizing of the ribbon.
    Private Sub Ribbon_MinimizedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MainRibbon.MinimizedChanged
        Invalidate()

    End Sub

#Region "Zoom Trackbar"
    Private Sub ZoomSlider_ValueChanged(ByVal sender As Object, ByVal e As SliderValueChangedEventArgs) Handles ZoomSlider.ValueChanged
        ' The percentage shown on the indicator button and passed with ZoomFactorChanged is the
        ' mapped zoom level, not the raw slider value.
        Dim newZoomLevel As Integer = ReflectZoomSliderValueChanged(ZoomSlider)
        ScaleIndicatorButton.Text = [String].Format("{0}%", newZoomLevel)

        RaiseEvent ZoomFactorChanged(sender, newZoomLevel)
    End Sub

    Private Function ReflectZoomSliderValueChanged(ByVal slider As Slider) As Integer
        ' The midpoint is half the range and is not offset by Minimum, so the mapping below treats
        ' the slider as starting at 0. For example, Minimum 0 and Maximum 200 give a midpoint of
        ' 100.
        Dim middleValue As Integer = CInt((slider.Maximum - slider.Minimum) / 2)
        Dim newZoomLevel As Integer
        If slider.Value <= middleValue Then
            ' Lower half: zoomMinimum plus a share of 90. With a midpoint of 100, a value of 50
            ' gives zoomMinimum + 45, and the midpoint itself gives zoomMinimum + 90.
            newZoomLevel = zoomMinimum

            If slider.Value > slider.Minimum Then
                newZoomLevel += Convert.ToInt32(CSng(slider.Value) / CSng(middleValue) * 90)
            End If
        Else
            ' Upper half: 100 plus a share of 300. With a midpoint of 100, a value of 150 gives
            ' 250, and 200 gives 400.
            newZoomLevel = 100

            newZoomLevel += Convert.ToInt32(CSng(slider.Value - middleValue) / CSng(middleValue) * 300)
        End If
        Return newZoomLevel
    End Function

    Public Sub SetZoomValue(ByVal ZoomValue As Integer, ByVal enabled As Boolean) Implements IGuiInterface.SetZoomValue
        Dim slider As Slider = ZoomSlider
        Dim middleValue As Integer = CInt((slider.Maximum - slider.Minimum) / 2)
        Dim sliderValue As Integer = middleValue

        ' The requested zoom is clamped to the range zoomMinimum to zoomMaximum before being
        ' mapped back to a slider position.
        ZoomValue = Math.Max(zoomMinimum, ZoomValue)
        ZoomValue = Math.Min(zoomMaximum, ZoomValue)

        If ZoomValue <= 100 Then
            ' This reverses the two halves of ReflectZoomSliderValueChanged. For example, with a
            ' midpoint of 100, a zoom of 250 gives (150 * 100 / 300) + 100 = 150.
            sliderValue = CInt((ZoomValue - zoomMinimum) * CSng(middleValue) / 90)
        Else
            sliderValue = CInt(CSng(ZoomValue - 100) * CSng(middleValue) / 300 + middleValue)
        End If

        ' Setting Value raises ValueChanged, so ZoomFactorChanged is raised again with the mapped
        ' level.
        ZoomSlider.Value = sliderValue
        ZoomSlider.Enabled = enabled
    End Sub

#End Region


    ' This advices the PopupMenus to update the ToggleButtonPanels if a ToggleButtonPanels Pressed is changed.
    Private Sub AdvisePopupMenuToggleButtonsPressedChangedEvent(ByVal menu As PopupMenu)
        ' Each call adds another subscription, so advising the same menu twice makes the handler
        ' run twice for each change.
        For Each menuItem As Control In menu.Items
            Dim tgBtn As ToggleButton = TryCast(menuItem, ToggleButton)
            If Not tgBtn Is Nothing Then
                AddHandler tgBtn.PressedChanged, AddressOf PopupMenuToggleButton_PressedChangedCommonHandler
            End If
        Next
    End Sub
    Private Sub PopupMenuToggleButton_PressedChangedCommonHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim tgnButton As ToggleButton = TryCast(sender, ToggleButton)
        If Not tgnButton Is Nothing Then
            Dim menu As PopupMenu = TryCast(Popup.GetParentPopup(tgnButton), PopupMenu)
            If Not menu Is Nothing Then
                Dim drpDwn As DropDown = TryCast(menu.Owner, DropDown)
                If Not drpDwn Is Nothing Then
                    ' Only a button becoming pressed is copied to its owning DropDown. Releasing a
                    ' button leaves the DropDown's image and text unchanged.
                    If tgnButton.Pressed Then
                        'set the caption and image of drpDwn
                        drpDwn.DefaultLargeImage = tgnButton.DefaultLargeImage
                        drpDwn.Text = tgnButton.Text
                        drpDwn.DescriptionText = tgnButton.DescriptionText
                    End If
                End If
            End If
        End If
    End Sub

#Region "Backstage view"
    Private Sub BackstageViewButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Any backstage button hides the backstage view, and only the exit button also closes the
        ' form.
        MainRibbon.BackstageViewVisible = False
        If sender Is BackstageViewButtonExit Then Close()
    End Sub

#End Region
#Region "Sample Backstage View"
    Private Sub SampleBackstageView_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The active MDI child is remembered when the backstage opens and activated again when
            ' it closes.
            If Not SampleBackstageView.Visible Then
                If currentform IsNot Nothing Then
                    currentform.Activate()
                End If
            Else
                currentform = ActiveMdiChild
            End If
            StatusBar.Enabled = Not SampleBackstageView.Visible
            If SampleBackstageView.Visible Then
                ' While the backstage is shown, the minimum size is raised to a scaled 880 by 570,
                ' and the earlier minimum size is restored when it closes.
                _oldMinimumSize = MinimumSize
                MinimumSize = ContentScale.ScaleSize(New Size(880, 570))

                ' The recent lists are refreshed each time the backstage opens, and settings are
                ' saved each time it closes.
                RecentDocuments.PopulateRecentLists()
            Else
                MinimumSize = _oldMinimumSize
                SaveQDVSettings()
            End If
            PreviewHandling()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub SampleBackstageView_CurrentPageChanged(ByVal sender As Object, ByVal e As EventArgs)
        PreviewHandling()
    End Sub
    Private Sub ResizeControlsInBackStageView()
        ' The first call adds the print preview to its panel, because ResizePreviewWindow adds it
        ' when it is missing.
        resizePinLists()
        ResizePreviewWindow()
    End Sub
    Private Sub fontComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxFont.SelectedIndexChanged
        ' Update forces the combo box to repaint at once after its selection changes.
        ComboBoxFont.Update()
    End Sub

    Private Sub ShowContextualTabsCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowContextualTabsCheckBox.CheckedChanged
        ' The reporting contextual tab is visible exactly while the check box is checked.
        ReportingContextualTab.Visible = ShowContextualTabsCheckBox.Checked

    End Sub


#End Region

End Class
