' Keeps the bill-of-quantities grid's editing behaviour and the ribbon in step with the current
' selection. RangeSelectionChanged runs only while State is Idle. It picks the condensed or
' expanded sheet from the active tab and sets view behaviour from the cell context and profiles.
' It widens column selections, moves the tree view to the task under the active cell, and then
' calls AdaptRibbon. AdaptRibbon fills frmEstimate.CurrentSettings from task flags, SQLite
' document counts and cell formatting. It also has AdaptProfileInfo append restriction keys before
' passing everything to frmEstimate.AdaptRibbon and AdaptContextMenus.
Option Strict On
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports Elegant.Ui
Imports LorsaTro.Common
Imports QDAPI.UserProfile
Imports QDAPI
Imports QDAPI.Common
Imports Dispatcher

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands


#Region "Additional Methods"

    ''' <summary>
    ''' Returns the task index under the active cell. It returns an empty string when the class is
    ''' Busy, when the selection starts in row 0, when no task is found, or when an exception was
    ''' reported.
    ''' </summary>
    Friend Function RangeSelectionChanged() As String
        Dim InActiveTreeViewNode As String
        InActiveTreeViewNode = ""

        ' State works as a reentrancy guard: a call that arrives while Busy does nothing and
        ' returns an empty string.
        If State = clBoq.ClassState.Idle Then
            State = clBoq.ClassState.Busy
            If wbView Is Nothing Then Initialize()
            Dim rangeSel As IRange : rangeSel = wbView.RangeSelection
            ' BeginUpdate and UnprotectBOQ are matched by EndUpdate and ProtectBOQ in the Finally
            ' block. That block also runs on errors and on the early Exit Function further down.
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            Try
                Dim TargetWorksheet As IWorksheet
                ' Tab 0 is the condensed sheet and tab 1 the expanded one; TargetWorksheet is used
                ' later to widen selections.
                If (wbView.ActiveTabIndex = 0) Then
                    TargetWorksheet = CondensedWorksheet
                Else
                    TargetWorksheet = ExpandedWorksheet
                End If

                ' ColumnWidthMode acts as a one-shot flag. The first selection change after it was
                ' set clears it, hides headings again when not editing, and reprotects the sheet.
                If ColumnWidthMode Then
                    ColumnWidthMode = False
                    If Not frmEstimate.EditEnabled Then
                        TargetWorksheet.WindowInfo.DisplayHeadings = False
                        wbView.AdaptThumbNails()
                    End If
                    frmEstimate.ProtectBOQ()
                End If

                ' The behaviour is read, changed locally and written back with SetBehavior. None
                ' of the changes below take effect before that call.
                Dim beh As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior()
                ' These defaults are reset on every call, so settings made for the previous
                ' selection do not carry over.
                beh.AllowEditingInLockedCells = False
                beh.AllowEditing = True
                beh.ConvertDateEntriesToOADate = False

                Dim Context As Context
                Dim Row As Integer
                Context = GetContext(True, Row, True, False, Nothing)
                ' On the expanded tab, zero-based rows 10 and 11 use the built-in editor and the
                ' formula bar rather than OwnEdit. Plain And/Or evaluate every operand here.
                If wbView.ActiveTabIndex = 1 And (wbView.ActiveCell.Row = 10 Or wbView.ActiveCell.Row = 11) Then
                    beh.OwnEdit = False
                    beh.ShowValueInEditControl = False
                    frmEstimate.FormulaBar2.Enabled = True
                    beh.NoDoubleClick = False
                Else
                    beh.OwnEdit = True
                    beh.ShowValueInEditControl = True
                    frmEstimate.FormulaBar2.Enabled = False
                    beh.NoDoubleClick = False
                    Select Case Context
                        Case Context.BoQColumns
                            If Not GetColumnProfile(Nothing).Editable Then
                                beh.AllowEditing = False
                            End If
                            beh.ShowValueInEditControl = False
                            If Not wbView.ActiveCell.Locked Then frmEstimate.FormulaBar2.Enabled = True
                            beh.ConvertDateEntriesToOADate = True
                        Case Context.FreeArea
                            If Not GetFreeAreaProfile().Editable Then beh.AllowEditing = False
                            beh.ShowValueInEditControl = False
                            If Not wbView.ActiveCell.Locked Then frmEstimate.FormulaBar2.Enabled = True
                            ' In the free area, locked cells can be edited only while the estimate
                            ' form is in edit mode.
                            beh.AllowEditingInLockedCells = frmEstimate.EditEnabled
                            beh.ConvertDateEntriesToOADate = True
                        Case Context.None
                            beh.AllowEditing = False
                        Case Else
                            ' Outside BoQColumns and FreeArea, a selection of more than one cell
                            ' is never editable.
                            If wbView.RangeSelection.CellCount > 1 Then
                                beh.AllowEditing = False
                            ElseIf Not GetColumnProfile(Nothing).Editable Then
                                beh.AllowEditing = False
                            Else
                                ' With integration formulas enabled, quantity and comment contexts
                                ' block editing in condensed column 3. They also block any
                                ' expanded column that CondensedRefs maps to condensed column 3.
                                ' Example: if CondensedRefs(7) = 3, selecting column 7 on tab 1
                                ' turns editing off.
                                If estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.Integration_Enabled_Formulas) Then
                                    Dim c2 As Context = GetContext2(Nothing, False, False)
                                    Select Case c2
                                        Case Context.Quantities, Context.Quantities01, Context.Quantities_x, Context.Comments, Context.CommentsX, Context.CommentsXX
                                            If wbView.ActiveTabIndex = 0 AndAlso wbView.ActiveCell.Column = 3 Then
                                                beh.AllowEditing = False
                                            ElseIf wbView.ActiveTabIndex = 1 AndAlso CondensedRefs.ContainsKey(wbView.ActiveCell.Column) AndAlso CondensedRefs(wbView.ActiveCell.Column) = 3 Then
                                                beh.AllowEditing = False
                                            End If
                                    End Select
                                End If
                            End If
                    End Select
                End If
                ' Scrolling up stops at row 12 on the expanded tab and at row 2 on the condensed
                ' tab.
                beh.MinRowForScrollUp = If(wbView.ActiveTabIndex = 1, 12, 2)
                wbView.SetBehavior(beh)

                ' Only the Columns and Sheet range types change the selection; all other types
                ' leave it as it is.
                Select Case GetRangeType()
                    Case TypeOfRange.Columns
                        ' In edit mode, a column band that starts below row 0 is kept as selected.
                        If frmEstimate.EditEnabled AndAlso wbView.RangeSelection.Row <> 0 Then
                            'We are editing and select a band in expanded, so we stay there - do nothing
                        Else
                            'We are in condensed mode, so extend the selection to the complete columns and activate cell with the same column number as in the rangeselection (because of splitting)
                            Dim col As Integer
                            ' MergeArea.Column gives the first column of the merged row-10 cell
                            ' that holds the active column. Example: active column 9 inside a
                            ' merge over 8–10 gives col 8. If that column is collapsed and row 11
                            ' is active, the row-10 cell is activated and the selection re-read.
                            col = ExpandedWorksheet.Cells(10, wbView.ActiveCell.Column).MergeArea.Column
                            If wbView.ActiveTabIndex = 1 AndAlso CollapsedColumns.Contains(col) AndAlso wbView.ActiveCell.Row = 11 Then
                                ExpandedWorksheet.Cells(10, wbView.ActiveCell.Column).Activate()
                                rangeSel = wbView.RangeSelection
                            End If
                            ' All areas are joined with ListSeparator so one Cells call can widen
                            ' them to entire columns together. For example, areas B2:B5 and D3
                            ' become columns B and D.
                            Dim ranges As String = ""
                            ranges = rangeSel.Areas(0).Address
                            For i = 1 To rangeSel.AreaCount - 1
                                ranges &= ListSeparator & rangeSel.Areas(i).Address
                            Next
                            ' The active cell is saved and reactivated so that widening the
                            ' selection does not move it.
                            Dim ac As IRange = wbView.ActiveCell
                            wbView.RangeSelection = TargetWorksheet.Cells(ranges).EntireColumn
                            ac.Activate()
                            ' In Mixed API usage, the widened selection is sent to the client as a
                            ' shortened sheet name plus its first row, first column and row and
                            ' column counts.
                            If UsageOfAPI = Usage.Mixed Then
                                ClientConnection.SendDataToClient("S_SELECT_RANGE", New With {.sheet = WebStatics.ShortenSheetName(wbView.Name), .range = New With {.row = wbView.RangeSelection.Cells.Row, .col = wbView.RangeSelection.Cells.Column, .rowCount = wbView.RangeSelection.Cells.RowCount, .colCount = wbView.RangeSelection.Cells.ColumnCount}})
                            End If
                        End If
                    Case TypeOfRange.Sheet
                        ' A whole-sheet selection becomes entire columns 0 to MaxCol of the target
                        ' sheet.
                        wbView.RangeSelection = TargetWorksheet.Cells(0, 0, 0, MaxCol).EntireColumn
                    Case TypeOfRange.CellInBoQ
                    Case TypeOfRange.CellInSpacingRow
                    Case TypeOfRange.MultipleCells
                    Case TypeOfRange.SingleCell
                    Case TypeOfRange.UnprotectedCellsOnly

                End Select

                ' The tree view is synchronised only when the selection starts below row 0. If no
                ' task is found, Exit Function skips ShowAllVersions and AdaptRibbon, but Finally
                ' still restores state and protection.
                If wbView.RangeSelection.Row > 0 Then
                    InActiveTreeViewNode = GetTaskOfActiveCell(-1)
                    If InActiveTreeViewNode = "" Then
                        RangeSelectionChanged = ""
                        Exit Function
                    End If
                    ' The backing field is set first so that ActualTaskIndex, which is passed to
                    ' TreeViewAdapt, already holds the new task.
                    _ActualTaskIndex = InActiveTreeViewNode
                    frmEstimate.TreeViewAdapt(ActualTaskIndex, "", 0, True, False)
                End If
                If Not frmEstimate.frmAllVersionsWBS Is Nothing Then
                    ShowAllVersions()
                End If

                AdaptRibbon()
            Catch ex As Exception
                ' Errors are reported through MyError; the function then returns whatever
                ' InActiveTreeViewNode held at that point.
                MyError(ex, True)
            Finally
                State = clBoq.ClassState.Idle
                frmEstimate.ProtectBOQ()
                wbView.EndUpdate()
            End Try
        End If

        Return InActiveTreeViewNode
    End Function

    ''' <summary>
    ''' AdaptRibbon needs a view. Because AndAlso binds tighter than OrElse, it runs when API usage
    ''' is Mixed or when the estimate form is the active MDI child of a parent.
    ''' </summary>
    Friend Sub AdaptRibbon()
        If wbView Is Nothing Then Exit Sub
        If UsageOfAPI = Usage.Mixed OrElse frmEstimate.MdiParent IsNot Nothing AndAlso frmEstimate.MdiParent.ActiveMdiChild Is frmEstimate Then
            ' Only tab positions "A" and "B" update the ribbon; these are the same letters
            ' AdaptProfileInfo uses for tab profiles.
            If frmEstimate.WhereAmI(True, False) = "A" OrElse frmEstimate.WhereAmI(True, False) = "B" Then
                frmEstimate.CurrentSettings.Gridlines = frmEstimate.BoQGridlines
                ' Freeze panes count as on when either frozen panes are set or the split column
                ' count is non-zero.
                frmEstimate.CurrentSettings.FreezePanes = frmEstimate.BoQFreezePanes OrElse frmEstimate.BoQSplitColumns <> 0
                ' ShowSharing is true unless all five sharing column indexes equal -1.
                frmEstimate.CurrentSettings.ShowSharing = CType(If(ColumnOwner = -1 AndAlso ColumnGuid = -1 AndAlso ColumnMergingDate = -1 AndAlso ColumnMergingVersion = -1 AndAlso ColumnSourceFile = -1, 0, 1), Boolean)
                frmEstimate.CurrentSettings.StandardLinkOn = CreateLinkBusy
                frmEstimate.CurrentSettings.AssignParentLinkOn = AssignLinkBusy
                frmEstimate.CurrentSettings.ShowDescription = frmEstimate.ShowDescriptionTree

                Dim Generate As Boolean
                Generate = False
                ' The task index is refreshed and link shapes adapted. The returned flag later
                ' decides whether the link commands are enabled.
                If wbView.RangeSelection.Row > 0 Then
                    _ActualTaskIndex = GetTaskOfActiveCell(-1)
                    Generate = AdaptLinkShapes()
                End If

                If ActualTaskIndex <> "" Then
                    Try
                        Dim Task As New QDAPI.Estimate.TaskInfo
                        Dim TaskMask As New QDAPI.Estimate.TaskMask
                        ' The mask, together with UseTaskMask, selects task fields for
                        ' GetTaskInfo. Three of them are copied into the ribbon toggle states. On
                        ' error the toggles keep their earlier values.
                        TaskMask.ForcedMode = True
                        TaskMask.ByTotal = True
                        TaskMask.IsAnOption = True
                        TaskMask.IsAMinute = True
                        Task.TaskMaskObject = TaskMask
                        Task.UseTaskMask = True
                        estimate.GetTaskInfo(ActualTaskIndex, Task)
                        frmEstimate.CurrentSettings.SetResetForced = CType(Task.ForcedMode, Boolean)
                        frmEstimate.CurrentSettings.SetResetOption = CType(Task.IsAnOption, Boolean)
                        frmEstimate.CurrentSettings.SetUnitTotal = CType(Task.ByTotal, Boolean)
                    Catch ex As Exception
                        MyError(ex, True)
                    End Try
                End If

                frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled
                frmEstimate.CurrentSettings.VatEnabled = frmEstimate.VATEnabled

                Dim ProfileInfo As Generic.List(Of String)
                ' AdaptProfileInfo appends restriction keys to this list; a key's presence means
                ' that action is not allowed.
                ProfileInfo = frmEstimate.clUserProfile.ProfileInfo
                Dim RowSelected As Integer
                Dim Context As Context
                Dim Context2 As Context
                Context = GetContext(False, RowSelected, True, True, Nothing)
                Context2 = GetContext2(Nothing, False, False)


                ' Counts BoQ rows of the current progress statement and task that have a
                ' '_Document' free-column entry; a count of 1 or more turns WordDocument on. The
                ' same command is reused for '_Workbook' and keeps the @TaskIndex parameter. A
                ' Nothing task index is sent as an empty string.
                Using Cmd As New SQLite.SQLiteCommand("Select count(*) from BoQ b Inner Join DataBoQFreeCols d on b.Rowid = d.IDInBoQ Where ProgressStatementItbelongs = " & CStr(estimate.ProgressStatement) & " AND BoQHexIndex = @TaskIndex AND ColumnID = '_Document'", estimate.EstimateConnection)
                Cmd.Parameters.AddWithValue("@TaskIndex", If(ActualTaskIndex, ""))
                Dim res As Integer
                res = CInt(Cmd.ExecuteScalar())
                frmEstimate.CurrentSettings.WordDocument = If(res < 1, False, True)
                Cmd.CommandText = "Select count(*) from BoQ b Inner Join DataBoQFreeCols d on b.Rowid = d.IDInBoQ Where ProgressStatementItbelongs = " & CStr(estimate.ProgressStatement) & " AND BoQHexIndex = @TaskIndex AND ColumnID = '_Workbook'"
                res = CInt(Cmd.ExecuteScalar())
                frmEstimate.CurrentSettings.ExcelDocumentWBS = If(res < 1, False, True)
                End Using
                ' The row-level and minute Excel document flags are reset to False here.
                frmEstimate.CurrentSettings.ExcelDocumentInRow = False
                frmEstimate.CurrentSettings.ExcelDocumentMinutes = False
                ' In BoQ contexts, font and colours come from the expanded sheet at the row
                ' GetContext returned and the active column. When whole columns are selected, the
                ' back colour is read from row 12 instead.
                If Context = QDAPI.Common.Context.BoQ OrElse Context = QDAPI.Common.Context.BoQColumns2 Then
                    AdaptProfileInfo(ProfileInfo, Context, Context2)
                    Dim cell As IRange
                    cell = ExpandedWorksheet.Cells(RowSelected, wbView.ActiveCell.Column)
                    frmEstimate.CurrentSettings.FontName = cell.Font.Name
                    frmEstimate.CurrentSettings.FontSize = CInt(cell.Font.Size)
                    If wbView.RangeSelection.IsEntireColumns Then
                        frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(ExpandedWorksheet.Cells(12, wbView.ActiveCell.Column).Interior.Color)
                    Else
                        frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(cell.Interior.Color)
                    End If
                    frmEstimate.CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(cell.Font.Color)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, cell, Context, Nothing, Context2, ProfileInfo, "")
                Else
                    AdaptProfileInfo(ProfileInfo, Context, Context2)
                    ' For other contexts on the expanded tab, rows 1–12 are removed from the
                    ' selection unless the context is SpacingRowAssign. The Nothing check covers a
                    ' selection lying wholly inside those rows.
                    Dim rngSelected As IRange = wbView.RangeSelection
                    If wbView.ActiveTabIndex = 1 AndAlso Context2 <> QDAPI.Common.Context.SpacingRowAssign Then
                        rngSelected = rngSelected.Subtract(ExpandedWorksheet.Range("1:12"))
                    End If
                    If rngSelected IsNot Nothing Then
                        frmEstimate.CurrentSettings.FontName = rngSelected.Font.Name
                        frmEstimate.CurrentSettings.FontSize = CInt(rngSelected.Font.Size)
                        frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rngSelected.Interior.Color)
                        frmEstimate.CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rngSelected.Font.Color)
                    End If
                    ' The None context is passed to the form as Data_Columns.
                    If Context = QDAPI.Common.Context.None Then Context = QDAPI.Common.Context.Data_Columns
                    frmEstimate.AdaptRibbon(rngSelected, rngSelected, Context, Nothing, Context2, ProfileInfo, "")
                    If wbView.ActiveTabIndex = 1 AndAlso wbView.RangeSelection.ColumnCount = 1 Then
                        ' AndAlso binds tighter than OrElse here. Clearing is re-enabled for a
                        ' single document column when "EditWord" is absent, or for a workbook
                        ' column when "EditWorkbook" is absent.
                        If wbView.RangeSelection.Column = ColumnDocument AndAlso (Not ProfileInfo.Contains("EditWord")) OrElse wbView.RangeSelection.Column = ColumnWorkbook AndAlso (Not ProfileInfo.Contains("EditWorkbook")) Then
                            ApplicationCommands.ClearCellsContent.Enabled = True
                            If Mainform IsNot Nothing Then
                                Mainform.ButtonClearCellsContent.Enabled = True
                            End If
                        End If
                    End If
                End If
                ' Link commands are enabled only when link shapes were generated, no link is being
                ' created and the column context is not CommentColumns. Deleting a link also
                ' requires that no parent assignment is in progress.
                If Mainform IsNot Nothing AndAlso Generate AndAlso (Not CreateLinkBusy) AndAlso Context2 <> QDAPI.Common.Context.CommentColumns Then
                    If AssignLinkBusy = False Then
                        ApplicationCommands.DeleteLink.Enabled = True
                        Mainform.ButtonDeleteLink.Enabled = True
                    End If
                    ApplicationCommands.AssignParent.Enabled = True
                    Mainform.ToggleAssignParent.Enabled = True
                    ApplicationCommands.DisplayLinks.Enabled = True
                    Mainform.ButtonDisplayLinks.Enabled = True
                End If
                ' Context menus are adapted last, using the same two contexts as the ribbon.
                AdaptContextMenus(Context, Context2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns profile permissions into restriction keys appended to ProfileInfo. The tab profile is
    ''' chosen by the active tab ("A" or "B"). Document and workbook column profiles are always read
    ''' from "B".
    ''' </summary>
    Private Sub AdaptProfileInfo(ByVal ProfileInfo As Generic.List(Of String), ByVal context As QDAPI.Common.Context, ByVal context2 As QDAPI.Common.Context)
        Dim TabProfile As Profile, docProfile As Profile, wbProfile As Profile
        Dim BoQColumnProfile As Profile
        TabProfile = frmEstimate.clUserProfile.GetTabProfile(If(wbView.ActiveTabIndex = 0, "A", "B"), False)
        docProfile = frmEstimate.clUserProfile.GetColumnProfile("B", "_Document", "User", "")
        wbProfile = frmEstimate.clUserProfile.GetColumnProfile("B", "_Workbook", "User", "")
        ' The free area uses its own profile. Comment and spacing-row contexts use the tab
        ' profile. Everything else uses the active column's profile.
        Select Case context
            Case QDAPI.Common.Context.FreeArea, QDAPI.Common.Context.FreeAreaIndirect
                BoQColumnProfile = GetFreeAreaProfile()
            Case Else
                Select Case context2
                    Case QDAPI.Common.Context.Comments, QDAPI.Common.Context.CommentsX, QDAPI.Common.Context.CommentsXX
                        BoQColumnProfile = TabProfile
                    Case QDAPI.Common.Context.SpacingRowAssign
                        BoQColumnProfile = TabProfile
                    Case Else
                        BoQColumnProfile = GetColumnProfile(Nothing)
                End Select
        End Select
        If Not BoQColumnProfile.Editable Then ProfileInfo.Add("Edit")
        If Not BoQColumnProfile.Formatting Then ProfileInfo.Add("Formatting")
        ' "EditAndFormatting" is added when either editing or formatting is denied.
        If (Not BoQColumnProfile.Editable) OrElse (Not BoQColumnProfile.Formatting) Then ProfileInfo.Add("EditAndFormatting")
        ' On the condensed tab, description formatting is allowed only for a single-area,
        ' single-column selection in column 1 that is not entire columns, and only if the expanded
        ' description column allows formatting.
        If wbView.ActiveTabIndex = 0 Then
            If wbView.RangeSelection.AreaCount > 1 OrElse wbView.RangeSelection.ColumnCount > 1 OrElse wbView.RangeSelection.Column <> 1 OrElse wbView.RangeSelection.IsEntireColumns = True Then
                ProfileInfo.Add("FormattingDesc")
            ElseIf Not GetColumnProfileExpanded(ColumnDesc).Formatting Then
                ProfileInfo.Add("FormattingDesc")
            End If
        ElseIf Not BoQColumnProfile.Formatting Then
            ProfileInfo.Add("FormattingDesc")
        End If

        ' This repeats the column-3 lock from RangeSelectionChanged. It is checked only when the
        ' profile is editable, so "Edit" is not added twice.
        If BoQColumnProfile.Editable Then
            Select Case context2
                Case QDAPI.Common.Context.Quantities, QDAPI.Common.Context.Quantities01, QDAPI.Common.Context.Quantities_x, QDAPI.Common.Context.Comments, QDAPI.Common.Context.CommentsX, QDAPI.Common.Context.CommentsXX
                    If wbView.ActiveTabIndex = 0 AndAlso wbView.ActiveCell.Column = 3 Then
                        ProfileInfo.Add("Edit")
                    ElseIf wbView.ActiveTabIndex = 1 AndAlso CondensedRefs.ContainsKey(wbView.ActiveCell.Column) AndAlso CondensedRefs(wbView.ActiveCell.Column) = 3 Then
                        ProfileInfo.Add("Edit")
                    End If
            End Select
        End If

        ' Row handling follows the free-area profile in free-area contexts and the tab profile
        ' elsewhere.
        Select Case context
            Case QDAPI.Common.Context.FreeAreaIndirect, QDAPI.Common.Context.FreeArea
                If Not BoQColumnProfile.RowsAllowed Then ProfileInfo.Add("RowHandling")
            Case Else
                If Not TabProfile.RowsAllowed Then ProfileInfo.Add("RowHandling")
        End Select
        If Not TabProfile.Editable Then ProfileInfo.Add("EditGlobal")
        If Not TabProfile.Formatting Then ProfileInfo.Add("FormattingGlobal")
        ' Both minute checks use the current ActualTaskIndex, so AdaptRibbon must refresh it
        ' before this call.
        If Not RowsInMinutesAllowed(ActualTaskIndex) Then ProfileInfo.Add("RowHandlingMinutes")
        If Not EditInMinutesAllowed(ActualTaskIndex) Then ProfileInfo.Add("EditGlobalMinutes")
        If Not docProfile.EditAllowed Then ProfileInfo.Add("EditWord")
        If Not wbProfile.EditAllowed Then ProfileInfo.Add("EditWorkbook")

        ' With a non-empty UserPath, the first context group adds nothing. The second group blocks
        ' Word and workbook editing unless AllInParentEnabled is on. All other contexts always
        ' block both. The Contains checks avoid duplicating the keys added just above.
        If Not estimate.UserPath = "" Then
            Select Case context2
                Case QDAPI.Common.Context.Quantities, QDAPI.Common.Context.HtmlLabel, QDAPI.Common.Context.Comments
                Case QDAPI.Common.Context.Quantities_x, QDAPI.Common.Context.Data_AllInParent, QDAPI.Common.Context.OwnerNameAllInParent, QDAPI.Common.Context.UnmodifiedQuantities, QDAPI.Common.Context.TotalQuantity, QDAPI.Common.Context.CommentsXX
                    If (Not frmEstimate.AllInParentEnabled) Then
                        If Not ProfileInfo.Contains("EditWorkbook") Then
                            ProfileInfo.Add("EditWorkbook")
                        End If

                        If Not ProfileInfo.Contains("EditWord") Then
                            ProfileInfo.Add("EditWord")
                        End If
                    End If
                Case Else
                    If Not ProfileInfo.Contains("EditWorkbook") Then
                        ProfileInfo.Add("EditWorkbook")
                    End If

                    If Not ProfileInfo.Contains("EditWord") Then
                        ProfileInfo.Add("EditWord")
                    End If
            End Select

        End If
        ' "TaskHandling" is added when rows are denied either on the active tab's profile or on
        ' the "M" profile.
        If Not frmEstimate.clUserProfile.GetTabProfile(If(wbView.ActiveTabIndex = 0, "A", "B"), False).RowsAllowed OrElse Not frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed Then ProfileInfo.Add("TaskHandling")
    End Sub
#End Region


End Class
End Namespace
