' Builds a tree of QDVMenus_APIControl nodes that mirrors the ribbon's menus, and records the
' starting visibility of each menu control it visits. GetControlsForUserAPI walks the backstage
' view first, then the ribbon tab pages filtered by CurrentQDVModule, then the contextual tabs.
' The tab walk goes through GetControlsFromTabPageForUserAPI and, for nested groups and popups,
' the recursive GetSubControlsFromTabPageForUserAPI; all of them fill the shared
' FlatListOfAllMenuControls dictionary, keyed by control name. The helpers below set or clear the
' HideByDerogation flag across the five ControlInfo dictionaries, and the customize-ribbon click
' handler either clears those flags after a password check or opens the customization dialog.
Imports System.Runtime.InteropServices
Imports SpreadsheetGear
Imports LorsaTro.Common

Imports WSserviceGlobal.Service
Imports QDAPI.Common
Imports LorsaTro.BD.Common
Imports Elegant.Ui.Ribbon
Imports QDAPI
Imports LorsaTro
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Runtime.InteropServices.Marshal
Imports Elegant.Ui.My.Resources

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus
    Implements IGuiInterface, ImacrosMDIMenus, LorsaTro.Common.IMyWWMainform

    ''' <summary>
    ''' Fills a local list and assigns it to the MenuTabPages field only at the end, so the field is
    ''' replaced in one step by a finished tree. The first node in the list is always the backstage
    ''' view, followed by the tab pages and then the contextual tab pages. FlatListOfAllMenuControls
    ''' is added to but never cleared here, so entries from an earlier call stay in place.
    ''' </summary>
    Private Sub GetControlsForUserAPI()
        Dim MenuTabPages As List(Of QDVMenus_APIControl) = New List(Of QDVMenus_APIControl)
        Dim ApplicationMenuMain As QDVMenus_APIControl = New QDVMenus_APIControl

        ' The backstage root hangs off the ribbon like a tab page, so it uses the same parent
        ' fields as the tab nodes built later. It has no image of its own.
        ApplicationMenuMain.Controls = New List(Of QDVMenus_APIControl)
        ApplicationMenuMain.ParentControlName = "Ribbon"
        ApplicationMenuMain.ParentControlText = ""
        ApplicationMenuMain.ParentControlType = "Elegant.Ui.Ribbon"
        ApplicationMenuMain.Name = SampleBackstageView.Name
        ApplicationMenuMain.Text = MainRibbon.ApplicationButtonText
        ApplicationMenuMain.Type = SampleBackstageView.GetType.ToString
        ApplicationMenuMain.BestImage = Nothing
        ' Only the controls listed here are visited, in this order, and that order becomes the
        ' order of the root's children. Anything else placed in the backstage view is not part of
        ' the tree.
        Dim ControlsBacstageSubMenu As List(Of Control) = New List(Of Control)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonNew)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonSave)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonSaveAs)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonOpen)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonBrowser)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonClose)
        ControlsBacstageSubMenu.Add(Me.BackstageViewPageRecent)
        ControlsBacstageSubMenu.Add(Me.BackstageViewPage2)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonSamples)
        ControlsBacstageSubMenu.Add(Me.BackstageViewPageHelp)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonOptions)
        ControlsBacstageSubMenu.Add(Me.BackstageViewPageTools)
        ControlsBacstageSubMenu.Add(Me.BackstageViewButtonExit)

        Dim APINewMenu As QDVMenus_APIControl
        For Each MyControl In ControlsBacstageSubMenu
            ' Types are matched by their exact full name, so a class derived from one of these
            ' Elegant.Ui types does not match. Pages become nodes with children; the three
            ' button-like types in the ElseIf become leaf nodes.
            If MyControl.GetType.ToString = "Elegant.Ui.BackstageViewPage" Then
                APINewMenu = New QDVMenus_APIControl
                APINewMenu.ParentControlName = ApplicationMenuMain.Name
                APINewMenu.ParentControlText = ApplicationMenuMain.Text
                APINewMenu.ParentControlType = ApplicationMenuMain.Type
                APINewMenu.Text = MyControl.Text
                APINewMenu.CommandName = MyControl.CommandName
                APINewMenu.Type = MyControl.GetType.ToString
                APINewMenu.Name = MyControl.Name
                APINewMenu.BestImage = GetBestImageFromMenu(MyControl)
                APINewMenu.InitialStateIsVisible = MyControl.Visible
                APINewMenu.Controls = New List(Of QDVMenus_APIControl)
                Dim MyControl1 As Control
                ' Only Panel children of a page are searched, and only one level into each panel.
                ' A Button, ComboBox or DropDown sitting directly on the page, or nested deeper,
                ' is not collected.
                For Each MyControl1 In MyControl.Controls
                    If MyControl1.GetType.ToString = "Elegant.Ui.Panel" Then
                        For Each MyControl2 As System.Windows.Forms.Control In MyControl1.Controls
                            If MyControl2.GetType.ToString = "Elegant.Ui.Button" Or MyControl2.GetType.ToString = "Elegant.Ui.ComboBox" Or MyControl2.GetType.ToString = "Elegant.Ui.DropDown" Then
                                Dim MyMenuControl As Control = MyControl2
                                Dim APIControl As QDVMenus_APIControl = New QDVMenus_APIControl
                                APIControl.ParentControlName = APINewMenu.Name
                                APIControl.ParentControlText = APINewMenu.Text
                                APIControl.ParentControlType = APINewMenu.Type
                                APIControl.Text = MyMenuControl.Text
                                APIControl.CommandName = MyMenuControl.CommandName
                                APIControl.Type = MyMenuControl.GetType.ToString
                                APIControl.Name = MyMenuControl.Name
                                APIControl.BestImage = GetBestImageFromMenu(MyMenuControl)
                                APIControl.InitialStateIsVisible = MyMenuControl.Visible
                                ' A DropDown found in a backstage panel gets one extra level made
                                ' from the Button items of its popup. The popup must be a
                                ' PopupMenu: DirectCast throws on any other popup type, and a
                                ' missing popup makes the For Each fail.
                                If MyControl2.GetType.ToString = "Elegant.Ui.DropDown" Then
                                    APIControl.Controls = New List(Of QDVMenus_APIControl)
                                    Dim popup As PopupMenu = DirectCast((DirectCast(MyControl2, DropDown)).Popup, PopupMenu)
                                    Dim APISubControl As QDVMenus_APIControl
                                    For Each MySubControl As System.Windows.Forms.Control In popup.Items
                                        If MySubControl.GetType.ToString = "Elegant.Ui.Button" Then
                                            Dim MyPopupButton As Control = MySubControl
                                            APISubControl = New QDVMenus_APIControl
                                            APISubControl.ParentControlName = APIControl.Name
                                            APISubControl.ParentControlText = APIControl.Text
                                            APISubControl.ParentControlType = APIControl.Type
                                            APISubControl.Text = MyPopupButton.Text
                                            APISubControl.CommandName = MyPopupButton.CommandName
                                            APISubControl.Type = MyPopupButton.GetType.ToString
                                            APISubControl.Name = MyPopupButton.Name
                                            APISubControl.BestImage = GetBestImageFromMenu(MyPopupButton)
                                            APISubControl.InitialStateIsVisible = MyPopupButton.Visible
                                            ' The first control seen with a given name keeps its
                                            ' visibility in the flat list; later controls with the
                                            ' same name are ignored. Because popup buttons are
                                            ' recorded before their DropDown, and a page's panel
                                            ' controls before the page, a page P holding button B
                                            ' records B first and then P.
                                            If Not FlatListOfAllMenuControls.ContainsKey(MyPopupButton.Name) Then
                                                FlatListOfAllMenuControls.Add(MyPopupButton.Name, MyPopupButton.Visible)
                                            End If
                                            APIControl.Controls.Add(APISubControl)
                                        End If
                                    Next

                                End If
                                If Not FlatListOfAllMenuControls.ContainsKey(MyMenuControl.Name) Then
                                    FlatListOfAllMenuControls.Add(MyMenuControl.Name, MyMenuControl.Visible)
                                End If
                                APINewMenu.Controls.Add(APIControl)
                            End If
                        Next
                    End If
                Next
                ' The page node is attached and recorded only after all of its panel controls have
                ' been added to it.
                ApplicationMenuMain.Controls.Add(APINewMenu)
                If Not FlatListOfAllMenuControls.ContainsKey(MyControl.Name) Then
                    FlatListOfAllMenuControls.Add(MyControl.Name, MyControl.Visible)
                End If
            ElseIf MyControl.GetType.ToString = "Elegant.Ui.BackstageViewButton" Or MyControl.GetType.ToString = "Elegant.Ui.ComboBox" Or
                    MyControl.GetType.ToString = "Elegant.Ui.DropDown" Then
                ' Top-level backstage buttons, combo boxes and drop-downs become leaves. Their
                ' Controls list stays unset, and the popup of a drop-down at this level is not
                ' walked.
                Dim APIControlSingleMenu = New QDVMenus_APIControl
                APIControlSingleMenu.ParentControlName = ApplicationMenuMain.Name
                APIControlSingleMenu.ParentControlText = ApplicationMenuMain.Text
                APIControlSingleMenu.ParentControlType = ApplicationMenuMain.Type
                APIControlSingleMenu.Text = MyControl.Text
                APIControlSingleMenu.CommandName = MyControl.CommandName
                APIControlSingleMenu.Type = MyControl.GetType.ToString
                APIControlSingleMenu.Name = MyControl.Name
                APIControlSingleMenu.BestImage = GetBestImageFromMenu(MyControl)
                APIControlSingleMenu.InitialStateIsVisible = MyControl.Visible
                ApplicationMenuMain.Controls.Add(APIControlSingleMenu)
                If Not FlatListOfAllMenuControls.ContainsKey(MyControl.Name) Then
                    FlatListOfAllMenuControls.Add(MyControl.Name, MyControl.Visible)
                End If
            End If
        Next
        MenuTabPages.Add(ApplicationMenuMain)

        ' Tabs hidden for the current module are skipped before any node is built, so neither they
        ' nor their controls reach the tree or the flat list. For example, with CurrentQDVModule
        ' set to ProductionQDV, a tab named "BuildTab" is skipped, while AdminQDV skips only
        ' "BuildTab". Any other module value includes every tab page.
        For Each tab As RibbonTabPage In MainRibbon.TabPages
            Select Case CurrentQDVModule
                Case QDAPI.CommonFunctions.EQDVModule.AdminQDV
                    If tab.Name = "BuildTab" Then
                        Continue For
                    End If
                Case QDAPI.CommonFunctions.EQDVModule.CASH
                    If tab.Name = "AutomationTab" OrElse tab.Name = "DataTab" OrElse
                        tab.Name = "AdministrationTab" OrElse tab.Name = "RibbonTabPlanner" OrElse
                        tab.Name = "TabPageReport" OrElse tab.Name = "RibbonTabPage1" OrElse
                        tab.Name = "ReportingContextualTab" OrElse tab.Name = "ContextualTabDatabase" OrElse
                        tab.Name = "ContextualTabPlanner" Then
                        Continue For
                    End If
                    ' In the CASH module this second check also skips ContextualTabCashData, in
                    ' addition to the names in the list above.
                    If tab.Name = "ContextualTabCashData" Then
                        Continue For
                    End If

                Case QDAPI.CommonFunctions.EQDVModule.ProductionQDV
                    If tab.Name = "AutomationTab" OrElse tab.Name = "BuildTab" OrElse
                        tab.Name = "RibbonTabPlanner" OrElse
                        tab.Name = "TabPageReport" OrElse tab.Name = "RibbonTabPage1" OrElse
                        tab.Name = "ReportingContextualTab" OrElse tab.Name = "ContextualTabDatabase" OrElse
                        tab.Name = "ContextualTabPlanner" OrElse tab.Name = "ContextualTabCashData" Then
                        Continue For
                    End If
            End Select
            Dim TabPageMy As QDVMenus_APIControl = New QDVMenus_APIControl
            TabPageMy.ParentControlName = "Ribbon"
            TabPageMy.ParentControlText = ""
            TabPageMy.ParentControlType = "Elegant.Ui.Ribbon"
            TabPageMy.Name = tab.Name
            TabPageMy.Text = tab.Text
            TabPageMy.Type = tab.GetType.ToString
            TabPageMy.BestImage = Nothing
            ' Fills TabPageMy.Controls with the tab's groups and also adds their controls to the
            ' shared flat list.
            GetControlsFromTabPageForUserAPI(TabPageMy, tab, FlatListOfAllMenuControls)
            MenuTabPages.Add(TabPageMy)
        Next
        'Contextual Tabs
        For Each ContextualTab As RibbonContextualTabGroup In MainRibbon.ContextualTabGroups
            ' Contextual tab pages are added with no module filter and with the same parent fields
            ' as ordinary tabs, so they appear as top-level entries after the ribbon tabs.
            For Each tab As RibbonTabPage In ContextualTab.TabPages
                Dim TabPageMy As QDVMenus_APIControl = New QDVMenus_APIControl
                TabPageMy.ParentControlName = "Ribbon"
                TabPageMy.ParentControlText = ""
                TabPageMy.ParentControlType = "Elegant.Ui.Ribbon"
                TabPageMy.Name = tab.Name
                TabPageMy.Text = tab.Text
                TabPageMy.Type = tab.GetType.ToString
                TabPageMy.BestImage = Nothing
                GetControlsFromTabPageForUserAPI(TabPageMy, tab, FlatListOfAllMenuControls)

                MenuTabPages.Add(TabPageMy)

            Next

        Next

        ' The local list shares its name with the field. Me is needed here so the finished tree is
        ' stored in the field instead of being assigned back to the local.
        Me.MenuTabPages = MenuTabPages
    End Sub

    ''' <summary>
    ''' Returns the large image when there is one, otherwise the small image, otherwise Nothing.
    ''' Both collections are asked with the same FileAttribute.Normal argument, and GetImage is
    ''' called a second time to return the value it just checked.
    ''' </summary>
    Private Function GetBestImageFromMenu(ByRef MyControl As Control) As Image
        If Not IsNothing(MyControl.LargeImages.GetImage(FileAttribute.Normal)) Then
            Return MyControl.LargeImages.GetImage(FileAttribute.Normal)
        ElseIf Not IsNothing(MyControl.SmallImages.GetImage(FileAttribute.Normal)) Then
            Return MyControl.SmallImages.GetImage(FileAttribute.Normal)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Replaces TabPage.Controls with a new list, so calling this again for the same node rebuilds
    ''' its children instead of adding to them. Only RibbonGroup children of the tab are used; other
    ''' direct children of the tab are ignored.
    ''' </summary>
    Private Sub GetControlsFromTabPageForUserAPI(ByRef TabPage As QDVMenus_APIControl, ByVal tab As RibbonTabPage, ByRef FlatListOfAllMenuControls As Dictionary(Of String, Boolean))
        TabPage.Controls = New List(Of QDVMenus_APIControl)
        For Each MyControl As Control In tab.Controls
            ' The group named "RibbonGroupHidden" is left out as a whole, so its controls are
            ' neither shown in the tree nor recorded in the flat list.
            If TypeOf MyControl Is Elegant.Ui.RibbonGroup AndAlso MyControl.Name <> "RibbonGroupHidden" Then
                Dim APIGroup As QDVMenus_APIControl = New QDVMenus_APIControl
                APIGroup.ParentControlName = TabPage.Name
                APIGroup.ParentControlText = TabPage.Text
                APIGroup.ParentControlType = TabPage.Type
                APIGroup.Text = MyControl.Text
                APIGroup.CommandName = MyControl.CommandName
                APIGroup.Type = MyControl.GetType.ToString
                APIGroup.Name = MyControl.Name
                APIGroup.BestImage = GetBestImageFromMenu(MyControl)
                APIGroup.InitialStateIsVisible = MyControl.Visible
                ' A group is recorded in the flat list before its own controls. The same
                ' first-name-wins rule applies here as in the backstage walk.
                If Not FlatListOfAllMenuControls.ContainsKey(MyControl.Name) Then
                    FlatListOfAllMenuControls.Add(MyControl.Name, MyControl.Visible)
                End If
                Dim MyRibbonGroupControl As RibbonGroup = MyControl
                APIGroup.Controls = New List(Of QDVMenus_APIControl)
                For Each MySubControl As Control In MyRibbonGroupControl.Controls
                    ' Separators are the only group children left out. Every other control becomes
                    ' a node, even if it is not a button.
                    If Not TypeOf (MySubControl) Is Elegant.Ui.Separator Then
                        Dim APISubControl As QDVMenus_APIControl = New QDVMenus_APIControl
                        APISubControl.ParentControlName = APIGroup.Name
                        APISubControl.ParentControlText = APIGroup.Text
                        APISubControl.ParentControlType = APIGroup.Type
                        APISubControl.Text = MySubControl.Text
                        APISubControl.CommandName = MySubControl.CommandName
                        APISubControl.Type = MySubControl.GetType.ToString
                        APISubControl.Name = MySubControl.Name
                        APISubControl.BestImage = GetBestImageFromMenu(MySubControl)
                        APISubControl.InitialStateIsVisible = MySubControl.Visible
                        If Not FlatListOfAllMenuControls.ContainsKey(MySubControl.Name) Then
                            FlatListOfAllMenuControls.Add(MySubControl.Name, MySubControl.Visible)
                        End If
                        ' Always called, even for plain buttons: the callee sets an empty Controls
                        ' list and then expands only ButtonGroup, SplitButton and DropDown
                        ' controls.
                        GetSubControlsFromTabPageForUserAPI(APISubControl, MySubControl, FlatListOfAllMenuControls)
                        APIGroup.Controls.Add(APISubControl)
                    End If
                Next
                TabPage.Controls.Add(APIGroup)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Recursive step that gives MyControl an empty Controls list and then, for a ButtonGroup,
    ''' SplitButton or DropDown, adds one node per non-separator child and recurses into each.
    ''' Leaves therefore end with an empty list, not Nothing. The depth of the recursion follows how
    ''' deeply these containers are nested.
    ''' </summary>
    Private Sub GetSubControlsFromTabPageForUserAPI(ByRef MyControl As QDVMenus_APIControl, ByVal control1 As Control, ByRef FlatListOfAllMenuControls As Dictionary(Of String, Boolean))
        MyControl.Controls = New List(Of QDVMenus_APIControl)

        ' A ButtonGroup's members are its child controls, while SplitButton and DropDown members
        ' come from their popup's Items. The three branches otherwise build identical nodes.
        If TypeOf control1 Is ButtonGroup Then
            Dim SplitButton As ButtonGroup = control1
            For Each MySubcontrol As Control In SplitButton.Controls
                If Not TypeOf (MySubcontrol) Is Elegant.Ui.Separator Then
                    Dim APISubControl As QDVMenus_APIControl = New QDVMenus_APIControl
                    ' The parent fields are read from the source control, not from the parent
                    ' node. They still match the parent node, because that node copied the same
                    ' Name, Text and type.
                    APISubControl.ParentControlName = control1.Name
                    APISubControl.ParentControlText = control1.Text
                    APISubControl.ParentControlType = control1.GetType.ToString
                    APISubControl.Text = MySubcontrol.Text
                    APISubControl.CommandName = MySubcontrol.CommandName
                    APISubControl.Type = MySubcontrol.GetType.ToString
                    APISubControl.Name = MySubcontrol.Name
                    APISubControl.BestImage = GetBestImageFromMenu(MySubcontrol)
                    APISubControl.InitialStateIsVisible = MySubcontrol.Visible
                    ' Unlike the two callers above, this method checks for a missing dictionary
                    ' and then simply skips the flat-list update while still building the tree.
                    If Not FlatListOfAllMenuControls Is Nothing Then
                        If Not FlatListOfAllMenuControls.ContainsKey(MySubcontrol.Name) Then
                            FlatListOfAllMenuControls.Add(MySubcontrol.Name, MySubcontrol.Visible)
                        End If
                    End If
                    GetSubControlsFromTabPageForUserAPI(APISubControl, MySubcontrol, FlatListOfAllMenuControls)
                    MyControl.Controls.Add(APISubControl)
                End If
            Next
        ElseIf TypeOf control1 Is SplitButton Then
            Dim SplitButton As SplitButton = control1
            Dim popup As PopupMenu = SplitButton.Popup
            ' A SplitButton with no popup keeps its empty Controls list.
            If Not popup Is Nothing Then
                For Each MySubcontrol As Control In popup.Items
                    If Not TypeOf (MySubcontrol) Is Elegant.Ui.Separator Then
                        Dim APISubControl As QDVMenus_APIControl = New QDVMenus_APIControl
                        APISubControl.ParentControlName = control1.Name
                        APISubControl.ParentControlText = control1.Text
                        APISubControl.ParentControlType = control1.GetType.ToString
                        APISubControl.Text = MySubcontrol.Text
                        APISubControl.CommandName = MySubcontrol.CommandName
                        APISubControl.Type = MySubcontrol.GetType.ToString
                        APISubControl.Name = MySubcontrol.Name
                        APISubControl.BestImage = GetBestImageFromMenu(MySubcontrol)
                        APISubControl.InitialStateIsVisible = MySubcontrol.Visible
                        If Not FlatListOfAllMenuControls Is Nothing Then
                            If Not FlatListOfAllMenuControls.ContainsKey(MySubcontrol.Name) Then
                                FlatListOfAllMenuControls.Add(MySubcontrol.Name, MySubcontrol.Visible)
                            End If
                        End If
                        GetSubControlsFromTabPageForUserAPI(APISubControl, MySubcontrol, FlatListOfAllMenuControls)
                        MyControl.Controls.Add(APISubControl)
                    End If
                Next
            End If
        ElseIf TypeOf control1 Is Elegant.Ui.DropDown Then
            Dim DropDown As DropDown = control1
            Dim popup As PopupMenu = DropDown.Popup
            ' The same rule applies to a DropDown whose Popup is Nothing: no children are added.
            If Not popup Is Nothing Then
                For Each MySubcontrol As Control In popup.Items
                    If Not TypeOf (MySubcontrol) Is Elegant.Ui.Separator Then
                        Dim APISubControl As QDVMenus_APIControl = New QDVMenus_APIControl
                        APISubControl.ParentControlName = control1.Name
                        APISubControl.ParentControlText = control1.Text
                        APISubControl.ParentControlType = control1.GetType.ToString
                        APISubControl.Text = MySubcontrol.Text
                        APISubControl.CommandName = MySubcontrol.CommandName
                        APISubControl.Type = MySubcontrol.GetType.ToString
                        APISubControl.Name = MySubcontrol.Name
                        APISubControl.BestImage = GetBestImageFromMenu(MySubcontrol)
                        APISubControl.InitialStateIsVisible = MySubcontrol.Visible
                        If Not FlatListOfAllMenuControls Is Nothing Then
                            If Not FlatListOfAllMenuControls.ContainsKey(MySubcontrol.Name) Then
                                FlatListOfAllMenuControls.Add(MySubcontrol.Name, MySubcontrol.Visible)
                            End If
                        End If
                        GetSubControlsFromTabPageForUserAPI(APISubControl, MySubcontrol, FlatListOfAllMenuControls)
                        MyControl.Controls.Add(APISubControl)
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the reset to each of the five ControlInfo dictionaries in turn. A dictionary that is
    ''' Nothing is skipped by the callee.
    ''' </summary>
    Private Sub ResetDerogationMenus()
        ResetDerogationMenu(ControlInfoMain)
        ResetDerogationMenu(ControlInfoChildNo)
        ResetDerogationMenu(ControlInfoChildFull)
        ResetDerogationMenu(ControlInfoVersions)
        ResetDerogationMenu(MyControlInfo)
    End Sub
    ''' <summary>
    ''' Turns every entry flagged "x" back to visible. The names are gathered first because
    ''' SetControlOverallVisibility removes and re-adds entries, and changing a Dictionary while its
    ''' Values are being enumerated throws InvalidOperationException. The lookup uses each entry's
    ''' Name, so an entry is only reset when its Name equals its key.
    ''' </summary>
    Private Sub ResetDerogationMenu(ByVal ListOfControls As Dictionary(Of String, ControlInfo))
        If Not IsNothing(ListOfControls) Then
            Dim ListHidden As List(Of String) = New List(Of String)
            For Each CheckControlInfo In ListOfControls.Values
                If CheckControlInfo.HideByDerogation = "x" Then
                    ListHidden.Add(CheckControlInfo.Name)
                End If
            Next
            For Each ControlHidden In ListHidden
                Me.SetControlOverallVisibility(ListOfControls, ControlHidden, True)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets the same flag for ControlName in all five dictionaries. A dictionary that lacks the
    ''' name, or is Nothing, is left unchanged.
    ''' </summary>
    Private Sub SetOverallVisibilityFlagForControl(ByVal ControlName As String, ByVal Visible As Boolean)
        SetControlOverallVisibility(ControlInfoMain, ControlName, Visible)
        SetControlOverallVisibility(ControlInfoChildNo, ControlName, Visible)
        SetControlOverallVisibility(ControlInfoChildFull, ControlName, Visible)
        SetControlOverallVisibility(ControlInfoVersions, ControlName, Visible)
        SetControlOverallVisibility(MyControlInfo, ControlName, Visible)
    End Sub
    ''' <summary>
    ''' Visible True stores an empty HideByDerogation value and False stores "x", the marker that
    ''' ResetDerogationMenu looks for. For example, SetControlOverallVisibility(list, "ButtonX",
    ''' False) leaves list("ButtonX").HideByDerogation equal to "x".
    ''' </summary>
    Private Sub SetControlOverallVisibility(ByVal ListOfControls As Dictionary(Of String, ControlInfo), ByVal ControlName As String, ByVal Visible As Boolean)
        If Not IsNothing(ListOfControls) Then
            If ListOfControls.ContainsKey(ControlName) Then
                Dim ControlI As ControlInfo = ListOfControls(ControlName)
                If Visible Then
                    ControlI.HideByDerogation = ""
                Else
                    ControlI.HideByDerogation = "x"
                End If
                ' Removing and re-adding under the same key stores the changed ControlInfo back in
                ' the dictionary. This holds whether ControlInfo is a class or a structure whose
                ' local copy was changed.
                ListOfControls.Remove(ControlName)
                ListOfControls.Add(ControlName, ControlI)
            End If

        End If
    End Sub

    Private Sub ButtonCustomizeRibbon_Click(sender As Object, e As EventArgs) Handles ButtonCustomizeRibbonMnu.Click, ButtonCustomizeRibbon.Click
        ' Customization is only allowed when no MDI child window is open; otherwise the user gets
        ' a message and nothing changes.
        If Me.MdiChildren.Count = 0 Then
            ' A non-admin user whose menus were loaded from the admin settings can only unlock
            ' them with the owner's password. An admin, or a user without admin-loaded menus, goes
            ' straight to the customization dialog in the Else branch.
            If Not CurrentUserIsAdmin() AndAlso CustomizedMenusWereLoadedFromAdmin Then
                Dim MyMsg As String = String.Format(My.Resources.CustomizationOfMenus, vbNewLine)
                ' MsgBoxStyle.DefaultButton2 makes No the default answer. Answering No leaves the
                ' handler with no further action.
                If MsgBox(MyMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question, My.Resources.SettingsLocked) = MsgBoxResult.Yes Then
                    Dim OwnerAdminPassword As String = DecryptData(OwnerCustomizedMenus.Password)
                    Dim MyPasswordForm As New GetMenuPassword
                    MyPasswordForm.ShowDialog()
                    Dim MyPassword As String = MyPasswordForm.Password
                    MyPasswordForm.Dispose()
                    ' When the dialog returns this cancel marker string, the handler ends without
                    ' showing an error.
                    If MyPassword = "#~Canceled~#" Then
                        Exit Sub
                    End If
                    MyPasswordForm.Dispose()
                    ' The typed password is compared as an exact, case-sensitive string with the
                    ' decrypted owner password. A mismatch shows an error and changes nothing.
                    If MyPassword <> OwnerAdminPassword Then
                        MsgBox(My.Resources.WrongPassword, MsgBoxStyle.Critical)
                        Exit Sub
                    Else
                        ' Tab pages whose names are in OldHiddenMenuTabsByDerogation are shown
                        ' again before the flags are cleared. The list itself is not changed here.
                        If Not IsNothing(Me.OldHiddenMenuTabsByDerogation) Then
                            For Each item As Elegant.Ui.RibbonTabPage In MainRibbon.TabPages
                                If Me.OldHiddenMenuTabsByDerogation.Contains(item.Name) Then
                                    item.Visible = True
                                End If
                            Next
                        End If
                        Me.ResetDerogationMenus()
                        ' After the flags are cleared, the controls are re-evaluated for every
                        ' view and context so the unhidden menus actually appear.
                        Me.EnableDisableControls(Nothing, Nothing, QDAPI.Common.QDVView.All, QDAPI.Common.Context.All, Nothing, Nothing, QDAPI.Common.Context.All, "", True)
                        MsgBox(My.Resources.AllMenusVisible, MsgBoxStyle.Information)

                        Exit Sub
                    End If
                End If
            Else
                ' The dialog receives the control tree from GetImageOfControlsForAPI together with
                ' the current module.
                Dim MyMenusControls As List(Of QDVMenus_APIControl) = Me.GetImageOfControlsForAPI
                Dim MyForm As New frmCustomizeRibbon(MyAPI, MyMenusControls, CurrentQDVModule)
                MyForm.ShowDialog()
                ' Only when the dialog reports a change are the hidden menus reapplied from the
                ' derogation file and the controls refreshed for every view and context.
                If MyForm.Changed Then
                    'Change in ribbon menu key data
                    HiddeMenusFromDerogationFile()
                    Me.EnableDisableControls(Nothing, Nothing, QDAPI.Common.QDVView.All, QDAPI.Common.Context.All, Nothing, Nothing, QDAPI.Common.Context.All, "", True)
                End If
            End If
        Else
            QDAPI.Common.MsgBox(My.Resources.CloseAllWindows, MsgBoxStyle.Exclamation, My.Resources.CannotChangeInThisContext)
        End If
    End Sub


End Class
