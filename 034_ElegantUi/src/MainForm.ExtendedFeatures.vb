' Lets the user choose optional extended features and adds or removes a ribbon button for each one
' at run time. ButtonSelectFunction_Click saves the new choice and compares it with the old one.
' It then calls RemoveExtendedFeatureButton for each dropped feature and AddExtendedFeatureButton
' for each new one. AddExtendedFeatureButton reads placement data from the feature's archive
' through GetInfoAboutExtendedFeaturesFile, places the button in a ribbon group, drop-down or
' split-button popup, and records the button and its separators in CtrlExtendedFeatures under the
' lowercased, trimmed path. That shared dictionary is what removal, enabling and disabling work
' from, and a click runs the feature on the active estimate window.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes
Imports Elegant.Ui.QDV
Imports QDAPI
Imports System.IO
Imports System.Xml.Serialization
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IProgressStatus
    Implements ImacrosMDIMenus
    Implements IGuiInterface
    Implements IMyWWMainform
    ''' <summary>
    ''' Receives the selection average pushed in through the IMyWWMainform.SelectionAvg setter
    ''' further down.
    ''' </summary>
    Public WithEvents lblAverage As Label
    ''' <summary>
    ''' Receives the selection count pushed in through the IMyWWMainform.SelectionCount setter.
    ''' </summary>
    Public WithEvents lblCount As Label
    ''' <summary>
    ''' Receives the selection sum pushed in through the IMyWWMainform.SelectionSum setter.
    ''' </summary>
    Public WithEvents lblSum As Label

#Region "Extended Features"

    ''' <summary>
    ''' Clicked on button "select extended features"
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonSelectFunction_Click(sender As Object, e As EventArgs) Handles ButtonSelectFunction.Click
        ' Only the main module has extended features, so in any other module the click does
        ' nothing.
        Select Case CurrentQDVModule
            Case CommonFunctions.EQDVModule.MainModule
                ' GetList is a copy of the features saved before the dialog opens, so it still
                ' holds the old selection after the settings are overwritten below, and the
                ' comparison needs that.
                Dim GetList As List(Of String) = New List(Of String)(DirectCast(QDVModuleSettings, QDVSettingsMain).AdditionalFeatures)
                Dim frmSel As New frmSelectExtendedFunctions(GetList, Me)
                frmSel.ShowDialog(Me)
                If Not IsNothing(frmSel) Then
                    If frmSel.Changed Then ' Functions selected were changed
                        ' The selection is copied out of the dialog before the dialog is disposed
                        ' a few lines later.
                        Dim _ListOfSelectedFeatures As List(Of String) = New List(Of String)(frmSel._ListOfSelectedFeatures) ' New
                        DirectCast(QDVModuleSettings, QDVSettingsMain).AdditionalFeatures = _ListOfSelectedFeatures
                        ' The new selection is saved first, and only then are the ribbon buttons
                        ' changed to match it.
                        MyAPI.SaveQDVSettings(True)
                        frmSel.Dispose()

                        ' Now add or remove extended feature buttons dynamically from RibbonGroup: ExtendedFeatures 

                        Dim ToBeAdded As New List(Of String)
                        ' Names are compared without regard to case. For example, an old list {X,
                        ' Y} and a new list {y, Z} give ToBeAdded {Z} and ToBeRemoved {X}. Y stays
                        ' as it is, because y and Y count as the same feature.
                        For Each ts In _ListOfSelectedFeatures
                            Dim Found As Boolean = False
                            For Each Old In GetList
                                If Old.ToLower() = ts.ToLower() Then
                                    Found = True
                                    Exit For
                                End If
                            Next
                            If Not Found Then ' New element which needs to be added
                                ToBeAdded.Add(ts)
                            End If
                        Next
                        ' This is the reverse pass: every old entry that has no case-insensitive
                        ' match in the new list is marked for removal.
                        Dim ToBeRemoved As New List(Of String)
                        For Each ts In GetList
                            Dim Found As Boolean = False
                            For Each Old In _ListOfSelectedFeatures
                                If Old.ToLower() = ts.ToLower() Then
                                    Found = True
                                    Exit For
                                End If
                            Next
                            If Not Found Then ' Old element which needs to be removed
                                ToBeRemoved.Add(ts)
                            End If
                        Next

                        ' Removals run before additions. RemoveExtendedFeatureButton frees the
                        ' dictionary key first, so a later AddExtendedFeatureButton on the same
                        ' key does not collide in Dictionary.Add, which throws on a duplicate key.
                        For Each ts In ToBeRemoved
                            RemoveExtendedFeatureButton(ts)
                        Next
                        For Each ts In ToBeAdded
                            ' MustPostMessage is True here because the user just made this choice,
                            ' so placement errors and the feature's after-insertion message are
                            ' shown to them.
                            AddExtendedFeatureButton(ts, True)
                        Next

                    Else
                        ' With no change, the dialog is only disposed and the ribbon is left
                        ' untouched.
                        frmSel.Dispose()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Dynamically add a button for one extended feature
    ''' </summary>
    ''' <param name="PartialPathToQDVFunction"></param>
    ''' <remarks></remarks>
    Private Sub AddExtendedFeatureButton(ByVal PartialPathToQDVFunction As String, ByVal MustPostMessage As Boolean)
        ' As with selection, the button is placed only when the main module is active.
        Select Case CurrentQDVModule
            Case CommonFunctions.EQDVModule.MainModule
                Dim StartOfName As String = ""
                ' The base folder depends on whether a debugger is attached.
                ' PartialPathToQDVFunction is always relative to that folder, and the same
                ' relative value is kept in Btn.CommandName so the click handler can rebuild the
                ' full path.
                If Debugger.IsAttached Then
                    StartOfName = "C:\Pro\7.00 sources files\Shared\QDV\Extended Functions\"
                Else
                    StartOfName = CommonUtility.ApplicationStartupPath() & "\Extended Functions\"
                End If
                ' If this returns Nothing, the archive had no readable placement data, and the
                ' feature is skipped with no button and no dictionary entry.
                Dim ExtendedFunctionInfo As MacroInfo = GetInfoAboutExtendedFeaturesFile(StartOfName & PartialPathToQDVFunction)
                If Not IsNothing(ExtendedFunctionInfo) Then
                    ' We have some info about an extended feature
                    ' Is the Control named InsideControl visible ?

                    Dim InsideControl As String = ExtendedFunctionInfo.InsideControl.Trim()
                    ' InsideControl names the container in CtrlOverview. AfterControl names a
                    ' sibling inside that container, and an empty AfterControl means there is no
                    ' anchor.
                    Dim AfterControl As String = ExtendedFunctionInfo.AfterControl.Trim()

                    ' Identify the group where we will put the extension as search for a control named "InsideControl"
                    Dim ContainerForNewControl As Control = Nothing
                    ' The container is looked up by case-insensitive key in CtrlOverview, and the
                    ' first match wins.
                    For Each ts In CtrlOverview.Keys
                        If ts.ToLower() = InsideControl.ToLower() Then
                            ContainerForNewControl = CtrlOverview(ts)
                            Exit For
                        End If
                    Next
                    ' When no container matches, the button is never created. The warning appears
                    ' only when MustPostMessage is True, so silent callers just skip the feature.
                    If IsNothing(ContainerForNewControl) Then
                        ' We failed and are unable to find the control where we will add the new macro
                        If MustPostMessage Then Common.MsgBox(String.Format(My.Resources.Resources.WrongControlForInsideControl, InsideControl), vbExclamation)
                    Else ' We have a valid container

                        ' Select Case True tests each TypeOf clause in order, and the first one
                        ' that holds picks how the button is inserted.
                        Select Case True
                            Case TypeOf ContainerForNewControl Is RibbonGroup
                                Dim TheGroup As RibbonGroup = DirectCast(ContainerForNewControl, RibbonGroup)
                                ' FoundAfterControl decides the layout. If it is True, the group
                                ' is rebuilt with the button inserted. If it is False, the named
                                ' anchor is missing and the button is simply added at the end.
                                Dim FoundAfterControl As Boolean = False
                                If AfterControl <> "" Then
                                    Dim FoundSearchedControl As Boolean = False
                                    ' Every control is scanned, with no early exit, to check that
                                    ' the anchor name is present in the group.
                                    For Each ctlW As System.Windows.Forms.Control In TheGroup.Controls
                                        If ctlW.Name.ToLower() = AfterControl.ToLower() Then
                                            FoundSearchedControl = True
                                            FoundAfterControl = True
                                        End If
                                    Next
                                    ' This warning is not gated by MustPostMessage. The button is
                                    ' still added, at the end of the group.
                                    If Not FoundSearchedControl Then
                                        ' invalid macro: The control which AfterControl is not present in the group InsideControl. Ignore it
                                        Common.MsgBox(String.Format(My.Resources.Resources.WrongControlForAfterControl, AfterControl, InsideControl), vbExclamation)
                                    End If
                                Else
                                    FoundAfterControl = True ' The control needs to be added at the end of the group InsideControl
                                End If

                                Dim Btn As New Button
                                ' The menu name, images and tooltip all come from the MacroInfo
                                ' read from the archive. Text fields go through the multi-language
                                ' lookup using the current interface language code.
                                Btn.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuName, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
                                Btn.DefaultLargeImage = ByteArrayToImage(ExtendedFunctionInfo.LargeImage)
                                Btn.DefaultSmallImage = ByteArrayToImage(ExtendedFunctionInfo.SmallImage)
                                ' The click handler later reads CommandName to know which feature
                                ' archive to run.
                                Btn.CommandName = PartialPathToQDVFunction
                                Dim st As New ScreenTipData(Btn)
                                st.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuTooltip, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
                                ' These stay Nothing unless MacroInfo asks for separators. They
                                ' are passed ByRef, so the helper can hand back the separators it
                                ' creates, and they are recorded for disposal on removal.
                                Dim SeparatorBefore As Separator = Nothing
                                Dim SeparatorAfter As Separator = Nothing
                                If FoundAfterControl Then ' valid macro. Either found the control AfterControl, either need to add the Macro at the end of the control of group InsideControl

                                    ' The current controls are saved by position, keyed 0 to n-1,
                                    ' and the group is cleared so the button can be spliced in at
                                    ' the right point as the controls are added back.
                                    Dim ExistingControls As New Dictionary(Of Integer, System.Windows.Forms.Control)
                                    Dim i As Integer = 0
                                    For j As Integer = 0 To TheGroup.Controls.Count - 1
                                        ExistingControls.Add(i, TheGroup.Controls(j))
                                        i += 1
                                    Next
                                    TheGroup.Controls.Clear()
                                    ' With no AfterControl, the new button and its separators are
                                    ' added first and the saved controls come after them, so the
                                    ' button ends up ahead of the existing content.
                                    If AfterControl = "" Then
                                        ' We simply need to add afterwards
                                        JustAddControlToGroup(ExtendedFunctionInfo, TheGroup, Btn, SeparatorBefore, SeparatorAfter)
                                        ' then re-add existing content
                                        For j As Integer = 0 To i - 1
                                            TheGroup.Controls.Add(ExistingControls(j))
                                        Next
                                    Else
                                        'Readd controls in order
                                        For j As Integer = 0 To i - 1
                                            TheGroup.Controls.Add(ExistingControls(j))
                                            If ExistingControls(j).Name.ToLower() = AfterControl.ToLower() Then
                                                ' We need to add after this control
                                                JustAddControlToGroup(ExtendedFunctionInfo, TheGroup, Btn, SeparatorBefore, SeparatorAfter)
                                            End If
                                        Next
                                    End If
                                Else
                                    ' The anchor was missing, so the existing layout is kept and
                                    ' the button is added after everything else.
                                    JustAddControlToGroup(ExtendedFunctionInfo, TheGroup, Btn, SeparatorBefore, SeparatorAfter)
                                End If
                                ' One shared handler serves every extended feature button, and it
                                ' tells them apart by CommandName.
                                AddHandler Btn.Click, AddressOf Clicked_Advanced_Feature
                                If MustPostMessage Then Common.MsgBox(LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.AfterInsertionMessage, MyAPI.CommonSettings.UserInterfaceLanguageCode, True), vbInformation)
                                ' Add the button to the Dictionary "CtrlExtendedFeatures"
                                If IsNothing(CtrlExtendedFeatures) Then
                                    ' The dictionary is created lazily, on the first feature that
                                    ' is placed.
                                    CtrlExtendedFeatures = New Dictionary(Of String, ControlsForExtendedFeatures)
                                End If
                                Dim NewExt As ControlsForExtendedFeatures = New ControlsForExtendedFeatures
                                NewExt.Control = Btn
                                NewExt.SeparatorBefore = SeparatorBefore
                                NewExt.SeparatorAfter = SeparatorAfter
                                ' The key is the lowercased, trimmed path, which is the same form
                                ' RemoveExtendedFeatureButton looks up. A second Add with the same
                                ' key throws ArgumentException.
                                CtrlExtendedFeatures.Add(PartialPathToQDVFunction.ToLower().Trim(), NewExt)
                                ' Finished !
                            Case TypeOf ContainerForNewControl Is DropDown
                                Dim DrpDown As DropDown = DirectCast(ContainerForNewControl, DropDown)
                                Dim PopUp As PopupMenu = DrpDown.Popup

                                Dim FoundAfterControl As Boolean = False
                                If AfterControl <> "" Then
                                    Dim FoundSearchedControl As Boolean = False
                                    ' Each popup item is checked for the anchor name, compared
                                    ' without regard to case.
                                    For Each ctlW As System.Windows.Forms.Control In PopUp.Items
                                        If ctlW.Name.ToLower() = AfterControl.ToLower() Then
                                            FoundSearchedControl = True
                                            FoundAfterControl = True
                                        End If
                                    Next
                                    If Not FoundSearchedControl Then
                                        ' invalid macro: The control which AfterControl is not present in the group InsideControl. Ignore it
                                        Common.MsgBox(String.Format(My.Resources.Resources.WrongControlForAfterControl, AfterControl, InsideControl), vbExclamation)
                                    End If
                                Else
                                    FoundAfterControl = True ' The control needs to be added at the end of the group InsideControl
                                End If

                                Dim Btn As New Button
                                Btn.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuName, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
                                Btn.DefaultLargeImage = ByteArrayToImage(ExtendedFunctionInfo.LargeImage)
                                Btn.DefaultSmallImage = ByteArrayToImage(ExtendedFunctionInfo.SmallImage)
                                Btn.CommandName = PartialPathToQDVFunction
                                Dim st As New ScreenTipData(Btn)
                                st.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuTooltip, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)

                                Dim SeparatorBefore As Separator = Nothing
                                Dim SeparatorAfter As Separator = Nothing
                                If FoundAfterControl Then ' valid macro. Either found the control AfterControl, either need to add the Macro at the end of the control of group InsideControl

                                    ' The popup items are saved by position and cleared, then
                                    ' added back with the new button spliced in, just as the group
                                    ' branch does with its controls.
                                    Dim ExistingControls As New Dictionary(Of Integer, System.Windows.Forms.Control)
                                    Dim i As Integer = 0
                                    For j As Integer = 0 To PopUp.Items.Count - 1
                                        ExistingControls.Add(i, PopUp.Items.Item(j))
                                        i += 1
                                    Next
                                    PopUp.Items.Clear()
                                    ' With no AfterControl, the button goes in ahead of the
                                    ' existing items here too.
                                    If AfterControl = "" Then
                                        ' We simply need to add afterwards
                                        JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)
                                        ' then re-add existing content
                                        For j As Integer = 0 To i - 1
                                            PopUp.Items.Add(ExistingControls(j))
                                        Next
                                    Else
                                        'Readd controls in order
                                        For j As Integer = 0 To i - 1
                                            PopUp.Items.Add(ExistingControls(j))
                                            If ExistingControls(j).Name.ToLower() = AfterControl.ToLower() Then
                                                ' We need to add after this control
                                                JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)
                                            End If
                                        Next
                                    End If
                                Else
                                    JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)
                                End If
                                ' The popup is left closed after its items are rebuilt.
                                PopUp.Visible = False
                                AddHandler Btn.Click, AddressOf Clicked_Advanced_Feature
                                If MustPostMessage Then Common.MsgBox(LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.AfterInsertionMessage, MyAPI.CommonSettings.UserInterfaceLanguageCode, True), vbInformation)
                                ' Add the button to the Dictionary "CtrlExtendedFeatures"
                                If IsNothing(CtrlExtendedFeatures) Then
                                    CtrlExtendedFeatures = New Dictionary(Of String, ControlsForExtendedFeatures)
                                End If
                                Dim NewExt As ControlsForExtendedFeatures = New ControlsForExtendedFeatures
                                NewExt.Control = Btn
                                NewExt.SeparatorBefore = SeparatorBefore
                                NewExt.SeparatorAfter = SeparatorAfter
                                CtrlExtendedFeatures.Add(PartialPathToQDVFunction.ToLower().Trim(), NewExt)

                            ' A split button is handled through its popup, using the same splice
                            ' logic as the drop-down branch.
                            Case TypeOf ContainerForNewControl Is SplitButton
                                Dim ParentPopup As Popup = DirectCast(ContainerForNewControl, SplitButton).Popup
                                ' A split button without a popup cannot take the new item, so it
                                ' is reported like an unsupported container type.
                                If Not IsNothing(ParentPopup) Then

                                    Dim PopUp As PopupMenu = ParentPopup
                                    Dim FoundAfterControl As Boolean = False
                                    If AfterControl <> "" Then
                                        Dim FoundSearchedControl As Boolean = False
                                        For Each ctlW As System.Windows.Forms.Control In PopUp.Items
                                            If ctlW.Name.ToLower() = AfterControl.ToLower() Then
                                                FoundSearchedControl = True
                                                FoundAfterControl = True
                                            End If
                                        Next
                                        If Not FoundSearchedControl Then
                                            ' invalid macro: The control which AfterControl is not present in the group InsideControl. Ignore it
                                            Common.MsgBox(String.Format(My.Resources.Resources.WrongControlForAfterControl, AfterControl, InsideControl), vbExclamation)
                                        End If
                                    Else
                                        FoundAfterControl = True ' The control needs to be added at the end of the group InsideControl
                                    End If

                                    Dim Btn As New Button
                                    Btn.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuName, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
                                    Btn.DefaultLargeImage = ByteArrayToImage(ExtendedFunctionInfo.LargeImage)
                                    Btn.DefaultSmallImage = ByteArrayToImage(ExtendedFunctionInfo.SmallImage)
                                    Btn.CommandName = PartialPathToQDVFunction
                                    Dim st As New ScreenTipData(Btn)
                                    st.Text = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.MenuTooltip, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)

                                    Dim SeparatorBefore As Separator = Nothing
                                    Dim SeparatorAfter As Separator = Nothing
                                    ' This is the same rebuild as the other branches: save the
                                    ' items, clear them, and add them back with the button after
                                    ' the anchor or ahead of everything.
                                    If FoundAfterControl Then ' valid macro. Either found the control AfterControl, either need to add the Macro at the end of the control of group InsideControl

                                        Dim ExistingControls As New Dictionary(Of Integer, System.Windows.Forms.Control)
                                        Dim i As Integer = 0
                                        For j As Integer = 0 To PopUp.Items.Count - 1
                                            ExistingControls.Add(i, PopUp.Items.Item(j))
                                            i += 1
                                        Next
                                        PopUp.Items.Clear()
                                        If AfterControl = "" Then
                                            ' We simply need to add afterwards
                                            JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)
                                            ' then re-add existing content
                                            For j As Integer = 0 To i - 1
                                                PopUp.Items.Add(ExistingControls(j))
                                            Next
                                        Else
                                            'Readd controls in order
                                            For j As Integer = 0 To i - 1
                                                PopUp.Items.Add(ExistingControls(j))
                                                If ExistingControls(j).Name.ToLower() = AfterControl.ToLower() Then
                                                    ' We need to add after this control
                                                    JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)
                                                End If
                                            Next
                                        End If
                                    Else
                                        JustAddControlToPopUp(ExtendedFunctionInfo, PopUp, Btn, SeparatorBefore, SeparatorAfter)

                                    End If
                                    ' The popup is closed again once its items are in place.
                                    PopUp.Visible = False
                                    AddHandler Btn.Click, AddressOf Clicked_Advanced_Feature
                                    If MustPostMessage Then

                                        Common.MsgBox(LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(ExtendedFunctionInfo.AfterInsertionMessage, MyAPI.CommonSettings.UserInterfaceLanguageCode, True), vbInformation)

                                    End If

                                    ' Add the button to the Dictionary "CtrlExtendedFeatures"
                                    If IsNothing(CtrlExtendedFeatures) Then
                                        CtrlExtendedFeatures = New Dictionary(Of String, ControlsForExtendedFeatures)
                                    End If
                                    Dim NewExt As ControlsForExtendedFeatures = New ControlsForExtendedFeatures
                                    NewExt.Control = Btn
                                    NewExt.SeparatorBefore = SeparatorBefore
                                    NewExt.SeparatorAfter = SeparatorAfter
                                    ' The entry is stored under the same lowercased, trimmed key
                                    ' that removal uses.
                                    CtrlExtendedFeatures.Add(PartialPathToQDVFunction.ToLower().Trim(), NewExt)
                                Else
                                    If MustPostMessage Then Common.MsgBox(String.Format(My.Resources.Resources.InsideControlWrongControl, InsideControl), vbExclamation)
                                End If

                            Case Else
                                ' Any other container type, such as a plain control, cannot host
                                ' the button, so the feature is skipped.
                                If MustPostMessage Then Common.MsgBox(String.Format(My.Resources.Resources.InsideControlWrongControl, InsideControl), vbExclamation)
                        End Select
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Adds the optional separator before, then the button, then the optional separator after, at
    ''' the current end of the group. New separators are written back through the ByRef parameters
    ''' so the caller can record them.
    ''' </summary>
    Private Sub JustAddControlToGroup(ByVal MI As MacroInfo, ByRef GroupContainer As RibbonGroup, ByRef NewControl As Button, ByRef SeparatorBefore As Separator, ByRef SeparatorAfter As Separator)
        If MI.AddSeparatorBefore Then
            SeparatorBefore = New Separator
            GroupContainer.Controls.Add(SeparatorBefore)
        End If
        GroupContainer.Controls.Add(NewControl)
        If MI.AddSeparatorAfter Then
            SeparatorAfter = New Separator
            GroupContainer.Controls.Add(SeparatorAfter)
        End If
    End Sub
    ''' <summary>
    ''' This is the popup-menu version of JustAddControlToGroup, and it returns the separators in
    ''' the same way.
    ''' </summary>
    Private Sub JustAddControlToPopUp(ByVal MI As MacroInfo, ByRef GroupContainer As PopupMenu, ByRef NewControl As Button, ByRef SeparatorBefore As Separator, ByRef SeparatorAfter As Separator)
        If MI.AddSeparatorBefore Then
            SeparatorBefore = New Separator
            GroupContainer.Items.Add(SeparatorBefore)
        End If
        GroupContainer.Items.Add(NewControl)
        If MI.AddSeparatorAfter Then
            SeparatorAfter = New Separator
            GroupContainer.Items.Add(SeparatorAfter)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the recorded controls by the lowercased, trimmed path. A path that was never added,
    ''' or a dictionary that does not exist yet, is ignored without error.
    ''' </summary>
    Private Sub RemoveExtendedFeatureButton(ByVal PartialPathToQDVFunction As String)
        ' First remove it from all themes where it is present
        If Not IsNothing(CtrlExtendedFeatures) Then
            If CtrlExtendedFeatures.ContainsKey(PartialPathToQDVFunction.ToLower().Trim()) Then
                ' Found it
                Dim CF As ControlsForExtendedFeatures = CtrlExtendedFeatures.Item(PartialPathToQDVFunction.ToLower().Trim())
                ' The click handler is detached before the button is disposed. The separators
                ' recorded at insertion are disposed along with it, so no stray separator stays in
                ' the container.
                RemoveHandler CF.Control.Click, AddressOf Clicked_Advanced_Feature
                If Not IsNothing(CF.SeparatorBefore) Then CF.SeparatorBefore.Dispose()
                CF.Control.Dispose()
                If Not IsNothing(CF.SeparatorAfter) Then CF.SeparatorAfter.Dispose()
                ' The key is removed last, so a later AddExtendedFeatureButton for the same
                ' feature can store it again.
                CtrlExtendedFeatures.Remove(PartialPathToQDVFunction.ToLower().Trim())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clicking on an extended feature button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Clicked_Advanced_Feature(sender As Object, e As EventArgs)

        ' The base folder is chosen by whether a debugger is attached and by the Windows user
        ' name. It has to match the folder AddExtendedFeatureButton used, because only the
        ' relative part is kept on the button.
        Dim StartOfName As String = ""
        If Debugger.IsAttached Then
            ' Features available on my dev workstation only
            If Environment.UserName = "devuser" Then
                StartOfName = "C:\Pro\7.00 sources files\Shared\QDV\Extended Functions\"
            ElseIf Environment.UserName = "builduser" Then
                StartOfName = "D:\QDV7\Extended Functions\"
            End If
        Else
            StartOfName = CommonUtility.ApplicationStartupPath() & "\Extended Functions\"
        End If
        ' The sender is always one of the buttons made in AddExtendedFeatureButton, so its
        ' CommandName holds the relative archive path.
        Dim PartialName As String = DirectCast(sender, Control).CommandName
        If ActiveMdiChild IsNot Nothing Then
            ' Estimate windows are recognised by their type name containing "frmestimate", in any
            ' case. The call that follows is late bound through CObj, so it is resolved at run
            ' time on that window.
            If ActiveMdiChild.GetType().ToString().ToLower().Contains("frmestimate".ToLower()) Then
                CObj(ActiveMdiChild).RunRunMacroExtendedFeatures(StartOfName & PartialName)
            Else
                ' There is an active child window, but it is not an estimate.
                Common.MsgBox(String.Format(My.Resources.Resources.ExtendedFeatureMustApplyToAnEstimate, vbNewLine), vbExclamation, My.Resources.Resources.NotAnEstimate)
            End If
        Else
            ' No child window is active, so there is no estimate to apply the feature to.
            Common.MsgBox(String.Format(My.Resources.Resources.ExtendedFeaturesNeedAnEstimate, vbNewLine), vbExclamation, My.Resources.Resources.NotAnEstimate)
        End If
    End Sub


    ''' <summary>
    ''' Pulls the fixed-name entry ExtendedFunctionData.xml out of the feature archive into the temp
    ''' folder, deserializes it into MacroInfo, and always removes the extracted copy afterwards.
    ''' </summary>
    Friend Function GetInfoAboutExtendedFeaturesFile(ByVal TheFile As String) As MacroInfo
        Dim PathToTempFiles As String = System.IO.Path.GetTempPath()
        Try
            ' Extract the XML file which contains the info on the Extended features
            Dim resz As Integer = MyAPI.ExtractFileFromArchive(TheFile, PathToTempFiles, "ExtendedFunctionData.xml")
            If resz = -1 Then

                ' Read from it
                Using reader As New StreamReader(PathToTempFiles & "\ExtendedFunctionData.xml")
                    ' The serializer is built from the MacroInfo type, so the XML has to match
                    ' that class's shape or Deserialize throws.
                    Dim serializer As New XmlSerializer(New MacroInfo().GetType())
                    ' The reader is closed when the Using block exits, before the Finally block
                    ' deletes the file.
                    Return DirectCast(serializer.Deserialize(reader), MacroInfo)
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any exception during extraction or parsing is shown to the user along with the
            ' archive path, and the method returns Nothing. It never throws to the caller.
            Common.MsgBox(String.Format(My.Resources.Resources.CannotReadInfoForExtendedFeature, TheFile) & vbNewLine & vbNewLine & ex.Message, vbExclamation)
            Return Nothing
        Finally
            ' Delete extracted XML file
            If File.Exists(PathToTempFiles & "\ExtendedFunctionData.xml") Then
                ' Deletion runs after both success and failure. A failed delete is swallowed so it
                ' cannot replace the method's result.
                Try
                    File.Delete(PathToTempFiles & "\ExtendedFunctionData.xml")
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns stored image bytes into an Image. A missing array gives Nothing, so the button simply
    ''' has no image for that size.
    ''' </summary>
    Friend Function ByteArrayToImage(MyByteArray As Byte()) As System.Drawing.Image
        If IsNothing(MyByteArray) Then Return Nothing
        Return System.Drawing.Image.FromStream(New System.IO.MemoryStream(MyByteArray))
    End Function

    ''' <summary>
    ''' Enables or disables only the feature buttons recorded in CtrlExtendedFeatures, not their
    ''' separators. Before any feature is placed, it does nothing.
    ''' </summary>
    Public Sub EnableDisableExtendedFeaturesControls(ByVal Enable As Boolean) Implements IGuiInterface.EnableDisableExtendedFeaturesControls
        ' Get all extended features
        If Not IsNothing(CtrlExtendedFeatures) Then
            For Each ext In CtrlExtendedFeatures.Values()
                ext.Control.Enabled = Enable
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Hands the main form's MainWaitingBar to callers of IGuiInterface, so they can report
    ''' progress on it.
    ''' </summary>
    Public ReadOnly Property WaitingBar As INotifyProgress Implements IGuiInterface.WaitingBar
        Get
            Return MainWaitingBar
        End Get
    End Property

    ''' <summary>
    ''' Acts only when no MDI child window is open.
    ''' </summary>
    Private Sub ButtonReportingEngine_Click(sender As Object, e As EventArgs) Handles ButtonReportingEngine.Click

        ' NOT USED IN QDV DEFAULT
        If MdiChildren.Count = 0 Then
            Dim CurrentEst As Estimate = Nothing
            If ActiveMdiChild IsNot Nothing Then
                If ActiveMdiChild.GetType().ToString().ToLower().Contains("frmestimate".ToLower()) Then
                    CurrentEst = CObj(ActiveMdiChild).MatchingEstimate()
                End If
            End If
            ' The analytics dialog runs modally and is disposed once it closes.
            Dim MyReport As New QDVAnalytics.frmAnalyticsReports(MyAPI, Nothing, CurrentEst)
            MyReport.ShowDialog()
            If Not IsNothing(MyReport) Then MyReport.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Like the reporting engine, this opens only when no child window is open. It launches the
    ''' report designer with an empty second argument.
    ''' </summary>
    Private Sub ButtonReportDesigner_Click(sender As Object, e As EventArgs) Handles ButtonReportDesigner.Click
        ' NOT USED IN QDV DEFAULT
        If MdiChildren.Count = 0 Then
            Dim RepDesigner As New StimulsoftReportDesigner
            RepDesigner.LaunchBlankReportDesigner(MyAPI, "")
        End If
    End Sub

#Region "IMyWWMainform"
    ''' <summary>
    ''' These write-only setters let the spreadsheet side push selection statistics into the status
    ''' labels declared at the top.
    ''' </summary>
    Private WriteOnly Property IMyWWMainform_SelectionAvg As String Implements IMyWWMainform.SelectionAvg
        Set(ByVal value As String)
            lblAverage.Text = value.ToString
        End Set
    End Property

    Private WriteOnly Property IMyWWMainform_SelectionCount As String Implements IMyWWMainform.SelectionCount
        Set(ByVal value As String)
            lblCount.Text = value.ToString
        End Set
    End Property

    Private WriteOnly Property IMyWWMainform_SelectionSum As String Implements IMyWWMainform.SelectionSum
        Set(ByVal value As String)
            lblSum.Text = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Exposes the application's shared format-painter command through the interface.
    ''' </summary>
    Public ReadOnly Property FormatPainter As Command Implements IMyWWMainform.FormatPainter
        Get
            Return ApplicationCommands.FormatPainter
        End Get

    End Property


    ''' <summary>
    ''' Passes the question straight to Estimate.IsUserSheet.
    ''' </summary>
    Private Function IMyWWMainform_IsUserSheet(ByVal Sheet As SpreadsheetGear.IWorksheet) As Boolean Implements IMyWWMainform.IsUserSheet
        Return Estimate.IsUserSheet(Sheet)
    End Function

    ''' <summary>
    ''' The following members only forward the interface calls to the form's own routines of the
    ''' same name.
    ''' </summary>
    Private Sub IMyWWMainform_AddCopyPasteShortcuts() Implements IMyWWMainform.AddCopyPasteShortcuts
        AddCopyPasteShortcuts()
    End Sub

    Private Sub IMyWWMainform_RemoveCopyPasteShortcuts(AlsoDisableRibbon As Boolean) Implements IMyWWMainform.RemoveCopyPasteShortcuts
        RemoveCopyPasteShortcuts(AlsoDisableRibbon)
    End Sub

    Private Sub IMyWWMainform_FillUndoMenu(UndoButtons As List(Of Button)) Implements IMyWWMainform.FillUndoMenu
        FillUndoMenu(UndoButtons)
    End Sub

    Private Sub IMyWWMainform_FillRedoMenu(RedoButtons As List(Of Button)) Implements IMyWWMainform.FillRedoMenu
        FillRedoMenu(RedoButtons)
    End Sub
#End Region

    ''' <summary>
    ''' Both download buttons share this handler. It hands a fixed web address to the shell, which
    ''' opens it with the default handler.
    ''' </summary>
    Private Sub ButtonDownloadCEBEO_Click(sender As Object, e As EventArgs) Handles ButtonDownloadCEBEO.Click, ButtonDownloadREXEL.Click
        Process.Start("http://www.software.example/downloads/CEBEOREXEL2QDV.exe")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The children are copied to a separate list first, because closing a child removes it
        ' from MdiChildren and would change the collection while it is being iterated.
        Dim ListOfChildrenToClose As New List(Of System.Windows.Forms.Form)

        For Each frm In Me.MdiChildren
            ListOfChildrenToClose.Add(frm)
        Next

        For Each frm In ListOfChildrenToClose
            frm.Close()
        Next
        ' A child that is still open after its Close call cancels the whole shutdown, so the main
        ' form stays open with that child.
        If Me.MdiChildren.Count > 0 Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

End Class
