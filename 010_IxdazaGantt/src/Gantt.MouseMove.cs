/*
 * Handles mouse movement over the chart and the timer that keeps a drag going once the pointer
 * reaches an edge. OnMouseMove picks one mode from flags set elsewhere: panning the time axis,
 * moving selected bars, resizing them, drawing a selection rectangle, or plain hover that sets the
 * cursor and prepares a tooltip. In the drag modes, a pointer at a client edge stores a direction
 * code from 1 to 4 in tmrMoveDirection and enables tmrMove instead of editing. tmrMove_Tick then
 * scrolls one step and shifts the saved drag baselines (BarMovingStartDates, BarSizingDates,
 * rectangle corners) by the scrolled amount, so the next mouse event stays consistent. Both
 * methods share MouseStartX/Y and per-item baseline lists that are indexed in step with
 * m_SelectedItems, and both end by invalidating the control.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using Ixdaza.Gantt.Dialogs;

namespace Ixdaza.Gantt {
    /// <summary>
    ///  Represents the Gantt chart control.
    /// </summary>
    public sealed partial class Gantt : Control, ISupportInitialize,  ITaskItemCollectionOwner, IGroupItemCollectionOwner,IResourceItemCollectionOwner,ISkillItemCollectionOwner, ICalendarItemCollectionOwner,IGanttHistoryProxyOwner {

        /// <summary>
        ///  Handles the OnMouseMove event.
        /// </summary>
        protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
        {
            // The standard MouseMove event is raised first, before any of the control's own
            // handling below.
            base.OnMouseMove(e);
            // Gantt diagrams stop a pending tooltip timer only when the pointer differs from the
            // saved spot in both X and Y. Other diagram types use a 4-pixel tolerance and also
            // hide a shown tooltip. Example: armed at (100,50), a move to (104,50) keeps it, while
            // (105,50) stops and hides it.
            if (this.m_DiagramType == Gantt.DiagramTypes.Gantt)
            {
                if (e.X != this.TooltipX && (e.Y != this.TooltipY))
                {
                    this.tmrToolTip.Stop();
                }
            }
            else if (((System.Math.Abs(e.X - this.TooltipX) > 4) || (System.Math.Abs(e.Y - this.TooltipY) > 4)))
            {
                this.tmrToolTip.Stop();
                this.HideTooltip();
            }

            // Ctrl is read once per event. Moving a bar with Ctrl rounds to whole days. Sizing
            // with Ctrl uses a half-day offset and then a day floor or ceiling.
            bool bControl = (Control.ModifierKeys & Keys.Control) == Keys.Control;
            // Pan mode: dragging moves the visible date range opposite to the mouse, keeping the
            // span width.
            if (this.bMouseMooving)
            {
                this.Cursor = Cursors.NoMoveHoriz;
                this.HideTooltip();
                // DeltaDays is the visible span in days, and dtUnit converts pixels to days.
                // Example: a 30-day span over 600 px gives 0.05 days per pixel, so dragging 100 px
                // left (MouseStartX - e.X = 100) moves the start 5 days later.
                double xMax = this.DeltaDays;
                double dtUnit = xMax / this.ClientRectangle.Width;
                // The start is derived from MouseStartDate and the total offset since the press,
                // not added up per event, so snapping below does not accumulate drift from one
                // event to the next.
                System.DateTime newStartDate = this.MouseStartDate.AddDays(dtUnit * ((double)(this.MouseStartX - e.X)));
                System.DateTime newEndDate;
                // With ZoomLevel_0 as the maximum zoom level, the start snaps down to the chart
                // granularity. Otherwise it snaps down only to the minute.
                if ((this.m_MaxZoomLevel == Gantt.ZoomLevels.ZoomLevel_0))
                {
                    newStartDate = GranularityHelpers.FloorDate(newStartDate, this.m_Granularity);
                }
                else
                {
                    newStartDate = GranularityHelpers.FloorDate(newStartDate, Granularities.Minute);
                }

                // The end is rebuilt from the snapped start, so the visible span keeps exactly
                // xMax days.
                newEndDate = newStartDate.AddDays(xMax);
                // A start earlier than the current one is reported as ScrollRight. Any other
                // start, including an equal one, is reported as ScrollLeft.
                HorizontalScrollActions scrollAction = HorizontalScrollActions.Other;
                if ((newStartDate < this.m_StartDate))
                {
                    scrollAction = HorizontalScrollActions.ScrollRight;
                }
                else
                {
                    scrollAction = HorizontalScrollActions.ScrollLeft;
                }

                // A BeforeHorizontalScroll handler can cancel the pan. In that case neither date
                // changes and nothing is repainted.
                if ((this.BeforeHorizontalScroll != null))
                {
                    GanttStartEndCancelEventArgs ev = new GanttStartEndCancelEventArgs(newStartDate, newEndDate, scrollAction);
                    this.BeforeHorizontalScroll(this, ev);
                    if (ev.Cancel)
                    {
                        return;
                    }
                }

                // The dates are committed only after the cancel check. AfterHorizontalScroll then
                // reports the same direction value.
                this.m_StartDate = newStartDate;
                this.m_EndDate = newEndDate;
                if ((this.AfterHorizontalScroll != null))
                {
                    this.AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(scrollAction));
                }

                this.Invalidate();
            }
            else if (this.bBarMoving)
            {
                // Bar move mode: every selected item shifts in time by the pointer offset and may
                // also change rows.
                this.HideTooltip();
                // While the press flag is still set, moves under 3 px on both axes are ignored, so
                // a click does not nudge a bar. Once the threshold is passed the flag is cleared,
                // and later small moves are applied.
                if ((this.bMouseDownFlag && (System.Math.Abs(e.X - this.MouseStartX) < 3) && (System.Math.Abs(e.Y - this.MouseStartY) < 3)))
                {
                    return;
                }

                this.bMouseDownFlag = false;
                this.Cursor = Cursors.SizeAll;
                // One undo point is set per drag, on the first real move and before any item
                // changes, so undo restores the positions the bars had before the drag.
                if (this.bSetHistoryOnFirstMoveResizeFlag)
                {
                    this.bSetHistoryOnFirstMoveResizeFlag = false;
                    this.HistorySetUndoPoint();
                }

                // Edge codes: 1 means the left edge, and 2 the right edge less a visible vertical
                // scrollbar. Code 3 means the top of the bar area, but only when already scrolled
                // down (ScrollOffsetY below zero). Code 4 means the bottom. They are tested in
                // that order, so a corner picks the horizontal code.
                this.tmrMoveDirection = 0;
                int VScrollBarWitdh = 0;
                if (this.vScrollBar.Visible)
                {
                    VScrollBarWitdh = this.vScrollBar.Width;
                }

                if ((e.X <= 0))
                {
                    this.tmrMoveDirection = 1;
                }
                else if (((e.X + 1) >= (this.ClientRectangle.Right - VScrollBarWitdh)))
                {
                    this.tmrMoveDirection = 2;
                }
                else if (((e.Y <= this.m_BarAreaTop) && (this.ScrollOffsetY < 0)))
                {
                    this.tmrMoveDirection = 3;
                }
                else if (((e.Y + 1) >= this.ClientRectangle.Bottom))
                {
                    this.tmrMoveDirection = 4;
                }

                // At an edge this event makes no edit. tmrMove_Tick does the scrolling and
                // shifting until the pointer moves back inside.
                if ((this.tmrMoveDirection > 0))
                {
                    this.tmrMove.Enabled = true;
                    return;
                }

                this.tmrMove.Enabled = false;
                // The same pixel-to-day scale as panning, taken from the current visible span.
                double xMax = this.DeltaDays;
                double dtUnit = xMax / this.ClientRectangle.Width;
                System.DateTime newDate;
                bool bOutsideBounds = false;
                int i = 0;
                bool bFirstItem = true;
                // i indexes BarMovingStartDates and BarMovingRowIndices in the order of
                // m_SelectedItems. Those lists must hold one entry per selected item in that
                // order. i advances for every item, including skipped ones, to keep the alignment.
                foreach (GanttItem item in this.m_SelectedItems)
                {
                    // Every selected item is bracketed by BeginEdit and EndEdit, even when neither
                    // its date nor its row changes.
                    item.BeginEdit();
                    // DateTime.MaxValue marks an item or baseline with no start date. Such items
                    // are not shifted in time.
                    if (((item.StartDate != System.DateTime.MaxValue) && (this.BarMovingStartDates[i] != System.DateTime.MaxValue)))
                    {
                        // The new start is the baseline plus pointer offset times dtUnit, later
                        // when the mouse moves right. Example: a Jan 10 baseline, 0.05 days per
                        // pixel and 40 px to the right give +2 days, so Jan 12 before rounding.
                        newDate = this.BarMovingStartDates[i].AddDays(-dtUnit * ((double)(this.MouseStartX - e.X)));
                        // Ctrl rounds to the nearest whole day. Without it, the chart granularity
                        // is used.
                        if (bControl)
                        {
                            newDate = GranularityHelpers.RoundDate(newDate, Granularities.Day);
                        }
                        else
                        {
                            newDate = GranularityHelpers.RoundDate(newDate, this.m_Granularity);
                        }

                        item.StartDate = newDate;
                    }

                    // A negative row baseline means the item takes no part in vertical moves.
                    if ((this.BarMovingRowIndices[i] >= 0))
                    {
                        // The group keeps its shape: each item holds its original offset from the
                        // row where the drag began. Example: drag started on row 5, item baseline
                        // 7, pointer now over row 9, so 9 + (7 - 5) = 11.
                        int newRowIndex = (this.RowIndexFromPoint(e.Y) + (this.BarMovingRowIndices[i] - this.BarMovingStartRowIndex));
                        // Bounds are decided once, from the first item that takes part, and then
                        // apply to the whole group, so the group moves rows together or not at
                        // all.
                        if (bFirstItem)
                        {
                            // The row is out of bounds below 0 or more than one past
                            // BarMovingMaxRowIndex. Dropping into one new row after the last is
                            // allowed.
                            bOutsideBounds = (newRowIndex < 0) || ((newRowIndex > (this.BarMovingMaxRowIndex + 1)));
                            // In resource plans, the last baseline entry marks the bottom of the
                            // group. If it would pass MaxRowIndex, unlocked items are pinned so
                            // that entry lands on MaxRowIndex with spacing kept. Example:
                            // MaxRowIndex 10 and baselines [3,5] put item 0 on 10 - (5 - 3) = 8
                            // and item 1 on 10.
                            if ((this.m_DiagramType == Gantt.DiagramTypes.ResourcePlan))
                            {
                                if (((this.RowIndexFromPoint(e.Y) + this.BarMovingRowIndices[(this.BarMovingRowIndices.Count - 1)]) - this.BarMovingStartRowIndex) > this.MaxRowIndex)
                                {
                                    bOutsideBounds = true;
                                    for (int j = 0; (j < this.m_SelectedItems.Count); j++)
                                    {
                                        GanttItem resItem = this.m_SelectedItems[j];
                                        if ((resItem.LockToRow == false))
                                        {
                                            resItem.m_RowIndex = (this.MaxRowIndex - (this.BarMovingRowIndices[(this.BarMovingRowIndices.Count - 1)] - this.BarMovingRowIndices[j]));
                                        }
                                    }

                                }
                                else if ((newRowIndex < 0))
                                {
                                    // If the first item would go above row 0, unlocked items are
                                    // pinned so the first baseline lands on row 0. Each item's row
                                    // becomes its baseline minus the first one.
                                    for (int j = 0; (j < this.m_SelectedItems.Count); j++)
                                    {
                                        GanttItem resItem = this.m_SelectedItems[j];
                                        if ((resItem.LockToRow == false))
                                        {
                                            resItem.m_RowIndex = (this.BarMovingRowIndices[j] - this.BarMovingRowIndices[0]);
                                        }
                                    }
                                }
                            }
                        }

                        // In the normal case, each unlocked item takes its new row, floored at 0.
                        // LockToRow items keep their row in every branch.
                        if (((bOutsideBounds == false) 
                                    && (item.LockToRow == false)))
                        {
                            item.m_RowIndex = Math.Max(0, newRowIndex);
                        }

                        bFirstItem = false;
                    }

                    // Moves commit through EndEdit with true as the first argument and fromLeft,
                    // unlike resizing, which passes false.
                    item.EndEdit(true, GanttItem.TaskShiftModes.fromLeft, false);
                    i++;
                }

                this.Invalidate();
                // MovingItem reports the single BarMovingItem, not each selected item.
                if ((this.MovingItem != null))
                {
                    this.MovingItem(this, new GanttItemEventArgs(this.BarMovingItem));
                }
            }
            else if (this.bBarSizing)
            {
                // Resize mode: one edge of each selected bar follows the pointer. bBarSizingLeft
                // selects which edge.
                this.HideTooltip();
                this.Cursor = Cursors.VSplit;
                // Unlike moving, the undo point waits only until the pointer has left its exact
                // press position. It is then set once.
                if (this.bSetHistoryOnFirstMoveResizeFlag)
                {
                    if ((e.X != this.MouseStartX) || (e.Y != this.MouseStartY))
                    {
                        this.HistorySetUndoPoint();
                        this.bSetHistoryOnFirstMoveResizeFlag = false;
                    }
                }

                // Same edge codes as moving, except the right edge ignores the vertical scrollbar
                // width.
                this.tmrMoveDirection = 0;
                if ((e.X <= 0))
                {
                    this.tmrMoveDirection = 1;
                }
                else if (((e.X + 1) >= this.ClientRectangle.Right))
                {
                    this.tmrMoveDirection = 2;
                }
                else if (((e.Y <= this.m_BarAreaTop) && (this.ScrollOffsetY < 0)))
                {
                    this.tmrMoveDirection = 3;
                }
                else if (((e.Y + 1) >= this.ClientRectangle.Bottom))
                {
                    this.tmrMoveDirection = 4;
                }

                if ((this.tmrMoveDirection > 0))
                {
                    this.tmrMove.Enabled = true;
                    return;
                }

                this.tmrMove.Enabled = false;
                double xMax = this.DeltaDays;
                double dtUnit = xMax / this.ClientRectangle.Width;
                System.DateTime newDate;
                bool bOutside = false;
                int i = 0;
                bool bFirstItem = true;
                // BarSizingDates holds each item's baseline for the dragged edge: the start when
                // sizing left, the end otherwise. Entries at MinValue or MaxValue, and milestones,
                // are skipped.
                foreach (GanttItem item in this.m_SelectedItems)
                {
                    bool bIsMilestone = item.ItemType == GanttItemType.TaskItem && ((TaskItem)(item)).IsMilestone == true;
                    if (this.BarSizingDates[i] != System.DateTime.MinValue && this.BarSizingDates[i] != System.DateTime.MaxValue && !bIsMilestone)
                    {
                        // Try resizing
                        double addeddate;
                        // addeddate is half a granularity unit, or half a day with Ctrl. It is
                        // added for the left edge and subtracted for the right. With the floor or
                        // ceiling below, this turns snapping into rounding to the nearest day.
                        if (bControl)
                        {
                            // Ctrl snaps to whole days
                            addeddate = 0.5;
                        }
                        else
                        {
                            addeddate = GranularityHelpers.GetDayQuotient(item.Granularity) / 2d;
                        }

                        if (this.bBarSizingLeft)
                        {
                            // Example with Ctrl and a left edge: a baseline of Jan 10 00:00 with
                            // no movement gives +0.5, so Jan 10 12:00, floored to Jan 10. With 10
                            // px right at 0.05 days per pixel, it gives Jan 11 00:00, floored to
                            // Jan 11.
                            newDate = this.BarSizingDates[i].AddDays(-dtUnit * ((double)(this.MouseStartX - e.X)) + addeddate);
                        }
                        else
                        {
                            newDate = this.BarSizingDates[i].AddDays(-dtUnit * ((double)(this.MouseStartX - e.X)) - addeddate);
                        }

                        // The floor for the left edge and the ceiling for the right edge apply
                        // only with Ctrl. Without Ctrl, the half-unit offset stays and this method
                        // does no rounding.
                        if (bControl)
                        {
                            if (this.bBarSizingLeft)
                            {
                                newDate = GranularityHelpers.FloorDate(newDate, Granularities.Day);
                            }
                            else
                            {
                                newDate = GranularityHelpers.CeilDate(newDate, Granularities.Day);
                            }
                        }

                        // The first resized item decides whether the drag has collapsed the bar.
                        // The minimum length is one granularity unit, dInterval days.
                        if (bFirstItem)
                        {
                            double dInterval = GranularityHelpers.GetDayQuotient(item.Granularity);
                            if (this.bBarSizingLeft)
                            {
                                // Example: end Jan 20, dInterval 1 and a new start of Jan 19 12:00
                                // give 0.5 ≤ 1. The bar is out of bounds and its start is pinned
                                // to Jan 19.
                                bOutside = item.EndDate.Subtract(newDate).TotalDays <= dInterval;
                                if (bOutside)
                                {
                                    item.BeginEdit();
                                    item.StartDate=item.EndDate.AddDays(-dInterval);
                                    item.EndEdit(false, GanttItem.TaskShiftModes.fromLeft, false);
                                }
                            }
                            else
                            {
                                bOutside = newDate.Subtract(item.StartDate).TotalDays <= dInterval;
                                if (bOutside)
                                {
                                    item.BeginEdit();
                                    item.EndDate = item.StartDate.AddDays(dInterval);
                                    item.EndEdit(false, GanttItem.TaskShiftModes.fromRight, false);
                                }
                            }
                        }

                        // Once the first item is out of bounds, no item is resized by this event.
                        // Only the first was pinned above.
                        if (bOutside==false)
                        {
                            if (this.bBarSizingLeft)
                            {
                                item.BeginEdit();
                                item.StartDate = newDate;
                                item.EndEdit(false, GanttItem.TaskShiftModes.fromLeft, false);
                            }
                            else
                            {
                                item.BeginEdit();
                                item.EndDate = newDate;
                                item.EndEdit(false, GanttItem.TaskShiftModes.fromRight, false);
                            }
                        }

                        // bFirstItem is cleared only after an item that took part, so the first
                        // dated, non-milestone item decides.
                        bFirstItem = false;
                    }

                    i++;
                }

                this.Invalidate();
                // Resizing also raises MovingItem, passing BarSizingItem.
                if ((this.MovingItem != null))
                {
                    this.MovingItem(this, new GanttItemEventArgs(this.BarSizingItem));
                }
            }
            else if (this.bRectangleSelection)
            {
                // Rectangle selection uses the same edge codes as moving.
                this.tmrMoveDirection = 0;
                int VScrollBarWitdh = 0;
                if (this.vScrollBar.Visible)
                {
                    VScrollBarWitdh = this.vScrollBar.Width;
                }
                if ((e.X <= 0))
                {
                    this.tmrMoveDirection = 1;
                }
                else if (((e.X + 1) >= (this.ClientRectangle.Right - VScrollBarWitdh)))
                {
                    this.tmrMoveDirection = 2;
                }
                else if (((e.Y <= this.m_BarAreaTop) && (this.ScrollOffsetY < 0)))
                {
                    this.tmrMoveDirection = 3;
                }
                else if ((((e.Y + 1) >= this.ClientRectangle.Bottom) && this.vScrollBar.Visible && (this.vScrollBar.Value + this.vScrollBar.LargeChange < this.vScrollBar.Maximum)))
                {
                    this.tmrMoveDirection = 4;
                }

                if ((this.tmrMoveDirection > 0))
                {
                    this.tmrMove.Enabled = true;
                    return;
                }
                //otherwise lets stop the timer:
                this.tmrMove.Enabled = false;
                // P2 follows the pointer, with Y clamped between the bar area top and the last
                // client pixel row. X is not clamped. P1 stays as the anchor.
                this.RectangleSelectionP2 = new System.Drawing.Point(e.X, Math.Min(this.ClientRectangle.Bottom-1, Math.Max(this.m_BarAreaTop, e.Y)));

                this.Invalidate();
            }
            else
            {
                // Hover mode: the item under the pointer is found, and ItemHover is raised on
                // every move, even when nothing is hit.
                this.m_LastHoverItem = this.FindItem(e.X, e.Y);
                if ((this.ItemHover != null))
                {
                    this.ItemHover(this, new GanttItemEventArgs(this.m_LastHoverItem));
                }

                if ((this.m_LastHoverItem != null))
                {
                    // Resize handles exist only for selected, non-milestone task items, with both
                    // resizing and editing allowed, in the default view mode.
                    if ((this.m_LastHoverItem.ItemType == GanttItemType.TaskItem 
                                // If this item is selected and is a non milestone GanttItem, then we should
                                // perform some different MouseHit checks
                                && (this.m_LastHoverItem.Selected == true)
                                && (((TaskItem)(this.m_LastHoverItem)).IsMilestone == false)
                                && this.m_AllowItemResize 
                                && this.m_AllowEdit
                                && this.m_ViewMode == Gantt.ViewModes.Default))
                    {
                        // Each handle is a 3-pixel strip centred on a bar edge, from one pixel
                        // before it to one after. A pointer in either strip shows VSplit and
                        // returns before any tooltip is prepared.
                        Rectangle leftRect = new Rectangle(this.m_LastHoverItem.Bounds.Left - 1, this.m_LastHoverItem.Bounds.Top, 3, this.m_LastHoverItem.Bounds.Height);
                        Rectangle rightRect = new Rectangle(this.m_LastHoverItem.Bounds.Right - 1, this.m_LastHoverItem.Bounds.Top, 3, this.m_LastHoverItem.Bounds.Height);
                        Rectangle cursorRect = new Rectangle(e.X, e.Y, 1, 1);
                        if ((cursorRect.IntersectsWith(leftRect) || cursorRect.IntersectsWith(rightRect)))
                        {
                            this.Cursor = Cursors.VSplit;
                            this.HideTooltip();
                            return;
                        }
                    }

                    this.Cursor = Cursors.Hand;
                    // A tooltip is prepared only when tooltips are enabled and none is showing.
                    // The saved position feeds the movement tolerance at the top of this method.
                    if ((this.m_BarTooltips != Gantt.TooltipDisplayOptions.None) && (this.bTooltipShown == false))
                    {
                        this.TooltipX = e.X;
                        this.TooltipY = e.Y;
                        string itemtext = this.m_LastHoverItem.Text;
                        // In Resources view, non-header items get the unit display string of their
                        // relation to the parent resource. Any exception from the lookup or casts
                        // is swallowed, leaving the plain text.
                        if ((this.m_ViewMode == Gantt.ViewModes.Resources) 
                                    && (((TaskItem)(this.m_LastHoverItem)).IsResourceHeaderItem == false))
                        {
                            try {
                                var rel=((TaskItem)(this.m_LastHoverItem)).Resources.FindRelation(((ResourceItem)(((TaskItem)(this.m_LastHoverItem)).ParentItem)));
                                if (rel != null) {
                                    itemtext += " - " + rel.UnitDisplayString;
                                }
                            } catch {
                                ;
                            }
                        }
                        // Builds TooltipText from the chosen option. Sections are separated by
                        // CRLF, with a blank line before the description.
                        switch (this.m_BarTooltips)
                        {
                            case Gantt.TooltipDisplayOptions.Text:
                                this.TooltipText = itemtext;
                                break;
                            case Gantt.TooltipDisplayOptions.Description:
                                if (!string.IsNullOrEmpty(this.m_LastHoverItem.Description))
                                {
                                    this.TooltipText = this.m_LastHoverItem.Description + "\r\n";
                                }

                                break;
                            case Gantt.TooltipDisplayOptions.TextAndDescription:
                                this.TooltipText = itemtext;
                                if (!string.IsNullOrEmpty(this.m_LastHoverItem.Description))
                                {
                                    this.TooltipText = this.TooltipText + "\r\n\r\n" + this.m_LastHoverItem.Description + "\r\n";
                                }

                                break;
                            case Gantt.TooltipDisplayOptions.TextAndDate:
                                // Three lines: the item text, its displayed date range and its
                                // displayed duration.
                                this.TooltipText = itemtext + "\r\n" + this.m_LastHoverItem.DateRangeForDisplay + "\r\n" + this.m_LastHoverItem.DurationForDisplay;
                                break;
                            case Gantt.TooltipDisplayOptions.TextAndDateAndDescription:
                                this.TooltipText = itemtext + "\r\n" + this.m_LastHoverItem.DateRangeForDisplay + "\r\n" + this.m_LastHoverItem.DurationForDisplay;
                                if (!string.IsNullOrEmpty(this.m_LastHoverItem.Description))
                                {
                                    this.TooltipText = this.TooltipText + "\r\n\r\n" + this.m_LastHoverItem.Description + "\r\n";
                                }
                                break;
                            case Gantt.TooltipDisplayOptions.TextAndDateAndDescriptionAndDependencies:
                                this.TooltipText = itemtext + "\r\n" + this.m_LastHoverItem.DateRangeForDisplay + "\r\n" + this.m_LastHoverItem.DurationForDisplay;
                                if (!string.IsNullOrEmpty(this.m_LastHoverItem.Description))
                                {
                                    this.TooltipText = this.TooltipText + "\r\n\r\n" + this.m_LastHoverItem.Description + "\r\n";
                                }

                                // For task items, the Text of each dependency's Task is listed
                                // below a header. The header caption comes from the TaskEditDialog
                                // resources key "tabPageDependencies.Text", so it matches that
                                // dialog's localized tab name.
                                if (this.m_LastHoverItem.ItemType == GanttItemType.TaskItem)
                                {
                                    TaskItem itm = (TaskItem)(this.m_LastHoverItem);
                                    this.m_LastHoverItem.GanttControl.Tasks.FindItemByKey(itm.Key);
                                    List<TaskItem> allItems = new List<TaskItem>();
                                    List<string> dependencyItems = new List<string>();
                                    allItems.AddRange(this.m_LastHoverItem.GanttControl.Tasks);
                                    allItems.Sort(new TaskItemComparerByRowIndex());
                                    foreach (TaskRelation rel in itm.Dependencies)
                                    {
                                        TaskItem prnt = rel.Task;
                                        dependencyItems.Add(prnt.Text);
                                    }

                                    if (dependencyItems.Count > 0)
                                    {
                                        // The header is added only when at least one dependency
                                        // exists.
                                        this.TooltipText = this.TooltipText + "\r\n---- " + ((new ComponentResourceManager(typeof(TaskEditDialog)))).GetString("tabPageDependencies.Text") + "";
                                        foreach (string Item in dependencyItems)
                                        {
                                            this.TooltipText = this.TooltipText + "\r\n" + Item;
                                        }
                                    }
                                }

                                break;
                            case Gantt.TooltipDisplayOptions.Custom:
                                // With the Custom option, the text is the return value of the
                                // ItemTooltip handler.
                                if (this.ItemTooltip != null)
                                {
                                    this.TooltipText = this.ItemTooltip(this, new GanttItemEventArgs(this.m_LastHoverItem));
                                }

                                break;
                        }

                        // The tooltip timer starts only when there is text. Moving beyond the
                        // tolerance stops it at the top of this method.
                        if (!string.IsNullOrEmpty(this.TooltipText))
                        {
                            this.tmrToolTip.Start();
                        }
                    }
                }
                else
                {
                    // With nothing under the pointer, the default cursor returns and any tooltip
                    // is hidden.
                    this.Cursor = Cursors.Default;
                    this.HideTooltip();
                }
            }
        }

        /// <summary>
        ///  Handles the tmrMove.Tick event.
        /// </summary>
        private void tmrMove_Tick(object sender, System.EventArgs e)
        {
            // The view start and vertical offset are saved before scrolling, so the amount
            // scrolled can be measured afterwards.
            System.DateTime ODt1 = this.m_StartDate;
            int i;
            System.TimeSpan dt;
            int OldScrollOffsetY;
            int mouse;
            bool bOutsideBounds;
            OldScrollOffsetY = this.ScrollOffsetY;
            // Codes from OnMouseMove: 1 (left edge) calls ShiftRight and 2 (right edge) calls
            // ShiftLeft. 3 scrolls up and 4 scrolls down, each followed by CalcParams before the
            // row lookups below.
            switch (this.tmrMoveDirection)
            {
                case 1:
                    this.ShiftRight();
                    break;
                case 2:
                    this.ShiftLeft();
                    break;
                case 3:
                    this.ScrollUp();
                    this.CalcParams();
                    break;
                case 4:
                    this.ScrollDown();
                    this.CalcParams();
                    break;
            }

            System.DateTime dtt;
            if (this.bBarMoving)
            {
                // After a horizontal step, dt is how far the view start moved. Each baseline is
                // shifted by dt, so the next OnMouseMove, still measured from MouseStartX, lines
                // up with the scrolled view. Example: a view moved 1 day earlier gives dt = -1
                // day.
                if ((this.tmrMoveDirection <= 2))
                {
                    dt = this.m_StartDate.Subtract(ODt1);
                    i = 0;
                    foreach (GanttItem item in this.m_SelectedItems)
                    {
                        if (item.StartDate != System.DateTime.MaxValue 
                                    && this.BarMovingStartDates[i] != System.DateTime.MaxValue)
                        {
                            this.BarMovingStartDates[i] = this.BarMovingStartDates[i].Add(dt);
                            item.BeginEdit();
                            // At the left edge the start is set BarMovingDeltaLeft before the
                            // shifted baseline. At the right edge it is set BarMovingDeltaRight
                            // after it.
                            if ((this.tmrMoveDirection == 1))
                            {
                                item.StartDate = this.BarMovingStartDates[i].Subtract(this.BarMovingDeltaLeft);
                            }
                            else
                            {
                                item.StartDate = this.BarMovingStartDates[i].Add(this.BarMovingDeltaRight);
                            }
                            item.EndEdit(true, GanttItem.TaskShiftModes.fromLeft, false);
                        }

                        i++;
                    }
                }
                else
                {
                    // After a vertical step, the row is read at the edge the pointer is on: the
                    // bar area top for code 3, the last client pixel row for code 4. The group row
                    // rules then match OnMouseMove.
                    bOutsideBounds = false;
                    if ((this.tmrMoveDirection == 3))
                    {
                        mouse = this.m_BarAreaTop;
                    }
                    else
                    {
                        mouse = (this.ClientRectangle.Bottom - 1);
                    }

                    i = 0;
                    bool bFirstItem = true;
                    foreach (GanttItem item in this.m_SelectedItems)
                    {
                        if ((this.BarMovingRowIndices[i] >= 0))
                        {
                            // Each item again keeps its offset from the drag's start row, measured
                            // from the row at that edge.
                            int newRowIndex = (this.RowIndexFromPoint(mouse) + (this.BarMovingRowIndices[i] - this.BarMovingStartRowIndex));
                            if (bFirstItem)
                            {
                                bOutsideBounds = (newRowIndex < 0) || ((newRowIndex > (this.BarMovingMaxRowIndex + 1)));
                                if ((this.m_DiagramType == Gantt.DiagramTypes.ResourcePlan))
                                {
                                    if (((this.RowIndexFromPoint(mouse) + this.BarMovingRowIndices[(this.BarMovingRowIndices.Count - 1)]) - this.BarMovingStartRowIndex) > this.MaxRowIndex)
                                    {
                                        bOutsideBounds = true;
                                        for (int j = 0; (j < this.m_SelectedItems.Count); j++)
                                        {
                                            GanttItem resItem = this.m_SelectedItems[j];
                                            if ((resItem.LockToRow == false))
                                            {
                                                resItem.m_RowIndex = (this.MaxRowIndex - (this.BarMovingRowIndices[(this.BarMovingRowIndices.Count - 1)] - this.BarMovingRowIndices[j]));
                                            }
                                        }

                                    }
                                    else if ((newRowIndex < 0))
                                    {
                                        for (int j = 0; (j < this.m_SelectedItems.Count); j++)
                                        {
                                            GanttItem resItem = this.m_SelectedItems[j];
                                            if ((resItem.LockToRow == false))
                                            {
                                                resItem.m_RowIndex = (this.BarMovingRowIndices[j] - this.BarMovingRowIndices[0]);
                                            }
                                        }
                                    }
                                }
                            }

                            if (((bOutsideBounds == false) 
                                        && (item.LockToRow == false)))
                            {
                                item.m_RowIndex = Math.Max(0, newRowIndex);
                            }

                            bFirstItem = false;
                        }

                        i++;
                    }
                }

                // MovingItem is raised after either kind of step.
                if ((this.MovingItem != null))
                {
                    this.MovingItem(this, new GanttItemEventArgs(this.BarMovingItem));
                }
            }
            else if (this.bBarSizing)
            {
                // Resizing reacts only to horizontal edges. Ctrl is re-read on each tick.
                if ((this.tmrMoveDirection <= 2))
                {
                    dt = this.m_StartDate.Subtract(ODt1);
                    bool bControl = (Control.ModifierKeys & Keys.Control) == Keys.Control;
                    bool bFirstItem = true;
                    bOutsideBounds = false;
                    i = 0;
                    foreach (GanttItem item in this.m_SelectedItems)
                    {
                        bool bIsMilestone = item.ItemType == GanttItemType.TaskItem && ((TaskItem)(item)).IsMilestone == true;
                        double addeddate;
                        if (bControl)
                        {
                            // Ctrl snaps to whole days
                            addeddate = 0.5;
                        }
                        else
                        {
                            addeddate = GranularityHelpers.GetDayQuotient(item.Granularity) / 2d;
                        }

                        // Items without a start date, and milestones, are skipped. Baselines of
                        // the others shift by dt before the bounds check, so they stay aligned
                        // even when editing stops.
                        if (item.StartDate != System.DateTime.MinValue 
                                    && item.StartDate != System.DateTime.MaxValue 
                                    && bIsMilestone==false)
                        {
                            this.BarSizingDates[i] = this.BarSizingDates[i].Add(dt);
                            if (bOutsideBounds == false)
                            {
                                // Left edge: the shifted baseline plus the half step, moved by the
                                // edge delta, with a day floor under Ctrl.
                                if (this.bBarSizingLeft)
                                {
                                    if ((this.tmrMoveDirection == 1))
                                    {
                                        dtt = this.BarSizingDates[i].AddDays(addeddate).Subtract(this.BarMovingDeltaLeft);
                                    }
                                    else
                                    {
                                        dtt = this.BarSizingDates[i].AddDays(addeddate).Add(this.BarMovingDeltaRight);
                                    }

                                    if (bControl)
                                    {
                                        dtt = GranularityHelpers.FloorDate(dtt, Granularities.Day);
                                    }

                                    // The start is clamped to at least MinTimespanForGranularity
                                    // before the end. If the first item clamps, no later item in
                                    // this tick is resized.
                                    if (dtt > item.EndDate.Subtract(GranularityHelpers.MinTimespanForGranularity(item.Granularity)))
                                    {
                                        dtt = item.EndDate.Subtract(GranularityHelpers.MinTimespanForGranularity(item.Granularity));
                                        if (bFirstItem)
                                        {
                                            bOutsideBounds = true;
                                        }
                                    }

                                    item.BeginEdit();
                                    item.StartDate = dtt;
                                    item.EndEdit(false, GanttItem.TaskShiftModes.fromLeft, false);
                                }
                                else
                                {
                                    // Right edge: the mirror case, using minus the half step and a
                                    // day ceiling under Ctrl.
                                    if ((this.tmrMoveDirection == 1))
                                    {
                                        dtt = this.BarSizingDates[i].AddDays(-addeddate).Subtract(this.BarMovingDeltaLeft);
                                    }
                                    else
                                    {
                                        dtt = this.BarSizingDates[i].AddDays(-addeddate).Add(this.BarMovingDeltaRight);
                                    }

                                    if (bControl)
                                    {
                                        dtt = GranularityHelpers.CeilDate(dtt, Granularities.Day);
                                    }

                                    // The end is clamped to at least MinTimespanForGranularity
                                    // after the start, with the same first-item stop.
                                    if (dtt < item.StartDate.Add(GranularityHelpers.MinTimespanForGranularity(item.Granularity)))
                                    {
                                        dtt = item.StartDate.Add(GranularityHelpers.MinTimespanForGranularity(item.Granularity));
                                        if (bFirstItem)
                                        {
                                            bOutsideBounds = true;
                                        }
                                    }

                                    item.BeginEdit();
                                    item.EndDate = dtt;
                                    item.EndEdit(false, GanttItem.TaskShiftModes.fromRight, false);
                                }
                            }
                        }

                        i++;
                        // Unlike OnMouseMove, bFirstItem is cleared after every item, so only the
                        // first selected item can stop the others.
                        bFirstItem = false;
                    }

                    if ((this.MovingItem != null))
                    {
                        this.MovingItem(this, new GanttItemEventArgs(this.BarSizingItem));
                    }
                }
                else
                {
                    // At a vertical edge, resizing turns the timer off rather than scrolling.
                    this.tmrMove.Enabled = false;
                }
            }
            else if (this.bRectangleSelection)
            {
                // newdx is the horizontal scroll in pixels, its size in days times PixelsPerDay.
                // newScrollOffset is the change in vertical offset. Only magnitudes are kept, and
                // the case gives the direction.
                int newScrollOffset, newdx;
                dt = this.m_StartDate.Subtract(ODt1);
                 newdx = (int)(Math.Abs(dt.TotalDays) * this.PixelsPerDay);
                newScrollOffset = Math.Abs(OldScrollOffsetY - this.ScrollOffsetY);
                switch (this.tmrMoveDirection)
                {
                    // The anchor P1 moves with the scrolled content while P2 moves the other way,
                    // so the rectangle grows by the scroll amount. Example: a 20 px scroll takes
                    // P1.X from 300 to 320 and P2.X from 0 to -20.
                    case 1:
                        if (this.RectangleSelectionP1.X > this.RectangleSelectionP2.X)
                        {
                            this.RectangleSelectionP1.X = this.RectangleSelectionP1.X + newdx;
                            this.RectangleSelectionP2.X = this.RectangleSelectionP2.X - newdx;
                        }
                        else
                        {
                            this.RectangleSelectionP1.X = this.RectangleSelectionP1.X + newdx;
                            this.RectangleSelectionP2.X = this.RectangleSelectionP2.X - newdx;
                        }

                        break;
                    case 2:
                        if (this.RectangleSelectionP1.X < this.RectangleSelectionP2.X)
                        {
                            this.RectangleSelectionP1.X = this.RectangleSelectionP1.X - newdx;
                            this.RectangleSelectionP2.X = this.RectangleSelectionP2.X + newdx;
                        }
                        else
                        {
                            this.RectangleSelectionP1.X = this.RectangleSelectionP1.X - newdx;
                            this.RectangleSelectionP2.X = this.RectangleSelectionP2.X + newdx;
                        }

                        break;
                    // The vertical cases apply the same rule using the change in scroll offset.
                    case 3:
                        if (this.RectangleSelectionP1.Y > this.RectangleSelectionP2.Y)
                        {
                            this.RectangleSelectionP1.Y = this.RectangleSelectionP1.Y + newScrollOffset;
                            this.RectangleSelectionP2.Y = this.RectangleSelectionP2.Y - newScrollOffset;
                        }
                        else
                        {
                            this.RectangleSelectionP1.Y = this.RectangleSelectionP1.Y + newScrollOffset;
                            this.RectangleSelectionP2.Y = this.RectangleSelectionP2.Y - newScrollOffset;
                        }

                        break;
                    case 4:
                        if (this.RectangleSelectionP1.Y < this.RectangleSelectionP2.Y)
                        {
                            this.RectangleSelectionP1.Y = this.RectangleSelectionP1.Y - newScrollOffset;
                            this.RectangleSelectionP2.Y = this.RectangleSelectionP2.Y + newScrollOffset;
                        }
                        else
                        {
                            this.RectangleSelectionP1.Y = this.RectangleSelectionP1.Y - newScrollOffset;
                            this.RectangleSelectionP2.Y = this.RectangleSelectionP2.Y + newScrollOffset;
                        }

                        break;
                }

            }

            // Repaints on every tick, even when no step changed anything.
            this.Invalidate();
        }
    }
}
