/*
 * Computes the diagram's date range and row count, moves the visible time window, rearranges rows
 * and items, builds the resource bars, sums hours and costs, and saves or loads the project data.
 * CalcParams stores the date and row extremes in m_MinDate, m_MaxDate and m_MaxRowIndex, and
 * ZoomToFit and CreateResourceBars read them. While item layout is suspended, several methods only
 * set a "called during suspend" flag instead of running. RowIndexCache maps row numbers to items,
 * so it is cleared whenever row indexes change or new data is loaded. The binary save writes the
 * collections in a fixed order, and the binary load reads them back in that same order.
 */
namespace Ixdaza.Gantt
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.IO;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.Globalization;
	using System.Collections.Generic;
	using Ixdaza.Gantt.Calendars;

	public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
	{
		/// <summary>
		/// Scans the items for the earliest start, the latest end and the highest row index. If
		/// item layout is suspended and bForce is false, it only sets
		/// bCalcParamsCalledDuringSuspend and keeps the old values.
		/// </summary>
		internal void CalcParams(bool bForce)
		// berechnet die kleinste und grösste Tages-Position von allen Gantt-Aufgaben
		{
			if ((iItemLayoutSuspended > 0) && (bForce == false))
			{
				bCalcParamsCalledDuringSuspend = true;
				return;
			}

			// Keeps the previous extremes so the change events at the end fire only when something
			// actually changed. DateModified holds the previous maximum row index, not a date.
			DateTime dateMin = this.m_MinDate;
			DateTime dateMax = this.m_MaxDate;
			int DateModified = this.m_MaxRowIndex;

			// These start as sentinels. If no task is visible, m_MinDate stays DateTime.MaxValue
			// and m_MaxDate stays DateTime.MinValue, and ZoomToFit and CreateResourceBars test for
			// exactly these values.
			this.m_MinDate = DateTime.MaxValue;
			this.m_MaxDate = DateTime.MinValue;
			this.m_MaxRowIndex = -1;

			if (m_DiagramType == DiagramTypes.GanttDiagram)
			{
				if (m_ViewMode == ViewModes.Tasks)
				{
					foreach (TaskItem t in this.m_Tasks)
					{
						if (t.Visible)
						{
							if (t.StartDate < this.m_MinDate)
								this.m_MinDate = t.StartDate;
							if (t.EndDate > this.m_MaxDate)
								this.m_MaxDate = t.EndDate;

							// Any visible task widens the date range, but only visible and
							// expanded items count toward the row extent.
							if (t.IsVisibleExpanded && (t.RowIndex > this.m_MaxRowIndex))
								this.m_MaxRowIndex = t.RowIndex;
						}
					}

					foreach (GroupItem t in this.m_Groups)
					{
						if (t.IsVisibleExpanded && (t.RowIndex > this.m_MaxRowIndex))
							this.m_MaxRowIndex = t.RowIndex;
					}
				}
				else // m_ViewMode == ViewModes.Resources
				{
					foreach (TaskItem t in this.m_Tasks)
					{
						if (t.Visible)
						{
							if (t.StartDate < this.m_MinDate)
								this.m_MinDate = t.StartDate;
							if (t.EndDate > this.m_MaxDate)
								this.m_MaxDate = t.EndDate;
						}
					}

					// In the Resources view, the rows are the ResourceItems list built by
					// CreateResourceBars. An empty list gives -1.
					this.m_MaxRowIndex = ResourceItems.Count - 1;
				}
			}
			else // m_DiagramType==DiagramTypes.ResourcePlan
			{
				// In the resource plan, tasks only widen the date range. Rows come from resources
				// and groups.
				foreach (TaskItem t in this.m_Tasks)
				{
					if (t.Visible)
					{
						if (t.StartDate < this.m_MinDate)
							this.m_MinDate = t.StartDate;
						if (t.EndDate > this.m_MaxDate)
							this.m_MaxDate = t.EndDate;
					}
				}

				foreach (ResourceItem t in this.m_Resources)
				{
					if (t.IsVisibleExpanded && (t.RowIndex > this.m_MaxRowIndex))
						this.m_MaxRowIndex = t.RowIndex;
				}

				foreach (GroupItem t in this.m_Groups)
				{
					if (t.IsVisibleExpanded && (t.RowIndex > this.m_MaxRowIndex))
						this.m_MaxRowIndex = t.RowIndex;
				}
			}

			// The vertical scroll bar is set up again only when the row extent differs from the
			// value before the scan.
			if (this.m_MaxRowIndex != DateModified)
			{
				this.SetupVScrollBar(false);

				if (this.MaxRowIndexChanged != null)
					this.MaxRowIndexChanged(this, EventArgs.Empty);
			}

			if ((this.m_MinDate != dateMin) || (this.m_MaxDate != dateMax))
			{
				if (this.MinMaxDateChanged != null)
					this.MinMaxDateChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Fits all visible tasks into the view. The reserved icon width is converted into extra
		/// days on the left, and a margin of 1/36 of the task span is added on both sides.
		/// </summary>
		public void ZoomToFit()
		// zoomt alle Aufgaben in den sichtbaren Bereich
		{

			// ScriptRes is the width in pixels reserved for icons: 18 for each enabled icon kind,
			// 18 for each custom icon of the task with the most icons, and 18 more if anything is
			// reserved. For example, overdue and priority icons with at most two custom icons give
			// 18 + 18 + 36 + 18 = 90.
			int ScriptRes = 0;
			if (this.m_ShowIcons == true)
			{
				if (this.m_ShowOverDueIcon == true)
					ScriptRes += 18; // 16 für die Ikone selbst + doppleter Abstand weil vorher und nachher
				if (this.m_ShowPriorityIcons == true)
					ScriptRes += 18; // 16 für die Ikone selbst + doppleter Abstand weil vorher und nachher
				if (this.m_ShowStatusIcons == true)
					ScriptRes += 18; // 16 für die Ikone selbst + doppleter Abstand weil vorher und nachher
				if (this.m_ShowCustomIcons == true)
				{
					int iHigh = 0;
					foreach (TaskItem t in this.m_Tasks)
					{
						if (t.Icons.Count > iHigh)
							iHigh = t.Icons.Count;
					}
					ScriptRes += (iHigh * 18);
				}
				if (ScriptRes > 0)
					ScriptRes += 18;
			}

			// The call is forced so the extremes are fresh even while item layout is suspended.
			CalcParams(true);
			DateTime NewStartDate = this.m_MinDate;
			DateTime NewEndDate = this.m_MaxDate;

			// With no visible task the sentinels remain, so the view falls back to one month
			// either side of now.
			if ((NewStartDate == DateTime.MaxValue) || (NewEndDate == DateTime.MinValue))
			{
				NewStartDate = DateTime.Now.AddMonths(-1);
				NewEndDate = DateTime.Now.AddMonths(1);
			}

			// The margin is the task span divided by 36. For example, a 72-day span adds 2 days on
			// each side.
			double dTimePerPixel = NewEndDate.Subtract(NewStartDate).TotalDays / 36;

			if (ClientRectangle.Width > 0)
			{
				// The icon width is turned into days using the ratio DeltaDays /
				// ClientRectangle.Width, so the left edge moves further back by the time the icons
				// cover.
				double dAdjustLeft = DeltaDays / ClientRectangle.Width * ScriptRes + dTimePerPixel;
				NewStartDate = NewStartDate.AddDays(-dAdjustLeft);//Left
				NewEndDate = NewEndDate.AddDays(dTimePerPixel);//Right
			}
			else
			{
				NewStartDate = NewStartDate.AddDays(-dTimePerPixel);//Left
				NewEndDate = NewEndDate.AddDays(dTimePerPixel);//Right
			}

			// A handler can cancel the zoom. Nothing has been changed at that point, so the
			// current view stays exactly as it was.
			if (this.BeforeHorizontalScroll != null)
			{
				GanttStartEndCancelEventArgs e = new GanttStartEndCancelEventArgs(NewStartDate, NewEndDate, HorizontalScrollActions.ZoomToFit);
				BeforeHorizontalScroll(this, e);
				if (e.Cancel == true)
					return;
			}

			this.m_StartDate = NewStartDate;
			this.m_EndDate = NewEndDate;
			this.FixDateSpan();

			if (this.ZoomChanged != null)
				ZoomChanged(this, EventArgs.Empty);

			if (this.AfterHorizontalScroll != null)
				this.AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ZoomToFit));

			Invalidate();
		}


		/// <summary>
		/// Converts a y coordinate into a row number using integer division. For example, with
		/// BarAreaTop + ScrollOffsetY = 40 and RowHeight = 20, y = 85 gives 45 / 20 = 2.
		/// </summary>
		public int RowIndexFromPoint(int y)
		{
			return (y - (BarAreaTop + ScrollOffsetY)) / RowHeight;
		}


		public void CenterNow()
		// setzt das aktuelle Datum als Mitte der sichtbaren Anzeige
		{
			CenterDate(DateTime.Now);
		}

		/// <summary>
		/// Keeps the current span length DeltaDays and places the date in its middle. Each end is
		/// floored to the current granularity separately, so the resulting span can differ slightly
		/// from DeltaDays.
		/// </summary>
		public void CenterDate(DateTime date)
		// setzt das gewünscht Datum als Mitte der sichtbaren Anzeige
		{
			double dHalf = DeltaDays;
			DateTime NewStart = date.AddDays(-dHalf / 2);
			DateTime NewEnd = date.AddDays(+dHalf / 2);
			DateTime NewStartFloored = GranularityHelpers.FloorDate(NewStart, m_Granularity);
			DateTime NewEndFloored = GranularityHelpers.FloorDate(NewEnd, m_Granularity);

			if (this.BeforeHorizontalScroll != null)
			{
				GanttStartEndCancelEventArgs e = new GanttStartEndCancelEventArgs(NewStartFloored, NewEndFloored, HorizontalScrollActions.CenterDate);
				BeforeHorizontalScroll(this, e);
				if (e.Cancel == true)
					return;
			}

			this.m_StartDate = NewStartFloored;
			this.m_EndDate = NewEndFloored;
			this.FixDateSpan();

			if (this.AfterHorizontalScroll != null)
				this.AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.CenterDate));

			Invalidate();
		}

		/// <summary>
		/// Runs AutoArrangeRows only when m_AutoArrangeRowsOnUpdate is set. While item layout is
		/// suspended, it only records bAutoArrangeRowsCalledDuringSuspend.
		/// </summary>
		internal void AutoArrangeRowsUpdate()
		// verifiziert, ob bei einem Update der Gantt-AUfgaben AutoArrangeRows aufgerufen werden soll
		{
			if (this.m_AutoArrangeRowsOnUpdate == true)
			{
				if (IsItemLayoutSuspended)
					this.bAutoArrangeRowsCalledDuringSuspend = true;
				else
					AutoArrangeRows();
			}
		}


		/// <summary>
		/// Handlers can cancel this. The row cache is cleared before and after LayoutLogic
		/// reassigns the rows, because every cached row number may now point to a different item.
		/// </summary>
		public void AutoArrangeRows()
		// rearrangiert die Gants-Aufgaben im Diagramm so, dass sich die Gantt-Aufgaben, die link von einander liegen auf dieselbe Zeile zu liegen kommen
		{
			if (this.m_Tasks == null)
				return;

			if (this.BeforeAutoArrangeRows != null)
			{
				GanttCancelEventArgs e = new GanttCancelEventArgs();
				this.BeforeAutoArrangeRows(this, e);
				if (e.Cancel == true)
					return;
			}

			SuspendLayout();
			SuspendItemLayout();

			ResetRowIndexCache();

			LayoutLogic.AutoArrangeRows();
			// Forced, because SuspendItemLayout was called just above, and an unforced call could
			// otherwise only set the deferral flag.
			CalcParams(true);

			ResetRowIndexCache();

			ResumeLayout();
			ResumeItemLayout();

			if (this.AfterAutoArrangeRows != null)
				this.AfterAutoArrangeRows(this, EventArgs.Empty);
		}

		/// <summary>
		/// When automatic moving is off, group dates are still recalculated, and the rows are
		/// arranged if that option is on. When it is on, AutoMoveItems runs, or is deferred by a
		/// flag while item layout is suspended.
		/// </summary>
		internal void AutoMoveItemsUpdate()
		// verifiziert, ob bei einem Update der Gantt-AUfgaben AutoMoveArrangeRows aufgerufen werden soll
		{
			if (this.m_AutoMoveItemsOnUpdate == false)
			{
				SuspendLayout();
				SuspendItemLayout(false);

				this.m_Groups.RecalculateDates();
				AutoArrangeRowsUpdate();
				CalcParams();

				ResumeLayout();
				ResumeItemLayout();
			}
			else
			{
				if (IsItemLayoutSuspended)
					this.bAutoMoveItemsCalledDuringSuspend = true;
				else
					AutoMoveItems();
			}
		}


		/// <summary>
		/// Packs the items together so they do not overlap. In the Gantt diagram the items are
		/// moved first and the rows arranged afterwards. In the resource plan the rows are arranged
		/// first and the items moved afterwards.
		/// </summary>
		public void AutoMoveItems()
		// rückt die Gantt-Aufgaben im Diagramm so dichtzusammen, dass sie sich gerade nicht überschneiden
		{
			if (this.m_Tasks == null)
				return;

			if (this.BeforeAutoMoveItems != null)
			{
				GanttCancelEventArgs e = new GanttCancelEventArgs();
				this.BeforeAutoMoveItems(this, e);
				// Even when the move is cancelled, group dates are recalculated and the rows
				// rearranged. AutoArrangeRows is called directly here, so this does not depend on
				// m_AutoArrangeRowsOnUpdate.
				if (e.Cancel == true)
				{
					SuspendLayout();
					SuspendItemLayout(false);

					this.m_Groups.RecalculateDates();
					AutoArrangeRows();
					CalcParams();

					ResumeLayout();
					ResumeItemLayout();
					return;
				}
			}


			SuspendLayout();
			SuspendItemLayout(false);

			if (m_DiagramType == DiagramTypes.GanttDiagram)
			{

				LayoutLogic.AutoMoveItems(this.m_Tasks);
				this.m_Groups.RecalculateDates();
				AutoArrangeRows();
			}
			else
			{
				AutoArrangeRows();
				LayoutLogic.AutoMoveItems(this.m_Tasks);
				this.m_Groups.RecalculateDates();
			}
			CalcParams();

			ResumeLayout();
			ResumeItemLayout();

			if (this.AfterAutoMoveItems != null)
				this.AfterAutoMoveItems(this, EventArgs.Empty);
		}

		public void ResetRowIndexCache()
		{
			this.RowIndexCache.Clear();
		}

		/// <summary>
		/// Returns the item shown in a row, or null. A cached entry is used only if that item's
		/// RowIndex still equals the requested row, so stale entries after a rearrangement fall
		/// through to a fresh search.
		/// </summary>
		public GanttItem ItemByRowIndex(int RowIndex)
		{
			if (m_DiagramType == DiagramTypes.ResourcePlan)
			{
				if (this.RowIndexCache.ContainsKey(RowIndex))
				{
					if (this.RowIndexCache[RowIndex].RowIndex == RowIndex)
						return this.RowIndexCache[RowIndex];
				}

				GanttItem Result = null;
				// Resources are searched before groups, and the first visible, expanded item whose
				// RowIndex matches wins.
				foreach (ResourceItem t in m_Resources)
				{
					if (t.IsVisibleExpanded && (t.RowIndex == RowIndex))
					{
						Result = t;
						break;
					}
				}

				if (Result == null)
				{
					foreach (GroupItem t in m_Groups)
					{
						if (t.IsVisibleExpanded && (t.RowIndex == RowIndex))
						{
							Result = t;
							break;
						}
					}
				}

				if (Result != null)
				{
					// Any stale entry for this row is removed first, so Add never meets a key that
					// is already present.
					if (this.RowIndexCache.ContainsKey(RowIndex))
						this.RowIndexCache.Remove(RowIndex);
					this.RowIndexCache.Add(RowIndex, Result);
				}

				return Result;
			}
			else // (m_DiagramType == DiagramTypes.GanttDiagram)
			{
				if (m_ViewMode == ViewModes.Tasks)
				{
					if (this.RowIndexCache.ContainsKey(RowIndex))
					{
						if (this.RowIndexCache[RowIndex].RowIndex == RowIndex)
							return this.RowIndexCache[RowIndex];
					}

					GanttItem Result = null;
					foreach (TaskItem t in m_Tasks)
					{
						if (t.IsVisibleExpanded && (t.RowIndex == RowIndex))
						{
							Result = t;
							break;
						}
					}

					if (Result == null)
					{
						foreach (GroupItem t in m_Groups)
						{
							if (t.IsVisibleExpanded && (t.RowIndex == RowIndex))
							{
								Result = t;
								break;
							}
						}
					}

					if (Result != null)
					{
						if (this.RowIndexCache.ContainsKey(RowIndex))
							this.RowIndexCache.Remove(RowIndex);
						this.RowIndexCache.Add(RowIndex, Result);
					}

					return Result;
				}
				else // (m_DiagramType == DiagramTypes.GanttDiagram) && (m_ViewMode == ViewModes.Resources)
				{
					// The Resources view has no cache because ResourceItems is already ordered by
					// row. Indexes outside the list return null.
					if ((RowIndex >= 0) && (this.ResourceItems.Count > RowIndex))
						return this.ResourceItems[RowIndex];
					return null;
				}
			}
		}

		/// <summary>
		/// Rebuilds every resource's allocation list from scratch. All lists are cleared, then each
		/// task's resource relations are added with their Unit, and the lists are sorted.
		/// Milestones and tasks with status Done are skipped, but hidden tasks are included.
		/// </summary>
		public void UpdateResourceAllocations()
		// gleicht die Resource-Allocation-Lists mit den Gantt-Aufgaben ab
		{
			foreach (ResourceItem r in m_Resources)
			{
				r.ResourceAllocations.ClearAllocations(this.m_Project);
			}

			foreach (TaskItem t in m_Tasks)
			{
				if (t.IsMilestone != true)
				{
					if (t.Status != TaskItem.TaskStates.Done)
					{
						foreach (ResourceRelation rr in t.Resources)
						{
							rr.Resource.ResourceAllocations.AddAllocation(this.m_Project, t, rr.Unit);
						}
					}
				}
			}

			foreach (ResourceItem r in m_Resources)
			{
				r.ResourceAllocations.Sort();
			}
		}

		/// <summary>
		/// In the Gantt diagram, builds a header row for each resource, followed by copies of its
		/// tasks. It also builds one or more summary bars per resource, whose gradient shows the
		/// load over time. All of these go into m_ResourceBars, and ResourceItems is rebuilt in row
		/// order.
		/// </summary>
		public void CreateResourceBars()
		// erzeugt einen Satz von Balken in der _ResourceBar Liste
		{
			if (this.m_DiagramType == DiagramTypes.ResourcePlan)
				return;

			if (iItemLayoutSuspended > 0)
			{
				this.bCreateResourceBarsCalledDuringSuspend = true;
				return;
			}

			// The allocation matrix below spans MinDate..MaxDate, so the extremes must exist
			// first.
			if ((m_MinDate == DateTime.MaxValue) || (m_MaxDate == DateTime.MinValue))
				// es gibt noch keine MinMax Zeitwerte für die Balken
				CalcParams(true);

			// The color used for the composite image beyond the outline of the resource bars. 
			int AlphaBarEnd = 127;

			// Item layout stays suspended until the end, so the many item changes below do not
			// each trigger a layout pass.
			this.SuspendItemLayout();

			// Resource Allocations müssen sowiso geupdated werden, weil sich die 
			// Balkengeometrien bzw. die RowIndexe geändert haben können.
			UpdateResourceAllocations();

			m_ResourceBars.Clear(false);

			// derzeitige resource items aus dem SortedDictionary löschen um sie dann neu hinzuzufügen
			m_Resources.Sort(m_ResourceViewItemComparer);
			ResourceItems.Clear();


			// #Ressourcenbalken im Gantt Diagramm"
			// Es werden unten 1-Tages Aufgaben im Ausmass der Ressourcenüberlastung als Zusammenfassungsbalken gemacht! 
			// Eigentlich sind das nur 'InMemory' Aufgaben im Gegensatz zu den im 'Zusammenfassungsbalken' immer geladenen normalen Gantt-Aufgaben

			Granularities DetailGranularity;
			if ((this.m_MaxZoomLevel == ZoomLevels.Minute) || this.m_HeaderManager.WorkingHoursVisible)
			{
				// Detail Granularität muss minutenweise sein, damit Working-Hours Kalender berücksichtigt werden können
				DetailGranularity = Granularities.Minute;
			}
			else
			{
				// detail Granularität kann mit dem aktuell eingestellten Zoom-Level identisch sein:
				DetailGranularity = this.m_Granularity;
			}
			double TickFactor = GranularityHelpers.GetDayFactor(DetailGranularity);
			// DayQuotient converts a matrix index into a day offset from MinDate when the summary
			// bar's start and end are set.
			double DayQuotient = GranularityHelpers.GetDayQuotient(DetailGranularity);

			List<TaskItem> ResourceTasks = new List<TaskItem>();

			// CurrResourceRowIndex is the row of the current resource's header. It advances by the
			// header plus the rows of its expanded children.
			int CurrResourceRowIndex = 0;
			foreach (ResourceItem Res in m_Resources)
			{
				// den Row des Ressourceneintrags immer setzen - das wird dann auch unten für die 
				// Resource-Allocation-Detailbalken benutzt:
				if (Res.Visible == false)
				{
					Res.RowIndex = -1;
					continue;
				}

				// Collects the visible tasks that are allocated to this resource, sorted by date.
				// Keys that match no task are ignored.
				ResourceTasks.Clear();
				foreach (ResourceAllocation RA in Res.ResourceAllocations)
				{
					TaskItem Task = m_Tasks.FindItemByKey(RA.TaskKey);
					if ((Task != null) && (Task.Visible == true))
						ResourceTasks.Add(Task);
				}
				ResourceTasks.Sort(new TaskItemComparerByDate());

				// With the AssignedResources filter, a resource without any visible allocated task
				// gets no row at all.
				if ((ResourceTasks.Count == 0) && (this.m_ResourceViewFilter == ResourceViewFilters.AssignedResources))
				{
					Res.RowIndex = -1;
					continue;
				}

				Res.ClearChildItems();
				Res.RowIndex = CurrResourceRowIndex;
				this.ResourceItems.Add(Res);

				DateTime dtMinDateToConsider = DateTime.MaxValue;
				DateTime dtMaxDateToConsider = DateTime.MinValue;

				// The header takes relative row 0 and the first child takes row 1. If the resource
				// is collapsed, ChildRow stays at 1, so the resource uses a single row and every
				// copy gets the row just below the header.
				int ChildRow = 1;
				foreach (TaskItem o in ResourceTasks)
				{
					if (o.StartDate < dtMinDateToConsider)
						dtMinDateToConsider = o.StartDate;
					if (o.EndDate > dtMaxDateToConsider)
						dtMaxDateToConsider = o.EndDate;

					// Each copy is changed with its events suspended. It loses its dependencies
					// and is detached from its parent, then it is added as a child of the resource
					// and only then given the resource as its parent.
					TaskItem BarCopy = (TaskItem)o.Clone();
					BarCopy.SuspendEvents();
					BarCopy.Dependencies.Clear(); // keine Dependencies auf die Ressourcenbalken
					BarCopy.SetParentItemWithoutModifiedFlag(null); // erst mal den Parent ausklinken, damit KonsistenzChecks passen
					BarCopy.RowIndex = CurrResourceRowIndex + ChildRow;
					BarCopy.Selected = false;

					switch (this.m_ResourceBarStyleMode)
					{
						case ResourceBarStyleModes.UseDefaultBarStyle:
							BarCopy.FormatStyle = (BarFormatStyle)DefaultBarFormatStyle.Clone();
							break;
						case ResourceBarStyleModes.UseResourceBarStyle:
							BarCopy.FormatStyle = (BarFormatStyle)ResourceBarStyle.Clone();
							break;
						case ResourceBarStyleModes.KeepBarColor:
							// bleibt einfach so wie es in der Aufgabe ist
							break;
					}

					Res.AddChild(BarCopy);
					BarCopy.SetParentItemWithoutModifiedFlag(Res);

					BarCopy.ResumeEvents();

					this.m_ResourceBars.Add(BarCopy);


					if (Res.IsExpanded)
					{
						// ResourceItems is extended only while it is shorter than the child's row
						// number, so that list position matches the row index.
						if (ResourceItems.Count <= (CurrResourceRowIndex + ChildRow))
							this.ResourceItems.Add(BarCopy);
						ChildRow++;
					}
				}

				// The resource spans its tasks' earliest start and latest end. With no tasks the
				// sentinels remain, and the check below skips the summary bars.
				Res.StartDate = dtMinDateToConsider;
				Res.EndDate = dtMaxDateToConsider;

				// falls es überhaupt ResourceAllocations gibt
				if ((dtMaxDateToConsider > DateTime.MinValue) && (dtMinDateToConsider < DateTime.MaxValue))
				{
					// One value per cell of DetailGranularity between MinDate and MaxDate. Zero
					// means no load, and negative values are drawn with reduced alpha.
					float[] fResMatrix = Res.ResourceAllocations.DayMatrix(MinDate, MaxDate, Res, DetailGranularity, ResourceBarDrawMode);

					if (fResMatrix.Length > 0) // Wenn es ResourceAllocations gibt...
					{
						int i1 = 0, i2 = 0;
						bool bOut = false;
						// Each run of non-zero cells becomes one summary bar from i1 up to, but
						// not including, i2. For example, with [0,1,1,0.5,0,2], the first bar
						// covers cells 1..3 (i1=1, i2=4), the second covers cell 5 (i1=5, i2=6),
						// and then i1=7 exceeds the length of 6 and ends the loop.
						while ((bOut == false) && (i1 < fResMatrix.Length))
						{
							// erste Position ermitteln, an dem der DayQuotient von 0 ungleich ist
							while ((i1 < fResMatrix.Length) && (fResMatrix[i1] == 0.000))
								i1++;

							// von diesem ersten Punkt aus, die letzte Position ermitteln, an dem der DayQuotient von 0 ungleich ist
							i2 = i1 + 1;
							while ((i2 < fResMatrix.Length) && (fResMatrix[i2] != 0.000))
								i2++;

							// Für alle Positionen zwischen Erster- und Zweiter-Position einen Balken (1 Tag breit)
							// Die Breite ergibt sich aus dem im jeweiligen Bereich herrschenden Wert im fResMatrix.
							if (i1 < fResMatrix.Length)
							{
								double fDayQuotient = fResMatrix[i1];
								double fDayQuotientAbsolute = Math.Abs(fDayQuotient);
								int iFirstDay = i1;
								Color ColorAfterwardsSet1 = Color.Empty;
								List<Color> ColorList1 = new List<Color>();
								List<float> PositionList = new List<float>();
								bool bNeedAlphaBarEnd = false;

								for (int i = i1; i < i2; i++)
								{
									// A new colour segment starts wherever the value changes. The
									// segment that just ended is classed as overloaded if |q| -
									// tolerance > 1, standard if |q| + tolerance >= 1, and
									// underloaded otherwise. For example, with tolerance 0.1: 1.2
									// is overloaded, 0.95 is standard, and 0.5 is underloaded with
									// alpha 127.
									if (fResMatrix[i] != fDayQuotient)
									{
										// ein Farbwechsel wird da angezeigt, wo der DayQuotient anders als in 
										// dem Bereich zuvor aussieht
										if (fDayQuotientAbsolute - this.m_ResourceBarColorTolerance > 1)
										{
											// Ressource bei dem letzten Balken übermässig überlastet
											if (ColorAfterwardsSet1 != Color.Empty)
												ColorList1.Add(ColorAfterwardsSet1);
											if (fDayQuotient > 0)
												ColorAfterwardsSet1 = m_ResourceOverloadColor;
											else
											{
												ColorAfterwardsSet1 = Color.FromArgb(AlphaBarEnd, m_ResourceOverloadColor);
												bNeedAlphaBarEnd = true;
											}
											ColorList1.Add(ColorAfterwardsSet1);
										}
										else if (fDayQuotientAbsolute + this.m_ResourceBarColorTolerance >= 1)
										{
											// Ressource bei dem letzten Balken optimal belegt
											if (ColorAfterwardsSet1 != Color.Empty)
												ColorList1.Add(ColorAfterwardsSet1);
											if (fDayQuotient > 0)
												ColorAfterwardsSet1 = m_ResourceStandardColor;
											else
											{
												ColorAfterwardsSet1 = Color.FromArgb(AlphaBarEnd, m_ResourceStandardColor);
												bNeedAlphaBarEnd = true;
											}
											ColorList1.Add(ColorAfterwardsSet1);
										}
										else
										{
											// Ressource bei dem letzten Balken untelastet
											if (ColorAfterwardsSet1 != Color.Empty)
												ColorList1.Add(ColorAfterwardsSet1);
											if (fDayQuotient >= 0)
												ColorAfterwardsSet1 = Color.FromArgb(Math.Min(255, (int)(255 * fDayQuotientAbsolute)), m_ResourceUnderloadColor);
											else
											{
												ColorAfterwardsSet1 = Color.FromArgb(Math.Min(255, (int)(AlphaBarEnd * fDayQuotientAbsolute)), m_ResourceUnderloadColor);
												bNeedAlphaBarEnd = true;
											}
											ColorList1.Add(ColorAfterwardsSet1);
										}

										// The segment start is stored as a fraction of the run.
										// Colours and positions grow in step, so the ColorBlend
										// arrays have equal length, start at 0 and end at 1.0.
										// Each inner boundary appears twice, which gives a hard
										// edge instead of a fade.
										float SecondPosition = (float)(iFirstDay - i1) / (i2 - i1);
										if (iFirstDay - i1 > 0)
											PositionList.Add(SecondPosition);
										PositionList.Add(SecondPosition);

										fDayQuotient = fResMatrix[i];
										fDayQuotientAbsolute = Math.Abs(fDayQuotient);
										iFirstDay = i;
									}
								}

								// letzben Bereich nachtragen:
								if (fDayQuotientAbsolute - this.m_ResourceBarColorTolerance > 1)
								{
									if (ColorAfterwardsSet1 != Color.Empty)
										ColorList1.Add(ColorAfterwardsSet1);
									else
									{
										if (fDayQuotient > 0)
											ColorList1.Add(m_ResourceOverloadColor);
										else
											ColorList1.Add(Color.FromArgb(AlphaBarEnd, m_ResourceOverloadColor));
									}
									if (fDayQuotient > 0)
										ColorAfterwardsSet1 = m_ResourceOverloadColor;
									else
									{
										ColorAfterwardsSet1 = Color.FromArgb(AlphaBarEnd, m_ResourceOverloadColor);
										bNeedAlphaBarEnd = true;
									}
									ColorList1.Add(ColorAfterwardsSet1);
								}
								else if (fDayQuotientAbsolute + this.m_ResourceBarColorTolerance >= 1)
								{
									if (ColorAfterwardsSet1 != Color.Empty)
										ColorList1.Add(ColorAfterwardsSet1);
									else
									{
										if (fDayQuotient > 0)
											ColorList1.Add(m_ResourceStandardColor);
										else
											ColorList1.Add(Color.FromArgb(AlphaBarEnd, m_ResourceStandardColor));
									}
									if (fDayQuotient > 0)
										ColorAfterwardsSet1 = m_ResourceStandardColor;
									else
									{
										ColorAfterwardsSet1 = Color.FromArgb(AlphaBarEnd, m_ResourceStandardColor);
										bNeedAlphaBarEnd = true;
									}
									ColorList1.Add(ColorAfterwardsSet1);
								}
								else
								{
									if (ColorAfterwardsSet1 != Color.Empty)
										ColorList1.Add(ColorAfterwardsSet1);
									else
									{
										if (fDayQuotient >= 0)
											ColorList1.Add(m_ResourceUnderloadColor);
										else
											ColorList1.Add(Color.FromArgb(AlphaBarEnd, m_ResourceUnderloadColor));
									}
									if (fDayQuotient >= 0)
										ColorAfterwardsSet1 = Color.FromArgb(Math.Min(255, (int)(255 * fDayQuotientAbsolute)), m_ResourceUnderloadColor);
									else
									{
										ColorAfterwardsSet1 = Color.FromArgb(Math.Min(255, (int)(AlphaBarEnd * fDayQuotientAbsolute)), m_ResourceUnderloadColor);
										bNeedAlphaBarEnd = true;
									}
									ColorList1.Add(ColorAfterwardsSet1);
								}

								// The last segment is added after the loop. For example, the run
								// [1,1,0.5] with tolerance 0 gives the colours [S,S,U,U] at
								// positions [0, 0.667, 0.667, 1]. Here S is the standard colour
								// and U is the underload colour with alpha 127.
								float SecondPosition2 = (float)(iFirstDay - i1) / (i2 - i1);
								PositionList.Add(SecondPosition2);
								PositionList.Add(SecondPosition2);
								ColorList1.Add(ColorAfterwardsSet1);
								PositionList.Add(1.0f);

								// jetzt noch einen Balken an diese Position einfügen
								TaskItem b1 = new TaskItem(DetailGranularity);
								b1.SuspendEvents();
								// The bar covers cells i1..i2 converted to time: the start is
								// MinDate plus i1 × DayQuotient days, and the end is MinDate plus
								// i2 × DayQuotient days.
								b1.StartDate = this.MinDate.AddDays(i1 * DayQuotient);
								b1.EndDate = this.MinDate.AddDays(i2 * DayQuotient);
								b1.RowIndex = CurrResourceRowIndex;
								b1.SetParentItemWithoutModifiedFlag(Res);

								// den IsResourceHeaderItem wird nur gesetzt, damit in AutoArrangeLayout in dieser Aufgabe
								// kein Dependency-Array angelegt werden muss. Da am Ende von AutoArrange die Aufgabe
								// eh wieder weggeworfen wird, ist es eine einfache Möglichkeit... ;-)
								b1.IsResourceHeaderItem = true;
								b1.Text = Res.Text;
								b1.Description = Res.Description;
								// The style is cloned, so changing the gradient below does not
								// alter the shared m_ResourceBarStyle.
								b1.FormatStyle = (BarFormatStyle)this.m_ResourceBarStyle.Clone();
								b1.FormatStyle.BackgroundStyle.Gradient = true;
								b1.FormatStyle.BackgroundStyle.GradientBlendStyle = GradientBlendStyle.CustomColorBlend;
								b1.FormatStyle.BackgroundStyle.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Horizontal;
								b1.FormatStyle.BackgroundStyle.Color = Color.Black;
								b1.FormatStyle.BackgroundStyle.ColorEffect = Color.White;

								// If any segment had a negative value, the border is also faded to
								// alpha 80.
								if (bNeedAlphaBarEnd == true)
									b1.FormatStyle.BorderStyle.Color = Color.FromArgb(80, b1.FormatStyle.BorderStyle.Color);

								System.Drawing.Drawing2D.ColorBlend CB = new System.Drawing.Drawing2D.ColorBlend(ColorList1.Count);
								CB.Colors = ColorList1.ToArray();
								CB.Positions = PositionList.ToArray();
								b1.FormatStyle.BackgroundStyle.CustomColorBlend = CB;

								b1.ResumeEvents();

								this.m_ResourceBars.Add(b1);
							}
							// iIndizies für die Suche im FirstResourceMatrix ändern
							i1 = i2 + 1;
							if (i1 > fResMatrix.Length)
								bOut = true;
						}
					}
				}
				CurrResourceRowIndex += ChildRow;
			}
			ResourceTasks.Clear();

			// Stores the working-hours state that these bars were built with.
			this.m_bHeaderWorkingHoursVisible = this.m_HeaderManager.WorkingHoursVisible;

			ResetRowIndexCache();

			CalcParams();

			if (m_LastSelectedItem != null)
				this.SelectGanttItem(m_LastSelectedItem);

			// The bars are now current, so any deferred request made during suspension is cleared
			// before layout resumes.
			this.bCreateResourceBarsCalledDuringSuspend = false;
			this.ResumeItemLayout();

			if (this.AfterCreateResourceBars != null)
				this.AfterCreateResourceBars(this, EventArgs.Empty);
		}


		/// <summary>
		/// Adds up working hours or cost over every pair of resource and task where the task has a
		/// relation to that resource. An empty key matches everything, and a null key throws when
		/// its Length is read. Milestones and hidden tasks are skipped, and selectedOnly keeps only
		/// selected tasks.
		/// </summary>
		private double InternalCalcRessource(string ResourceKey, string TaskKey, bool bFilterSelectedTasks, Gantt.CalcResourceReturnTypes ReturnType)
		{
			double Result = 0;

			foreach (ResourceItem Res in m_Resources)
			{
				if ((ResourceKey.Length <= 0) || (Res.Key == ResourceKey))
				{
					foreach (TaskItem Task in m_Tasks)
					{
						if ((TaskKey.Length <= 0) || (Task.Key == TaskKey))
						{
							if ((Task.IsMilestone == false) && (Task.Visible))
							{
								if ((bFilterSelectedTasks == false) || (Task.Selected))
								{
									ResourceRelation RR = Task.Resources.FindRelation(Res);
									if (RR != null)
									{
										// Kalender wird bereits bei der Berechnung im Cost-Feld der Ressource berücksichtigt !!
										CombinedCalendar combinedCalendar = new CombinedCalendar(Res.CombinedCalendar, Task.CombinedCalendar, Res.TaskCalendarCombinationMode);
										// The hours come from the resource's calendar combined
										// with the task's calendar, using the resource's
										// combination mode.
										double TaskHoursInRange = combinedCalendar.WorkingHoursInRange(Task.StartDate, Task.EndDate).TotalHours;

										switch (ReturnType)
										{
											case CalcResourceReturnTypes.cost:
												// Cost is hours × CostPerHour × Unit. For example, 8
												// hours at 50 per hour with Unit 0.5 gives 200. The
												// hours total ignores Unit, and counts a task once
												// for each matching resource.
												Result += TaskHoursInRange * Res.CostPerHour * RR.Unit;
												break;
											case CalcResourceReturnTypes.hours:
												Result += TaskHoursInRange;
												break;
											default:
												throw (new Exception("Unknown CalcResourceReturnType"));
										}
									}
								}
							}
						}
					}
				}
			}
			return Result;
		}

		public double CalcProjectCost()
		{
			return this.CalcProjectCost("", "", false);
		}
		public double CalcProjectCost(bool FilterSelectedTasks)
		{
			return this.CalcProjectCost("", "", FilterSelectedTasks);
		}
		/// <summary>
		/// A null resource returns 0 instead of summing over all resources.
		/// </summary>
		public double CalcProjectCost(ResourceItem resource)
		{
			if (resource == null)
				return 0.0;
			return this.CalcProjectCost(resource.Key, "", false);
		}
		public double CalcProjectCost(string ResourceKey, string TaskKey, bool FilterSelectedTasks)
		{
			return InternalCalcRessource(ResourceKey, TaskKey, FilterSelectedTasks, CalcResourceReturnTypes.cost);
		}
		public double CalcResourceHours()
		{
			return this.CalcResourceHours("");
		}
		public double CalcResourceHours(ResourceItem item)
		{
			if (item == null)
				return 0.0;
			return CalcResourceHours(item.Key);
		}
		public double CalcResourceHours(string ResourceKey)
		{
			return InternalCalcRessource(ResourceKey, "", false, CalcResourceReturnTypes.hours);
		}

		public double CalcTaskHours()
		{
			return this.CalcTaskHours("");
		}
		public double CalcTaskHours(TaskItem item)
		{
			if (item == null)
				return 0.0;
			return CalcTaskHours(item.Key);
		}
		/// <summary>
		/// Sums each matching task's working hours once, using only the task's own combined
		/// calendar and ignoring resources. Milestones are skipped, but hidden tasks are counted.
		/// </summary>
		public double CalcTaskHours(string TaskKey)
		{
			double Result = 0;
			Calendars.Calendar calendar = null;
			foreach (TaskItem Task in m_Tasks)
			{
				if ((TaskKey.Length <= 0) || (Task.Key == TaskKey))
				{
					if (Task.IsMilestone == false)
					{
						calendar = Task.CombinedCalendar;
						double TaskHoursInRange = calendar.WorkingHoursInRange(Task.StartDate, Task.EndDate).TotalHours;
						Result += TaskHoursInRange;
					}
				}
			}

			return Result;
		}

		/// <summary>
		/// Writes a version number and then tasks, groups, resources, calendars, skills and the
		/// project, in that order. DeSerializeData reads them back in the same order.
		/// </summary>
		public void SerializeData(string fileName)
		// serialisiert die Project-Datenbasis in die angegebene Datei
		{
			if (this.BeforeSerialize != null)
				this.BeforeSerialize(this, EventArgs.Empty);

			Helpers.CursorWait();
			Stream stream = null;
			int iVersion = 2; // 2 aktuelle Version
			try
			{
				BinaryFormatter bf = new BinaryFormatter();
				stream = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None);

				bf.Serialize(stream, iVersion);
				bf.Serialize(stream, this.m_Tasks);
				bf.Serialize(stream, this.m_Groups);
				bf.Serialize(stream, this.m_Resources);
				bf.Serialize(stream, this.m_CalendarList);
				bf.Serialize(stream, this.m_Skills);
				// FillMemberVariables is called just before the project object is written.
				this.m_Project.FillMemberVariables();
				bf.Serialize(stream, this.m_Project);
			}
			catch (Exception)
			{
				Helpers.CursorDefault();
				// kein eigenen Handler - wird hochgeworfen
				throw;
			}
			finally
			{
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
				}
				Helpers.CursorDefault();
			}
		}

		public void SetHistoryModified()
		{
			this.historyGantt.SetHistoryModified();
		}

		/// <summary>
		/// Loads the binary file written by SerializeData. All objects are read into locals first,
		/// so a failed read leaves the current data untouched. Item layout is resumed on every
		/// path.
		/// </summary>
		public void DeSerializeData(string fileName)
		// deserialisiert die Project-Datenbasis aus der angegebenen Datei
		{
			if (this.BeforeDeSerialize != null)
				this.BeforeDeSerialize(this, EventArgs.Empty);

			Helpers.CursorWait();
			Stream stream = null;
			bool bLoaded = false;
			SuspendItemLayout();
			try
			{
				// The file is opened in its own try so an open failure can resume item layout
				// before rethrowing. The main finally block below has not been entered yet.
				stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.None);
			}
			catch (Exception)
			{
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
				}
				this.ResumeItemLayout();
				Helpers.CursorDefault();
				// kein eigenen Handler - wird hochgeworfen
				throw;
			}

			try
			{
				IFormatter formatter = new BinaryFormatter();
				((BinaryFormatter)formatter).Binder = new VersionIndependentDeserializationBinder();

				int iVersion = (int)formatter.Deserialize(stream);

				TaskItemCollection tasks = (TaskItemCollection)formatter.Deserialize(stream);
				GroupItemCollection groups = (GroupItemCollection)formatter.Deserialize(stream);
				ResourceItemCollection resources = (ResourceItemCollection)formatter.Deserialize(stream);
				Calendars.CalendarCollection calendars = (Calendars.CalendarCollection)formatter.Deserialize(stream);
				SkillItemCollection skills = (SkillItemCollection)formatter.Deserialize(stream);
				clsProject project = (clsProject)formatter.Deserialize(stream);

				// The cache is cleared right before the collections are replaced, because the
				// cached items belong to the old data.
				this.ResetRowIndexCache();
				this.m_Tasks = tasks;
				this.m_Groups = groups;
				this.m_Resources = resources;
				this.m_CalendarList = calendars;
				this.m_Skills = skills;
				this.m_Project = project;
				bLoaded = true;
			}
			catch (Exception)
			{
				Helpers.CursorDefault();
				// kein eigenen Handler - wird hochgeworfen
				throw;
			}
			finally
			{
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
				}

				// Everything below runs only after a complete read. Calendars are finalized first
				// and a default calendar is ensured, then tasks, groups, resources, skills and the
				// project follow.
				if (bLoaded)
				{
					this.m_CalendarList.FinalizeDeSerialization(this);
					this.m_CalendarList.AddDefaultCalendar(); // Sicherstellen, dass es einen Default-Calendar immer gibt !
					this.m_Tasks.FinalizeDeSerialization(this);
					this.m_Groups.FinalizeDeSerialization(this);
					this.m_Resources.FinalizeDeSerialization(this);
					this.m_Skills.FinalizeDeSerialization(this);
					this.m_Project.FinalizeDeSerialization(this);
					this.SetupCollectionEvents();

					// sicherstellen, dass die selectierten Items auch tatsächlich auf die Nodes im Tree zeigen:
					this.RebuildSelectedItems();
					this.HistoryClear();

					// Die Standard-Ansicht ist eigentlich die Tasks-Ansicht
					this.ViewMode = ViewModes.Tasks;

					RecalculateTasks();
					AutoMoveItemsUpdate();
					this.CalcParams(true);

					this.ResetModified();
				}
				this.ResumeItemLayout();

				Helpers.CursorDefault();
			}
		}

		/// <summary>
		/// Assigns each task's StartDate to itself inside BeginEdit/EndEdit(true), so the setter
		/// and the edit commit run again on the current value.
		/// </summary>
		private void FixTaskStartDates()
		{
			foreach (TaskItem t in m_Tasks)
			{
				t.BeginEdit();
				t.StartDate = t.StartDate;
				t.EndEdit(true);
			}
		}

		/// <summary>
		/// The whole XML text is built in memory before the file is opened, so a failure in GetXML
		/// leaves an existing file unchanged. The file is overwritten, not appended.
		/// </summary>
		public void SerializeDataXML(string fileName, bool KSVersion = false)
		// serialisiert die Project-Datenbasis als XML in die angegebene Datei
		{
			if (this.BeforeSerialize != null)
				this.BeforeSerialize(this, EventArgs.Empty);

			Helpers.CursorWait();

			XMLProjectAdapter xmlGantt = new XMLProjectAdapter(this);
			StreamWriter sw = null;
			try
			{
				string document = xmlGantt.GetXML(KSVersion);
				sw = new StreamWriter(fileName, false);
				sw.Write(document);
				sw.Flush();
			}
			catch (Exception)
			{
				Helpers.CursorDefault();
				// kein Handler vorhanden, wird hochgeworfen...
				throw;
			}
			finally
			{
				if (sw != null)
				{
					sw.Close();
					sw.Dispose();
				}
				Helpers.CursorDefault();
			}
		}

		/// <summary>
		/// Loads XML through XMLProjectAdapter. DifferentialLoad chooses FinalizeDifferentialLoad
		/// over a full FinalizeDeserialization. Unlike the binary load, item layout is not
		/// suspended here.
		/// </summary>
		public void DeSerializeDataXML(string fileName, bool DifferentialLoad, bool KSVersion = false)
		// deserialisiert die Project-Datenbasis aus der angegebenen XML-Datei
		{
			if (this.BeforeDeSerialize != null)
				this.BeforeDeSerialize(this, EventArgs.Empty);

			Helpers.CursorWait();

			XMLProjectAdapter xmlGantt = new XMLProjectAdapter(this);
			StreamReader sw = null;
			try
			{
				this.ResetRowIndexCache();

				// The second argument makes StreamReader detect the text encoding from the file's
				// byte order mark.
				sw = new StreamReader(fileName, true);
				string document = sw.ReadToEnd();
				xmlGantt = (XMLProjectAdapter)xmlGantt.SetXML(document, KSVersion);

				if (DifferentialLoad)
					xmlGantt.FinalizeDifferentialLoad(this);
				else
					xmlGantt.FinalizeDeserialization(this);
			}
			catch (Exception)
			{
				Helpers.CursorDefault();
				// kein eigenen Handler - wird hochgeworfen
				throw;
			}
			finally
			{
				if (sw != null)
				{
					sw.Close();
					sw.Dispose();
				}

				// Runs even when loading failed: the selection is cleared and rebuilt, and the
				// collection events are set up again.
				this.SelectNone();
				this.RebuildSelectedItems();
				this.SetupCollectionEvents();
				Helpers.CursorDefault();
			}
		}

		/// <summary>
		/// Each collection is checked against itself in a fixed order: skills, calendars,
		/// resources, groups, then tasks. The finally block always rebuilds the selection and
		/// resumes item layout, even if a check throws.
		/// </summary>
		public void FixConsistency()
		{
			// Lock events firing
			SuspendItemLayout();

			try
			{
				m_Skills.FixConsistency(m_Skills);
				m_CalendarList.FixConsistency(m_CalendarList);
				m_Resources.FixConsistency(m_Resources);
				m_Groups.FixConsistency(m_Groups);
				m_Tasks.FixConsistency(m_Tasks);
			}
			finally
			{
				// Resume item layout again
				RebuildSelectedItems();
				ResumeItemLayout();
			}
		}

	}
}
