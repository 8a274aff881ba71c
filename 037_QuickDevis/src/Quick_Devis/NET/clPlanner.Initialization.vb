' Builds and wires the planner view of an estimate. Initialize takes the Gantt control from the
' estimate and docks it in frmestimate.Panel7. It restores grid column order and visibility from
' stored strings, fills the Owner and TaskType pick lists, attaches the event handlers once and
' registers the planner for printing. MustInitialize detaches the handlers and forces a rebuild,
' Dispose only detaches them, and the HandlersAdded flag keeps the two lists of handlers in step.
' Page settings round-trip through the "Planner_PageSettings" information entry, and UnInitialize
' clears the data and the print entry.
Imports LorsaTro.Common
Imports QDAPI
Imports System.ComponentModel
Imports SpreadsheetGear
Imports System.Reflection
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports Ixdaza.Gantt
Imports Ixdaza.Gantt.Dialogs.EditControls
Imports Elegant.Ui.QDV
Imports Elegant.Ui
Imports WBRIVI

Namespace Quick_Devis.NET
	Partial Public Class clPlanner





		''' <summary>
		''' Acts only when already initialized: it detaches the handlers first, because the forced
		''' Initialize attaches them only while HandlersAdded is False, so without this step events
		''' would not be re-wired. It then restores the z-order for the location WhereAmI returns.
		''' </summary>
		Friend Sub MustInitialize()
			If Me.Initialized Then
				'we will disconnect handlers and reconnect them if initialize is called again
				RemoveHandlers()
				Initialize(True)
				Dim Loc As String = frmestimate.WhereAmI(True, False)
				' "P1" and "PRC" raise both the chart and the grid, "P2" raises the grid and
				' selects wbViewGantt, and any other value leaves the z-order unchanged.
				If Loc = "P1" OrElse Loc = "PRC" Then
					Gantt1.BringToFront()
					GanttDataGrid1.BringToFront()
				ElseIf Loc = "P2" Then
					GanttDataGrid1.BringToFront()
					frmestimate.wbViewGantt.SelectAndBringToFront()
				End If
			End If
		End Sub

		''' <summary>
		''' Must list exactly the handlers added in Initialize. A handler missing here stays
		''' attached and its event is handled twice after the next Initialize. When HandlersAdded is
		''' already False, the call does nothing.
		''' </summary>
		Private Sub RemoveHandlers()
			If Me.HandlersAdded Then
				RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
				RemoveHandler Gantt1.ItemClick, AddressOf Gantt1_ItemClick
				RemoveHandler Gantt1.ItemDoubleClick, AddressOf Gantt1_ItemDoubleClick
				RemoveHandler Gantt1.MovingItem, AddressOf Gantt1_MovingItem
				RemoveHandler Gantt1.ItemsMoved, AddressOf Gantt1_ItemsMoved
				RemoveHandler Gantt1.ItemsResized, AddressOf Gantt1_ItemsResized
				RemoveHandler Gantt1.ItemHover, AddressOf Gantt1_ItemHover
				RemoveHandler Gantt1.HistoryChanged, AddressOf Gantt1_HistoryChanged
				RemoveHandler Gantt1.SelectionChanged, AddressOf Gantt1_SelectionChanged
				RemoveHandler Gantt1.UndoRedoCalled, AddressOf Gantt1_UndoRedoCalled
				RemoveHandler Gantt1.BeforeAdd, AddressOf Gantt1_BeforeAdd
				RemoveHandler Gantt1.BeforeAutoArrangeRows, AddressOf Gantt1_BeforeAutoArrangeRows
				RemoveHandler Gantt1.BeforeAutoMoveItems, AddressOf Gantt1_BeforeAutoMoveItems
				RemoveHandler Gantt1.BeforeDelete, AddressOf Gantt1_BeforeDelete
				RemoveHandler Gantt1.BeforeMovingItems, AddressOf Gantt1_BeforeMovingItems
				RemoveHandler Gantt1.BeforeResizingItems, AddressOf Gantt1_BeforeResizingItems
				RemoveHandler Gantt1.AfterAdd, AddressOf Gantt1_AfterAdd
				RemoveHandler Gantt1.AfterAutoArrangeRows, AddressOf Gantt1_AfterAutoArrangeRows
				RemoveHandler Gantt1.AfterAutoMoveItems, AddressOf Gantt1_AfterAutoMoveItems
				RemoveHandler Gantt1.AfterDelete, AddressOf Gantt1_AfterDelete
				RemoveHandler Gantt1.GotFocus, AddressOf Gantt_GotFocus
				RemoveHandler Gantt1.LostFocus, AddressOf Gantt_LostFocus
				RemoveHandler Gantt1.BeforeAddItem2Group, AddressOf Gantt_BeforeAddItem2Group
				RemoveHandler Gantt1.BeforeRemoveItemFromGroup, AddressOf Gantt_BeforeRemoveItemFromGroup
				RemoveHandler Gantt1.AfterItemCollapseExpand, AddressOf Gantt1_AfterItemCollapseExpand
				RemoveHandler GanttDataGrid1.ItemUpdated, AddressOf GanttDataGrid1_ItemUpdated
				RemoveHandler GanttDataGrid1.SelectedRowIndexChanged, AddressOf GanttDataGrid1_SelectedRowIndexChanged
				RemoveHandler GanttDataGrid1.GotFocus, AddressOf Gantt_GotFocus
				RemoveHandler GanttDataGrid1.LostFocus, AddressOf Gantt_LostFocus
				RemoveHandler GanttDataGrid1.BeforeEdit, AddressOf GanttDataGrid1_BeforeEdit
				RemoveHandler GanttDataGrid1.IsEditingChanged, AddressOf GanttDataGrid1_IsEditingChanged
				RemoveHandler GanttDataGrid1.UpdatingItem, AddressOf GanttDataGrid1_UpdatingItem
				' Clearing the flag lets the next Initialize attach every handler again.
				Me.HandlersAdded = False
			End If
		End Sub


		''' <summary>
		''' Only detaches handlers; the Gantt data and the print entry are left as they are, unlike
		''' UnInitialize.
		''' </summary>
		Friend Sub Dispose()
			RemoveHandlers()
		End Sub

		''' <summary>
		''' Runs when not yet initialized or when forced. DontGiveFocus skips both focusing the
		''' chart and AdaptRibbon.
		''' </summary>
		Friend Sub Initialize(Optional ByVal forced As Boolean = False, Optional ByVal DontGiveFocus As Boolean = False)
			If Me.Initialized = False Or forced Then
				Gantt1 = estimate.Gantt1
				frmestimate.Gantt1 = Gantt1

				' Drops any Gantt already in Panel7 so that only the control added below is docked
				' there.
				For Each co As System.Windows.Forms.Control In frmestimate.Panel7.Controls
					If TypeOf co Is Gantt Then
						frmestimate.Panel7.Controls.Remove(co)
					End If
				Next

				Dim resources1 As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEstimate))
				Dim rbc As ResourceItemComparerByName = New ResourceItemComparerByName
				Me.Gantt1.BackColor = System.Drawing.SystemColors.Window
				Me.Gantt1.ContextMenuStrip = frmestimate.CreateNewContextMenuGantt()
				resources1.ApplyResources(Me.Gantt1, "Gantt1")
				Me.Gantt1.Name = "Gantt1"
				Me.Gantt1.PercentBarDeflate = New System.Drawing.Size(0, 8)
				Me.Gantt1.ResourceViewItemComparer = rbc
				Me.Gantt1.Dock = DockStyle.Fill
				frmestimate.Panel7.Controls.Add(Me.Gantt1)
				GanttDataGrid1.GanttControl = Gantt1

				If estimate IsNot Nothing AndAlso estimate.GanttFeature <> QDAPI.Estimate.EGantt.None Then
					Try
						Dim ColumnOrder As String = estimate.GetInformationText("GanttGridConfig", False) 'this was already loaded in clEstimate, just read from memory
						' The stored text alternates column name and flag. For example,
						' "Name|x|Duration||Start|x" gives Name position 1 visible, Duration
						' position 2 hidden and Start position 3 visible. Position advances even
						' for unknown names, and a trailing odd element is ignored by the Count -
						' 2 bound.
						Dim listOfColumns() As String = ColumnOrder.Split(New Char() {"|"c})
						Dim position As Integer = 1
						For i As Integer = 0 To listOfColumns.Count - 2 Step 2
							If GanttDataGrid1.TaskColumns.ContainsKey(listOfColumns(i)) Then
								GanttDataGrid1.TaskColumns(listOfColumns(i)).Position = position
								GanttDataGrid1.TaskColumns(listOfColumns(i)).Visible = (listOfColumns(i + 1) = "x")
							End If
							position += 1
						Next
					Catch ex As Exception
						' Any failure while reading or applying the task layout falls back to
						' showing StartTime and EndTime when #DisplayTimesInPlanner# is non-zero.
						' Errors in that fallback are ignored as well.
						Try
							If estimate.GetInformationValue("#DisplayTimesInPlanner#", False) <> 0 Then
								If GanttDataGrid1.TaskColumns.ContainsKey("StartTime") Then GanttDataGrid1.TaskColumns("StartTime").Visible = True
								If GanttDataGrid1.TaskColumns.ContainsKey("EndTime") Then GanttDataGrid1.TaskColumns("EndTime").Visible = True
							End If
						Catch ex1 As Exception
						End Try
					End Try
				End If
				If estimate IsNot Nothing AndAlso estimate.GanttFeature <> QDAPI.Estimate.EGantt.None Then
					Try
						Dim ColumnOrder As String = estimate.GetInformationText("GanttGridConfigResources", False) 'this was already loaded in clEstimate, just read from memory
						' Same name|flag format for the resource columns. On failure, the resource
						' columns keep whatever settings they already had.
						Dim listOfColumns() As String = ColumnOrder.Split(New Char() {"|"c})
						Dim position As Integer = 1
						For i As Integer = 0 To listOfColumns.Count - 2 Step 2
							If GanttDataGrid1.ResourceColumns.ContainsKey(listOfColumns(i)) Then
								GanttDataGrid1.ResourceColumns(listOfColumns(i)).Position = position
								GanttDataGrid1.ResourceColumns(listOfColumns(i)).Visible = (listOfColumns(i + 1) = "x")
							End If
							position += 1
						Next
					Catch ex As Exception
					End Try
				End If
				' The WBS display option decides both the layout logic flag and
				' PlannerIsShownAsAWBS. The Behavior property read further down can still set WBS
				' mode afterwards.
				If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.WBS_is_displayed) Then
					Gantt1.LayoutLogic = New MyLayoutLogic(Gantt1, frmestimate.MatchingEstimate, True)
					Me.PlannerIsShownAsAWBS = True
				Else
					Gantt1.LayoutLogic = New MyLayoutLogic(Gantt1, frmestimate.MatchingEstimate, False)
					Me.PlannerIsShownAsAWBS = False
				End If
				' Stays False until the handlers are wired. AddPrintable checks this flag, so it
				' must run after the flag is set to True.
				Me.Initialized = False

				' The estimate field is replaced here, after Gantt1 and the column layout were
				' taken from its earlier value.
				Me.estimate = frmestimate.MatchingEstimate
				Me.clUndo = frmestimate.clUndo

				Gantt1.ShowIcons = False
				Gantt1.SelectionMode = KS.Gantt.Gantt.SelectionModes.FullRow
				' Editing follows the profile's Editable setting, while adding and deleting items
				' both follow RowsAllowed.
				Gantt1.AllowEdit = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable
				Gantt1.AllowItemAddNew = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
				Gantt1.AllowItemDelete = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
				GanttDataGrid1.AllowEdit = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable

				' Both lists are cleared before refilling, so repeated initialization does not
				' duplicate entries.
				GanttDataGrid1.TaskColumns("Owner").ValueList.Clear()
				GanttDataGrid1.ResourceColumns("Owner").ValueList.Clear()

				Dim UserNames As List(Of String) = estimate.GetUserNames()
				Dim ValueList As New List(Of ValueListItem)
				' A blank owner choice is offered unless Transparency is on and UserPath is
				' non-empty.
				If (estimate.Transparency = False OrElse estimate.UserPath = "") Then
					ValueList.Add(New KS.Gantt.ValueListItem(""))
				End If
				For Each username As String In UserNames
					ValueList.Add(New KS.Gantt.ValueListItem(username))
				Next

				GanttDataGrid1.TaskColumns("Owner").ValueList.AddRange(ValueList.ToArray)
				GanttDataGrid1.ResourceColumns("Owner").ValueList.AddRange(ValueList.ToArray)

				'TASK TYPE
				GanttDataGrid1.TaskColumns("TaskType").ValueList.Clear()
				GanttDataGrid1.ResourceColumns("TaskType").ValueList.Clear()
				Dim ValueListType As New List(Of ValueListItem)
				' Static and fixed-duration are always offered. Fixed work and fixed units need at
				' least the QDV40Ultimate license level, and hammock needs the flag recorded at
				' load.
				ValueListType.Add(New KS.Gantt.ValueListItem(My.Resources.Resources.Static_Task))
				ValueListType.Add(New KS.Gantt.ValueListItem(My.Resources.Resources.Fixed_Duration))
				If estimate.MyAPI.Mainform.Version >= LorsaTro.Common.LicenseVersion.QDV7Versions.QDV40Ultimate Then
					ValueListType.Add(New KS.Gantt.ValueListItem(My.Resources.Resources.Fixed_Work))
					ValueListType.Add(New KS.Gantt.ValueListItem(My.Resources.Resources.Fixed_Units))
				End If
				If estimate.EditingOptions.GetFlag(clEditingOptions.FL.HammockModeWasAllowedWhenEstimateWasLoaded) Then
					ValueListType.Add(New KS.Gantt.ValueListItem(My.Resources.Resources.Hammock_Task))
				End If
				GanttDataGrid1.TaskColumns("TaskType").ValueList.AddRange(ValueListType.ToArray)
				GanttDataGrid1.ResourceColumns("TaskType").ValueList.AddRange(ValueListType.ToArray)
				If DontGiveFocus = False Then Gantt1.Focus()
				' Handlers are attached only once per HandlersAdded cycle, whatever the value of
				' forced.
				If Me.HandlersAdded = False Then
					AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
					AddHandler Gantt1.ItemClick, AddressOf Gantt1_ItemClick
					AddHandler Gantt1.ItemDoubleClick, AddressOf Gantt1_ItemDoubleClick
					AddHandler Gantt1.MovingItem, AddressOf Gantt1_MovingItem
					AddHandler Gantt1.ItemsMoved, AddressOf Gantt1_ItemsMoved
					AddHandler Gantt1.ItemsResized, AddressOf Gantt1_ItemsResized
					AddHandler Gantt1.ItemHover, AddressOf Gantt1_ItemHover
					AddHandler Gantt1.HistoryChanged, AddressOf Gantt1_HistoryChanged
					AddHandler Gantt1.SelectionChanged, AddressOf Gantt1_SelectionChanged
					AddHandler Gantt1.UndoRedoCalled, AddressOf Gantt1_UndoRedoCalled
					AddHandler Gantt1.BeforeAdd, AddressOf Gantt1_BeforeAdd
					AddHandler Gantt1.BeforeAutoArrangeRows, AddressOf Gantt1_BeforeAutoArrangeRows
					AddHandler Gantt1.BeforeAutoMoveItems, AddressOf Gantt1_BeforeAutoMoveItems
					AddHandler Gantt1.BeforeDelete, AddressOf Gantt1_BeforeDelete
					AddHandler Gantt1.BeforeMovingItems, AddressOf Gantt1_BeforeMovingItems
					AddHandler Gantt1.BeforeResizingItems, AddressOf Gantt1_BeforeResizingItems
					AddHandler Gantt1.AfterAdd, AddressOf Gantt1_AfterAdd
					AddHandler Gantt1.AfterAutoArrangeRows, AddressOf Gantt1_AfterAutoArrangeRows
					AddHandler Gantt1.AfterAutoMoveItems, AddressOf Gantt1_AfterAutoMoveItems
					AddHandler Gantt1.AfterDelete, AddressOf Gantt1_AfterDelete
					AddHandler Gantt1.GotFocus, AddressOf Gantt_GotFocus
					AddHandler Gantt1.LostFocus, AddressOf Gantt_LostFocus
					AddHandler Gantt1.BeforeAddItem2Group, AddressOf Gantt_BeforeAddItem2Group
					AddHandler Gantt1.BeforeRemoveItemFromGroup, AddressOf Gantt_BeforeRemoveItemFromGroup
					AddHandler Gantt1.AfterItemCollapseExpand, AddressOf Gantt1_AfterItemCollapseExpand
					AddHandler GanttDataGrid1.ItemUpdated, AddressOf GanttDataGrid1_ItemUpdated
					AddHandler GanttDataGrid1.SelectedRowIndexChanged, AddressOf GanttDataGrid1_SelectedRowIndexChanged
					AddHandler GanttDataGrid1.GotFocus, AddressOf Gantt_GotFocus
					AddHandler GanttDataGrid1.LostFocus, AddressOf Gantt_LostFocus
					AddHandler GanttDataGrid1.BeforeEdit, AddressOf GanttDataGrid1_BeforeEdit
					AddHandler GanttDataGrid1.IsEditingChanged, AddressOf GanttDataGrid1_IsEditingChanged
					AddHandler GanttDataGrid1.UpdatingItem, AddressOf GanttDataGrid1_UpdatingItem
					Me.HandlersAdded = True
				End If

				' AutoMoveItems runs before ResetModified, so the arrangement made during loading
				' is not reported as a user change.
				Me.Initialized = True
				AddPrintable()
				SetPlannerBehavior() 'ret all events
				Gantt1.AutoMoveItems()
				Gantt1.ResetModified()

				' A stored "WBS" Behavior forces WBS mode and renumbers the tasks even when the
				' display option was off.
				Dim o As Object = Gantt1.Project.GetProperty("Behavior")
				If Not IsNothing(o) AndAlso CStr(o) = "WBS" Then
					estimate.CheckAndRenumberGanttTasks()
					Me.PlannerIsShownAsAWBS = True
				End If

				' Passing Nothing skips renaming and only clears owners who are no longer users.
				UpdateOwners(Nothing)

				If DontGiveFocus = False Then
					AdaptRibbon()
				End If
			End If
		End Sub

		''' <summary>
		''' renamedOwners maps old names to new ones and may be Nothing. Every task and every group
		''' is visited.
		''' </summary>
		Friend Sub UpdateOwners(renamedOwners As IDictionary(Of String, String))
			'if an owner was deleted or renamed, identify here which tasks are concerned and update the corresponding owner
			Dim currentUsers As List(Of String) = estimate.GetUserNames
			For Each ganttItem As TaskItem In Gantt1.Tasks
				UpdateItemOwner(ganttItem, renamedOwners, currentUsers)
			Next
			For Each ganttItem As GroupItem In Gantt1.Groups
				UpdateItemOwner(ganttItem, renamedOwners, currentUsers)
			Next
		End Sub

		''' <summary>
		''' An empty owner is left alone. If renamedOwners contains "OldA" -&gt; "NewA" and the
		''' owner is "olda", the owner becomes "NewA" and the method returns without the
		''' deleted-user check. Both comparisons ignore case under the current culture.
		''' </summary>
		Private Sub UpdateItemOwner(ganttItem As GanttItem, renamedOwners As IDictionary(Of String, String), currentUsers As List(Of String))
			Dim Owner As String = CStr(ganttItem.GetProperty("Owner"))
			If Not String.IsNullOrEmpty(Owner) Then
				'update name of renamed owners
				If renamedOwners IsNot Nothing Then
					For Each OldName As String In renamedOwners.Keys
						If Owner.Equals(OldName, StringComparison.CurrentCultureIgnoreCase) Then
							ganttItem.SetProperty("Owner", renamedOwners(OldName))
							Return
						End If
					Next
				End If
				'wipe out deleted owners
				If currentUsers.Contains(Owner, StringComparer.CurrentCultureIgnoreCase) = False Then
					ganttItem.SetProperty("Owner", "")
				End If
			End If
		End Sub

		''' <summary>
		''' Does nothing before initialization. Removing the "Planner" entry before adding it keeps
		''' a single print entry across repeated calls, and the store and read methods are passed as
		''' callbacks.
		''' </summary>
		Friend Sub AddPrintable()
			If Me.Initialized Then
				If Mainform IsNot Nothing Then
					Dim doc As SpreadsheetGear.IWorksheet = Nothing
					Mainform.RemovePrintObject(My.Resources.Resources.Planner, doc)
					Mainform.AddPrintGanttObject(My.Resources.Resources.Planner, estimate, Gantt1, AddressOf Me.StorePageSettings, AddressOf GetPageSettings)
				End If
			End If
		End Sub

		Friend Sub StorePageSettings(ByVal worksheet As SpreadsheetGear.IWorksheet, ByVal PageSettings As Elegant.Ui.QDV.OurPageSettings)
			' Settings are saved only when the user profile's PageSettings option is on; otherwise
			' changes are not stored.
			If estimate.UserProfile.PageSettings Then
				'check that the user wants to store the settings
				Dim s As String = PageSettings.Serialize()
				estimate.SetInformation("Planner_PageSettings", 0R, s, True, True)
			End If
		End Sub

		''' <summary>
		''' A read error counts as no stored text. Defaults are landscape, fit to pages with one
		''' page wide and tall set to 0, with the header and footers, and are saved right away so
		''' the next call deserializes them.
		''' </summary>
		Friend Function GetPageSettings() As Elegant.Ui.QDV.OurPageSettings
			Dim PageSettings As Elegant.Ui.QDV.OurPageSettings
			Dim s As String = ""
			Try
				s = estimate.GetInformationText("Planner_PageSettings", True)
			Catch ex As Exception
			End Try
			If s <> "" Then
				PageSettings = Elegant.Ui.QDV.OurPageSettings.Deserialize(s)
			Else
				PageSettings = New Elegant.Ui.QDV.OurPageSettings
				PageSettings.Landscape = True
				PageSettings.FitToPages = True
				PageSettings.FitToPagesWide = 1
				PageSettings.FitToPagesTall = 0
				PageSettings.CenterHeader = My.Resources.Resources.Print_MinutesTask
				PageSettings.LeftFooter = LeftFooter
				PageSettings.CenterFooter = CenterFooter
				PageSettings.RightFooter = Rightfooter
				s = PageSettings.Serialize()
				estimate.SetInformation("Planner_PageSettings", 0R, s, True, True)
			End If
			Return PageSettings
		End Function

		''' <summary>
		''' Clears the chart and the print entry and marks the planner uninitialized. Handlers stay
		''' attached, so a later Initialize will not add them a second time.
		''' </summary>
		Friend Sub UnInitialize()
			Gantt1.ClearData()
			Me.Initialized = False
			If Mainform IsNot Nothing Then
				Mainform.RemovePrintObject(My.Resources.Resources.Planner, Nothing)
			End If
		End Sub

	End Class

End Namespace
