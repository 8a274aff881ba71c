' Wires the form's ribbon commands to their handlers and routes editing commands (insert, delete,
' clear, colour, alignment) to whichever area of the estimate is active. SubscribeCommandsEvents
' attaches every handler listed in the ExecuteHandlers and DataChangedHandlers dictionaries, plus
' the zoom, group-insert and article-copy events, and UnSubscribeCommandsEvents detaches the same
' set, so the two lists must be changed together. Most public edit methods first pass the work to
' CurrentConnector when one is set. Otherwise they branch on the code returned by WhereAmI to the
' matching area object, such as clBoq, clMinutes, clOverhead or clReports. An area code with no
' case, or with an empty case, makes the command do nothing.
Imports System.Windows.Forms.MessageBox
Imports Elegant.Ui
Imports QdvCommonApi
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports My
Imports MelneRia
Imports LorsaTroGroupManager.clSetManagement
Imports SyveVik.clArticleManagement
Imports MelneRia.MDIChildHandler
Imports MelneRia.clGroupsOperations
Imports MelneRia.LorsaTroHandlerWorkbook
Imports MelneRia.LorsaTroHandlerWorksheet
Imports MelneRia.LorsaTroSpreadsheetGearMethods
Imports QdvUserApi
Imports QDAPI
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form

    Implements IMacrosFrmEstimate
    Implements IExecutionContextProvider
    Implements IEstimateOptions

    ''' <summary>
    ''' Attaches each command in the two handler dictionaries to the delegate stored under it. VB's
    ''' AddHandler does not check for an existing subscription, so calling this twice without
    ''' UnSubscribeCommandsEvents in between would run every handler twice per click.
    ''' </summary>
    Friend Sub SubscribeCommandsEvents()

        For Each key As Command In ExecuteHandlers.Keys
            AddHandler key.Executed, ExecuteHandlers(key)
        Next
        For Each key As Command In DataChangedHandlers.Keys
            AddHandler key.DataChanged, DataChangedHandlers(key)
        Next

        ' The zoom subscription is skipped when MainForm is Nothing, so zoom changes are not
        ' followed in that case.
        If Not MainForm Is Nothing Then AddHandler MainForm.ZoomFactorChanged, AddressOf ZoomFactor_Changed

        AddHandler clSetManagement.MyInsertGroups, AddressOf DetailInsertGroups
        AddHandler clArticleManagement.DetailCopyTo, AddressOf DetailCopyArticles

        clReports.SubscribeCommandEvents()

        ' Refreshes the undo buttons once the handlers are in place, and only when an undo object
        ' exists.
        If Not clUndo Is Nothing Then clUndo.RefreshRibbon()
    End Sub

    ''' <summary>
    ''' Mirror of SubscribeCommandsEvents. RemoveHandler with AddressOf of the same method detaches
    ''' the matching delegate, and dictionary entries are removed with the same delegate instances
    ''' that were added. Unlike the subscribe path, this does not touch the undo ribbon.
    ''' </summary>
    Friend Sub UnSubscribeCommandsEvents()
        For Each key As Command In ExecuteHandlers.Keys
            RemoveHandler key.Executed, ExecuteHandlers(key)
        Next
        For Each key As Command In DataChangedHandlers.Keys
            RemoveHandler key.DataChanged, DataChangedHandlers(key)
        Next

        If Not MainForm Is Nothing Then RemoveHandler MainForm.ZoomFactorChanged, AddressOf ZoomFactor_Changed
        RemoveHandler clSetManagement.MyInsertGroups, AddressOf DetailInsertGroups
        RemoveHandler clArticleManagement.DetailCopyTo, AddressOf DetailCopyArticles

        clReports.UnSubscribeCommandEvents()

    End Sub

    ''' <summary>
    ''' The command is disabled before the task is created so a second click cannot start another
    ''' insert meanwhile. Nothing here enables it again, so it stays off until other code re-enables
    ''' it.
    ''' </summary>
    Private Sub InsertTask_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.InsertTask.Enabled = False
        CreateNewTask()
    End Sub
    Private Sub InsertSubTask_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.InsertSubTask.Enabled = False
        CreateNewSubTask()
    End Sub

    Private Sub DeleteTaskOrBranch_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.DeleteTaskOrBranch.Enabled = False
        DeleteTheTaskOrBranch()
    End Sub
    Private Sub CopyTaskOrBranch_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.CopyTaskOrBranch.Enabled = False
        CopyBranch()
    End Sub

    ''' <summary>
    ''' Unlike the neighbouring task commands, this one does not disable its ribbon command first.
    ''' </summary>
    Private Sub DeleteWhereQuantityIsNull_Executed(sender As Object, e As CommandExecutedEventArgs)
        DeleteWhereQuantityIsNull()
    End Sub

    Private Sub CutTaskOrBranch_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.CutTaskOrBranch.Enabled = False
        ' Cut reuses the delete routine, leaving its first two optional arguments at their
        ' defaults and passing "CUT" as the third.
        DeleteTheTaskOrBranch(, , "CUT")
    End Sub

    ''' <summary>
    ''' Does the same paste as PasteTaskOrBranchNextLevel_Executed below, except that this one also
    ''' disables its command first.
    ''' </summary>
    Private Sub PasteTaskOrBranch_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplicationCommands.PasteTaskOrBranch.Enabled = False
        PasteAbranchNextLevel()
    End Sub
    Private Sub PasteTaskOrBranchSameLevel_Executed(sender As Object, e As CommandExecutedEventArgs)
        PasteABranchSameLevel()
    End Sub
    Private Sub PasteTaskOrBranchNextLevel_Executed(sender As Object, e As CommandExecutedEventArgs)
        PasteAbranchNextLevel()
    End Sub
    Private Sub NumberEntireEstimate_Executed(sender As Object, e As CommandExecutedEventArgs)
        ' Passing Nothing numbers the whole estimate, while the next handler limits numbering to
        ' the current branch.
        RenumberBOQ(Nothing)
    End Sub
    Private Sub NumberCurrentBranch_Executed(sender As Object, e As CommandExecutedEventArgs)
        RenumberCurrentBranch()
    End Sub
    Private Sub NumberingRules_Executed(sender As Object, e As CommandExecutedEventArgs)
        RenumberTools()
    End Sub

    Private Sub InsertGeneral_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertGeneral()
    End Sub
    ''' <summary>
    ''' When a connector is active it handles the insert and the area switch is skipped. In area "A"
    ''' the user only gets a warning, in "P1" a Gantt task is inserted, and "O" or any unlisted code
    ''' does nothing.
    ''' </summary>
    Public Sub InsertGeneral() Implements IMacrosFrmEstimate.InsertGeneral
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.InsertGeneral_executed(Nothing, Nothing)
            Exit Sub
        End If

        Select Case WhereAmI()
            ' The resource text takes two line breaks as its {0} placeholder, so the message is
            ' split into paragraphs.
            Case "A" : MsgBox(String.Format(My.Resources.Resources.MDI_Msg_CannotInsertRowsInCondensed, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Case "B" : clBoq.InsertGeneral()
            Case "M" : clMinutes.InsertGeneral()
            Case "O"
            Case "P1" : clPlanner.InsertTaskInGantt()
            Case "R" : clReports.InsertGeneral()

        End Select
    End Sub

    Private Sub DeleteGeneral_Executed(sender As Object, e As CommandExecutedEventArgs)
        DeleteGeneral()
    End Sub
    ''' <summary>
    ''' Follows the same routing as InsertGeneral, with the delete counterpart for each area.
    ''' </summary>
    Public Sub DeleteGeneral() Implements IMacrosFrmEstimate.DeleteGeneral
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.DeleteGeneral_executed(Nothing, Nothing)
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A" : MsgBox(String.Format(My.Resources.Resources.MDI_Msg_CannotDeleteRowsInCondensed, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Case "B" : clBoq.DeleteGeneral()
            Case "M" : clMinutes.DeleteGeneral()
            Case "O"
            Case "P1" : clPlanner.DeleteInGantt()
            Case "R" : clReports.DeleteGeneral()
        End Select
    End Sub

    Private Sub InsertRowAfter_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertRowAfter()
    End Sub
    ''' <summary>
    ''' Only the minutes area ("M") inserts rows here; "A", "B" and "O" are listed but do nothing.
    ''' </summary>
    Public Sub InsertRowAfter() Implements IMacrosFrmEstimate.InsertRowAfter
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.InsertRowAfter_Executed(Nothing, Nothing)
            Exit Sub
        End If
        Select Case WhereAmI()
            Case "A", "B"
            Case "M" : clMinutes.InsertRows()
            Case "O"
        End Select
    End Sub

    Private Sub InsertRowBefore_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertRowBefore()
    End Sub
    ''' <summary>
    ''' With a connector, the generic InsertRows call is used rather than a before-specific one.
    ''' Without one, "A" only warns and the other three areas each insert through their own routine.
    ''' </summary>
    Public Sub InsertRowBefore() Implements IMacrosFrmEstimate.InsertRowBefore
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.InsertRows()
            Exit Sub
        End If
        Select Case WhereAmI()
            Case "A" : MsgBox(String.Format(My.Resources.Resources.MDI_Msg_CannotInsertRowsInCondensed, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Case "B" : clBoq.InsertRow(Nothing, False, Nothing)
            Case "M" : clMinutes.InsertBefore()
            Case "O" : clOverhead.InsertRows(True)
        End Select
    End Sub

    Private Sub InsertFirstRow_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertFirstRow()
    End Sub
    ''' <summary>
    ''' Has no connector check, so it acts only in the minutes area even when a connector is set.
    ''' </summary>
    Public Sub InsertFirstRow() Implements IMacrosFrmEstimate.InsertFirstRow
        Select Case WhereAmI()
            Case "M" : clMinutes.CopyFirstRow()
        End Select
    End Sub

    Private Sub DeleteRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        DeleteRows()
    End Sub

    ''' <summary>
    ''' "A" warns that rows cannot be deleted, while "B", "M" and "O" delete through their own area
    ''' objects. Minutes receives the context-menu caption text as its argument.
    ''' </summary>
    Public Sub DeleteRows() Implements IMacrosFrmEstimate.DeleteRows
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.DeleteRows()
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A" : MsgBox(String.Format(My.Resources.Resources.MDI_Msg_CannotDeleteRowsInCondensed, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Case "B" : clBoq.DeleteRows(Nothing, Nothing, False)
            Case "M" : clMinutes.RemoveRows(My.Resources.Resources.ContextMenu_RemoveRows)
            Case "O" : clOverhead.DeleteRows(True)
        End Select
    End Sub

    Private Sub InsertCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        ' The ribbon always asks for a right shift. The direction reaches only the connector,
        ' because clBoq.InsertCells takes no argument.
        InsertCells(frmInsertDeleteCells.InsertDeleteType.SHIFT_RIGHT)
    End Sub
    Public Sub InsertCells(Direction As frmInsertDeleteCells.InsertDeleteType)
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.InsertCells(Direction)
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A"
            Case "B" : clBoq.InsertCells()
            Case "M"
            Case "O"
        End Select
    End Sub

    Private Sub DeleteCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        ' Likewise always a left shift, and again only the connector receives the direction.
        Deletecells(frmInsertDeleteCells.InsertDeleteType.SHIFT_LEFT)
    End Sub
    Public Sub Deletecells(Direction As frmInsertDeleteCells.InsertDeleteType)

        If Not CurrentConnector Is Nothing Then
            CurrentConnector.DeleteCells(Direction)
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A"
            Case "B" : clBoq.DeleteCells()
            Case "M"
            Case "O"
        End Select
    End Sub

    Private Sub InsertColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertColumns()
    End Sub
    ''' <summary>
    ''' Among the listed areas, only reports ("R") insert columns, passing an empty string. "A",
    ''' "B", "M" and "O" do nothing.
    ''' </summary>
    Public Sub InsertColumns() Implements IMacrosFrmEstimate.InsertColumns
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.InsertColumns()
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A", "B", "M", "O"
            Case "R" : clReports.InsertColumns("")
        End Select
    End Sub

    Private Sub DeleteColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        DeleteColumns()
    End Sub
    Public Sub DeleteColumns() Implements IMacrosFrmEstimate.DeleteColumns
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.DeleteColumns()
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A", "B", "M", "O"
            Case "R" : clReports.DeleteColumns()
        End Select
    End Sub

    Private Sub ClearAll_Executed(sender As Object, e As CommandExecutedEventArgs)
        ClearAll()
    End Sub
    ''' <summary>
    ''' The area is checked before the connector, so in "O" the overhead sheet is cleared even when
    ''' a connector exists. Delete(True) clears everything, while ClearCellsContent below passes
    ''' False.
    ''' </summary>
    Public Sub ClearAll() Implements IMacrosFrmEstimate.ClearAll

        Select Case WhereAmI()
            Case "O"
                clOverhead.Delete(True)
                Exit Sub
            Case Else
                If Not CurrentConnector Is Nothing Then
                    CurrentConnector.ClearAll_Executed(Nothing, Nothing)
                    Exit Sub
                End If
        End Select
        ' WhereAmI is called a second time. Only "A" and "B" reach clBoq, and other codes without
        ' a connector do nothing.
        Select Case WhereAmI()
            Case "A", "B" : clBoq.Delete(True)
        End Select
    End Sub

    Private Sub ClearCellsContent_Executed(sender As Object, e As CommandExecutedEventArgs)
        ClearCellsContent()
    End Sub
    ''' <summary>
    ''' Same order as ClearAll, but more areas can clear their content: "C2", "M", "N" and "P2" each
    ''' have their own delete call.
    ''' </summary>
    Public Sub ClearCellsContent() Implements IMacrosFrmEstimate.ClearCellsContent

        Select Case WhereAmI()
            Case "O"
                clOverhead.Delete(False)
                Exit Sub
            Case Else
                If Not CurrentConnector Is Nothing Then
                    CurrentConnector.ClearCellsContent_Executed(Nothing, Nothing)
                    Exit Sub
                End If
        End Select

        Select Case WhereAmI()
            Case "A", "B" : clBoq.Delete(False)
            Case "C2" : clWBSMinutes.delete(False)
            Case "M" : clMinutes.delete(False)
            Case "N" : clNomen.delete(False)
            Case "P2" : clGantt.delete(False)
        End Select

    End Sub

    ''' <summary>
    ''' Returns at once while AdaptRibbonBusy is set, so ribbon updates made during adaptation do
    ''' not apply a colour. The overhead area ("O") ignores the picker entirely.
    ''' </summary>
    Private Sub PaintBackgrounLastColor_DataChanged(sender As Object, e As CommandDataEventArgs)
        If AdaptRibbonBusy Then Exit Sub
        Select Case WhereAmI()
            Case "O"
            Case Else
                Try
                    ' A failed cast, for example an invoker that is not a DropDownColorPicker, is
                    ' caught below and reported through MyError rather than thrown.
                    Dim CP As DropDownColorPicker = e.Invoker
                    Dim ColorData As ColorPickerCommandData = e.Command.Data
                    Dim pOldColor As ColorPickerCommandData = e.OldData
                    Dim MyColor As System.Drawing.Color = ColorData.SelectedColor
                    Dim MyCustomColors As New List(Of System.Drawing.Color)
                    ' Gathers the picker's entries in the "RecentColors" category and stores them
                    ' as the custom background palette. This happens on every change, even when
                    ' the selected colour stays the same.
                    For Each item As ColorItem In CP.Items
                        If item.CategoryName = "RecentColors" Then MyCustomColors.Add(item.Color)
                    Next

                    SetCustomColorBackground(MyCustomColors.ToArray)

                    ' The colour is applied only when it differs from the previous selection and
                    ' its ARGB value is not 1.
                    If Not MyColor = pOldColor.SelectedColor AndAlso Not MyColor.ToArgb = 1 Then
                        SetBackgroundColor(MyColor)
                    End If
                Catch ex As Exception
                    MyError(ex, True)
                End Try
        End Select
    End Sub
    Public Sub SetBackgroundColor(color As System.Drawing.Color) Implements IMacrosFrmEstimate.SetBackgroundColor
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.SetBackgroundColor(color)
            Exit Sub
        End If

        Select Case WhereAmI()
            Case "A", "B" : clBoq.BackgroundColor(color)
            Case "C2" : clWBSMinutes.ColumnBackground(color)
            Case "M" : clMinutes.ColumnBackground(color)
            Case "N" : clNomen.ColumnBackground(color)
            Case "P2" : clGantt.ColumnBackground(color)
            Case "O" 'no rights
            Case "R" : clReports.BackgroundColor(color)
        End Select
    End Sub
    ''' <summary>
    ''' Same flow as the background handler, but the recent colours go to the foreground palette.
    ''' </summary>
    Private Sub LastFontColor_DataChanged(sender As Object, e As CommandDataEventArgs)
        If AdaptRibbonBusy Then Exit Sub
        Select Case WhereAmI()
            Case "O"
            Case Else
                Try
                    Dim CP As DropDownColorPicker = e.Invoker
                    Dim ColorData As ColorPickerCommandData = e.Command.Data
                    Dim pOldColor As ColorPickerCommandData = e.OldData
                    Dim MyColor As System.Drawing.Color = ColorData.SelectedColor
                    Dim MyCustomColors As New List(Of System.Drawing.Color)
                    For Each item As ColorItem In CP.Items
                        If item.CategoryName = "RecentColors" Then MyCustomColors.Add(item.Color)
                    Next

                    SetCustomColorForeground(MyCustomColors.ToArray)

                    ' Unlike the background handler, there is no check on the ARGB value here; any
                    ' changed colour is applied.
                    If Not MyColor = pOldColor.SelectedColor Then
                        SetForegroundColor(MyColor)
                    End If
                Catch ex As Exception
                    MyError(ex, True)
                End Try
        End Select
    End Sub
    Public Sub SetForegroundColor(color As System.Drawing.Color) Implements IMacrosFrmEstimate.SetForegroundColor
        If Not CurrentConnector Is Nothing Then
            CurrentConnector.SetForegroundColor(color)
            Exit Sub
        End If

        ' Only the "A"/"B" and "R" areas change font colour; every other code does nothing.
        Select Case WhereAmI()
            Case "A", "B" : clBoq.ColorChanged(color)
            Case "O"
            Case "R" : clReports.ColorChanged(color)
        End Select
    End Sub

    ''' <summary>
    ''' Converts the toggled button's Tag into an alignment. For example, a button tagged
    ''' "AlignRight" switched on gives HAlign.Right. When the button is switched off, or its tag is
    ''' not recognised, Align keeps the default HAlign value. Afterwards the ribbon is re-adapted
    ''' later, so the sibling toggles can reflect the new state.
    ''' </summary>
    Private Sub HorAlignment_DataChanged(sender As Object, e As CommandDataEventArgs)
        If AdaptRibbonBusy Then Exit Sub
        Dim RB = CType(e.Invoker, ToggleButton)
        Dim Align As HAlign = Nothing

        ' The command data holds the toggle's checked state, and only a checked button selects an
        ' alignment.
        If CType(e.Command.Data, Boolean) = True Then
            Dim Tag = RB.Tag
            If Tag = "JustifyLeft" Or Tag = "AlignLeft" Then
                Align = HAlign.Left
            ElseIf Tag = "JustifyRight" Or Tag = "AlignRight" Then
                Align = HAlign.Right
            ElseIf Tag = "JustifyCenter" Or Tag = "AlignCenter" Then
                Align = HAlign.Center
            ElseIf Tag = "JustifyFill" Then
                Align = HAlign.Fill
            End If
        End If
        SetHorizontalAlignment(Align)
        AdaptRibbonDelayed()
    End Sub

    ''' <summary>
    ''' Macro entry point that takes the alignment by name. Any name other than the five listed
    ''' leaves the default HAlign value. Because Alignment is typed HAlign, the call below resolves
    ''' to the HAlign overload rather than recursing into this one. "General" can only be reached
    ''' through this entry, because the ribbon tags never map to it.
    ''' </summary>
    Public Sub SetHorizontalAlignment(Align As String) Implements IMacrosFrmEstimate.SetHorizontalAlignment
        Dim Alignment As HAlign = Nothing

        Select Case Align
            Case "Left" : Alignment = HAlign.Left
            Case "Right" : Alignment = HAlign.Right
            Case "Center" : Alignment = HAlign.Center
            Case "Fill" : Alignment = HAlign.Fill
            Case "General" : Alignment = HAlign.General
        End Select

        SetHorizontalAlignment(Alignment)

    End Sub

End Class

End Namespace
