' Walks a tree of ribbon, backstage, panel, status bar and popup controls and sets each control's
' visibility and enabled state, then recurses into its children. The decision uses shared form
' state: the MyControlInfo and ControlInfoMain dictionaries, FlatListOfAllMenuControls,
' MenusDerogationWasSet, AllwaysDisableControls, Version and CurrentQDVModule. The method also
' takes the caller's disable list, contexts, lock flag and profile. A control marked hidden loses
' its command, is usually disposed, and its subtree is skipped. Popups of split buttons and
' dropdowns are then cleaned of disposed items and of redundant separators.
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.CommonFunctions
Imports SpreadsheetGear

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Object Declarations"
    ''' <summary>
    ''' Declared WithEvents so that other parts of MainForm can handle its events with a Handles
    ''' clause.
    ''' </summary>
    Private WithEvents DropDownImplement As DropDown
#End Region

    ''' <summary>
    ''' Treats control with data received from .xml
    ''' </summary>
    ''' <param name="Cell"> Selected active cell</param>
    ''' <param name="View">Current view</param>
    ''' <param name="Context">Activation context of the Control parts</param>
    ''' <param name="CurrentSettings">Current settings and status</param>
    ''' <param name="DisableControls">List of controls that need disabling</param>
    ''' <param name="Control">The control</param>
    ''' <param name="locked">True if the selected spreadsheet is locked</param>
    ''' <param name="ProfileInfo">Information on the current profile</param>
    Private Sub EnableHandleControl(ByVal Cell As IRange, ByVal View As QDVView, ByVal Context As Context, ByVal CurrentSettings As CurrentSettings, ByVal DisableControls As List(Of String), ByVal Control As Control, ByVal locked As Boolean, ByVal Context2 As Context, ByVal ProfileInfo As List(Of String), Optional ByVal Spreading As String = "")

        ' CurrentColInfo comes from MyControlInfo and CurrentColInfo2 from ControlInfoMain. Both
        ' variables are reused further down for a ribbon group's launcher button lookup.
        Dim CurrentColInfo As ControlInfo
        Dim CurrentColInfo2 As ControlInfo
        If MyControlInfo.ContainsKey(Control.Name) Then
            CurrentColInfo = MyControlInfo.Item(Control.Name)

            'Display menus for a certain derogation
            CurrentColInfo2 = New ControlInfo
            ' CurrentColInfo2 was just set to a new ControlInfo, so a control with no
            ' ControlInfoMain entry still gives a non-null object for the Hidden and
            ' HideByDerogation checks below.
            If ControlInfoMain.ContainsKey(Control.Name) Then
                CurrentColInfo2 = ControlInfoMain.Item(Control.Name)
            End If
            ' Visibility is settled first. A derogation marker hides the control only once
            ' MenusDerogationWasSet is true. When the marker is present, FlatListOfAllMenuControls
            ' is never consulted. When neither source applies, Visible is left as it was.
            If CurrentColInfo2.HideByDerogation IsNot Nothing AndAlso CurrentColInfo2.HideByDerogation.Contains("x") Then
                If MenusDerogationWasSet Then
                    Control.Visible = False
                End If
            ElseIf FlatListOfAllMenuControls.ContainsKey(Control.Name) Then
                If FlatListOfAllMenuControls(Control.Name) = True Then
                    Control.Visible = True
                Else
                    Control.Visible = False
                End If
            End If

            ' The control is torn down when its Hidden value contains "x" or when Version is below
            ' AllowedInEdition. The command is disabled before it is detached, so the shared
            ' command object itself ends disabled. Exit Sub skips the child walk, so nothing
            ' inside a hidden container is visited.
            If CurrentColInfo2.Hidden IsNot Nothing AndAlso (CurrentColInfo2.Hidden.Contains("x") OrElse Version < CurrentColInfo2.AllowedInEdition) Then
                Control.Visible = False
                If Control.Command IsNot Nothing Then
                    Control.Command.Enabled = False
                End If
                Control.Enabled = False
                Control.Command = Nothing
                ' Status bar areas are hidden but kept alive. Every other hidden control is
                ' disposed, and a popup walking its items uses IsDisposed to remove it.
                If TypeOf Control Is StatusBarControlsArea OrElse TypeOf Control Is StatusBarNotificationsArea Then
                Else
                    Control.Dispose()
                End If
                Exit Sub
            End If

            If Control.Command IsNot Nothing Then

                ' The caption follows the freeze state. When panes are frozen and View is not 6,
                ' the button is forced on and the method returns early. That skips the disable
                ' lists, the module overrides, AdaptControlData and the child walk.
                If Control.Name = "ButtonFreezePanes" Then
                    If CurrentSettings IsNot Nothing AndAlso CurrentSettings.FreezePanes Then
                        Control.Text = My.Resources.UnfreezePanes
                        If View <> CType(6, QDVView) Then
                            Control.Command.Enabled = True
                            Control.Enabled = True
                            Exit Sub
                        End If
                    Else
                        Control.Text = My.Resources.FreezePanes
                    End If
                End If

                ' Precedence runs as follows: the permanent disable list, then the caller's list,
                ' then the standard-link command when StandardLinkOn is set, and otherwise
                ' CheckIfEnabled. Either list may be Nothing.
                If AllwaysDisableControls IsNot Nothing AndAlso AllwaysDisableControls.Contains(Control.Name) Then
                    Control.Command.Enabled = False
                    Control.Enabled = False
                ElseIf DisableControls IsNot Nothing AndAlso DisableControls.Contains(Control.Name) Then
                    Control.Command.Enabled = False
                    Control.Enabled = False
                ElseIf Control.Command Is ApplicationCommands.CreateStandardLink AndAlso CurrentSettings IsNot Nothing AndAlso CurrentSettings.StandardLinkOn = True Then
                    Control.Command.Enabled = True
                    Control.Enabled = True
                Else
                    ' CheckIfEnabled combines both ControlInfo entries with the two contexts, the
                    ' lock flag, the settings and the profile. The control's own Enabled then
                    ' mirrors the command.
                    Control.Command.Enabled = CheckIfEnabled(View, CurrentColInfo, CurrentColInfo2, Context, locked, Context2, CurrentSettings, ProfileInfo)
                    Control.Enabled = Control.Command.Enabled
                End If

                'Personalized treatment per module, depending on CurrentSettings
                Select Case CurrentQDVModule
                    ' In Estimate the overrides only ever disable, so they can narrow the general
                    ' decision above but never widen it. They match on the command name, not the
                    ' control name.
                    Case EQDVModule.Estimate
                        If CurrentSettings IsNot Nothing Then
                            Select Case Control.Command.Name
                                Case "CreateInRowDocument", "ImportInRowDocument"
                                    ' The create and edit/delete/export cases are complementary.
                                    ' With FromBase False and WordDocument True, Create/Import are
                                    ' turned off while Edit/Delete/Export keep whatever the
                                    ' general rule gave them; with WordDocument False the reverse
                                    ' holds.
                                    If CurrentSettings.FromBase = True OrElse CurrentSettings.WordDocument = True Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "EditInRowDocument", "DeleteInRowDocument", "ExportInRowDocument"
                                    If CurrentSettings.FromBase = True OrElse CurrentSettings.WordDocument = False Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "CreateInRowWorkbook"
                                    If CurrentSettings.FromBase = True OrElse CurrentSettings.ExcelDocumentInRow = True Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "CreateInWBSWorkbook"
                                    If CurrentSettings.FromBase = True OrElse CurrentSettings.ExcelDocumentWBS = True Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "CreateInMinutesWorkbook"
                                    If CurrentSettings.FromBase = True OrElse CurrentSettings.ExcelDocumentMinutes = True Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "EditInRowWorkbook", "DeleteInRowWorkbook"
                                    ' Edit and delete stay available when either a WBS workbook or
                                    ' an in-row workbook exists. They are disabled only when both
                                    ' flags are False or FromBase is True.
                                    If CurrentSettings.FromBase = True OrElse (CurrentSettings.ExcelDocumentWBS = False And CurrentSettings.ExcelDocumentInRow = False) Then
                                        Control.Command.Enabled = False
                                        Control.Enabled = False
                                    End If
                                Case "ShowFirstRows"
                                    ' ShowFirstRows is switched off only when it is currently
                                    ' enabled and ShowAllRows is True.
                                    If Control.Command.Enabled = True Then
                                        If CurrentSettings.ShowAllRows = True Then
                                            Control.Command.Enabled = False
                                            Control.Enabled = False
                                        End If
                                    End If
                            End Select
                            ' Only the Estimate module forwards Spreading to AdaptControlData;
                            ' ConvertBOQ and Zoom pass an empty string. Without settings, Estimate
                            ' falls back to DisableIfColorpicker.
                            AdaptControlData(View, Control, CurrentColInfo, Cell, CurrentSettings, Spreading)
                        Else
                            DisableIfColorpicker(Control)
                        End If
                    ' Unlike Estimate, ConvertBOQ assigns Enabled straight from a settings flag,
                    ' which can re-enable a disabled control. For example, "ExcludeRows" listed in
                    ' DisableControls still ends enabled when CurrentSettings.ExcludeRows is True.
                    Case EQDVModule.ConvertBOQ
                        If CurrentSettings IsNot Nothing Then
                            Select Case Control.Command.Name
                                Case "SetHeaderRow"
                                    Control.Command.Enabled = CurrentSettings.SetHeaderRow
                                    Control.Enabled = Control.Command.Enabled
                                Case "ExcludeRows"
                                    Control.Command.Enabled = CurrentSettings.ExcludeRows
                                    Control.Enabled = Control.Command.Enabled
                                Case "IncludeRows"
                                    Control.Command.Enabled = CurrentSettings.IncludeRows
                                    Control.Enabled = Control.Command.Enabled
                                Case "LoadMapping"
                                    Control.Command.Enabled = CurrentSettings.LoadMapping
                                    Control.Enabled = Control.Command.Enabled
                                Case "SaveMapping", "CopyMapping"
                                    Control.Command.Enabled = CurrentSettings.SaveMapping
                                    Control.Enabled = Control.Command.Enabled

                                Case "RemoveMapping"
                                    Control.Command.Enabled = CurrentSettings.ClearMapping
                                    Control.Enabled = Control.Command.Enabled
                                Case "BuildEstimate"
                                    Control.Command.Enabled = CurrentSettings.Build
                                    Control.Enabled = Control.Command.Enabled
                                Case "CheckEstimateData"
                                    Control.Command.Enabled = CurrentSettings.Validate
                                    Control.Enabled = Control.Command.Enabled
                                Case "AutoLeveling"
                                    Control.Command.Enabled = CurrentSettings.AutoLeveling
                                    Control.Enabled = Control.Command.Enabled
                                Case "MatchbothBOQs"
                                    Control.Command.Enabled = CurrentSettings.MatchBothBOQs
                                    Control.Enabled = Control.Command.Enabled
                                Case "MapColumn", "MapColumnToWBS"
                                    Control.Command.Enabled = CurrentSettings.MapColumn
                                    Control.Enabled = Control.Command.Enabled
                                ' Three command names share the SaveSettings flag, so saving
                                ' settings and the two build/implement dropdowns switch together.
                                Case "SaveCnvSettings", "DropDownBuildIdentify", "DropDownImplement"
                                    Control.Command.Enabled = CurrentSettings.SaveSettings
                                    Control.Enabled = Control.Command.Enabled
                            End Select
                            AdaptControlData(View, Control, CurrentColInfo, Cell, CurrentSettings, "")
                        End If
                    Case EQDVModule.Zoom
                        ' In Zoom, AdaptControlData runs only when settings exist and ManFeature
                        ' is none of "Zoom", "filtering" or "alignment". Enablement here is
                        ' whatever the general rule decided.
                        If CurrentSettings IsNot Nothing AndAlso
                           CurrentSettings.ManFeature <> "Zoom" AndAlso
                           CurrentSettings.ManFeature <> "filtering" AndAlso
                           CurrentSettings.ManFeature <> "alignment" Then
                            AdaptControlData(View, Control, CurrentColInfo, Cell, CurrentSettings, "")
                        End If

                End Select
            End If
        Else
            ' A control with no MyControlInfo entry is always enabled, together with its command
            ' if it has one, and its visibility is never changed. The WindowSelection branch and
            ' the general command branch produce the same state.
            If Control.Command IsNot Nothing AndAlso Control.Command.Name.StartsWith("WindowSelection") Then
                Control.Command.Enabled = True
                Control.Enabled = True
                If Control.Name.Contains("DropDownPaintBackGround") Then
                End If
            ElseIf Control.Command IsNot Nothing Then
                Control.Command.Enabled = True
                Control.Enabled = True
                If Control.Name.Contains("DropDownPaintBackGround") Then
                End If
            Else
                Control.Enabled = True
            End If
        End If

        ' Children are always walked from the last index down to 0. Popups depend on this order:
        ' their separator cleanup reasons about the item that follows each separator, which has
        ' already been visited.
        If TypeOf Control Is ButtonGroup Then
            Dim p As ButtonGroup = CType(Control, ButtonGroup)
            For index As Integer = p.Controls.Count - 1 To 0 Step -1
                Dim SubControlButton As Control = CType(p.Controls(index), Control)
                If Not TypeOf SubControlButton Is Separator Then
                    ' The recursion here omits Spreading, so buttons inside a ButtonGroup reach
                    ' AdaptControlData with an empty string.
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControlButton, locked, Context2, ProfileInfo)
                End If
            Next
        ElseIf TypeOf Control Is SplitButton Then
            Dim splitButtonControl = CType(Control, SplitButton)
            Dim Popup As PopupMenu = splitButtonControl.Popup
            If Popup IsNot Nothing Then
                ' LastSeparator holds a separator that no surviving item has followed yet in the
                ' backward walk. Removals are collected and applied after the loop, so Items is
                ' not changed while it is being indexed.
                Dim LastSeparator As Control = Nothing
                Dim ListOfControlsToRemove As New List(Of Control)

                'ANTI REDONDANCE SEPARATORS CLEANUP
                For index As Integer = Popup.Items.Count - 1 To 0 Step -1
                    Dim SubControl As Control = CType(Popup.Items(index), Control)

                    ' In a run of separators, each later one is dropped and the lowest-indexed one
                    ' is kept. For [Sep0, A, Sep2, Sep3, B], B clears LastSeparator. Sep3 is then
                    ' stored and replaced by Sep2, so Sep3 is removed. A clears LastSeparator
                    ' again and Sep0 is stored.
                    If TypeOf SubControl Is Separator Then
                        If LastSeparator IsNot Nothing Then
                            ListOfControlsToRemove.Add(LastSeparator)
                        End If
                        LastSeparator = SubControl
                    Else
                        EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControl, locked, Context2, ProfileInfo)
                        ' A disposed item was torn down by the recursive call, so it is removed.
                        ' LastSeparator is deliberately kept, so separators on both sides of it
                        ' count as adjacent: [A, Sep1, X, Sep2, B] with X disposed becomes [A,
                        ' Sep1, B].
                        If SubControl.IsDisposed Then
                            ListOfControlsToRemove.Add(SubControl)
                        Else
                            LastSeparator = Nothing
                        End If
                    End If
                Next

                ' A separator still pending here has no surviving item before it, so it is
                ' removed. In the earlier example Sep0 goes, leaving [A, Sep2, B]. A separator at
                ' the very end is kept when a surviving item precedes it.
                If LastSeparator IsNot Nothing Then ListOfControlsToRemove.Add(LastSeparator)
                For Each controlToRemove In ListOfControlsToRemove
                    Popup.Items.Remove(controlToRemove)
                Next
            End If
        ElseIf TypeOf Control Is DropDown Then
            ' Dropdown popups get the same backward walk, recursion and separator cleanup as split
            ' button popups.
            Dim dropDownControl = CType(Control, DropDown)
            Dim Popup As PopupMenu = dropDownControl.Popup
            If Popup IsNot Nothing Then
                Dim LastSeparator As Control = Nothing
                Dim ListOfControlsToRemove As New List(Of Control)

                'ANTI REDONDANCE SEPARATORS CLEANUP
                For index As Integer = Popup.Items.Count - 1 To 0 Step -1
                    Dim SubControl As Control = CType(Popup.Items(index), Control)

                    If TypeOf SubControl Is Separator Then
                        If LastSeparator IsNot Nothing Then
                            ListOfControlsToRemove.Add(LastSeparator)
                        End If
                        LastSeparator = SubControl
                    Else
                        EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControl, locked, Context2, ProfileInfo)
                        ' As with split buttons, a disposed item is dropped while the pending
                        ' separator stays pending, which merges the separators around it.
                        If SubControl.IsDisposed Then
                            ListOfControlsToRemove.Add(SubControl)
                        Else
                            LastSeparator = Nothing
                        End If
                    End If
                Next

                If LastSeparator IsNot Nothing Then ListOfControlsToRemove.Add(LastSeparator)
                For Each controlToRemove In ListOfControlsToRemove
                    Popup.Items.Remove(controlToRemove)
                Next
            End If
        ElseIf TypeOf Control Is BackstageViewPage Then
            Dim file As BackstageViewPage = CType(Control, BackstageViewPage)
            For index As Integer = file.Controls.Count - 1 To 0 Step -1
                ' Children are read as Object, so name is resolved by late binding at run time and
                ' the child is converted to Control when passed on. "PreviewControl" and
                ' separators are never visited.
                Dim ChildControl As Object = file.Controls(index)

                If ChildControl.name <> "PreviewControl" AndAlso Not TypeOf ChildControl Is Separator Then
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, ChildControl, locked, Context2, ProfileInfo)
                End If
            Next
        ElseIf TypeOf Control Is RibbonGroup Then
            Dim p As RibbonGroup = CType(Control, RibbonGroup)
            ' The launcher button has no control of its own. Its settings are looked up under the
            ' group name plus "LauncherButton", for example "GroupClipboard" gives
            ' "GroupClipboardLauncherButton". Only its enabled flag is set; the hidden and
            ' derogation rules are not applied to it.
            If p.DialogLauncherButtonVisible = True And p.DialogLauncherButtonCommandName <> "" Then
                If MyControlInfo.ContainsKey(Control.Name & "LauncherButton") Then

                    CurrentColInfo = MyControlInfo.Item(Control.Name & "LauncherButton")

                    'Display menus for a certain derogation
                    CurrentColInfo2 = New ControlInfo
                    If ControlInfoMain.ContainsKey(Control.Name & "LauncherButton") Then
                        CurrentColInfo2 = ControlInfoMain.Item(Control.Name & "LauncherButton")
                    End If
                    p.DialogLauncherButtonEnabled = CheckIfEnabled(View, CurrentColInfo, CurrentColInfo2, Context, locked, Context2, CurrentSettings, ProfileInfo)

                End If
            End If
            For index As Integer = p.Controls.Count - 1 To 0 Step -1
                Dim SubControlButton As Control = CType(p.Controls(index), Control)
                If Not TypeOf SubControlButton Is Separator Then
                    ' A RibbonGroup is the only container that forwards Spreading, so Estimate
                    ' buttons directly inside a group receive the caller's value.
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControlButton, locked, Context2, ProfileInfo, Spreading)
                End If
            Next
        ElseIf TypeOf Control Is Panel Then
            ' Panel children are treated like backstage page children: read as Object, with
            ' "PreviewControl" and separators skipped.
            Dim p As Panel = CType(Control, Panel)
            For index As Integer = p.Controls.Count - 1 To 0 Step -1
                Dim SubControlButton As Object = p.Controls(index)
                If SubControlButton.Name <> "PreviewControl" AndAlso Not TypeOf SubControlButton Is Separator Then
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControlButton, locked, Context2, ProfileInfo)
                End If
            Next
        ElseIf TypeOf Control Is StatusBarPane Then
            ' Status bar panes recurse into every non-separator child, without the name filter
            ' used for panels.
            Dim ColumnPanes As StatusBarPane = CType(Control, StatusBarPane)
            For index As Integer = ColumnPanes.Controls.Count - 1 To 0 Step -1
                Dim SubControlButton As Control = CType(ColumnPanes.Controls(index), Control)
                If Not TypeOf SubControlButton Is Separator Then
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControlButton, locked, Context2, ProfileInfo)
                End If
            Next
        ElseIf TypeOf Control Is StatusBarControlsArea Then
            ' A hidden StatusBarControlsArea is kept alive, but the hidden branch has already
            ' exited, so its children are reached here only when the area itself stays visible.
            Dim ColumnPanes As StatusBarControlsArea = CType(Control, StatusBarControlsArea)
            For index As Integer = ColumnPanes.Controls.Count - 1 To 0 Step -1
                Dim SubControlButton As Control = CType(ColumnPanes.Controls(index), Control)
                If Not TypeOf SubControlButton Is Separator Then
                    EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, SubControlButton, locked, Context2, ProfileInfo)
                End If
            Next
        End If
    End Sub
End Class
