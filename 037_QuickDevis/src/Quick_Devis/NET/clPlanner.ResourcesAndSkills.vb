' Shows the planner's resources or skills in one shared spreadsheet view, with one row per item
' under a header row, and writes cell edits, additions and deletions back to the Gantt1 Resources
' and Skills collections. Each row keeps the item's Key in column 5, outside the displayed range,
' and every edit, sort reselection and delete finds the item through that key. LastRow is shared
' by all methods and holds the row index just past the last data row, so the sort and the
' DisplayReference range depend on it being kept current. Which list is on screen is decided by
' frmestimate.WhereAmI returning "PR" (resources) or "PSK" (skills). Changes to the model open a
' Gantt1 history undo point first, labelled through UndoText.
Imports System.Globalization
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports Ixdaza.Gantt
Imports Ixdaza.Gantt.Dialogs
Imports Ixdaza.UserApi
Imports Ixdaza.CommonApi
Imports Qdv.MacroApi
Imports Ixdaza.DynamicCompilation
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.ManagementBridge
Imports LorsaTro.WorkbookView
Imports MelneRia
Imports MacroAPI = Qdv.MacroApi

Namespace Quick_Devis.NET
Partial Public Class clPlanner
    ''' <summary>
    ''' Row index one past the last data row (row 0 is the header); for example, 3 items give
    ''' LastRow = 4. Fill methods set it, Add methods raise it by one, deletes lower it, and the
    ''' sort and DisplayReference ranges use LastRow - 1 as the last row.
    ''' </summary>
    Private LastRow As Integer

    ''' <summary>
    ''' Rebuilds the whole resource sheet from Gantt1.Resources, applies the stored sort and, when
    ''' SelectResourceItem is given, selects that item's row after sorting by matching its Key in
    ''' column 5.
    ''' </summary>
    Friend Sub FillResources(Optional SelectResourceItem As ResourceItem = Nothing)
        Dim ws As IWorksheet = frmestimate.wbViewResources.ActiveWorksheet

        ' The sheet is unprotected while cells are written; the Finally block protects it again
        ' even when filling fails.
        ws.Unprotect("")
        frmestimate.wbViewResources.DisplayReference = ""
        frmestimate.wbViewResources.ContextMenuStrip = frmestimate.ContextMenuResources
        ws.Cells(0, 0).Value = My.Resources.Resources.Resource 'Ressource
        ws.Cells(0, 1).Value = My.Resources.Resources.General_Description 'Description
        ws.Cells(0, 2).Value = My.Resources.Resources.Skill 'Compétence
        ws.Cells(0, 3).Value = My.Resources.Resources.CostPerHour 'Coûth/H
        ws.Cells(0, 4).Value = My.Resources.Resources.Priority 'Priorité
        Try
            LastRow = 1
            For Each resource As ResourceItem In Gantt1.Resources
                ws.Cells(LastRow, 0).Value = resource.Text
                ws.Cells(LastRow, 1).Value = resource.Description
                ' The Skill column shows a skill only when there is exactly one; with zero or
                ' several skills the cell is left blank.
                If resource.Skills.Count = 1 Then
                    ws.Cells(LastRow, 2).Value = resource.Skills(0).Text
                Else
                    ws.Cells(LastRow, 2).Value = ""
                End If
                ws.Cells(LastRow, 3).Value = resource.CostPerHour
                ws.Cells(LastRow, 4).Value = resource.GetProperty("Priority")
                ' Column 5 holds the item key; it lies outside DisplayReference (columns 0 to 4),
                ' but sorting, editing and deleting all read it back.
                ws.Cells(LastRow, 5).Value = resource.Key
                LastRow += 1
            Next

            ' Builds a drop-down list for column 2 only: a blank first entry followed by every
            ' skill name. The blank lets the user clear a resource's skill, and ValidationCheck
            ' accepts exactly these values.
            Dim c As New SortedList(Of Integer, List(Of String))
            Dim l As New List(Of String)
            c.Add(2, l)
            l.Add("")
            For Each Skill As SkillItem In Gantt1.Skills
                l.Add(Skill.Text)
            Next
            frmestimate.wbViewResources.ValidationList = MyWorkbookView.ConvertToValidationListInfos(c)

            Dim vb As MyWorkbookView.ViewBehavior = frmestimate.wbViewResources.GetBehavior()
            vb.OwnEdit = True
            frmestimate.wbViewResources.SetBehavior(vb)

            Dim SheetProfile As QDAPI.UserProfile.Profile = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False)
            ' When the profile is read-only, or a user path is set with Transparency on, every
            ' cell is locked; otherwise data cells are editable and only header row 1 stays
            ' locked.
            If Not SheetProfile.Editable OrElse (estimate.UserPath <> "" AndAlso estimate.Transparency) Then
                ws.Cells.Locked = True
            Else
                ws.Cells.Locked = False
                ws.Cells("1:1").Locked = True
            End If
            SortInResourcesOrSkills(SortColResources, SortAscendingResources, If(SelectResourceItem Is Nothing, "", SelectResourceItem.Key))
            ' With 3 resources LastRow is 4, so the displayed range covers rows 0 to 3 and columns
            ' 0 to 4 (A1:E4).
            frmestimate.wbViewResources.DisplayReference = ws.Cells(0, 0, LastRow - 1, 4).Address

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ws.Protect("")
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as FillResources for skills: only name and description are shown (columns 0 and
    ''' 1), the key again goes to column 5, and there is no drop-down list and no reselection after
    ''' the sort.
    ''' </summary>
    Friend Sub FillSkills()
        Dim ws As IWorksheet = frmestimate.wbViewResources.ActiveWorksheet

        ws.Unprotect("")
        frmestimate.wbViewResources.DisplayReference = ""
        frmestimate.wbViewResources.ContextMenuStrip = frmestimate.ContextMenuSkills
        ws.Cells(0, 0).Value = My.Resources.Resources.Skill 'Compétence
        ws.Cells(0, 1).Value = My.Resources.Resources.General_Description 'Description
        Try
            LastRow = 1
            For Each Skill As SkillItem In Gantt1.Skills
                ws.Cells(LastRow, 0).Value = Skill.Text
                ws.Cells(LastRow, 1).Value = Skill.Description
                ws.Cells(LastRow, 5).Value = Skill.Key
                LastRow += 1
            Next

            Dim SheetProfile As QDAPI.UserProfile.Profile = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False)
            If Not SheetProfile.Editable OrElse (estimate.UserPath <> "" AndAlso estimate.Transparency) Then
                ws.Cells.Locked = True
            Else
                ws.Cells.Locked = False
                ws.Cells("1:1").Locked = True
            End If
            ' Skills are re-sorted by the column and direction last chosen through SortResources.
            SortInResourcesOrSkills(SortColSkills, SortAscendingSkills)
            frmestimate.wbViewResources.DisplayReference = ws.Cells(0, 0, LastRow - 1, 1).Address

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ws.Protect("")
        End Try

    End Sub

    ''' <summary>
    ''' Stores the active cell's column and the direction for whichever list is shown, so later
    ''' refills keep the same order, then sorts at once; any other view is ignored.
    ''' </summary>
    Friend Sub SortResources(Ascending As Boolean)
        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        Select Case WhereAmI
            Case "PR"
                SortColResources = frmestimate.wbViewResources.ActiveCell.Column
                SortAscendingResources = Ascending
                SortInResourcesOrSkills(SortColResources, SortAscendingResources)
            Case "PSK"
                SortColSkills = frmestimate.wbViewResources.ActiveCell.Column
                SortAscendingSkills = Ascending
                SortInResourcesOrSkills(SortColSkills, SortAscendingSkills)
        End Select

    End Sub

    ''' <summary>
    ''' Sorts data rows 1 to LastRow - 1 by one column, leaving the header in place. Whole rows are
    ''' moved so the hidden key in column 5 stays with its item. Protection is restored only when
    ''' the sheet was protected on entry.
    ''' </summary>
    Private Sub SortInResourcesOrSkills(SortCol As Integer, SortAscending As Boolean, Optional SelectKey As String = "")
        Dim ws As IWorksheet = frmestimate.wbViewResources.ActiveWorksheet
        Dim IsProtected As Boolean = ws.ProtectContents
        Try
            ws.Unprotect("")
            ws.Unprotect("")
            Dim SortKeys(0) As SpreadsheetGear.SortKey
            ' TextAsNumber makes numeric text sort by value, so a cost "9" comes before "10"
            ' rather than after it.
            SortKeys(0) = New SpreadsheetGear.SortKey(SortCol, If(SortAscending, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortOrder.Descending), SortDataOption.TextAsNumber)
            ' With no data rows (LastRow = 1) the sort is skipped.
            If LastRow > 1 Then ws.Cells(1, 0, LastRow - 1, 0).EntireRow.Sort(SortOrientation.Rows, False, SortKeys)
            ' After sorting the row order has changed, so the item is found again by its key and
            ' its first cell is selected.
            If SelectKey <> "" Then
                For lRow As Integer = 1 To LastRow - 1
                    If ws.Cells(lRow, 5).Text = SelectKey Then
                        ws.Cells(lRow, 0).Select()
                    End If
                Next
            End If
        Finally
            If IsProtected Then
                ws.Protect("")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called when a cell edit ends; returning False rejects the entry. Entry is ByRef so a
    ''' normalized value, such as a cleaned priority, goes back to the caller. Values are checked
    ''' first, then the item is found by the row's key, an undo point is set, and the single edited
    ''' property is written.
    ''' </summary>
    Friend Function ResourcesOrSkillsEndEdit(cell As IRange, ByRef entry As String) As Boolean
        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        Select Case WhereAmI
            Case "PR"
                Select Case cell.Column
                    Case 2 'Skill
                        If Not ValidationCheck(cell.Column, entry) Then Return False
                    Case 3 'cost/h
                        If Not IsNumeric(entry) Then
                            MsgBox(My.Resources.Resources.MustBeNumeric, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                            Return False
                        End If
                    Case 4 'Priority
                        ' Priority must be numeric and round to 1 to 10; CInt rounds half to even,
                        ' so "2.5" is stored as "2" and "10.4" as "10", while "10.6" rounds to 11
                        ' and is rejected.
                        If Not IsNumeric(entry) OrElse CInt(entry) < 1 OrElse CInt(entry) > 10 Then
                            MsgBox(My.Resources.Resources.MustBeBetween1And10, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                            Return False
                        Else
                            entry = CInt(entry).ToString
                        End If
                End Select

                Dim SelectedResource As ResourceItem = Gantt1.Resources.FindItemByKey(cell.Worksheet.Cells(cell.Row, 5).Text)
                ' A row with no matching key, such as a blank row, rejects the edit before any
                ' undo point is created.
                If SelectedResource Is Nothing Then Return False

                ' UndoText holds the label only while HistorySetUndoPoint runs and is cleared
                ' right after, so later history points do not reuse it.
                UndoText = String.Format(My.Resources.Resources.UndoResourceEntry, entry)
                Gantt1.HistorySetUndoPoint()
                UndoText = ""
                Select Case cell.Column
                    Case 0 'Resource
                        SelectedResource.Text = entry
                    Case 1 'Description
                        SelectedResource.Description = entry
                    Case 2 'Skill
                        If ValidationCheck(cell.Column, entry) Then
                            ' A blank entry, allowed by the leading "" in the drop-down list,
                            ' removes all skills from the resource.
                            If entry = "" Then
                                SelectedResource.Skills.Clear()
                            Else
                                'Si la ressource n'a qu'une compétence et que c'est la même que la nouvelle entry, pas la peine de la modifer
                                If SelectedResource.Skills.Count = 1 AndAlso SelectedResource.Skills(0).Text = entry Then Exit Select
                                SelectedResource.Skills.Clear()
                                'On procède à son ajout que si la compétence s'est effectivement modifiée
                                Dim ModifiedSkill As SkillItem = Gantt1.Skills.FindItemByText(entry)
                                ' Skills are cleared before the lookup, so when no skill has that
                                ' text the resource is left with no skill.
                                If ModifiedSkill Is Nothing Then Exit Select
                                SelectedResource.Skills.Add(ModifiedSkill)
                            End If
                        Else
                            Return False
                        End If
                    Case 3 'CostHour
                        ' IsNumeric was checked above, so CDbl converts here without failing.
                        SelectedResource.CostPerHour = CDbl(entry)
                    Case 4 'Priority
                        SelectedResource.SetProperty("Priority", entry)
                End Select
            ' For skills no value check is done; any text is accepted for name or description.
            Case "PSK"
                Dim SelectedSkill As SkillItem = Gantt1.Skills.FindItemByKey(cell.Worksheet.Cells(cell.Row, 5).Text)
                If SelectedSkill Is Nothing Then Return False

                UndoText = String.Format(My.Resources.Resources.UndoSkillEntry, entry)
                Gantt1.HistorySetUndoPoint()
                UndoText = ""
                Select Case cell.Column
                    Case 0 'Skill
                        SelectedSkill.Text = entry
                    Case 1 'Description
                        SelectedSkill.Description = entry
                End Select
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Passes any column that has no validation list; for a listed column the text must equal one
    ''' of the listed values exactly, otherwise a delayed message is shown and False is returned.
    ''' </summary>
    Friend Function ValidationCheck(column As Integer, text As String) As Boolean
        If frmestimate.wbViewResources.ValidationList.ContainsKey(column) Then
            If Not frmestimate.wbViewResources.ValidationList(column).ValidValues.Contains(text) Then
                frmestimate.DelayedMessage(My.Resources.Resources.Minutes_Msg_EnteredTextNotValid) 'Le texte saisi ne correspond pas à une valeur de la liste'
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds a resource named with the default text and priority 1, unless the sheet is read-only or
    ''' a user path with Transparency is in effect. The sheet row is written only when the resource
    ''' list is on screen; otherwise only the model changes.
    ''' </summary>
    Friend Sub AddResource()
        Dim SheetProfile As QDAPI.UserProfile.Profile = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False)
        If Not SheetProfile.Editable Then Return
        If estimate.UserPath <> "" AndAlso estimate.Transparency Then Return
        Dim SelectResourceItem As ResourceItem = Nothing

        UndoText = My.Resources.Resources.UndoAddResource
        Gantt1.HistorySetUndoPoint()

        SelectResourceItem = New ResourceItem
        SelectResourceItem.Text = My.Resources.Resources.NewResource
        SelectResourceItem.SetProperty("Priority", 1)
        Gantt1.Resources.Add(SelectResourceItem)
        UndoText = ""

        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        If WhereAmI <> "PR" Then Return
        Dim ws = frmestimate.wbViewResources.ActiveWorksheet
        ' Row 0 is the header and items fill rows 1 to Count, so after Add the new resource goes
        ' at row Count; for example, 4 existing resources put the new one at row 5.
        Dim lRow As Integer = Gantt1.Resources.Count
        ws.Cells(lRow, 0).Value = SelectResourceItem.Text
        ws.Cells(lRow, 1).Value = SelectResourceItem.Description
        ws.Cells(lRow, 2).Value = ""
        ws.Cells(lRow, 3).Value = SelectResourceItem.CostPerHour
        ws.Cells(lRow, 4).Value = SelectResourceItem.GetProperty("Priority")
        ws.Cells(lRow, 5).Value = SelectResourceItem.Key
        frmestimate.wbViewResources.DisplayReference = ws.Cells(0, 0, lRow, 4).Address
        ws.Cells(lRow, 0).Select()
        LastRow += 1
    End Sub

    ''' <summary>
    ''' Adds a skill with the first free numbered default name, trying numbers 1 to 100 with
    ''' FindItemByText. If all 100 names are taken, the loop ends with i = 101 and nothing is added
    ''' and no undo point is set.
    ''' </summary>
    Friend Sub AddSkill()
        Dim SheetProfile As QDAPI.UserProfile.Profile = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False)
        If Not SheetProfile.Editable Then Return
        If estimate.UserPath <> "" AndAlso estimate.Transparency Then Return
        Dim SelectSkillItem As SkillItem = Nothing
        Dim TextNewSkill As String = ""
        Dim i As Integer
        Dim NewSkillItem As SkillItem
        For i = 1 To 100
            TextNewSkill = String.Format(My.Resources.Resources.NewSkill, i)
            NewSkillItem = Gantt1.Skills.FindItemByText(TextNewSkill)
            If NewSkillItem Is Nothing Then Exit For
        Next
        If i > 100 Then Return
        UndoText = My.Resources.Resources.UndoAddSkill
        Gantt1.HistorySetUndoPoint()

        SelectSkillItem = New SkillItem(TextNewSkill)
        Gantt1.Skills.Add(SelectSkillItem)
        UndoText = ""

        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        If WhereAmI <> "PSK" Then Return
        Dim ws = frmestimate.wbViewResources.ActiveWorksheet
        ' As in AddResource, the new skill lands at row Count, just below the existing rows.
        Dim lRow As Integer = Gantt1.Skills.Count
        ws.Cells(lRow, 0).Value = SelectSkillItem.Text
        ws.Cells(lRow, 1).Value = SelectSkillItem.Description
        ws.Cells(lRow, 5).Value = SelectSkillItem.Key
        frmestimate.wbViewResources.DisplayReference = ws.Cells(0, 0, lRow, 1).Address
        ws.Cells(lRow, 0).Select()
        LastRow += 1
    End Sub

    Private Sub RemoveMultipleSkills(ResourceItem As ResourceItem)
    End Sub

    ''' <summary>
    ''' Opens the resource dialog for the single selected data row (header and multi-row selections
    ''' do nothing), then refills the resource list and reselects the edited item by its key.
    ''' </summary>
    Friend Sub EditResource()
        Dim ws As IWorksheet = DirectCast(frmestimate.wbViewResources.ActiveSheet, IWorksheet)

        'detect multirow selection
        If frmestimate.wbViewResources.RangeSelection.RowCount <> 1 Then Return
        If frmestimate.wbViewResources.RangeSelection.Row <= 0 Then Return
        Dim taskitem As ResourceItem
        taskitem = Gantt1.Resources.FindItemByKey(ws.Cells(frmestimate.wbViewResources.RangeSelection.Row, 5).Text)
        If taskitem Is Nothing Then Return
        UndoText = String.Format(My.Resources.Resources.UndoEditResource, taskitem.Text)
        Dim edit_res As New ResourceEditDialog
        edit_res.Edit(Gantt1, taskitem)

        CustomizeItem(edit_res)
        edit_res.ShowDialog(frmestimate)
        edit_res.Dispose()
        UndoText = ""
        RemoveMultipleSkills(taskitem)
        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        If WhereAmI = "PR" Then FillResources(taskitem)
    End Sub


    ''' <summary>
    ''' Deletes the resources in a single selected area after one undo point. If every selected row
    ''' matched a resource, the sheet rows are removed in place and LastRow shrinks by the row
    ''' count. A header row or a row without a matching key forces a full refill instead.
    ''' </summary>
    Friend Sub DeleteResource()
        If frmestimate.wbViewResources.RangeSelection.AreaCount <> 1 Then Return
        UndoText = My.Resources.Resources.UndoDeleteResources
        Gantt1.HistorySetUndoPoint()
        Dim allRowSelect As Boolean = True
        ' Each row's key is read from column 5; keys are read one row at a time while removing, so
        ' the model removal does not affect the later rows read.
        For Each Row As IRange In frmestimate.wbViewResources.RangeSelection.EntireRow
            If Row.Row = 0 Then
                allRowSelect = False
                Continue For
            End If
            Dim retrowIndex As ResourceItem = Gantt1.Resources.FindItemByKey(Row.Cells(0, 5).Text)
            If retrowIndex IsNot Nothing Then
                Gantt1.Resources.Remove(retrowIndex)
            Else
                allRowSelect = False
            End If
        Next
        UndoText = ""
        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        If WhereAmI = "PR" Then
            ''SI toutes lignes supprimées alors simple MAJ de l'affichage
            If allRowSelect Then
                frmestimate.wbViewResources.DisplayReference = ""
                LastRow -= frmestimate.wbViewResources.RangeSelection.RowCount
                With frmestimate.wbViewResources.ActiveWorksheet
                    .Unprotect("")
                    frmestimate.wbViewResources.RangeSelection.EntireRow.Delete()
                    .Protect("")
                    frmestimate.wbViewResources.DisplayReference = .Cells(0, 0, LastRow - 1, 4).Address
                End With
            Else
                FillResources()
            End If
        End If
        ' Tasks are recalculated and moved whenever the area check passes, whichever view is
        ' shown.
        frmestimate.Gantt1.RecalculateTasks()
        frmestimate.Gantt1.AutoMoveItems()
    End Sub

    ''' <summary>
    ''' Same flow as DeleteResource for skills, with a refill through FillSkills when any selected
    ''' row was the header or had no matching skill key.
    ''' </summary>
    Friend Sub DeleteSkill()
        If frmestimate.wbViewResources.RangeSelection.AreaCount <> 1 Then Return
        UndoText = My.Resources.Resources.UndoDeleteSkills
        Gantt1.HistorySetUndoPoint()
        Dim allRowSelect As Boolean = True
        For Each Row As IRange In frmestimate.wbViewResources.RangeSelection.EntireRow
            If Row.Row = 0 Then
                allRowSelect = False
                Continue For
            End If
            Dim retrowIndex As SkillItem = Gantt1.Skills.FindItemByKey(Row.Cells(0, 5).Text)
            If retrowIndex IsNot Nothing Then
                Gantt1.Skills.Remove(retrowIndex)
            Else
                allRowSelect = False
            End If
        Next
        UndoText = ""
        Dim WhereAmI As String = frmestimate.WhereAmI(False, False)
        If WhereAmI = "PSK" Then
            ''SI toutes lignes supprimées alors simple MAJ de l'affichage
            If allRowSelect Then
                frmestimate.wbViewResources.DisplayReference = ""
                LastRow -= frmestimate.wbViewResources.RangeSelection.RowCount
                With frmestimate.wbViewResources.ActiveWorksheet
                    .Unprotect("")
                    frmestimate.wbViewResources.RangeSelection.EntireRow.Delete()
                    .Protect("")
                    ' Skills show only columns 0 and 1, so the display range ends at column 1.
                    frmestimate.wbViewResources.DisplayReference = .Cells(0, 0, LastRow - 1, 1).Address
                End With
            Else
                FillSkills()
            End If
        End If
        frmestimate.Gantt1.RecalculateTasks()
        frmestimate.Gantt1.AutoMoveItems()
    End Sub

    ''' <summary>
    ''' Pairs a task text with a flag telling whether that task is a hammock task.
    ''' </summary>
    Structure ObjForHammockTaks
        Friend TextOfTask As String
        Friend IsHammock As Boolean
    End Structure

End Class

End Namespace
