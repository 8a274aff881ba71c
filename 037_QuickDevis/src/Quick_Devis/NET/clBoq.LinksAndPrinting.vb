' Links bill-of-quantities tasks into shared groups, restores row locking after sharing, prints or
' previews the condensed and expanded sheets, stores page settings for each sheet, pastes global
' variable names and replays a cell edit by task index. The linking methods first read each task's
' BOQLinkedToParent through the estimate's SQLite connection. They ask the user about data loss,
' call estimate.LinkTasks or ChangeParentLink, then rewrite every row of the resulting group into
' the workbook while calculation is manual. Printing and previewing both run SetPageSetup first,
' hide column sets chosen by Index while the sheets are unprotected, and restore the columns and
' protection in a Finally block. The page-setting getters and storers share the keys
' "BoQ0_PageSettings" and "BoQ1_PageSettings" for the condensed and expanded sheets, and
' GetWorksheet0 and GetWorksheet1 apply those settings.
Imports GemBox.Spreadsheet

Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Computation
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports LorsaTro.Common.CommonBoq
Imports QDAPI
Imports QDAPI.Common
Imports LorsaTro.Common
Imports MelneRia
Imports SpreadsheetGear.Windows
Imports SpreadsheetGear.Data
Imports LorsaTro.Data
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes
Imports Microsoft.Win32
Imports Ixdaza.EditorConnector

Namespace Quick_Devis.NET
Partial Public Class clBoq : Implements ISpecialCommands

    ''' <summary>
    ''' Merges the link groups of two tasks, and the group chosen as head ends up in the Parent*
    ''' variables. Both indexes are first resolved to the BOQLinkedToParent value of their rows, so
    ''' linking works on groups and not on the two rows passed in. With ShowMessages False no dialog
    ''' appears, and the default choice from the rules below is used.
    ''' </summary>
    Friend Sub CreateLink(ParentTaskIndex As String, ChildTaskIndex As String, ShowMessages As Boolean)
        Dim command As New SQLite.SQLiteCommand("Select BOQLinkedToParent From BoQ Where " _
                                               & "ProgressStatementItBelongs = @ProgressStatement" _
                                               & " AND BoQHexIndex = @TaskIndex", estimate.EstimateConnection)
        ' The same command object and its two parameters are reused for every query in this
        ' method; only CommandText and @TaskIndex change between queries.
        command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        command.Parameters.AddWithValue("@TaskIndex", ParentTaskIndex)

        Dim ParentBOQLinkedToParent As String
        ParentBOQLinkedToParent = command.ExecuteScalar
        command.CommandText = "Select BOQLinkedToParent From BoQ Where " _
        & "ProgressStatementItBelongs = @ProgressStatement" _
        & " AND BoQHexIndex = @TaskIndex"
        command.Parameters("@TaskIndex").Value = ChildTaskIndex

        Dim ChildBOQLinkedToParent As String
        ChildBOQLinkedToParent = command.ExecuteScalar()

        ' Equal values mean both tasks already resolve to the same group, so there is nothing to
        ' merge and the method stops before any write.
        If ParentBOQLinkedToParent = ChildBOQLinkedToParent Then
            If ShowMessages = True Then
                MdlCommonQDV.MsgBox(My.Resources.CannotLinkToOwnTask, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
            End If
            Return
        End If

        Dim ParentHasMinutes As Boolean
        Dim ChildhasMinutes As Boolean
        ParentHasMinutes = CheckIfTaskHasMinutes(ParentBOQLinkedToParent)
        ChildhasMinutes = CheckIfTaskHasMinutes(ChildBOQLinkedToParent)

        Dim ParentIsParent As Boolean
        Dim ChildIsParent As Boolean
        Dim SelectedTask As String
        ParentIsParent = estimate.CheckIfParent(ParentBOQLinkedToParent)
        ChildIsParent = estimate.CheckIfParent(ChildBOQLinkedToParent)
        SelectedTask = ChildBOQLinkedToParent
        ' VB evaluates And before Or, so this reads (neither is a parent) Or (both are parents);
        ' when exactly one is a parent, that one is picked without asking. Example: the parent
        ' group has minutes, the child group has none and neither is a parent, so SelectedTask
        ' becomes the parent group and is offered as the default in the dialog.
        If Not ParentIsParent And Not ChildIsParent Or ParentIsParent And ChildIsParent Then
            If ParentHasMinutes = True And ChildhasMinutes = False Then
                SelectedTask = ParentBOQLinkedToParent
            End If
            If ShowMessages = True Then
                ' Ask if parent to converge to
                Dim frmSelectParent As New frmSelectParentTask(ParentBOQLinkedToParent, ChildBOQLinkedToParent,
                                                               SelectedTask, frmEstimate)

                ' Cancelling the choice leaves the estimate untouched; each cancel path in this
                ' method calls CreateStandardLink(False) before returning.
                If frmSelectParent.ShowDialog = DialogResult.OK Then
                    SelectedTask = frmSelectParent.SelectedTask
                    frmSelectParent.Dispose()
                Else
                    frmSelectParent.Dispose()
                    Me.CreateStandardLink(False)
                    Return
                End If
            End If
        ElseIf ParentIsParent = True Then
            SelectedTask = ParentBOQLinkedToParent
        ElseIf ChildIsParent = True Then
            SelectedTask = ChildBOQLinkedToParent
        End If
        ' Swaps the two sides so that from here on Parent* describes the selected head and Child*
        ' describes the group merged into it, whichever one the user picked.
        If SelectedTask = ChildBOQLinkedToParent Then
            Dim TempTask As String = ParentBOQLinkedToParent
            Dim TempHasMinutes As Boolean = ParentHasMinutes
            Dim TempIsParent As Boolean = ParentIsParent
            ParentBOQLinkedToParent = ChildBOQLinkedToParent
            ParentHasMinutes = ChildhasMinutes
            ParentIsParent = ChildIsParent
            ChildBOQLinkedToParent = TempTask
            ChildhasMinutes = TempHasMinutes
            ChildIsParent = TempIsParent
        End If

        command.CommandText = "Select BOQLabel from BoQ Where " _
                                               & "ProgressStatementItBelongs = @ProgressStatement" _
                                               & " AND BOQHexIndex = @TaskIndex"
        ' The label is read for the task now on the child side, so the warning names the group
        ' whose data will be removed.
        command.Parameters("@TaskIndex").Value = ChildBOQLinkedToParent
        Dim ChildLabel As String
        ChildLabel = command.ExecuteScalar

        ' With ShowMessages False this confirmation is skipped and the merge goes ahead without
        ' asking.
        If ChildhasMinutes = True Then
            If ShowMessages = True Then
                Dim msgresult As MsgBoxResult = MsgBoxResult.Ok
                msgresult = MdlCommonQDV.MsgBox(String.Format(My.Resources.DataLocatedInChildTaskWillBeRemoved, ChildLabel), MsgBoxStyle.OkCancel _
                     Or MsgBoxStyle.Question, My.Resources.RemoveData, MsgBoxResult.Ok)
                If msgresult = MsgBoxResult.Cancel Then
                    Me.CreateStandardLink(False)
                    Return
                End If
            End If
        End If
        ' Starts the shared module-level stopwatch just before the merge work.
        MdlCommonQDV.stopWatch = System.Diagnostics.Stopwatch.StartNew
        ' A task with progress-statement data needs a second confirmation; No is the default
        ' button, so pressing Enter cancels the link.
        If estimate.TaskHasProgressStatement(ChildBOQLinkedToParent) Then
            If ShowMessages Then
                If MdlCommonQDV.MsgBox(My.Resources.ProgressAndLinks, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Me.CreateStandardLink(False)
                    Return
                End If
            End If
        End If
        ' This is the first write to the estimate; everything after it refreshes the workbook and
        ' the undo state from the database.
        estimate.LinkTasks(ParentBOQLinkedToParent, ChildBOQLinkedToParent, True)
        ' Reloads every row that now points to the head group, so that each one can be rewritten
        ' into the sheet.
        command.CommandText = "Select BoQHexIndex From BOQ Where " _
                           & "ProgressStatementItBelongs = @ProgressStatement" _
                           & " AND BoQLinkedToParent = @TaskIndex"
        command.Parameters("@TaskIndex").Value = ParentBOQLinkedToParent
        Dim dta As New SQLite.SQLiteDataAdapter(command)
        Dim dt As New DataTable
        dta.Fill(dt)
        ' Calculation stays manual during the row writes and is restored in Finally even if a
        ' write throws, so one failing row does not leave the workbook in manual mode.
        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        Try
            For Each datarow As DataRow In dt.Rows
                WriteRowToWorkbook(datarow(0).ToString, False, False, False)
            Next
        Finally
            wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
        End Try
        ' Remembers the head group in the class field ChildTaskIndex, then reinitialises the undo
        ' stack after the structural change.
        Me.ChildTaskIndex = ParentBOQLinkedToParent
        Me.clUndo.InitUndoStack()
        AdaptProgressInExpanded()
        ' Three recalculation passes run in manual mode before automatic calculation returns and
        ' frmEstimate.ComputeAllIfNeeded runs.
        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        wbView.ActiveWorkbookSet.Calculate()
        wbView.ActiveWorkbookSet.Calculate()
        wbView.ActiveWorkbookSet.Calculate()
        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
        frmEstimate.ComputeAllIfNeeded()
    End Sub

    ''' <summary>
    ''' A variant of CreateLink in which ParentTaskIndex's group is always the head and the messages
    ''' are always shown. It also handles tasks already in the same group by moving the group head
    ''' to ParentTaskIndex through ChangeParentLink. Every return, including the cancels, ends with
    ''' AssignParent(False).
    ''' </summary>
    Private Sub AssignLink(ParentTaskIndex As String, ChildTaskIndex As String)
        Dim command As New SQLite.SQLiteCommand("Select BOQLinkedToParent From BoQ Where " _
                                               & "ProgressStatementItBelongs = @ProgressStatement" _
                                               & " AND BoQHexIndex = @TaskIndex", estimate.EstimateConnection)
        command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        command.Parameters.AddWithValue("@TaskIndex", ParentTaskIndex)
        Dim ParentBOQLinkedToParent As String
        ParentBOQLinkedToParent = command.ExecuteScalar
        command.CommandText = "Select BOQLinkedToParent From BoQ Where " _
        & "ProgressStatementItBelongs = @ProgressStatement" _
        & " AND BoQHexIndex = @TaskIndex"
        command.Parameters("@TaskIndex").Value = ChildTaskIndex

        Dim ChildBOQLinkedToParent As String
        ChildBOQLinkedToParent = command.ExecuteScalar()

        Dim ChildhasMinutes As Boolean
        CheckIfTaskHasMinutes(ParentBOQLinkedToParent)
        ChildhasMinutes = CheckIfTaskHasMinutes(ChildBOQLinkedToParent)

        command.CommandText = "Select BOQLabel from BoQ Where " _
                                               & "ProgressStatementItBelongs = @ProgressStatement" _
                                               & " AND BOQHexIndex = @TaskIndex"
        command.Parameters("@TaskIndex").Value = ChildBOQLinkedToParent
        Dim ChildLabel As String
        ChildLabel = command.ExecuteScalar
        ' Same group: if ParentTaskIndex is not yet the head, the head moves to it. Example: with
        ' group head X and member Y, calling with Y as parent and X as child makes Y the head and
        ' skips the data-loss questions.
        If ParentBOQLinkedToParent = ChildBOQLinkedToParent Then
            If ParentTaskIndex <> ParentBOQLinkedToParent Then
                estimate.ChangeParentLink(ParentBOQLinkedToParent, ParentTaskIndex)
                ParentBOQLinkedToParent = ParentTaskIndex
            Else
                ' ParentTaskIndex already heads the shared group, so nothing changes and the
                ' workbook is not rewritten.
                AssignParent(False)
                Return
            End If
        Else
            ' Different groups get the same two confirmations as in CreateLink, but with no choice
            ' of head and no ShowMessages switch.
            If ChildhasMinutes = True Then
                Dim msgresult As MsgBoxResult = MsgBoxResult.Ok
                msgresult = MdlCommonQDV.MsgBox(String.Format(My.Resources.DataLocatedInChildTaskWillBeRemoved, ChildLabel), MsgBoxStyle.OkCancel _
                     Or MsgBoxStyle.Question, My.Resources.RemoveData, MsgBoxResult.Ok)
                If msgresult = MsgBoxResult.Cancel Then
                    AssignParent(False)
                    Return
                End If
            End If
            If estimate.TaskHasProgressStatement(ChildBOQLinkedToParent) Then
                If MdlCommonQDV.MsgBox(My.Resources.ProgressAndLinks, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    AssignParent(False)
                    Return
                End If
            End If
            estimate.LinkTasks(ParentBOQLinkedToParent, ChildBOQLinkedToParent, True)
        End If

        ' Rewrites every row of the resulting group, including after ChangeParentLink, with
        ' calculation held manual as in CreateLink.
        command.CommandText = "Select BoQHexIndex From BOQ Where " _
                           & "ProgressStatementItBelongs = @ProgressStatement" _
                           & " AND BoQLinkedToParent = @TaskIndex"
        command.Parameters("@TaskIndex").Value = ParentBOQLinkedToParent
        Dim dta As New SQLite.SQLiteDataAdapter(command)
        Dim dt As New DataTable
        dta.Fill(dt)
        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        Try
            For Each datarow As DataRow In dt.Rows
                WriteRowToWorkbook(datarow(0).ToString, False, False, False)
            Next
        Finally
            wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
        End Try
        AssignParent(False)
        Me.clUndo.InitUndoStack()
        AdaptProgressInExpanded()
    End Sub


    ''' <summary>
    ''' Reapplies cell locks on the sheets after the estimate has been shared, then clears
    ''' estimate.MustInitAfterSharing. Nothing happens when estimate.UserPath is empty or ColumnQty
    ''' is 0, and in that case the flag stays set. If an exception escapes the loop, the Finally
    ''' reprotects the sheets but the flag also stays set.
    ''' </summary>
    Friend Sub InitAfterSharing()

        If estimate.UserPath <> "" Then
            If ColumnQty <> 0 Then
                Try
                    frmEstimate.UnprotectBOQ()
                    Dim rowsInfo As clBoq.RowInfo = GetRowsInfo()
                    For i As Integer = rowsInfo.FirstRowInCondensed To rowsInfo.LastRowInCondensed
                        ' Only condensed rows whose column-220 text is exactly 24 characters long
                        ' are processed; all other rows are skipped.
                        If CondensedWorksheet.Cells(i, 220).Text.Length = 24 Then
                            ' Column 226 holds a 1-based first row in the expanded sheet and
                            ' column 227 holds the task's row count. Example: 226 = 15 and 227 = 3
                            ' give expanded rows 14 to 16 (0-based) to lock.
                            Dim ExpandedFirstRowOfTask As Integer = CInt(CondensedWorksheet.Cells(i, 226).Value - 1)
                            Dim nbOfRows As Integer = CInt(CondensedWorksheet.Cells(i, 227).Value)
                            Dim ContextVal As QDAPI.Common.Context = GetContext2(CondensedWorksheet.Cells(i, 0), False, False)
                            Dim PeriodicRowInCondensed As Integer = 0
                            ' A missing or non-numeric column-228 value becomes 0, and so does a
                            ' value of 1 after subtracting one; the > 0 test below then skips the
                            ' extra expanded-row lock in all three cases.
                            If CondensedWorksheet.Cells(i, 228).Value IsNot Nothing Then
                                If IsNumeric(CondensedWorksheet.Cells(i, 228).Value) Then
                                    PeriodicRowInCondensed = CondensedWorksheet.Cells(i, 228).Value - 1
                                Else
                                    PeriodicRowInCondensed = 0
                                End If
                            Else
                                PeriodicRowInCondensed = 0
                            End If
                            ' Only the three left-lock contexts lock rows; any other context keeps
                            ' its current lock state.
                            Select Case ContextVal
                                Case QDAPI.Common.Context.BoqCalcRowItemDesc, QDAPI.Common.Context.BoqLeftLockWithOwner, QDAPI.Common.Context.BoqLeftLockWithoutOwner
                                    CondensedWorksheet.Cells(i, 0).EntireRow.Locked = True
                                    ExpandedWorksheet.Cells(ExpandedFirstRowOfTask, 0, ExpandedFirstRowOfTask + nbOfRows - 1, 0).EntireRow.Locked = True
                                    If PeriodicRowInCondensed > 0 Then ExpandedWorksheet.Cells(PeriodicRowInCondensed, 0).EntireRow.Locked = True
                                    ' Only the owner cell on the task's first expanded row is
                                    ' unlocked again, after its whole row was locked above.
                                    If ContextVal = QDAPI.Common.Context.BoqLeftLockWithOwner And ColumnOwner <> -1 Then 'We entered code before the column was introduced so check for it
                                        ExpandedWorksheet.Cells(ExpandedFirstRowOfTask, ColumnOwner).Locked = False
                                    End If
                            End Select
                        End If
                    Next
                Finally
                    frmEstimate.ProtectBOQ()
                End Try
                estimate.MustInitAfterSharing = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Prints the active sheet after SetPageSetup. Index 2 hides the expanded columns mapped to 4
    ''' or 5 in CondensedRefs, plus condensed columns 4 to 5; Index 3 does the same for 2 and 3.
    ''' Index 0 returns before printing, and any other Index prints with no column hidden.
    ''' </summary>
    Friend Sub Print(Index As Integer)
        SetPageSetup()
        frmEstimate.UnprotectBOQ()
        Select Case Index
            Case 2
                ' CondensedRefs keys are used as expanded-sheet column numbers, and its values
                ' pick which set each column belongs to.
                For Each key As Integer In CondensedRefs.Keys
                    Dim EnumContent As Integer = CondensedRefs(key)
                    If EnumContent = 4 Or EnumContent = 5 Then
                        ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = True
                    End If
                Next
                CondensedWorksheet.Cells(0, 4, 0, 5).EntireColumn.Hidden = True
            Case 3
                For Each key As Integer In CondensedRefs.Keys
                    Dim EnumContent As Integer = CondensedRefs(key)
                    If EnumContent = 2 Or EnumContent = 3 Then
                        ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = True
                    End If
                Next
                CondensedWorksheet.Cells(0, 2, 0, 3).EntireColumn.Hidden = True
            Case 0
                Exit Sub
        End Select
        ' Print errors are reported through MyError rather than rethrown. The Finally unhides
        ' exactly the columns hidden above and reprotects the sheets, so the hide and unhide
        ' blocks must change together.
        Try
            wbView.Print()
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            Select Case Index
                Case 2
                    For Each key As Integer In CondensedRefs.Keys
                        Dim EnumContent As Integer = CondensedRefs(key)
                        If EnumContent = 4 Or EnumContent = 5 Then
                            ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = False
                        End If
                    Next
                    CondensedWorksheet.Cells(0, 4, 0, 5).EntireColumn.Hidden = False
                Case 3
                    For Each key As Integer In CondensedRefs.Keys
                        Dim EnumContent As Integer = CondensedRefs(key)
                        If EnumContent = 2 Or EnumContent = 3 Then
                            ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = False
                        End If
                    Next
                    CondensedWorksheet.Cells(0, 2, 0, 3).EntireColumn.Hidden = False
            End Select
            frmEstimate.ProtectBOQ()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same hiding, error handling and restoring as Print, but opens wbView's print
    ''' preview; the two methods must be kept in step.
    ''' </summary>
    Friend Sub PrintPreview(Index As Integer)
        SetPageSetup()
        frmEstimate.UnprotectBOQ()
        Select Case Index
            Case 2
                For Each key As Integer In CondensedRefs.Keys
                    Dim EnumContent As Integer = CondensedRefs(key)
                    If EnumContent = 4 Or EnumContent = 5 Then
                        ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = True
                    End If
                Next
                CondensedWorksheet.Cells(0, 4, 0, 5).EntireColumn.Hidden = True
            Case 3
                For Each key As Integer In CondensedRefs.Keys
                    Dim EnumContent As Integer = CondensedRefs(key)
                    If EnumContent = 2 Or EnumContent = 3 Then
                        ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = True
                    End If
                Next
                CondensedWorksheet.Cells(0, 2, 0, 3).EntireColumn.Hidden = True
            Case 0
                Exit Sub
        End Select
        Try
            wbView.PrintPreview()
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            Select Case Index
                Case 2
                    For Each key As Integer In CondensedRefs.Keys
                        Dim EnumContent As Integer = CondensedRefs(key)
                        If EnumContent = 4 Or EnumContent = 5 Then
                            ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = False
                        End If
                    Next
                    CondensedWorksheet.Cells(0, 4, 0, 5).EntireColumn.Hidden = False
                Case 3
                    For Each key As Integer In CondensedRefs.Keys
                        Dim EnumContent As Integer = CondensedRefs(key)
                        If EnumContent = 2 Or EnumContent = 3 Then
                            ExpandedWorksheet.Cells(0, key).EntireColumn.Hidden = False
                        End If
                    Next
                    CondensedWorksheet.Cells(0, 2, 0, 3).EntireColumn.Hidden = False
            End Select
            frmEstimate.ProtectBOQ()
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the page setup of the sheet on the active tab only. Tab 0 is the condensed sheet
    ''' and tab 1 the expanded one; any other tab returns and leaves both page setups untouched.
    ''' </summary>
    Private Sub SetPageSetup()
        Dim RowsInfo As RowInfo = GetRowsInfo()
        Dim pageSetup As IPageSetup
        Dim printRange As IRange
        Dim FileName As String = estimate.FullPathOnDisk
        ' Keeps the text after the last backslash; with no backslash, LastIndexOf gives -1 and the
        ' start becomes 0, so the whole path is kept. Example: "D:\jobs\a.qdv" gives "a.qdv".
        FileName = FileName.Substring(FileName.LastIndexOf("\") + 1)
        Select Case wbView.ActiveTabIndex
            Case 0
                With CondensedWorksheet
                    pageSetup = .PageSetup
                    ' The print area spans columns 0 to 100 (A to CW) down to the last used
                    ' condensed row.
                    printRange = .Cells(0, 0, RowsInfo.LastRowInCondensed, 100)
                    pageSetup.CenterHeader = My.Resources.Print_CondensedReport ' Page Title
                End With
            Case 1
                With ExpandedWorksheet
                    pageSetup = .PageSetup
                    printRange = .Cells(0, 0, RowsInfo.LastRowInExpanded, 100)
                    pageSetup.CenterHeader = FileName 'Page Title
                End With
            Case Else
                Exit Sub
        End Select
        pageSetup.Orientation = SpreadsheetGear.PageOrientation.Landscape
        pageSetup.FitToPages = True
        ' With fit-to-pages on, one page wide and 0 pages tall leaves the height unlimited, so
        ' long sheets run over several pages but are never wider than one.
        pageSetup.FitToPagesWide = 1
        pageSetup.FitToPagesTall = 0
        pageSetup.PrintArea = printRange.Address
        pageSetup.CenterFooter = MdlCommonQDV.CenterFooter
        pageSetup.LeftFooter = MdlCommonQDV.LeftFooter
        pageSetup.RightFooter = MdlCommonQDV.Rightfooter
    End Sub

    ''' <summary>
    ''' Always applies the settings to the given worksheet, but stores them in the estimate under
    ''' "BoQ0_PageSettings" only when the user profile enables page settings.
    ''' </summary>
    Friend Sub StorePageSettings0(worksheet As SpreadsheetGear.IWorksheet, PageSettings As Elegant.Ui.QDV.OurPageSettings)

        If estimate.UserProfile.PageSettings = True Then
            Dim PageSettingsString As String
            PageSettingsString = PageSettings.Serialize
            estimate.SetInformation("BoQ0_PageSettings", 0.0#, PageSettingsString, True, True)
        End If

        PageSettings.SetPageSettings(worksheet, estimate.FullPathOnDisk)
    End Sub

    ''' <summary>
    ''' Returns the condensed sheet's stored page settings. A failed read is ignored and leaves the
    ''' string empty, so defaults are built and saved at once and later calls find them stored.
    ''' These defaults are portrait, whereas SetPageSetup sets landscape.
    ''' </summary>
    Friend Function GetPageSettings0() As Elegant.Ui.QDV.OurPageSettings
        Dim PageSettingsString As String = ""
        Try
            PageSettingsString = estimate.GetInformationText("BoQ0_PageSettings", True)
        Catch ex As Exception

        End Try
        Dim PageSettings As Elegant.Ui.QDV.OurPageSettings
        If PageSettingsString <> "" Then
            PageSettings = Elegant.Ui.QDV.OurPageSettings.Deserialize(PageSettingsString)
        Else
            PageSettings = New Elegant.Ui.QDV.OurPageSettings
            PageSettings.Landscape = False
            PageSettings.FitToPages = True
            PageSettings.FitToPagesWide = 1
            PageSettings.FitToPagesTall = 0
            PageSettings.CenterFooter = MdlCommonQDV.CenterFooter
            PageSettings.LeftFooter = MdlCommonQDV.LeftFooter
            PageSettings.RightFooter = MdlCommonQDV.Rightfooter
            PageSettings.CenterHeader = My.Resources.Print_CondensedReport
            PageSettingsString = PageSettings.Serialize
            estimate.SetInformation("BoQ0_PageSettings", 0.0#, PageSettingsString, True, True)
        End If
        Return PageSettings
    End Function

    ''' <summary>
    ''' Does the same as StorePageSettings0 for the expanded sheet, under the key
    ''' "BoQ1_PageSettings".
    ''' </summary>
    Friend Sub StorePageSettings1(worksheet As SpreadsheetGear.IWorksheet, PageSettings As Elegant.Ui.QDV.OurPageSettings)

        If estimate.UserProfile.PageSettings = True Then
            Dim PageSettingsString As String
            PageSettingsString = PageSettings.Serialize
            estimate.SetInformation("BoQ1_PageSettings", 0.0#, PageSettingsString, True, True)
        End If
        PageSettings.SetPageSettings(worksheet, estimate.FullPathOnDisk)
    End Sub

    ''' <summary>
    ''' Uses the same fallback as GetPageSettings0; the default center header "&amp;F" is the header
    ''' code for the file name, which matches the expanded header set in SetPageSetup.
    ''' </summary>
    Friend Function GetPageSettings1() As Elegant.Ui.QDV.OurPageSettings
        Dim PageSettingsString As String = ""
        Try
            PageSettingsString = estimate.GetInformationText("BoQ1_PageSettings", True)
        Catch ex As Exception

        End Try
        Dim PageSettings As Elegant.Ui.QDV.OurPageSettings
        If PageSettingsString <> "" Then
            PageSettings = Elegant.Ui.QDV.OurPageSettings.Deserialize(PageSettingsString)
        Else
            PageSettings = New Elegant.Ui.QDV.OurPageSettings
            PageSettings.Landscape = False
            PageSettings.FitToPages = True
            PageSettings.FitToPagesWide = 1
            PageSettings.FitToPagesTall = 0
            PageSettings.CenterFooter = MdlCommonQDV.CenterFooter
            PageSettings.LeftFooter = MdlCommonQDV.LeftFooter
            PageSettings.RightFooter = MdlCommonQDV.Rightfooter
            PageSettings.CenterHeader = "&F"
            PageSettingsString = PageSettings.Serialize
            estimate.SetInformation("BoQ1_PageSettings", 0.0#, PageSettingsString, True, True)
        End If
        Return PageSettings
    End Function

    ''' <summary>
    ''' Passing Nothing loads the stored or default condensed settings. Either way they are applied
    ''' to CondensedWorksheet itself, and that same sheet object is returned.
    ''' </summary>
    Friend Function GetWorksheet0(Name As String, PageSettings As Elegant.Ui.QDV.OurPageSettings) As SpreadsheetGear.IWorksheet
        If PageSettings Is Nothing Then
            PageSettings = GetPageSettings0()
        End If
        PageSettings.SetPageSettings(CondensedWorksheet, estimate.FullPathOnDisk)
        Return CondensedWorksheet
    End Function
    Friend Function GetWorksheet1(Name As String, PageSettings As Elegant.Ui.QDV.OurPageSettings) As SpreadsheetGear.IWorksheet
        If PageSettings Is Nothing Then
            PageSettings = GetPageSettings1()
        End If
        PageSettings.SetPageSettings(ExpandedWorksheet, estimate.FullPathOnDisk)
        Return ExpandedWorksheet
    End Function

    ''' <summary>
    ''' Builds name/value pairs from the estimate's global variables and leaves out the three
    ''' report-system variables; the names are compared in upper case, so any casing of them is
    ''' excluded.
    ''' </summary>
    Private Function GetNames() As Dictionary(Of String, Object)
        Dim names As New Dictionary(Of String, Object)
        Dim GlobalVarsDic As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)
        For Each key As String In GlobalVarsDic.Keys
            If key.ToUpper <> "SYS_LANG_REPORT" AndAlso key.ToUpper <> "SYS_REPORT_PATH" AndAlso key.ToUpper <> "SYS_REPORT_NAME" Then
                names.Add(key, GlobalVarsDic(key).Value)
            End If
        Next
        Return names
    End Function
    ''' <summary>
    ''' Offers global variable names for pasting into the active cell; only context values 35 and 37
    ''' accept the paste, and any other context gets the warning message.
    ''' </summary>
    Friend Sub PasteName()
        Dim ContextVal As QDAPI.Common.Context = GetContext(True, 0, True, False, Nothing)
        GetContext2(Nothing, False, False)

        Select Case ContextVal
            Case 35, 37
                Dim frm As New frmPasteName(wbView.ActiveCell, GetNames(), Nothing, True)
                If frm.ShowDialog() = DialogResult.OK Then
                    Dim SelectedValue As String = frm.SelectedValue
                    ' The chosen value goes through EndEditBOQ like a typed entry, and wrap text
                    ' is turned on afterwards.
                    EndEditBOQ(wbView.ActiveCell.Row, wbView.ActiveCell.Column, SelectedValue, False, False, "", Nothing, False, False)
                    ' The protection state is read first, so the sheet is re-protected only when
                    ' it was protected before.
                    Dim WasProtected As Boolean = wbView.ActiveWorksheet.ProtectContents
                    wbView.ActiveWorksheet.Unprotect("")
                    wbView.ActiveCell.WrapText = True
                    If WasProtected Then wbView.ActiveWorksheet.Protect("")
                End If
                frm.Dispose()
            Case Else
                MdlCommonQDV.MsgBox(My.Resources.PasteNameOnlyAllowedInFreeAreas, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Replays an edit on a task's expanded row and reports whether it succeeded. It returns False
    ''' when the task has no condensed row, when rowOffset is not below the row count in column 227,
    ''' or when the column ID is not found. "LineNumber", "Description", "Quantity" and "Unit" map
    ''' to the known column fields; any other ID is looked up with FindColumn on the expanded sheet.
    ''' </summary>
    Friend Function SimulateEditing(TaskIndex As String, rowOffset As Integer, ColumnID As String, entry As String, PosInfoMinutes As clUndoBase2.PositionInfo) As Boolean
        Dim RowInCondensed As Integer = GetRowInCondensed(TaskIndex)
        If RowInCondensed >= 0 Then
            Dim nbOfTaskRows As Integer = CInt(CondensedValues(RowInCondensed, 227).Number)
            If rowOffset < nbOfTaskRows Then
                Dim Col As Integer
                Select Case ColumnID
                    Case "LineNumber"
                        Col = ColumnItem
                    Case "Description"
                        Col = ColumnDesc
                    Case "Quantity"
                        Col = ColumnQty
                    Case "Unit"
                        Col = ColumnUnit
                    Case Else
                        Col = FindColumn(ExpandedWorksheet, ColumnID, "", "", False, True)
                        If Col = -1 Then Return False
                End Select

                Dim TaskFirstRow As Integer = CInt(CondensedValues(RowInCondensed, 226).Number - 1)
                Dim PeriodicFirstRow As Integer = CInt(CondensedValues(RowInCondensed, 228).Number - 1)
                Dim Row As Integer
                ' On the first row, quantity, unit and language-unit columns go to the periodic
                ' row when one is set and differs from the task's first row. Example: column 226 =
                ' 10 and column 228 = 14 send a "Quantity" edit at offset 0 to row 13 instead of
                ' row 9, while a column-228 value of 0 gives -1 and keeps row 9.
                If rowOffset = 0 AndAlso PeriodicFirstRow <> TaskFirstRow AndAlso PeriodicFirstRow <> -1 AndAlso
                    (ColumnID = "Quantity" OrElse ColumnID = "Unit" OrElse ColumnUnitLanguages.ContainsKey(Col)) Then
                    Row = PeriodicFirstRow
                Else
                    Row = TaskFirstRow + rowOffset
                End If
                ' The expanded tab is activated and the cell selected because the formula write
                ' below goes through wbView.ActiveCell.
                wbView.ActiveTabIndex = 1
                wbView.RangeSelection = ExpandedWorksheet.Cells(Row, Col) ' Select desired cell
                Dim IsLinkable As Boolean = False
                ' BeginUpdate is paired with EndUpdate in Finally, so the view resumes drawing
                ' even on the early Return True.
                wbView.BeginUpdate()
                Try
                    EndEditBOQ(Row, Col, entry, IsLinkable, False, "", PosInfoMinutes, False, False) ' Edit cell
                    ' If IsLinkable is still False after EndEditBOQ, the entry is also set as the
                    ' active cell's formula and True is returned; otherwise execution falls
                    ' through to return False.
                    If Not IsLinkable Then
                        wbView.ActiveCell.Formula = entry ' Edit cell
                        Return True ' Return success
                    End If
                Finally
                    wbView.EndUpdate()
                End Try

            End If
        End If
        Return False ' Return failed
    End Function

End Class
End Namespace
