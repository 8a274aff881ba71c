' Keeps the main window's ribbon in step with the active document. It sets up the ten user macro
' buttons, refills the undo, redo, window-switch, recent-colour and combo-box lists, steps the
' font size, and turns clipboard shortcuts off and on. The Fill methods clear their target before
' adding, so each call replaces the previous contents. The combo fillers show the keys of a
' SortedList, in key order, and select the row whose value equals the requested selection.
' ShowShortcuts and LastViewIsMinutes are shared by RemoveCopyPasteShortcuts,
' AddCopyPasteShortcuts and SetCopyPasteShortCuts, and AllwaysDisableControls holds the control
' names edited by AddToDisableList and RemoveFromDisableList.
Imports Elegant.Ui.QDV
Imports QDAPI
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IProgressStatus
    Implements ImacrosMDIMenus
    Implements IGuiInterface
    Implements IMyWWMainform

    ''' <summary>
    ''' Carries the cut shortcuts for both the cell and row buttons; SetCopyPasteShortCuts assigns
    ''' them and RemoveCopyPasteShortcuts clears them.
    ''' </summary>
    Private WithEvents popupMenuCut As PopupMenu
    ''' <summary>
    ''' SizeMore_Executed and SizeLess_Executed move its selection one item at a time, and enable or
    ''' disable the size buttons from the position reached.
    ''' </summary>
    Private WithEvents ComboBoxFontSize As ComboBox
    Private WithEvents ButtonSizeMore As Button
    Private WithEvents ButtonSizeLess As Button

    ''' <summary>
    ''' Applies one macro button's settings (visibility, caption, tooltip, size level, image) to the
    ''' ribbon button with that number, and shows the macro group when the button is visible.
    ''' </summary>
    Public Sub adaptButtonMacro(ByVal MacroButtonNumber As Integer, ByRef MacroButtonNewData As Estimate.ButtonMacros) _
        Implements IGuiInterface.adaptButtonMacro
        ' A number of zero or less, or one above zoomMinimum, leaves the ribbon unchanged.
        If MacroButtonNumber > 0 And MacroButtonNumber <= zoomMinimum Then
            Dim controlname As Button = Nothing
            Dim ImageForm As Image = Nothing
            ' Each number from 1 to 10 picks its ribbon button and a bundled numbered icon, which
            ' is used whenever the custom PNG cannot be loaded.
            Select Case MacroButtonNumber
                Case 1
                    controlname = ButtonUserMacro1
                    ImageForm = My.Resources.User_macro01_32
                Case 2
                    controlname = ButtonUserMacro2
                    ImageForm = My.Resources.User_macro02_32
                Case 3
                    controlname = ButtonUserMacro3
                    ImageForm = My.Resources.User_macro03_32
                Case 4
                    controlname = ButtonUserMacro4
                    ImageForm = My.Resources.User_macro04_32
                Case 5
                    controlname = ButtonUserMacro5
                    ImageForm = My.Resources.User_macro05_32
                Case 6
                    controlname = ButtonUserMacro6
                    ImageForm = My.Resources.User_macro06_32
                Case 7
                    controlname = ButtonUserMacro7
                    ImageForm = My.Resources.User_macro07_32
                Case 8
                    controlname = ButtonUserMacro8
                    ImageForm = My.Resources.User_macro08_32
                Case 9
                    controlname = ButtonUserMacro9
                    ImageForm = My.Resources.User_macro09_32
                Case 10
                    controlname = ButtonUserMacro10
                    ImageForm = My.Resources.User_macro10_32
            End Select
            Dim j As Integer = 0
            ' Runs the body twice (j = 0, then j = 1). The first pass sets the caption to "Dummy"
            ' and the second sets the real name, so the final caption is always written as a
            ' change of text, even when it equals the button's current caption.
            Do While j <= 1
                ' The group is only shown here, never hidden; RemoveButtonMacro is what hides it
                ' again.
                If MacroButtonNewData.Visible = True And RibbonGroupUserMacro.Visible = False Then
                    RibbonGroupUserMacro.Visible = True
                End If
                controlname.Visible = MacroButtonNewData.Visible
                If j = 0 Then
                    controlname.Text = "Dummy"
                Else
                    controlname.Text = MacroButtonNewData.ButtonName
                End If
                controlname.ScreenTip.Text = MacroButtonNewData.ButtonTooltip
                ' The size goes into the shared _FixedLevel field and is read back through
                ' FixedLevel1, then converted to the button's maximum informativeness level.
                _FixedLevel = MacroButtonNewData.ButtonSize
                controlname.InformativenessMaximumLevel = CInt(FixedLevel1)
                Try
                    ' With no image path, the button keeps whatever images it already had.
                    If MacroButtonNewData.FullPathToPNGImage IsNot Nothing Then
                        Dim imageFullPath As String = MacroButtonNewData.FullPathToPNGImage.Trim
                        ' The three appended spaces let Left read three characters even from a
                        ' shorter path. A path such as "..\img\m1.png" becomes the startup path
                        ' plus "\img\m1.png", so it resolves inside the startup folder, not its
                        ' parent.
                        If Microsoft.VisualBasic.Left(MacroButtonNewData.FullPathToPNGImage & Space(3), 3) = "..\" Then
                            imageFullPath = CommonUtility.ApplicationStartupPath & "\" & Mid(MacroButtonNewData.FullPathToPNGImage, 4)
                        End If
                        If System.IO.File.Exists(imageFullPath) Then
                            ' The file is copied into a new bitmap and closed straight away.
                            ' The same bitmap serves as both the large and the small image.
                            Dim myImageFromName As Image
                            Using fileImage As Image = Image.FromFile(imageFullPath)
                                myImageFromName = New Bitmap(fileImage)
                            End Using
                            controlname.DefaultLargeImage = myImageFromName
                            controlname.DefaultSmallImage = myImageFromName
                        Else
                            Dim myImageFromName As Image = My.Resources.whatsnew
                            ' A path that points to no file falls back to the numbered icon chosen
                            ' above.
                            controlname.DefaultLargeImage = ImageForm
                            controlname.DefaultSmallImage = ImageForm
                        End If
                    End If
                Catch ex As Exception
                    Dim myImageFromName As Image = My.Resources.whatsnew
                    ' If loading fails, for example because the file is not a readable image, the
                    ' numbered icon is used as well.
                    controlname.DefaultLargeImage = ImageForm
                    controlname.DefaultSmallImage = ImageForm
                End Try
                j += 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Wraps the same _FixedLevel field that adaptButtonMacro writes directly, so it reflects the
    ''' last macro button configured.
    ''' </summary>
    Private Property FixedLevel1 As Estimate.SizeForMacroButton
        Get
            Return _FixedLevel
        End Get
        Set(ByVal value As Estimate.SizeForMacroButton)
            _FixedLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Hides all ten macro buttons between SuspendLayout and ResumeLayout, so the group lays out
    ''' once, and then hides the group itself.
    ''' </summary>
    Public Sub RemoveButtonMacro() Implements IGuiInterface.RemoveButtonMacro
        RibbonGroupUserMacro.SuspendLayout()
        ButtonUserMacro1.Visible = False
        ButtonUserMacro2.Visible = False
        ButtonUserMacro3.Visible = False
        ButtonUserMacro4.Visible = False
        ButtonUserMacro5.Visible = False
        ButtonUserMacro6.Visible = False
        ButtonUserMacro7.Visible = False
        ButtonUserMacro8.Visible = False
        ButtonUserMacro9.Visible = False
        ButtonUserMacro10.Visible = False
        RibbonGroupUserMacro.ResumeLayout()
        RibbonGroupUserMacro.Visible = False
    End Sub

    ''' <summary>
    ''' Replaces the undo drop-down with the given buttons. A Nothing or empty list disables both
    ''' the Undo command and its menu, and a non-empty list enables both.
    ''' </summary>
    Public Sub FillUndoMenu(ByVal UndoButtons As List(Of Button)) Implements ImacrosMDIMenus.FillUndoMenu
        UndoMenu.Items.Clear()

        If UndoButtons IsNot Nothing AndAlso UndoButtons.Count > 0 Then
            UndoMenu.Items.AddRange(UndoButtons.ToArray)
            ApplicationCommands.Undo.Enabled = True
            ApplicationCommands.UndoMenu.Enabled = True
        Else
            ApplicationCommands.Undo.Enabled = False
            ApplicationCommands.UndoMenu.Enabled = False
        End If


    End Sub
    ''' <summary>
    ''' Same replace-and-enable rule as FillUndoMenu, applied to the redo drop-down and commands.
    ''' </summary>
    Public Sub FillRedoMenu(ByVal RedoButtons As List(Of Button)) Implements ImacrosMDIMenus.FillRedoMenu
        RedoMenu.Items.Clear()

        If RedoButtons IsNot Nothing AndAlso RedoButtons.Count > 0 Then
            RedoMenu.Items.AddRange(RedoButtons.ToArray)
            ApplicationCommands.Redo.Enabled = True
            ApplicationCommands.RedoMenu.Enabled = True
        Else
            ApplicationCommands.Redo.Enabled = False
            ApplicationCommands.RedoMenu.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Clears each toggle's Tag and disposes it before emptying the menu, inside BeginInit/EndInit
    ''' so the whole batch counts as one change.
    ''' </summary>
    Private Sub ClearSwitchWindowsMenu()
        CType(Me.SwitchWindowsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        For Each qt As ToggleButton In Me.SwitchWindowsMenu.Items
            qt.Tag = Nothing
            qt.Dispose()
        Next
        Me.SwitchWindowsMenu.Items.Clear()
        CType(Me.SwitchWindowsMenu, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
    ''' <summary>
    ''' Buttons handed in here become owned by the menu: the next call disposes them through
    ''' ClearSwitchWindowsMenu, so callers must pass fresh ToggleButtons each time.
    ''' </summary>
    Public Sub FillWindowsSelectionMenu(ByVal FileNames As List(Of ToggleButton)) Implements ImacrosMDIMenus.FillWindowsSelectionMenu
        ClearSwitchWindowsMenu()
        If FileNames.Count > 0 Then

            Me.SwitchWindowsMenu.Items.AddRange(FileNames.ToArray)
        End If
    End Sub

    ''' <summary>
    ''' Removes only items in the "RecentColors" category, keeping the rest of the palette, then
    ''' appends the given colours in array order. The loop walks backwards so that each removal does
    ''' not shift an item that has not been checked yet.
    ''' </summary>
    Public Sub FillBackColors(ByVal colors() As Color) Implements ImacrosMDIMenus.FillBackColors
        For i As Integer = Me.DropDownPaintBackGround.Items.Count - 1 To 0 Step -1
            Dim colorrecent As ColorItem = Me.DropDownPaintBackGround.Items(i)
            If colorrecent.CategoryName = "RecentColors" Then
                Me.DropDownPaintBackGround.Items.Remove(colorrecent)
            End If
        Next
        For Each Coul As Color In colors
            Dim col As New ColorItem(Coul, "", "RecentColors")
            Me.DropDownPaintBackGround.Items.Add(col)
        Next

    End Sub
    ''' <summary>
    ''' Same recent-colour replacement as FillBackColors, applied to the font colour picker.
    ''' </summary>
    Public Sub FillForeColors(ByVal colors() As Color) Implements ImacrosMDIMenus.FillForeColors
        For i As Integer = Me.DropDownFontColor.Items.Count - 1 To 0 Step -1
            Dim colorrecent As ColorItem = Me.DropDownFontColor.Items(i)
            If colorrecent.CategoryName = "RecentColors" Then
                Me.DropDownFontColor.Items.Remove(colorrecent)
            End If
        Next
        For Each Coul As Color In colors
            Dim col As New ColorItem(Coul, "", "RecentColors")
            Me.DropDownFontColor.Items.Add(col)
        Next

    End Sub
    ''' <summary>
    ''' The index is applied only when it is below the item count. For example, with three parts an
    ''' index of 3 selects nothing and leaves the text empty.
    ''' </summary>
    Public Sub FillReportParts(ByVal ReportParts As List(Of String), ByVal selectedindex As Integer) Implements ImacrosMDIMenus.FillReportParts
        Me.ComboReportPart.Items.Clear()
        Me.ComboReportPart.Text = ""
        For i As Integer = 0 To ReportParts.Count - 1
            Me.ComboReportPart.Items.Add(ReportParts(i))
        Next
        If Me.ComboReportPart.Items.Count > selectedindex Then
            Me.ComboReportPart.SelectedIndex = selectedindex
        End If
    End Sub
    ''' <summary>
    ''' Shows the keys and compares the selection with the values; index i matches because items are
    ''' added in the SortedList's own order. With {"Family"→"F", "Unit"→"U"} and selection "U", row
    ''' 1 is selected. If no value matches, this method selects nothing, and if several match, the
    ''' last one wins.
    ''' </summary>
    Public Sub FillNomenGroupBy(ByVal GroupbyList As SortedList(Of String, String), ByVal selection As String) Implements ImacrosMDIMenus.FillNomenGroupBy
        Me.cmbNomenGroupBy.Items.Clear()
        For i As Integer = 0 To GroupbyList.Count - 1
            Me.cmbNomenGroupBy.Items.Add(GroupbyList.Keys(i))
            If selection = GroupbyList.Values(i) Then
                Me.cmbNomenGroupBy.SelectedIndex = i
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same key-shown, value-matched pattern as FillNomenGroupBy, for the sort combo.
    ''' </summary>
    Public Sub FillNomenSortBy(ByVal SortByList As SortedList(Of String, String), ByVal selection As String) Implements ImacrosMDIMenus.FillNomenSortBy
        Me.cmbSort2.Items.Clear()
        For i As Integer = 0 To SortByList.Count - 1
            Me.cmbSort2.Items.Add(SortByList.Keys(i))
            If selection = SortByList.Values(i) Then
                Me.cmbSort2.SelectedIndex = i
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same pattern with integer values, for the colour combo.
    ''' </summary>
    Public Sub FillNomenColor(ByVal ColorList As SortedList(Of String, Integer), ByVal selection As Integer) Implements ImacrosMDIMenus.FillNomenColor
        Me.cmbNomenColor.Items.Clear()
        For i As Integer = 0 To ColorList.Count - 1
            Me.cmbNomenColor.Items.Add(ColorList.Keys(i))
            If selection = ColorList.Values(i) Then
                Me.cmbNomenColor.SelectedIndex = i
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same pattern with integer values, for the filter combo.
    ''' </summary>
    Public Sub FillNomenFilter(ByVal FilterList As SortedList(Of String, Integer), ByVal selection As Integer) Implements ImacrosMDIMenus.FillNomenFilter
        Me.cmdNomenFilter.Items.Clear()
        For i As Integer = 0 To FilterList.Count - 1
            Me.cmdNomenFilter.Items.Add(FilterList.Keys(i))
            If selection = FilterList.Values(i) Then
                Me.cmdNomenFilter.SelectedIndex = i
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same pattern with integer values, for the mode combo.
    ''' </summary>
    Public Sub FillNomenMode(ByVal ModeList As SortedList(Of String, Integer), ByVal selection As Integer) Implements ImacrosMDIMenus.FillNomenMode
        Me.cmbNomenMode.Items.Clear()
        For i As Integer = 0 To ModeList.Count - 1
            Me.cmbNomenMode.Items.Add(ModeList.Keys(i))
            If selection = ModeList.Values(i) Then
                Me.cmbNomenMode.SelectedIndex = i
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same pattern with integer values, for the hide-totals combo.
    ''' </summary>
    Public Sub FillHideTotals(ByVal HideTotalsList As SortedList(Of String, Integer), ByVal selection As Integer) Implements ImacrosMDIMenus.FillHideTotals
        Me.cmbHideTotals.Items.Clear()
        For i As Integer = 0 To HideTotalsList.Count - 1
            Me.cmbHideTotals.Items.Add(HideTotalsList.Keys(i))
            If selection = HideTotalsList.Values(i) Then
                Me.cmbHideTotals.SelectedIndex = i
            End If

        Next
    End Sub
    ''' <summary>
    ''' A value matches either the selection itself or the selection with a leading backslash. For
    ''' example, selection "a.crv" selects a row whose value is "a.crv" or "\a.crv".
    ''' </summary>
    Public Sub FillSelectCurve(ByVal CurveList As SortedList(Of String, String), ByVal selection As String) Implements ImacrosMDIMenus.FillSelectCurve
        Me.ComboBoxSelectCurve.Items.Clear()
        For i As Integer = 0 To CurveList.Count - 1
            Me.ComboBoxSelectCurve.Items.Add(CurveList.Keys(i))
            Dim bl As String = "\" & selection
            If selection = CurveList.Values(i) Or bl = CurveList.Values(i) Then
                Me.ComboBoxSelectCurve.SelectedIndex = i
            End If

        Next
    End Sub
    ''' <summary>
    ''' Only the text is set; the item list is left as it is.
    ''' </summary>
    Public Sub FillNomenTask(ByVal Task As String) Implements ImacrosMDIMenus.FillNomenTask
        Me.cmbNomenTask.Text = Task
    End Sub

    ''' <summary>
    ''' Same key-shown, value-matched pattern, filling ComboBox1 with report types.
    ''' </summary>
    Public Sub FillReportTypes(ByVal ReportTypesList As SortedList(Of String, Integer), ByVal selection As Integer) Implements ImacrosMDIMenus.FillReportTypes
        Me.ComboBox1.Items.Clear()
        For i As Integer = 0 To ReportTypesList.Count - 1
            Me.ComboBox1.Items.Add(ReportTypesList.Keys(i))
            If selection = ReportTypesList.Values(i) Then
                Me.ComboBox1.SelectedIndex = i
            End If

        Next
    End Sub

    ''' <summary>
    ''' Shared by both colour pickers. The sender identifies which one was clicked and is passed on
    ''' with its RecentColor through ColorClicked.
    ''' </summary>
    Private Sub DropDownColor_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownFontColor.ButtonClick, DropDownPaintBackGround.ButtonClick
        Dim mycolor As Color = CType(sender, DropDownColorPicker).RecentColor
        RaiseEvent ColorClicked(sender, mycolor)
    End Sub


    ''' <summary>
    ''' Steps one item down the size list and re-enables both the SizeLess command and button.
    ''' Reaching the last item disables SizeMore. For example, with 5 items, index 3 becomes 4, the
    ''' last one, so SizeMore is turned off.
    ''' </summary>
    Private Sub SizeMore_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        If ComboBoxFontSize.SelectedIndex < ComboBoxFontSize.Items.Count - 1 Then
            ComboBoxFontSize.SelectedIndex += 1
            Elegant.Ui.ApplicationCommands.SizeLess.Enabled = True
            ButtonSizeLess.Enabled = True
            If ComboBoxFontSize.SelectedIndex = ComboBoxFontSize.Items.Count - 1 Then
                Elegant.Ui.ApplicationCommands.SizeMore.Enabled = False
                ButtonSizeMore.Enabled = False
            End If

        Else
            Elegant.Ui.ApplicationCommands.SizeMore.Enabled = False
            ButtonSizeMore.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Mirror of SizeMore_Executed. For example, index 1 becomes 0, which disables SizeLess and
    ''' leaves SizeMore enabled.
    ''' </summary>
    Private Sub SizeLess_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        If ComboBoxFontSize.SelectedIndex > 0 Then
            ComboBoxFontSize.SelectedIndex -= 1
            Elegant.Ui.ApplicationCommands.SizeMore.Enabled = True
            ButtonSizeMore.Enabled = True

            If ComboBoxFontSize.SelectedIndex = 0 Then
                Elegant.Ui.ApplicationCommands.SizeLess.Enabled = False
                ButtonSizeLess.Enabled = False
            End If

        Else
            Elegant.Ui.ApplicationCommands.SizeLess.Enabled = False
            ButtonSizeLess.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Setting ShowShortcuts to False makes later SetCopyPasteShortCuts calls leave the keys alone
    ''' until AddCopyPasteShortcuts runs.
    ''' </summary>
    Public Sub RemoveCopyPasteShortcuts(ByVal AlsoDisableRibbon As Boolean) Implements IGuiInterface.RemoveCopyPasteShortcuts
        If AlsoDisableRibbon Then
            MainRibbon.Enabled = False
        End If
        ShowShortcuts = False
        popupMenuCut.SetShortcutKeys(ButtonCutCells, Keys.None)
        PopupMenuCopy.SetShortcutKeys(ButtonCopyCells, Keys.None)
        PopupMenuPaste.SetShortcutKeys(ButtonPasteCells, Keys.None)

        popupMenuCut.SetShortcutKeys(ButtonCutRows, Keys.None)
        PopupMenuCopy.SetShortcutKeys(ButtonCopyRows, Keys.None)
        PopupMenuPaste.SetShortcutKeys(ButtonPasteRows, Keys.None)

        PopupMenuDelete.SetShortcutKeys(ButtonClearCellsContent, Keys.None)

        PopupMenuDatabases.SetShortcutKeys(ButtonOpenAllDatabase, Keys.None)
        UndoMenu.SetShortcutKeys(ButtonUndo1, Keys.None)

    End Sub
    ''' <summary>
    ''' The ribbon stays disabled while ribbonIsForciblyLocked is set. The shortcuts are then
    ''' rebuilt for the view recorded by the last SetCopyPasteShortCuts call.
    ''' </summary>
    Public Sub AddCopyPasteShortcuts() Implements IGuiInterface.AddCopyPasteShortcuts
        If Not ribbonIsForciblyLocked Then
            MainRibbon.Enabled = True
        End If
        ShowShortcuts = True
        SetCopyPasteShortCuts(LastViewIsMinutes)
    End Sub
    ''' <summary>
    ''' In the Minutes view, plain Ctrl+X/C/V act on rows and Shift+Ctrl+X/C/V on cells. In the
    ''' other view, Ctrl+X/C/V act on cells and the row and insert shortcuts are cleared. Adding
    ''' Keys values works because the modifier and key bits do not overlap.
    ''' </summary>
    Private Overloads Sub SetCopyPasteShortCuts(ByVal Minutes As Boolean)
        If ShowShortcuts Then
            If Minutes Then
                popupMenuCut.SetShortcutKeys(ButtonCutCells, Keys.Shift + Keys.Control + Keys.X)
                PopupMenuCopy.SetShortcutKeys(ButtonCopyCells, Keys.Shift + Keys.Control + Keys.C)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteCells, Keys.Shift + Keys.Control + Keys.V)

                popupMenuCut.SetShortcutKeys(ButtonCutRows, Keys.X + Keys.Control)
                PopupMenuCopy.SetShortcutKeys(ButtonCopyRows, Keys.C + Keys.Control)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteRows, Keys.V + Keys.Control)
                PopupMenuInsert.SetShortcutKeys(ButtonInsertRowAfter, Keys.Down + Keys.Control)

            Else
                popupMenuCut.SetShortcutKeys(ButtonCutCells, Keys.X + Keys.Control)
                PopupMenuCopy.SetShortcutKeys(ButtonCopyCells, Keys.C + Keys.Control)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteCells, Keys.V + Keys.Control)

                popupMenuCut.SetShortcutKeys(ButtonCutRows, Keys.None)
                PopupMenuCopy.SetShortcutKeys(ButtonCopyRows, Keys.None)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteRows, Keys.None)

                PopupMenuInsert.SetShortcutKeys(ButtonInsertRowAfter, Keys.None)
            End If
            PopupMenuDelete.SetShortcutKeys(ButtonClearCellsContent, Keys.Delete)

            PopupMenuDatabases.SetShortcutKeys(ButtonOpenAllDatabase, Keys.Control + Keys.A)
            UndoMenu.SetShortcutKeys(ButtonUndo1, Keys.Z + Keys.Control)

        End If
        ' Recorded even while ShowShortcuts is False, so that AddCopyPasteShortcuts can later
        ' restore the set for the current view.
        LastViewIsMinutes = Minutes
    End Sub

    ''' <summary>
    ''' Duplicate names are ignored. Only "ButtonOpenFavoriteDatabase" changes an icon, and only
    ''' the large one.
    ''' </summary>
    Public Sub AddToDisableList(ByVal ctrl As String) Implements QDAPI.IGuiInterface.AddToDisableList
        If Not AllwaysDisableControls.Contains(ctrl) Then AllwaysDisableControls.Add(ctrl)

        ' Names other than the one listed are only recorded.
        Select Case ctrl
            Case "ButtonOpenFavoriteDatabase"
                Me.DropDownOpenDatabases.DefaultLargeImage = My.Resources.base_de_donnee_etoile_32

        End Select
    End Sub

    ''' <summary>
    ''' Because AddToDisableList never stores duplicates, one Remove takes the name out entirely.
    ''' Both named cases swap the large and small images. The "Grey" name is handled only here,
    ''' switching the drop-down to grey icons.
    ''' </summary>
    Public Sub RemoveFromDisableList(ByVal ctrl As String) Implements QDAPI.IGuiInterface.RemoveFromDisableList
        If AllwaysDisableControls.Contains(ctrl) Then AllwaysDisableControls.Remove(ctrl)
        Select Case ctrl
            Case "ButtonOpenFavoriteDatabase"
                Me.DropDownOpenDatabases.DefaultLargeImage = My.Resources.articles_favorite_32
                Me.DropDownOpenDatabases.DefaultSmallImage = My.Resources.articles_favoris_16

            Case "ButtonOpenFavoriteDatabaseGrey"
                Me.DropDownOpenDatabases.DefaultLargeImage = My.Resources.articles_favorite_grey_32
                Me.DropDownOpenDatabases.DefaultSmallImage = My.Resources.articles_favoris_grey_16
        End Select
    End Sub


    ''' <summary>
    ''' "WBS" gets the WBS icon; "Minutes" and any other value, including Nothing, get the minute
    ''' icon.
    ''' </summary>
    Public Sub AdaptSplitButtonFieldsManager(ByVal Choice As String) Implements IGuiInterface.AdaptSplitButtonFieldsManager
        If Choice = "WBS" Then

            SplitButtonFieldsManager.DefaultLargeImage = My.Resources.Field_Manager_WBS_32

        Else
            If Choice = "Minutes" Then
                SplitButtonFieldsManager.DefaultLargeImage = My.Resources.Field_Manager_Minute_32

            Else
                SplitButtonFieldsManager.DefaultLargeImage = My.Resources.Field_Manager_Minute_32
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when at least one favourite database entry is neither Nothing nor empty. An
    ''' empty list, or one holding only blank entries, gives False.
    ''' </summary>
    Public Function IsGreyButton() As Boolean
        Dim result As Boolean = False
        If MyAPI.CommonSettings.UserFavoriteDatabases.Count > 0 Then
            For Each favoriteDatabase As String In MyAPI.CommonSettings.UserFavoriteDatabases
                If favoriteDatabase IsNot Nothing AndAlso favoriteDatabase <> "" Then
                    result = True
                End If
            Next
        End If
        Return result
    End Function



End Class
