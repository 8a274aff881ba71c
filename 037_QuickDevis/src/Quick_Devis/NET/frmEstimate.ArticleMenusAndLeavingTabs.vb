' Handles the minutes menu commands that record, update or move articles, rows and groups into a
' database, and closes down the active tab when the user leaves it. Each menu handler first asks
' WhereAmI which view is active and acts only when the answer is "M", passing the work to
' clMinutes. LeaveTab cancels pending cell edits in every workbook view and disposes the floating
' search, glossary, multi-report and version windows. It then runs the closing step for the tab
' being left before relinking the BoQ, resetting splitters and restoring the window title.
' SetSplitterBusy stays raised for the whole of that teardown and is restored afterwards.
Imports System.Windows.Forms
Imports LorsaTro.Common
Imports Microsoft.VisualBasic.PowerPacks
Imports KSGantt
Imports GemBox.Spreadsheet
Imports LorsaTro.Ui
Imports Ixdaza.CommonApi
Imports DarrenLibrary
Imports MelneRia
Imports QDVAnalytics
Imports Microsoft.Office.Interop
Imports QdvEditorConnector
Imports Ixdaza.UserApi

Imports QDVSpreadSheets.MenuManager.OVMenuManager
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' The click does anything only when the minutes view is active; from any other tab it is
    ''' silently ignored.
    ''' </summary>
    Private Sub RecordAriclesInDatabaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RecordAriclesInDatabaseToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then  'Minutes
            clMinutes.DbaseRecordarticles()
        End If
    End Sub
    Private Sub UpdateArticlesInDatataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateArticlesInDatataToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then  'Minutes
            clMinutes.DbaseUpdateArticles()
        End If
    End Sub

    ''' <summary>
    ''' The nomenclature branch is empty, so this command does nothing outside the minutes view.
    ''' </summary>
    Private Sub UpdateRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateRowsToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then  'Minutes
            clMinutes.UpdateRows(False)
        ElseIf Where = "N" Then 'nomenclature
        End If
    End Sub
    Private Sub RecordAGroupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RecordAGroupToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then  'Minutes
            clMinutes.RecordGroup()
        End If
    End Sub

    ''' <summary>
    ''' Before moving, several checks must pass: the estimate must have its own database, the cursor
    ''' must be in a minute, and the task index must not be either of the two reserved all-Y or
    ''' all-Z values.
    ''' </summary>
    Private Sub MoveEntireMinuteToDatabaseOfEstimateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then
            ' This exit shows no message, unlike the checks below.
            If Not MatchingEstimate.DatabaseOfEstimate Then Exit Sub
            Dim contextForMinutes As frmEstimate.ContextForMinutes = GetContextForMinutes()
            If IsNothing(contextForMinutes) Then
                MsgBox(My.Resources.PlaceCursorInTheMinute, MsgBoxStyle.Exclamation)
                Return
            End If

            Dim taskindex As String = contextForMinutes.taskIndex
            ' Any length other than 24, including an empty index, is treated as the cursor being
            ' outside a minute.
            If taskindex.Length <> 24 Then
                MsgBox(My.Resources.PlaceCursorInTheMinute, MsgBoxStyle.Exclamation)
                Return
            Else
                If taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                    MsgBox(My.Resources.CannotPushDatabaseToDatabase, MsgBoxStyle.Exclamation)
                    Return
                End If
                If taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                    MsgBox(My.Resources.CannotPushOverheadMinuteToDatabase, MsgBoxStyle.Exclamation)
                    Return
                End If
            End If

            clMinutes.MoveEntireMinuteToDatabaseOfEstimate()


        End If
    End Sub
    ''' <summary>
    ''' The checks match the whole-minute move except that the all-Z index is not rejected, so rows
    ''' selected in that minute still reach MoveSelectionToDatabaseOfEstimate.
    ''' </summary>
    Private Sub MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        If Where = "M" Then
            If Not MatchingEstimate.DatabaseOfEstimate Then Exit Sub
            Dim contextForMinutes As frmEstimate.ContextForMinutes = GetContextForMinutes()
            If IsNothing(contextForMinutes) Then
                MsgBox(My.Resources.PlaceCursorInTheMinute, MsgBoxStyle.Exclamation)
                Return
            End If
            Dim taskindex As String = contextForMinutes.taskIndex
            If taskindex.Length <> 24 Then
                MsgBox(My.Resources.PlaceCursorInTheMinute, MsgBoxStyle.Exclamation)
                Return
            Else
                If taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                    MsgBox(My.Resources.CannotPushDatabaseToDatabase, MsgBoxStyle.Exclamation)
                    Return
                End If
            End If
            clMinutes.MoveSelectionToDatabaseOfEstimate()

        End If
    End Sub

    Private Sub TabControl1_DrawItem(sender As Object, e As DrawItemEventArgs) Handles TabControl1.DrawItem
    End Sub

    ''' <summary>
    ''' Pending cell edits are cancelled, not committed, in each of the eight workbook views, so a
    ''' value still being typed is discarded. Views that were never created are skipped.
    ''' </summary>
    Public Sub LeaveEditModeForAllWorkbooks()
        If Not wbViewBoQ Is Nothing AndAlso wbViewBoQ.IsEditing Then
            wbViewBoQ.CancelEdit()
        End If
        If Not wbViewGantt Is Nothing AndAlso wbViewGantt.IsEditing Then
            wbViewGantt.CancelEdit()
        End If
        If Not wbViewMinutes Is Nothing AndAlso wbViewMinutes.IsEditing Then
            wbViewMinutes.CancelEdit()
        End If
        If Not wbViewNomen Is Nothing AndAlso wbViewNomen.IsEditing Then
            wbViewNomen.CancelEdit()
        End If
        If Not wbViewOverhead Is Nothing AndAlso wbViewOverhead.IsEditing Then
            wbViewOverhead.CancelEdit()
        End If
        If Not wbViewReports Is Nothing AndAlso wbViewReports.IsEditing Then
            wbViewReports.CancelEdit()
        End If
        If Not wbViewWBS Is Nothing AndAlso wbViewWBS.IsEditing Then
            wbViewWBS.CancelEdit()
        End If
        If Not wbViewWBSMinutes Is Nothing AndAlso wbViewWBSMinutes.IsEditing Then
            wbViewWBSMinutes.CancelEdit()
        End If
    End Sub

    ''' <summary>
    ''' leaves Tab
    ''' </summary>
    Friend Function LeaveTab(Optional Tab As String = "") As Boolean
        ' An empty argument means the tab being left is whichever one WhereAmI reports as current.
        If Tab = "" Then
            Tab = WhereAmI(True, True)
        End If

        With Me
            ' The previous flag is kept so the Finally block can put it back, whether LeaveTab
            ' returns True, returns False early or throws.
            Dim OldSplitterBusy As Boolean = SetSplitterBusy
            Try
                SetSplitterBusy = True
                LeaveEditModeForAllWorkbooks()
                ' Each floating window is disposed and its field set to Nothing, so code that
                ' checks these fields treats the window as closed.
                If Not MinutesSearch Is Nothing Then
                    MinutesSearch.Dispose()
                    MinutesSearch = Nothing
                End If
                If Not GeneralSearch Is Nothing Then
                    GeneralSearch.Dispose()
                    GeneralSearch = Nothing
                End If
                CloseMultiReportsWindow()
                CloseAllVersionsWindow()

                If Not Glossary Is Nothing Then
                    Glossary.Dispose()
                    Glossary = Nothing
                End If
                ' For "D", "H" and "M", a False result from clMinutes.CloseView reselects the tab
                ' in TabControl1 and returns False. That skips the BoQ relink and the other common
                ' steps at the end.
                Select Case Tab
                    Case "A"
                        .clBoq.StartEditEndEdit(False)
                    Case "B"
                        .clBoq.StartEditEndEdit(False)
                    Case "C1", "C2"
                        .clWBS.StartEditEndEdit(False)
                        ' The overhead view is closed only if it is the view currently shown in
                        ' the BoQ area.
                        If CurrentViewInBoQ Is wbViewOverhead Then
                            .clOverhead.CloseView(True)
                        End If
                        If Not clWBSMinutes Is Nothing Then
                            clWBSMinutes.CloseView()
                        End If
                        ComputeAllIfNeeded()
                    Case "D"  'Dev Costs
                        If Not .clMinutes.CloseView Then
                            .TabControl1.SelectedIndex = .Tabs(Tab)
                            Return False
                        End If
                        ' The environment at the last index becomes current. The stack is then
                        ' cleared and that environment pushed back as its only entry, so a stack
                        ' of three ends with one.
                        .CurrentEnvironment = .EnvironmentStack(.EnvironmentStack.Count - 1)
                        .EnvironmentStack.Clear()
                        .EnvironmentStack.Push(.CurrentEnvironment)

                    Case "H" 'Hat
                        If Not .clMinutes.CloseView Then
                            .TabControl1.SelectedIndex = .Tabs(Tab)
                            Return False
                        End If
                        ' A clone of the current environment is kept for the hat tab. This is the
                        ' same pattern the minutes tab uses below.
                        .CurrentEnvironmentHat = .CurrentEnvironment.Clone

                    Case "M"  'Minutes
                        If Not .clMinutes.CloseView Then
                            .TabControl1.SelectedIndex = .Tabs(Tab)
                            Return False
                        End If
                        .CurrentEnvironmentMinutes = .CurrentEnvironment.Clone

                    Case "N" 'nomenclature
                        .clNomen.CloseView()
                        ComputeAllIfNeeded()

                    Case "O" 'Overhead
                        .clOverhead.CloseView(True)
                        ComputeAllIfNeeded()

                    Case "P1", "PR", "P2", "PRC", "PSK"  'planner or Gantt
                        ' The planner is saved before the Gantt view closes and totals are
                        ' recomputed.
                        .clPlanner.Save(False)
                        If Not clGantt Is Nothing Then
                            clGantt.CloseView()
                        End If
                        ComputeAllIfNeeded()
                    Case "R" 'Reports
                        ' The report profile is saved before the reports view is closed.
                        .clReports.SaveProfileOrMultiProfile("")
                        .clReports.CloseView(True)
                        ComputeAllIfNeeded()
                End Select
                .clBoq.CreateStandardLink(False) 'used when leaving BoQ to go to another tab or when leaving another tab to go to boq
                ' Both Gantt controls are pushed behind other controls so they do not cover the
                ' view of the next tab.
                .Gantt1.SendToBack()
                .GanttDataGrid1.SendToBack()
                .AdaptTreeviewSplitter()
                .AdaptViewSplitter()
                ' The title goes back to the estimate's path on disk, replacing any tab-specific
                ' title.
                .Text = .MatchingEstimate.FullPathOnDisk
                Return True
            Finally
                SetSplitterBusy = OldSplitterBusy
            End Try
        End With
    End Function

    ''' <summary>
    ''' Follows the same dispose-and-clear pattern as the other Close methods, so calling it again
    ''' when nothing is open does nothing.
    ''' </summary>
    Private Sub CloseAnomalyWindwow()
        If Not IsNothing(frmAnomalies) Then
            frmAnomalies.Dispose()
            frmAnomalies = Nothing
        End If
    End Sub
    Public Sub CloseBookmarksWindwow()
        If Not IsNothing(frmBookmarks) Then
            frmBookmarks.Dispose()
            frmBookmarks = Nothing
        End If
    End Sub

    Private Sub CloseMissingListWindow()
        If Not IsNothing(frmMissingList) Then
            frmMissingList.Dispose()
            frmMissingList = Nothing
        End If
    End Sub
    ''' <summary>
    ''' BoQ version resources are cleared only when the WBS versions window was open, and only if
    ''' clBoq exists.
    ''' </summary>
    Private Sub CloseAllVersionsWindow()
        If Not IsNothing(frmAllVersions) Then
            frmAllVersions.Dispose()
            frmAllVersions = Nothing
        End If
        If Not IsNothing(frmAllVersionsWBS) Then
            frmAllVersionsWBS.Dispose()
            frmAllVersionsWBS = Nothing
            If Not clBoq Is Nothing Then
                clBoq.ClearAllVersionResources()
            End If
        End If
    End Sub

    Friend Sub CloseMultiReportsWindow()
        If Not Me.frmMultiSettings Is Nothing Then
            Me.frmMultiSettings.Dispose()
            Me.frmMultiSettings = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The report class is recreated first. If the last report was a multi-report, its profile is
    ''' loaded before any initialization. Overhead and pivot report classes initialize themselves,
    ''' while any other type is initialized through clMultiReports. The reports view is always
    ''' brought to the front at the end.
    ''' </summary>
    Friend Sub ReInitReport()
        CreateMatchingReportClass()
        If MyAPI.MainSettings.LastReportIsMultiReport Then
            clMultiReports.LoadMultiReportProfile("", Nothing)
        End If
        If TypeOf clReports Is clReportsOverhead OrElse
                TypeOf clReports Is clReportsPivot Then
            clReports.Initialize()
        Else
            clMultiReports.InitializeReports()
        End If
        Me.wbViewReports.SelectAndBringToFront()
    End Sub
End Class
End Namespace
