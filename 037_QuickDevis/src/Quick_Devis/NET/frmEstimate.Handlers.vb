Namespace Quick_Devis.NET
Partial Public Class frmEstimate

#Region "Planner resources and skills context menus"

    ' ContextMenuResources and ContextMenuSkills are shown on wbViewResources (clPlanner.FillResources /
    ' FillSkills); clPlanner enables their items from the planner sheet profile and does the work.

    Private Sub AddResourceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddResourceToolStripMenuItem.Click
        clPlanner.AddResource()
    End Sub

    Private Sub EditResourceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditResourceToolStripMenuItem.Click
        clPlanner.EditResource()
    End Sub

    Private Sub DeleteResourceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteResourceToolStripMenuItem.Click
        clPlanner.DeleteResource()
    End Sub

    Private Sub AddSkillToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddSkillToolStripMenuItem.Click
        clPlanner.AddSkill()
    End Sub

    Private Sub RemoveSkillToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveSkillToolStripMenuItem.Click
        clPlanner.DeleteSkill()
    End Sub

    ''' <summary>
    ''' Both menus sort on the active column; SortResources tells resources ("PR") from skills ("PSK").
    ''' </summary>
    Private Sub SortAscendingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SortAscendingToolStripMenuItem.Click, SortAscendingToolStripMenuItem1.Click
        clPlanner.SortResources(True)
    End Sub

    Private Sub SortDescendingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SortDescendingToolStripMenuItem.Click, SortDescendingToolStripMenuItem1.Click
        clPlanner.SortResources(False)
    End Sub

    ''' <summary>
    ''' An edit of the resources or skills grid is checked and written to the planner by
    ''' ResourcesOrSkillsEndEdit; a refused entry cancels the edit.
    ''' </summary>
    Private Sub wbViewResources_CellEndEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles wbViewResources.CellEndEdit
        e.Cancel = Not clPlanner.ResourcesOrSkillsEndEdit(e.ActiveCell, e.Entry)
    End Sub

    ''' <summary>
    ''' The same for an entry made through the view's own editor or validation list, which leaves
    ''' writing the accepted entry to the handler (as WorkbookView1_MyEndEdit does for the BoQ).
    ''' </summary>
    Private Sub wbViewResources_MyEndEdit(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewResources.MyEndEdit
        Dim cell As SpreadsheetGear.IRange = wbViewResources.ActiveCell
        e.cancel = Not clPlanner.ResourcesOrSkillsEndEdit(cell, e.entry)
        If Not e.cancel Then
            cell.Value = e.entry
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the columns of the planner grid's current view (tasks or resources) and
    ''' stores the layout where clPlanner reads it when the planner opens: "GanttGridConfig" or
    ''' "GanttGridConfigResources", as "Key|x|Key|" pairs in position order ("x" = visible).
    ''' </summary>
    Private Sub ConfigureColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureColumnsToolStripMenuItem.Click
        Dim columns As KS.Gantt.GanttDataColumnCollection = GanttDataGrid1.Columns
        Dim ordered As List(Of KS.Gantt.GanttDataColumn) = columns.OrderBy(Function(c) c.Position).ToList()
        Dim columnInfo As New Dictionary(Of Integer, frmUnhideColumns.HiddenColumnInfo)
        For i As Integer = 0 To ordered.Count - 1
            Dim info As New frmUnhideColumns.HiddenColumnInfo
            info.Column = i
            info.Description = If(ordered(i).Caption <> "", ordered(i).Caption, ordered(i).Key)
            info.Hidden = Not ordered(i).Visible
            columnInfo.Add(i, info)
        Next
        Using dialog As New frmUnhideColumns(columnInfo)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim config As New System.Text.StringBuilder
            For i As Integer = 0 To ordered.Count - 1
                ordered(i).Visible = Not dialog.ColumnInfo(i).Hidden
                config.Append(ordered(i).Key).Append("|").Append(If(ordered(i).Visible, "x", "")).Append("|")
            Next
            GanttDataGrid1.Invalidate()
            Dim name As String = If(columns Is GanttDataGrid1.ResourceColumns, "GanttGridConfigResources", "GanttGridConfig")
            MatchingEstimate.SetInformation(name, 0, config.ToString(), False, False)
        End Using
    End Sub

#End Region

#Region "Form"

    Private Sub frmEstimate_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Autosave (started once a minute by the constructor outside server mode): what the estimate
    ''' still holds only in memory, the planner and the collapsed branches, is written to the
    ''' estimate's working file, as StoreBlobs does before a save.
    ''' </summary>
    Private Sub SaveTimer_Tick(sender As Object, e As EventArgs) Handles SaveTimer.Tick
        If MyDisposing OrElse MatchingEstimate Is Nothing Then Exit Sub
        Try
            If clPlanner IsNot Nothing Then clPlanner.Save(False)
            StoreCollapsedBranches()
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot, started by CheckRepaintReport once a macro has changed the estimate: a report on
    ''' screen whose estimate must be repainted is built again; otherwise the view is redrawn.
    ''' </summary>
    Private Sub RepaintReportTimer_Tick(sender As Object, e As EventArgs) Handles RepaintReportTimer.Tick
        RepaintReportTimer.Enabled = False
        If MyDisposing OrElse MatchingEstimate Is Nothing Then Exit Sub
        If MatchingEstimate.MustRepaintReport AndAlso WhereAmI(False, False) = "R" Then
            ReInitReport()
        ElseIf wbViewReports IsNot Nothing Then
            wbViewReports.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The Gantt chart of a planner (clPlanner) gets the menu of the estimate's chart
    ''' (ContextMenuGantt): each item repeats the item of that menu, so the same handlers run.
    ''' </summary>
    Friend Function CreateNewContextMenuGantt() As ContextMenuStrip
        Dim NewMenu As New ContextMenuStrip(components)
        For Each Item As ToolStripItem In ContextMenuGantt.Items
            If TypeOf Item Is ToolStripSeparator Then
                NewMenu.Items.Add(New ToolStripSeparator())
            Else
                Dim SourceItem As ToolStripItem = Item
                Dim NewItem As New ToolStripMenuItem(SourceItem.Text, SourceItem.Image, Sub(s, e) SourceItem.PerformClick())
                NewItem.Name = SourceItem.Name
                NewItem.Enabled = SourceItem.Enabled
                NewItem.Visible = SourceItem.Visible
                NewMenu.Items.Add(NewItem)
            End If
        Next
        Return NewMenu
    End Function

#End Region

End Class
End Namespace
