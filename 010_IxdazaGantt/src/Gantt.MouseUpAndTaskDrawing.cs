/*
 * Finishes the chart's mouse gestures when the button is released (bar resize, bar drag and drop,
 * rubber-band selection) and lays out and paints task bars, milestones, relations and item text.
 * OnMouseUp reads the state left by earlier mouse handling (gesture flags, BarMovingItem, saved
 * start dates and row indices). It applies group membership, dependency or resource changes,
 * recalculates the selected tasks inside a SuspendItemLayout/ResumeItemLayout pair and raises
 * change events. Painting runs in two passes: the CalcBounds methods store each item's Bounds and
 * grow m_BarAreaHeight, and DrawTask later reads those stored Bounds, so bounds must be computed
 * before drawing. GetX turns dates into pixel offsets from m_StartDate.
 */
using System;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;

namespace Ixdaza.Gantt
{
	public sealed partial class Gantt : System.Windows.Forms.Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
	{
		/// <summary>
		/// Resets the shared drag state first, then checks the resize, move and rectangle-selection
		/// blocks one after another; each block clears its own flag, so only a gesture that was
		/// active does any work.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);

			//stop moving or resizing
			bMouseMooving = false;
			bSetHistoryOnFirstMoveResizeFlag = false;
			this.Cursor = Cursors.Default;
			// Disabling tmrMove stops its Tick events once the gesture has ended.
			tmrMove.Enabled = false;

			//bar resize:
			if(bBarSizing)
			{
				//stop resize
				bBarSizing = false;
				// An empty clip rectangle releases the cursor confinement, so the pointer can
				// leave the area again.
				Cursor.Clip = Rectangle.Empty;
				// Layout stays suspended while every selected TaskItem is recalculated; selected
				// groups are skipped. ResumeItemLayout below closes the pair, and no return comes
				// in between.
				SuspendItemLayout();
				foreach (GanttItem item in m_SelectedItems)
				{
					if (item.ItemType == GanttItemType.TaskItem)
					{
						((TaskItem)item).Recalculate(false, GanttItem.TaskShiftModes.fromLeft);
					}
				}
				this.AutoMoveItemsUpdate();
				CalcParams();
				ResumeItemLayout();
				// If the resized item lies wholly outside the visible date range, the view scrolls
				// to the item; otherwise only its row is scrolled into view. Example: with a range
				// of Jan 1 to Jan 31, an item from Feb 3 to Feb 10 has StartDate > m_EndDate and
				// takes the first branch.
				if(this.BarSizingItem != null)
				{
					if((this.BarSizingItem.StartDate > this.m_EndDate) || (this.BarSizingItem.EndDate < this.m_StartDate))
					{
						this.EnsureItemVisible(this.BarSizingItem);
					}
					else
					{
						this.EnsureRowindexVisible(this.BarSizingItem.RowIndex);
					}
				}
				BarSizingItem = null;
				bBarSizingLeft = false;
				BarSizingDates.Clear();
				BarSizingDates = null;
				Invalidate();
				if(ItemsResized != null)
				{
					ItemsResized(this, EventArgs.Empty);
				}
				RaiseItemsChanged();
			}

			if(bBarMoving)
			{
				bBarMoving = false;
				Cursor.Clip = Rectangle.Empty;
				//stop moving
				bool updatehistoryafterwards = !bMouseDownFlag;
				if(updatehistoryafterwards)
				{
					SuspendItemLayout();
					GanttItem TargetItem = null;
					// Hit-tests a 1x1 rectangle at the pointer. Tasks are checked before groups,
					// the first hit wins, and the dragged item itself is excluded.
					Rectangle mousepointerrect = new Rectangle(e.X, e.Y, 1, 1);
					bool addtogroup, isvalid;
					//drop the bar onto a task/milestone item?
					foreach (TaskItem item in m_Tasks)
					{
						if(item != BarMovingItem && item.Bounds.IntersectsWith(mousepointerrect) )
						{
							TargetItem = item;
							break;
						}
					}
					//drop the bar onto a group item?
					if(TargetItem == null)
					{
						foreach (GroupItem item in this.m_Groups)
						{
							if(item != BarMovingItem && item.Bounds.IntersectsWith(mousepointerrect) )
							{
								TargetItem = item;
								break;
							}
						}
					}
					// addtogroup becomes true once a drop onto a group (task plan only) or onto a
					// task (dependencies allowed) has been handled; that later restores the items'
					// original positions.
					addtogroup = false;
					isvalid = true;
					if( TargetItem != null)
					{
						switch(TargetItem.ItemType)
						{
							case GanttItemType.GroupItem:
								// Dropping onto a group toggles membership: an existing child is
								// removed and any other item is added. Each Before handler can
								// veto a step through Cancel, and the matching After handler is
								// raised only when the step was done.
								if(this.DiagramType == DiagramTypes.TaskPlan) //no drag & drop / remove inside resource plan as unit are updated via the Tasks[].Resources.Unit property
								{
									//bar(s) added to group -> check if task is already part of group! if yes, remove task from group
									if(BarMovingItem.ItemType == GanttItemType.GroupItem)
									{
										//there is no multi-selection for groups implemented
										isvalid = true;
										if(((GroupItem)TargetItem).ContainsChild(BarMovingItem)) //check first as it is the faster method
										{
											if(BeforeRemoveItemFromGroup != null)
											{
												GanttItemTargetCancelEventArgs e2 = null;
												e2 = new GanttItemTargetCancelEventArgs(BarMovingItem, TargetItem);
												BeforeRemoveItemFromGroup(this, e2);
												isvalid = !e2.Cancel;
											}
											if(isvalid)
											{
												((GroupItem)TargetItem).RemoveChild(BarMovingItem.Key);
												if(AfterRemoveItemFromGroup != null)
												{
													AfterRemoveItemFromGroup(this, new GanttItemTargetCancelEventArgs(BarMovingItem, TargetItem));
												}
											}
										}
										else //add task to group
										{
											isvalid = true;
											if(BeforeAddItem2Group != null)
											{
												GanttItemTargetCancelEventArgs e2 = null;
												e2 = new GanttItemTargetCancelEventArgs(BarMovingItem, TargetItem);
												BeforeAddItem2Group(this, e2);
												isvalid = !e2.Cancel;
											}
											if(isvalid)
											{
												((GroupItem)TargetItem).AddChild(BarMovingItem);
												if(AfterAddItem2Group != null)
												{
													AfterAddItem2Group(this, new GanttItemTargetCancelEventArgs(BarMovingItem, TargetItem));
												}
											}
										}
									}
									else //multi-select -> selected tasks can only be moved to a group if all there are not part of the target group!
									{
										foreach (GanttItem item in m_SelectedItems)
										{
											// isvalid is reset for each item, so a veto on one
											// item does not stop the others.
											isvalid = true;
											if(((GroupItem)TargetItem).ContainsChild(item)) //at least parent - child relationship exists?
											{
												if(BeforeRemoveItemFromGroup != null)
												{
													GanttItemTargetCancelEventArgs e2 = null;
													e2 = new GanttItemTargetCancelEventArgs(item, TargetItem);
													BeforeRemoveItemFromGroup(this, e2);
													isvalid = !e2.Cancel;
												}
												if(isvalid)
												{
													((GroupItem)TargetItem).RemoveChild(item.Key);
													if(AfterRemoveItemFromGroup != null)
													{
														AfterRemoveItemFromGroup(this, new GanttItemTargetCancelEventArgs(item, TargetItem));
													}
												}
											}
											else //add task to group
											{
												if(BeforeAddItem2Group != null)
												{
													GanttItemTargetCancelEventArgs e2 = null;
													e2 = new GanttItemTargetCancelEventArgs(item, TargetItem);
													BeforeAddItem2Group(this, e2);
													isvalid = !e2.Cancel;
												}
												if(isvalid)
												{
													((GroupItem)TargetItem).AddChild(item);
													if(AfterAddItem2Group != null)
													{
														AfterAddItem2Group(this, new GanttItemTargetCancelEventArgs(item, TargetItem));
													}
												}
											}
										}
									}
									addtogroup = true;
								}
								break;

							case GanttItemType.TaskItem:
								// Dropping onto a task toggles, for each selected task, its
								// dependency on the target: an existing one is removed and a
								// missing one is added. Selected non-task items are ignored.
								if(this.AllowDependencies)
								{
									foreach (GanttItem item in m_SelectedItems)
									{
										isvalid = true;
										if (item.ItemType == GanttItemType.TaskItem)
										{
											// remove/add assignment of selected items to a target taskitem
											if(((TaskItem)item).Dependencies.ContainsTask((TaskItem)TargetItem))
											{
												if(BeforeRemoveDependency != null)
												{
													GanttItemTargetCancelEventArgs e2 = null;
													e2 = new GanttItemTargetCancelEventArgs(item, TargetItem);
													BeforeRemoveDependency(this, e2);
													isvalid = !e2.Cancel;
												}
												if(isvalid)
												{
													((TaskItem)item).Dependencies.RemoveTask((TaskItem)TargetItem);
													if(AfterRemoveDependency != null)
													{
														AfterRemoveDependency(this, new GanttItemTargetCancelEventArgs(item, TargetItem));
													}
												}
											}
											else
											{
												if(BeforeAddDependency != null)
												{
													GanttItemTargetCancelEventArgs e2 = null;
													e2 = new GanttItemTargetCancelEventArgs(item, TargetItem);
													BeforeAddDependency(this, e2);
													isvalid = !e2.Cancel;
												}
												if(isvalid)
												{
													((TaskItem)item).AddDependence((TaskItem)TargetItem);
													if(AfterAddDependency != null)
													{
														AfterAddDependency(this, new GanttItemTargetCancelEventArgs(item, TargetItem));
													}
												}
											}
										}
									}
									addtogroup = true;
								}
								break;
						}//switch
					}
					// After a group or dependency drop the items return to where the drag began.
					// Saved values are matched by position while m_SelectedItems is enumerated, so
					// the lists must be in the same order as that enumeration. Example: the first
					// selected item gets BarMovingStartDates[0] and BarMovingRowIndices[0].
					if(addtogroup)
					{
						int cnt = 0;
						foreach (GanttItem item in m_SelectedItems)
						{
							item.BeginEdit();
							item.StartDate = BarMovingStartDates[cnt];
							item.EndEdit(true);
							item.RowIndex = BarMovingRowIndices[cnt];
							cnt = cnt + 1;
						}
					}
					else
					{
						// In a resource plan, a plain drop reassigns each moved task to the
						// resource shown on its new row. Its resource list is cleared and replaced
						// by that one resource while its events are suspended.
						if(this.DiagramType == DiagramTypes.ResourcePlan)
						{
							//update resource unit to the moved task
							foreach (GanttItem item in m_SelectedItems)
							{
								if(item.ItemType == GanttItemType.TaskItem)
								{
									GanttItem resourceitem = this.ItemByRowIndex(item.RowIndex);
									if(resourceitem != null && resourceitem.ItemType == GanttItemType.ResourceItem)
									{
										if(resourceitem != null && resourceitem.ItemType == GanttItemType.ResourceItem)
										{
											((TaskItem)item).SuspendEvents();
											((TaskItem)item).Resources.Clear();
											((TaskItem)item).AddResource((ResourceItem)resourceitem);
											((TaskItem)item).ResumeEvents();
										}
									}
								}
							}
						}
					}

					//task resource may be deallocated - need to correct the task dates
					//because bar moved to / dependencies made to another task
					foreach (GanttItem item in m_SelectedItems)
					{
						// Every selected task is recalculated with its new group, dependency or
						// resource, whichever branch ran.
						if (item.ItemType == GanttItemType.TaskItem)
						{
							((TaskItem)item).Recalculate(true);
						}
					}

					this.AutoMoveItemsUpdate();
					CalcParams();
					ResumeItemLayout();
					// The vertical scrollbar is set up again after layout resumes, because moving
					// items can change the rows.
					this.SetupVScrollBar(false);
					if(this.BarMovingItem != null)
					{
						// Also scrolls to the item when it is collapsed away (not
						// IsVisibleExpanded), not only when it is outside the date range.
						if((this.BarMovingItem.StartDate > this.m_EndDate) || (this.BarMovingItem.EndDate < this.m_StartDate) || !(this.BarMovingItem.IsVisibleExpanded))
						{
							this.EnsureItemVisible(this.BarMovingItem);
						}
						else
						{
							this.EnsureRowindexVisible(this.BarMovingItem.RowIndex);
						}
					}
				}
				// Cleanup runs whether or not the drop was handled. ItemsMoved and ItemsChanged
				// are raised only when it was.
				BarMovingItem = null;
				BarMovingStartDates.Clear();
				BarMovingStartDates = null;
				BarMovingRowIndices.Clear();
				BarMovingRowIndices = null;			
				Invalidate();
				if(updatehistoryafterwards && ItemsMoved != null)
				{
					ItemsMoved(this, EventArgs.Empty);
				}
				if(updatehistoryafterwards)
				{
					RaiseItemsChanged();
				}
			}
		
			//selection
			if(bRectangleSelection)
			{
				// Clears the selection, then selects visible tasks and groups that lie wholly
				// inside the rubber band: the union equals selrect only when the item is
				// contained. Example: with selrect (10,10,100,50), a bar at (20,20,30,10) is
				// selected, while a bar at (90,20,30,10) reaches x=120, widens the union and is
				// not selected.
				SuspendItemLayout();
				SelectNone();
				Rectangle selrect = SelectionRectangle();
				foreach (TaskItem item in m_Tasks)
				{
					if(item.IsVisibleExpanded)
					{
						if(Rectangle.Union(item.Bounds, selrect) == selrect)
						{
							item.Selected = true;
						}
					}
				}
				foreach (GroupItem item in m_Groups)
				{
					if(item.IsVisibleExpanded)
					{
						if(Rectangle.Union(item.Bounds, selrect) == selrect)
						{
							item.Selected = true;
						}
					}
				}
				bRectangleSelection = false;
				RectangleSelectionP1 = Point.Empty; 
				RectangleSelectionP2 = Point.Empty;
				// m_LastSelectedItem is kept only for a single selection; DrawTask's path dimming
				// depends on it.
				if(this.m_SelectedItems.Count == 1)
				{
					this.m_LastSelectedItem = this.m_SelectedItems[0];
				}
				else
				{
					this.m_LastSelectedItem = null;
				}
				ResumeItemLayout();
			}
		}

		private void DrawResources(Graphics gfx, Rectangle Bounds)
		{
			// Resource bars get their bounds computed and are drawn in the same loop, unlike
			// tasks, which use two separate passes.
			foreach (TaskItem item in m_ResourceBars)
			{
				DrawTaskCalcBounds(item, gfx, Bounds);
				DrawTask(item, gfx, Bounds);
			}
		}

		private void DrawTasksCalcBounds(Graphics gfx, Rectangle Bounds)
		{
			// First paint pass: only stores Bounds on each task; nothing is drawn.
			foreach (TaskItem item in m_Tasks)
			{
				DrawTaskCalcBounds(item, gfx, Bounds);
			}
		}

		/// <summary>
		/// Paint order sets stacking. While a bar is being moved, or in a resource plan with a
		/// selection, unselected tasks are drawn first and selected tasks last, so the selection
		/// sits on top. In resource plans, milestones are drawn after ordinary bars so they are not
		/// covered.
		/// </summary>
		private void DrawTasks(Graphics gfx, Rectangle Bounds)
		{
			if(bBarMoving || this.DiagramType == DiagramTypes.ResourcePlan)
			{
				if(m_SelectedItems.Count > 0)
				{
					if(this.DiagramType == DiagramTypes.ResourcePlan)
					{
						//draw milestones on top
						foreach (TaskItem item in m_Tasks)
						{
							if(!item.IsMilestone && !m_SelectedItems.ContainsKey(item.Key))
							{
								DrawTask(item, gfx, Bounds);
							}
						}
						foreach (TaskItem item in m_Tasks)
						{
							if(item.IsMilestone && !m_SelectedItems.ContainsKey(item.Key))
							{
								DrawTask(item, gfx, Bounds);
							}
						}
					}
					else
					{
						foreach (TaskItem item in m_Tasks)
						{
							if(!m_SelectedItems.ContainsKey(item.Key))
							{
								DrawTask(item, gfx, Bounds);
							}
						}
					}
					// Selected tasks are drawn last whether or not they are milestones; selected
					// groups are skipped here.
					foreach (GanttItem item in m_SelectedItems)
					{
						if (item.ItemType == GanttItemType.TaskItem)
						{
							DrawTask((TaskItem)item, gfx, Bounds);
						}
					}
				}
				else
				{
					if(this.DiagramType == DiagramTypes.ResourcePlan)
					{
						//draw milestones on top
						foreach (TaskItem item in m_Tasks)
						{
							if(!item.IsMilestone)
							{
								DrawTask(item, gfx, Bounds);
							}
						}
						foreach (TaskItem item in m_Tasks)
						{
							if(item.IsMilestone)
							{
								DrawTask(item, gfx, Bounds);
							}
						}
					}
					else
					{
						foreach (TaskItem item in m_Tasks)
						{
							DrawTask(item, gfx, Bounds);
						}
					}
				}
			}
			else
			{
				if(this.DiagramType == DiagramTypes.ResourcePlan)
				{
					//draw milestones on top
					foreach (TaskItem item in m_Tasks)
					{
						if(!item.IsMilestone)
						{
							DrawTask(item, gfx, Bounds);
						}
					}
					foreach (TaskItem item in m_Tasks)
					{
						if(item.IsMilestone)
						{
							DrawTask(item, gfx, Bounds);
						}
					}
				}
				else
				{
					foreach (TaskItem item in m_Tasks)
					{
						DrawTask(item, gfx, Bounds);
					}
				}
			}
		}

		/// <summary>
		/// draw task-task relations
		/// </summary>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		private void DrawRelations(Graphics gfx, Rectangle Bounds)
		{
			// Each dependency is drawn from its dep.Task to the owning item, and only for visible
			// tasks that have a valid row.
			foreach (TaskItem item in m_Tasks)
			{
				if(item.IsVisibleExpanded)
				{
					if(item.RowIndex >= 0)
					{
						foreach (TaskRelation dep in item.Dependencies)
						{
							DrawRelation(dep.Task, item, dep.IsCriticalPath, gfx, Bounds);
						}
					}
				}
			}
		}

		private void DrawGroups(Graphics gfx, Rectangle Bounds)
		{
			foreach (GroupItem item in m_Groups)
			{
				DrawGroup(item, gfx, Bounds);
			}
		}

		private int GetX(DateTime dt)
		{
			// DateTime.MinValue marks an unset date and maps to -1. Any other date gives days
			// since m_StartDate times PixelsPerDay, cast to int. Example: m_StartDate Jan 1 00:00,
			// dt Jan 3 12:00, PixelsPerDay 20 gives 2.5 * 20 = 50. Dates before m_StartDate give
			// negative values.
			if(dt == System.DateTime.MinValue)
			{
				return -1;
			}
			return (int)(dt.Subtract(m_StartDate).TotalDays * PixelsPerDay);	
		}

		/// <summary>
		/// Gets the displayed text of a task or group item.
		/// </summary>
		/// <param name="bar"></param>
		/// <returns></returns>
		private string GetItemDisplayText(GanttItem bar)
		{
			StringBuilder sb;
			switch (m_ItemTextDisplay)
			{
				case ItemTextDisplayModes.None: 
					return "";

				case ItemTextDisplayModes.Text: 
					// In the resources view, a non-header task's ParentItem is cast to
					// ResourceItem to find its relation and append the unit string after " - ".
					// Any exception inside the try falls back to the plain text.
					if(m_ViewMode == ViewModes.Resources && !((TaskItem)bar).IsResourceHeaderItem)
					{
						try
						{
							ResourceRelation rel = ((TaskItem)bar).Resources.FindRelation((ResourceItem)((TaskItem)bar).ParentItem);
							if (rel != null)
							{
								return bar.Text + " - " + rel.UnitDisplayString;
							}
							else
							{
								return bar.Text;
							}
						}
						catch
						{
							return bar.Text;
						}
					}
					return bar.Text;

				// Appends the task's resource names in brackets. Example: "Build" with resources A
				// and B gives "Build (A, B)". A relation whose Resource is null adds no name but
				// still gets a separator, giving "Build (, B)". Groups get only their text.
				case ItemTextDisplayModes.TextAndResources: 
					sb = new StringBuilder();
					sb.Append(bar.Text);
					if (bar.ItemType == GanttItemType.TaskItem)
					{
						if (((TaskItem)bar).Resources != null && ((TaskItem)bar).Resources.Count > 0)
						{
							sb.Append(" (");
							int idx = 0;
							foreach (ResourceRelation rel2 in ((TaskItem)bar).Resources)
							{
								if (idx > 0)
								{
									sb.Append(", ");
								}
								if (rel2.Resource != null)
								{
									sb.Append(rel2.Resource.Text);
								}
								idx += 1;
							}
							sb.Append(")");
						}
						if(this.m_ViewMode == ViewModes.Resources && !((TaskItem)bar).IsResourceHeaderItem)
						{
							try
							{
								ResourceRelation rel3 = ((TaskItem)bar).Resources.FindRelation((ResourceItem)((TaskItem)bar).ParentItem);
								if (rel3 != null)
								{
									sb.Append(" - " + rel3.UnitDisplayString);
								}
							}
							catch
							{
							}
						}
					}
					return sb.ToString();

				// The handler supplies the text through e.Text. With no handler attached, control
				// falls through to the final empty string.
				case ItemTextDisplayModes.Custom:
					if(CustomItemTextDisplay != null)
					{
						GanttItemTextEventArgs e = new GanttItemTextEventArgs(bar);
						CustomItemTextDisplay(this, e);
						return e.Text;
					}
					break;
			}
			return "";
		}

		/// <summary>
		/// draw the text assigned to the bar based on the selected option
		/// (i.e. Text, Text and Ressources, none or custom)
		/// </summary>
		/// <param name="bar"></param>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		/// <param name="style"></param>
		private void DrawItemDisplayText(GanttItem bar, Graphics gfx, Rectangle Bounds, ForegroundStyle style)
		{
			// No text is drawn in None mode or for resource header tasks. In a task plan, text is
			// drawn only when the bar's right edge is left of Bounds.Right.
			if(m_ItemTextDisplay == ItemTextDisplayModes.None)
			{
				return;
			}
			if(bar.ItemType == GanttItemType.TaskItem && ((TaskItem)bar).IsResourceHeaderItem)
			{
				return;
			}

			if(bar.Bounds.Right < Bounds.Right || DiagramType == DiagramTypes.ResourcePlan)
			{
				string barText = GetItemDisplayText(bar);
				if(!string.IsNullOrEmpty(barText))
				{
					//draw text on the right side of the bar
					if(m_DiagramType == DiagramTypes.TaskPlan)
					{
						//limit the width of the text to "show" target layout (i.e. text is not hidden behind the outbounds gantt area)
						//and will be clipped into the diagram target column area
						if((gfx.MeasureString(barText, bar.FormatStyle.ForegroundStyle.Font).Width + bar.Bounds.Right + 8) > Bounds.Left)
						{
							using(SolidBrush fontbrush = new SolidBrush(style.Color))
							{
								StringFormat sf = new StringFormat();
								sf.LineAlignment = StringAlignment.Center;
								sf.Alignment = StringAlignment.Near;
								sf.FormatFlags |= StringFormatFlags.NoWrap;
								gfx.DrawString(barText, bar.FormatStyle.ForegroundStyle.Font, fontbrush, bar.Bounds.Right + 8, bar.Bounds.Top + (bar.Bounds.Height / 2f), sf);
							}
						}
					}
					else
					{
						//resource plan -> text should be clipped inside the bar area and not shown outside of the bar
						StringFormat sf = new StringFormat();
						// Maps FontAlign onto the StringFormat. The later LineAlignment assignment
						// forces vertical centring, so only the horizontal part of FontAlign takes
						// effect.
						switch(style.FontAlign)
						{
							case ContentAlignment.MiddleLeft:
								sf.LineAlignment = StringAlignment.Center;
								sf.Alignment = StringAlignment.Near;
								break;
							case ContentAlignment.MiddleCenter:
								sf.LineAlignment = StringAlignment.Center;
								sf.Alignment = StringAlignment.Center;
								break;
							case ContentAlignment.MiddleRight:
								sf.LineAlignment = StringAlignment.Center;
								sf.Alignment = StringAlignment.Far;
								break;
							case ContentAlignment.TopLeft:
								sf.LineAlignment = StringAlignment.Near;
								sf.Alignment = StringAlignment.Near;
								break;
							case ContentAlignment.TopCenter:
								sf.LineAlignment = StringAlignment.Near;
								sf.Alignment = StringAlignment.Center;
								break;
							case ContentAlignment.TopRight:
								sf.LineAlignment = StringAlignment.Near;
								sf.Alignment = StringAlignment.Far;
								break;
							case ContentAlignment.BottomLeft:
								sf.LineAlignment = StringAlignment.Far;
								sf.Alignment = StringAlignment.Near;
								break;
							case ContentAlignment.BottomCenter:
								sf.LineAlignment = StringAlignment.Far;
								sf.Alignment = StringAlignment.Center;
								break;
							case ContentAlignment.BottomRight:
								sf.LineAlignment = StringAlignment.Far;
								sf.Alignment = StringAlignment.Far;
								break;
						}
						sf.Trimming = StringTrimming.EllipsisCharacter;
						sf.LineAlignment = StringAlignment.Center;
						sf.FormatFlags |= StringFormatFlags.NoWrap;
						using(SolidBrush fontbrush = new SolidBrush(style.Color))
						{
							// In a resource plan, text goes inside the bar only when the bar is
							// more than 4px wide and high. It is deflated by 2px on each side and
							// ends with an ellipsis when too long.
							if(bar.Bounds.Width > 4 && bar.Bounds.Height > 4)
							{
								Rectangle TextBounds = new Rectangle(bar.Bounds.Location, bar.Bounds.Size);
								TextBounds.Inflate(-2, -2);
								gfx.DrawString(barText, bar.FormatStyle.ForegroundStyle.Font, fontbrush, TextBounds, sf);
							}
						}
					}
				}
			}

		}

		/// <summary>
		/// paint the row background of a bar (Task or Milestone)
		/// </summary>
		/// <param name="RowIndex"></param>
		/// <param name="bgStyle"></param>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		private void DrawRowBackground(int RowIndex, BackgroundStyle bgStyle, Graphics gfx, Rectangle Bounds)
		{
			if(bgStyle == null)
			{
				return;
			}
			Rectangle rowRect;
			// The row band spans the full Bounds width. Example: m_BarAreaTop 40, ScrollOffsetY
			// -60, row 3, row height 20 gives y = 40 - 60 + 60 = 40.
			rowRect = new Rectangle(Bounds.Left, m_BarAreaTop + ScrollOffsetY + RowIndex * m_RowHeight, Bounds.Width, m_RowHeight);
			bgStyle.FillRectangle(gfx, rowRect);
		}

		/// <summary>
		/// highlights a rectangle by draw a border around it. Used when an item is selected.
		/// </summary>
		/// <param name="R"></param>
		/// <param name="Width"></param>
		/// <param name="gfx"></param>
		private void DrawSelectionBorder(Rectangle R, int Width, Graphics gfx)
		{
			// Selection frames are left out of printed output.
			if(bPrintingFlag)
			{
				return;
			}

			// R grows by one pixel on the right and bottom before the frame is cut out around it.
			R.Width += 1;
			R.Height += 1;

			using(System.Drawing.Drawing2D.HatchBrush backgroundbrush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LightUpwardDiagonal, Color.Black, Color.FromArgb(128, Color.White)))
			{
				Rectangle borderrectangle = new Rectangle(R.Location, R.Size);
				borderrectangle.Inflate(Width, Width);
				// Clips to a ring by intersecting with the inflated rectangle and excluding R,
				// fills the ring with the hatch, then restores the earlier clip bounds. Example: R
				// 100x20 becomes 101x21, and Width 6 gives an outer 113x33 rectangle with a 6px
				// hatched frame.
				RectangleF oldclip = gfx.ClipBounds;
				gfx.SetClip(borderrectangle, System.Drawing.Drawing2D.CombineMode.Intersect);
				gfx.SetClip(R, System.Drawing.Drawing2D.CombineMode.Exclude);
				gfx.FillRectangle(backgroundbrush, borderrectangle);
				gfx.SetClip(oldclip, System.Drawing.Drawing2D.CombineMode.Replace);
			}
		}

		/// <summary>
		/// calculate the boundaries of the TaskItem and store them into the items Bounds property
		/// </summary>
		/// <param name="bar"></param>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		private void DrawTaskCalcBounds(TaskItem bar, Graphics gfx, Rectangle Bounds)
		{
			// Hidden or rowless tasks keep their previous Bounds. Milestones are handed to the
			// diamond calculation.
			if(!bar.IsVisibleExpanded)
			{
				return;
			}

			if(bar.RowIndex < 0)
			{
				return;
			}

			if(bar.IsMilestone)
			{
				DrawMilestoneCalcBounds(bar, gfx, Bounds);
				return;
			}

			int startx = GetX(bar.StartDate);
			int endx = GetX(bar.EndDate);
			// Centres the bar in its row. Example: m_BarAreaTop 30, scroll 0, row 2, row height
			// 24, bar height 16 gives 30 + 48 + 4 = 82.
			int starty = m_BarAreaTop + this.ScrollOffsetY + bar.RowIndex * m_RowHeight + 
				 (int)((m_RowHeight-m_BarHeight)/2.0);
			int ch = Math.Max(m_BarHeight, m_RowHeight);
			//update area
			if(starty + ch > m_BarAreaHeight)
			{
				m_BarAreaHeight = starty + ch;
			}

			Rectangle barRect;
			// Width is at least 1, so zero-length or reversed dates still give a 1px bar. The
			// offset moves the rectangle into the coordinates of the target area.
			barRect = new Rectangle(startx, starty,Math.Max(1, endx-startx), m_BarHeight);
			barRect.Offset(Bounds.Location);
			bar.Bounds = barRect;
		}

		/// <summary>
		/// paint a TaskItem bar
		/// </summary>
		/// <param name="bar"></param>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		private void DrawTask(TaskItem bar, Graphics gfx, Rectangle Bounds)
		{
			//in the case of expand/collapse this method may be called but the bar is not visible/expanded
			if(!bar.IsVisibleExpanded)
			{
				return;
			}

			if(bar.RowIndex < 0)
			{
				return;
			}

			if(bar.IsMilestone)
			{
				DrawMilestone(bar, gfx, Bounds);
				return;
			}

			//bounds were calculated beforehand
			Rectangle barRect = bar.Bounds;
			if(barRect.IntersectsWith(Bounds))
			{
				BarFormatStyle formatstyle;
				// Path dimming applies only in the tasks view with exactly one selected item that
				// is the last-selected TaskItem. Bars outside its connected component use the
				// dimmed style.
				if(m_PathDimming && m_ViewMode == ViewModes.Tasks && m_LastSelectedItem != null && m_LastSelectedItem.ItemType == GanttItemType.TaskItem && m_DimmedBarFormatStyle != null && m_SelectedItems.Count == 1)
				{
					if(	((TaskItem)m_LastSelectedItem).connectedcomponent_index == bar.connectedcomponent_index)
					{
						formatstyle = bar.FormatStyle;
					}
					else
					{
						formatstyle = m_DimmedBarFormatStyle;
					} 
				}
				else
				{
					formatstyle = bar.FormatStyle;
				}

				if(bar.RowBackgroundStyle != null)
				{
					DrawRowBackground(bar.RowIndex, bar.RowBackgroundStyle, gfx, Bounds);
				}
				// Cancelling BeforeDrawItem returns at once, so the bar and its text are both
				// skipped.
				if(BeforeDrawItem != null)
				{
					GanttItemDrawEventArgs e2 = new GanttItemDrawEventArgs(bar, gfx, Bounds);
					BeforeDrawItem(this, e2);
					if(e2.Cancel)
					{
						return;
					}
				}

				//advanced drawing code
				int startx = bar.Bounds.X;
				int starty = bar.Bounds.Y;
				int endx = bar.Bounds.Right;

				//fill bar
				System.Drawing.Drawing2D.GraphicsPath rrect = null;
				float r = 0;
				if(m_BarStyle == BarStyles.Box)
				{
					formatstyle.BackgroundStyle.FillRectangle(gfx, barRect);
				}
				else
				{
					// A radius of half the bar height gives fully rounded ends.
					r = (float)(m_BarHeight / 2.0);
					rrect = BoxFormatStyle.GetRoundedRect(barRect, r, r);
					if(rrect != null)
					{
						formatstyle.BackgroundStyle.FillPath(gfx, rrect, barRect);
					}
				}
				//fill percentbar
				if(bar.PercentDone > 0)
				{
					Rectangle prect;
					if(m_PercentBarDeflate.Height > 0)
					{
						// PercentDone scales the inner width. Example: startx 100, endx 200, 0.5,
						// no deflate: x 101, width (int)(100 * 0.5 - 1) = 49. With a deflate of
						// 10x4: x 106, width (int)(90 * 0.5) - 1 = 44, height bar height minus 5.
						prect = new Rectangle(startx + 1 + (int)(m_PercentBarDeflate.Width / 2.0), starty + 1 + (int)(m_PercentBarDeflate.Height / 2.0), (int)((endx - startx - m_PercentBarDeflate.Width) * bar.PercentDone) - 1, m_BarHeight - 1 - m_PercentBarDeflate.Height);
					}
					else
					{
						prect = new Rectangle(startx + 1, starty + 1, (int)((endx - startx) * bar.PercentDone - 1), m_BarHeight - 1);
					}

					if(prect.Width > 0)
					{
						// For rounded bars the fill is clipped to the bar's path so it stays
						// inside the rounded ends, and the clip is restored afterwards.
						Region oldclip = gfx.Clip;
						if(m_BarStyle == BarStyles.Rounded && rrect != null)
						{
							gfx.SetClip(rrect, System.Drawing.Drawing2D.CombineMode.Intersect);
						}
						formatstyle.PercentBarFillStyle.FillRectangle(gfx, prect);
						if(m_BarStyle == BarStyles.Rounded)
						{
							gfx.SetClip(oldclip, System.Drawing.Drawing2D.CombineMode.Replace);
						}
					}
				}
				//border
				if(m_BarStyle == BarStyles.Box)
				{
					formatstyle.BorderStyle.DrawBox(gfx, barRect);
				}
				else
				{
					if(rrect != null)
					{
						formatstyle.BorderStyle.DrawPath(gfx, rrect, barRect);
					}
				}

				if(bar.Selected)
				{
					DrawSelectionBorder(barRect, 6, gfx);
				}
				// The path is disposed after its last use, the border.
				if(rrect != null)
				{
					rrect.Dispose();
				}

				//draw rule error icon
				if(bar.HasRuleErrors)
				{
					// The warning icon sits 8px up and left of the bar's corner.
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.warning, barRect.X - 8, barRect.Y - 8);
				}

				//draw pinned icons
				if(bar.EarliestStartDate != System.DateTime.MinValue && bar.LatestStartDate != System.DateTime.MaxValue && bar.EarliestStartDate == bar.LatestStartDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned, barRect.X - 2, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}
				else if(bar.EarliestStartDate != System.DateTime.MinValue && bar.StartDate <= bar.EarliestStartDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned_left, barRect.X, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}
				else if(bar.LatestStartDate != System.DateTime.MaxValue && bar.StartDate >= bar.LatestStartDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned_right, barRect.X, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}

				if(bar.EarliestEndDate != System.DateTime.MinValue && bar.LatestEndDate != System.DateTime.MaxValue && bar.EarliestEndDate == bar.LatestEndDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned, barRect.Right - 13, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}
				else if(bar.EarliestEndDate != System.DateTime.MinValue && bar.EndDate <= bar.EarliestEndDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned_left, barRect.Right - 15, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}
				else if(bar.LatestEndDate != System.DateTime.MaxValue && bar.EndDate >= bar.LatestEndDate)
				{
					gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.pinned_right, barRect.Right - 15, barRect.Y + (int)(barRect.Height / 2.0) - 8);
				}

				// Cancelling AfterDrawItem skips the item text.
				if(AfterDrawItem != null)
				{
					GanttItemDrawEventArgs e2 = new GanttItemDrawEventArgs(bar, gfx, Bounds);
					AfterDrawItem(this, e2);
					if(e2.Cancel)
					{
						return;
					}
				}
			}
			//the text may intersects with the visible area inside the gantt diagram
			DrawItemDisplayText(bar, gfx, Bounds, bar.FormatStyle.ForegroundStyle);
		}

		/// <summary>
		/// Stores the boundaries of a Milestone item into the Bounds property
		/// </summary>
		/// <param name="bar"></param>
		/// <param name="gfx"></param>
		/// <param name="Bounds"></param>
		private void DrawMilestoneCalcBounds(TaskItem bar, Graphics gfx, Rectangle Bounds)
		{
			//diamond for milestone
			//w0/2 =  barheight / 2
			//h0/2 =  barheight / 2
			int r = (int)(m_BarHeight / 2.0); //diamond radius -> half of the diamond
			// The diamond is centred on the start date with radius r = half the bar height.
			// Example: bar height 16 gives r 8. With top 30, row 2 and row height 24, pty = 30 +
			// 48 + 4 + 8 - 1 = 89 and the bounds are 16x16 from y 81.
			int ptx = GetX(bar.StartDate);
			int pty = m_BarAreaTop + this.ScrollOffsetY + bar.RowIndex * m_RowHeight + 
				(int)((m_RowHeight - (r * 2)) / 2.0) + r - 1;

			Point[] p = new Point[4];
		
			p[0] = new Point(ptx - r, pty);
			p[1] = new Point(ptx, pty - r);
			p[2] = new Point(ptx + r, pty);
			p[3] = new Point(ptx, pty + r);

			// The offset is skipped when Bounds sits at the origin, where it would change nothing.
			if(Bounds.Left != 0 || Bounds.Top != 0)
			{
				for(int i = 0; i < 4; i ++)
				{
					p[i].Offset(Bounds.Location);
				}
			}

			//store boundaries
			Rectangle barRect;
			barRect = new Rectangle(p[0].X, p[1].Y, p[2].X - p[0].X, p[3].Y - p[1].Y);

			//update area
			int max_y = pty + r;
			if(max_y > m_BarAreaHeight)
			{
				m_BarAreaHeight = max_y;
			}

			bar.Bounds = barRect;
		}
	}
}
