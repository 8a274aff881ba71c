/*
 * Handles zooming out, keeping the visible date range within zoom limits, mouse-wheel and keyboard
 * shortcuts, mouse presses, hit-testing and double clicks for the chart. m_StartDate and m_EndDate
 * define the visible range: ZoomOut widens it, SetStartAndEndDate replaces it and FixDateSpan
 * corrects it. OnMouseDown hit-tests with FindItem, then either changes the selection or prepares
 * a drag by setting flags and recording start dates, rows and the press point. OnMouseDoubleClick
 * reads that press point again, clears the drag flags and either raises ItemDoubleClick or adds a
 * task on empty space.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using Ixdaza.Gantt.Headers;

namespace Ixdaza.Gantt
{
        /// <summary>
        /// <see cref="Control"/> which shows the contents of a Gantt Chart.
        /// </summary>
        public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
        {
            #region methods

            /// <summary>
            /// Zooms the Gantt view out by widening the viewed date range.
            /// </summary>
            public void ZoomOut()
            {
                // ZoomOut does nothing when zooming is disabled, when the density is already at
                // m_MinPixelsPerDay, or when the year header would no longer fit.
                if (!m_AllowZoom)
                    return;
                if (PixelsPerDay <= m_MinPixelsPerDay)
                    return;
                // The Graphics object is needed only to measure the year header and is disposed as
                // soon as the check is done.
                using (Graphics g = CreateGraphics())
                {
                    if (PixelsPerDay <= HeaderManager.YearHeader.NeededPixelsPerDay(g))
                        return;
                }
                // Each side grows by one sixteenth of the current span, so the total span grows by
                // one eighth. For example, a 16-day span gains 1 day on each side and becomes 18
                // days.
                double halfSpan = (m_EndDate.Subtract(m_StartDate).TotalSeconds / 16);
                DateTime newStart = m_StartDate.AddSeconds(-halfSpan); ;
                DateTime newEnd = m_EndDate.AddSeconds(halfSpan);

                // Subscribers receive the proposed dates and may cancel. A cancel leaves the dates
                // untouched, raises no further events and skips the repaint. Both branches assign
                // the same new range.
                if (BeforeHorizontalScroll != null)
                {
                    GanttStartEndCancelEventArgs eventBefore = new GanttStartEndCancelEventArgs(newStart, newEnd, HorizontalScrollActions.ZoomOut);
                    BeforeHorizontalScroll(this, eventBefore);

                    if (eventBefore.Cancel)
                        return;
                    m_StartDate = newStart;
                    m_EndDate = newEnd;
                }
                else
                {
                    m_StartDate = newStart;
                    m_EndDate = newEnd;
                }

                // ZoomChanged is raised after the new dates are stored, then
                // AfterHorizontalScroll, then a repaint. FixDateSpan is not called on this path.
                if (ZoomChanged != null)
                    ZoomChanged(this, EventArgs.Empty);

                if (AfterHorizontalScroll != null)
                    AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ZoomOut));

                Invalidate();
            }

            /// <summary>
            /// Sets the start and end date of this view and fixes the shown date span.
            /// </summary>
            /// <param name="startDate"><see cref="DateTime"/> representing the new start date.</param>
            /// <param name="endDate"><see cref="DateTime"/> representing the new end date.</param>
            public void SetStartAndEndDate(DateTime startDate, DateTime endDate)
            {
                // FixDateSpan may replace either date, so the stored range can differ from the
                // arguments, for example on an empty chart.
                m_StartDate = startDate;
                m_EndDate = endDate;
                FixDateSpan();
                Invalidate();
            }
            /// <summary>
            /// Checks the zoom ranges and fixes the shown dates if not sufficient.
            /// </summary>
            public void FixDateSpan()
            {

                // On an empty chart, or when the start is in year 9999 or the end is in year 1
                // (the years of DateTime.MaxValue and DateTime.MinValue), the range is reset to
                // one month either side of now, whatever was requested.
                if ((m_Tasks.Count == 0 && m_Groups.Count == 0) ||
                     (m_StartDate.Year == 9999 || m_EndDate.Year == 1))
                {
                    m_StartDate = DateTime.Now.AddMonths(-1);
                    m_EndDate = DateTime.Now.AddMonths(1);
                    return;
                }
                // An inverted or zero-length range is repaired by extending the end from the start
                // to the span allowed at minimum density. For example, a width of 800 and a
                // minimum of 2 gives 400 days. The other limits are not checked on this path.
                if (m_EndDate <= m_StartDate)
                {
                    m_EndDate = m_StartDate.AddDays(ClientRectangle.Width / m_MinPixelsPerDay);
                    return;
                }
                // A zero or negative width, such as a minimised control, would give a meaningless
                // density, so the dates are kept as they are.
                if (ClientRectangle.Width <= 0)
                    return;

                // This local shadows the PixelsPerDay property and is the density of the current
                // range. For example, 1000 pixels over 50 days gives 20 pixels per day.
                double PixelsPerDay = ClientRectangle.Width / m_EndDate.Subtract(m_StartDate).TotalDays;

                // DeltaDays is the corrected span length, and 0 means no correction is needed.
                // Later checks overwrite earlier ones, so the maximum-density limit wins over the
                // minimum, which wins over the year-header limit.
                double DeltaDays = 0;
                using (Graphics g = CreateGraphics())
                {
                    // When the range is too dense for the year header to fit, the span is sized to
                    // exactly the density that header needs. Equality also triggers this, which
                    // reproduces the same span.
                    if (PixelsPerDay <= HeaderManager.YearHeader.NeededPixelsPerDay(g))
                        DeltaDays = ClientRectangle.Width / HeaderManager.YearHeader.NeededPixelsPerDay(g);
                }
                if (PixelsPerDay < m_MinPixelsPerDay)
                    DeltaDays = ClientRectangle.Width / m_MinPixelsPerDay;

                double MaxPixelsPerDay = GetZoomMaxPixelsPerDay();
                if (PixelsPerDay > MaxPixelsPerDay)
                    DeltaDays = ClientRectangle.Width / MaxPixelsPerDay;

                // A corrected span is recentred on the old midpoint. For example, a range from day
                // 0 to day 100 with DeltaDays 40 becomes day 30 to day 70.
                if (DeltaDays > 0)
                {
                    DateTime center = m_StartDate.AddDays(m_EndDate.Subtract(m_StartDate).TotalDays / 2);
                    m_StartDate = center.AddDays(-DeltaDays / 2);
                    m_EndDate = center.AddDays(DeltaDays / 2);
                }

            }
            /// <summary>
            /// Raises the MouseWheel event.
            /// </summary>
            /// <param name="e">A MouseEventArgs that contains the event data.</param>
            protected override void OnMouseWheel(MouseEventArgs e)
            {
                base.OnMouseWheel(e);
                // With Ctrl or Alt held, the wheel scrolls vertically one step in the direction of
                // the delta sign. Otherwise it zooms.
                bool ControlKeyDown = (ModifierKeys & Keys.Control) == Keys.Control;
                bool AltKeyDown = (ModifierKeys & Keys.Alt) == Keys.Alt;
                if (ControlKeyDown || AltKeyDown)
                {
                    if (e.Delta > 0) ScrollUp();
                    else ScrollDown();
                }
                else
                {
                    // One zoom step is taken per 120 units of delta, with at least one step. For
                    // example, 360 gives three ZoomIn calls, 60 gives one, and -240 gives two
                    // ZoomOut calls. A delta of 0 takes the else branch and zooms out once.
                    if (e.Delta > 0)
                    {
                        for (int i = 0; i < Math.Max(120, e.Delta) / 120; i++)
                            ZoomIn();
                    }
                    else
                    {
                        for (int i = 0; i < Math.Max(120, Math.Abs(e.Delta)) / 120; i++)
                            ZoomOut();
                    }
                }
            }
            /// <summary>
            /// Controls Hotkeys.
            /// </summary>
            /// <param name="e"></param>
            protected override void OnKeyDown(KeyEventArgs e)
            {
                // The base call raises KeyDown to subscribers first. If one of them marks the
                // event handled, none of the built-in shortcuts run.
                base.OnKeyDown(e);
                if (e.Handled)
                    return;

                // Each case sets Handled only when its action actually ran, so an unmatched
                // modifier combination stays unhandled for the form.
                switch (e.KeyCode)
                {
                    case Keys.Delete:
                        // Shift+Delete and Ctrl+Delete cut, while plain Delete deletes. Delete is
                        // always marked handled, even with Alt.
                        if (e.Shift || e.Control)
                            Cut();
                        else
                            Delete();
                        e.Handled = true;
                        break;
                    case Keys.X:
                        if (e.Control)
                        {
                            Cut();
                            e.Handled = true;
                        }
                        break;
                    case Keys.A:
                        if (e.Control)
                        {
                            SelectAll();
                            e.Handled = true;
                        }
                        break;
                    case Keys.C:
                        if (e.Control)
                        {
                            Copy();
                            e.Handled = true;
                        }
                        break;
                    case Keys.V:
                        if (e.Control)
                        {
                            Paste();
                            e.Handled = true;
                        }
                        break;
                    // Ctrl is checked before Shift, so Ctrl+Shift+Insert copies instead of
                    // pasting.
                    case Keys.Insert:
                        if (e.Control)
                        {
                            Copy();
                            e.Handled = true;
                        }
                        else if (e.Shift)
                        {
                            Paste();
                            e.Handled = true;
                        }
                        break;
                    case Keys.Z:
                        if (e.Control)
                        {
                            Undo();
                            e.Handled = true;
                        }
                        break;
                    case Keys.Y:
                        if (e.Control)
                        {
                            Redo();
                            e.Handled = true;
                        }
                        break;
                    case Keys.T:
                        // Switching to the task view by keyboard works only in a Gantt chart
                        // diagram with view-mode changes allowed. Ctrl+R below follows the same
                        // rule.
                        if (e.Control && m_DiagramType == DiagramTypes.GanttChart && m_AllowChangeViewMode)
                        {
                            ViewMode = ViewModes.Tasks;
                            e.Handled = true;
                        }
                        break;
                    case Keys.R:
                        if (e.Control && m_DiagramType == DiagramTypes.GanttChart && m_AllowChangeViewMode)
                        {
                            ViewMode = ViewModes.Resources;
                            e.Handled = true;
                        }
                        break;
                    case Keys.M:
                        // Ctrl is checked before Alt, so Ctrl+Alt+M zooms to fit.
                        if (e.Control)
                        {
                            ZoomToFit();
                            e.Handled = true;
                        }
                        else if (e.Alt)
                        {
                            CenterNow();
                            e.Handled = true;
                        }
                        break;
                    case Keys.F:
                        if (e.Control)
                            if (CanSearch)
                            {
                                ShowSearchDialog();

                                e.Handled = true;
                            }
                        break;
                    case Keys.F3:
                        // F3 works only without any modifier. When there is nothing more to
                        // search, it opens the dialog again instead of repeating the search.
                        if (!e.Control
                            && !e.Alt
                            && !e.Shift
                            && CanSearch)
                        {
                            if (!CanSearchMore)
                            {
                                ShowSearchDialog();
                            }
                            else
                            {
                                this.Search();
                            }
                            
                            e.Handled = true;
                        }

                        break;
                    // Ctrl with the main-keyboard minus key collapses all items, and Ctrl with the
                    // plus key expands them.
                    case Keys.OemMinus:
                        if (e.Control)
                        {
                            CollapseAll();
                            e.Handled = true;
                        }
                        break;
                    case Keys.Oemplus:
                        if (e.Control)
                        {
                            ExpandAll();
                            e.Handled = true;
                        }
                        break;
                }
            }
            /// <summary>
            /// Processes keys that are not handled.
            /// </summary>
            /// <param name="msg"></param>
            /// <param name="keyData"></param>
            /// <returns></returns>
            protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
            {
                // Navigation keys are caught here during message preprocessing. Returning true
                // stops further processing, so OnKeyDown never sees these combinations. keyData
                // includes modifiers, so Shift+Left, for example, matches no case and goes to the
                // base class.
                bool Handled = false;
                switch (keyData)
                {
                    // The Left key calls ShiftRight and the Right key calls ShiftLeft, and the
                    // Ctrl variants below pair the same way with the day-sized shifts.
                    case Keys.Left:
                        ShiftRight();
                        Handled = true;
                        break;
                    case Keys.Right:
                        ShiftLeft();
                        Handled = true;
                        break;
                    case Keys.PageUp:
                        ZoomIn();
                        Handled = true;
                        break;
                    case Keys.PageDown:
                        ZoomOut();
                        Handled = true;
                        break;
                    case Keys.Up:
                        ScrollUp();
                        Handled = true;
                        break;
                    case Keys.Down:
                        ScrollDown();
                        Handled = true;
                        break;
                    case Keys.Left | Keys.Control:
                        ShiftRightDay();
                        Handled = true;
                        break;
                    case Keys.Right | Keys.Control:
                        ShiftLeftDay();
                        Handled = true;
                        break;
                    // End and Home leave Handled false, so they are processed exactly as if they
                    // were not listed.
                    case Keys.End:
                    case Keys.Home:
                        break;
                }
                if (Handled)
                    return true;
                return base.ProcessCmdKey(ref msg, keyData);
            }


            protected override void OnMouseHover(EventArgs e)
            {
                base.OnMouseHover(e);
            }

            /// <summary>
            /// Raises the MouseDown event.
            /// </summary>
            /// <param name="e"></param>
            protected override void OnMouseDown(MouseEventArgs e)
            {
                // The base call raises MouseDown to subscribers before any selection or drag logic
                // runs.
                base.OnMouseDown(e);

                // Taking focus on a click lets the keyboard shortcuts in OnKeyDown and
                // ProcessCmdKey reach this control.
                if (!Focused && CanFocus)
                    Focus();

                // OnMouseDoubleClick requires this flag before acting on an item. bMouseMooving
                // starts true and most branches below reset it.
                bMouseDownFlag = true;

                bMouseMooving = true;

                // OnMouseDoubleClick hit-tests this press point again and measures pointer drift
                // from it.
                MouseStartX = e.X;
                MouseStartY = e.Y;
                // With Days as the maximum zoom level, the reference date is rounded down to the
                // current granularity.
                if (m_MaxZoomLevel == ZoomLevels.Days)
                    MouseStartDate = m_StartDate.FloorDate(m_Granularity);
                else
                    MouseStartDate = m_StartDate;

                GanttItem item = FindItem(e.X, e.Y);

                bool CtrlKeyDown = (ModifierKeys & Keys.Control) == Keys.Control;
                bool ShiftKeyDown = (ModifierKeys & Keys.Shift) == Keys.Shift;
                bool AltKeyDown = (ModifierKeys & Keys.Alt) == Keys.Alt;
                if (item != null)
                {
                    LastMouseDownWasItem = true;

                    // Each edge zone is 3 pixels wide and centred on the border. For example, a
                    // left border at x 100 makes x 99 to 101 count as the left edge. Bounds.Right
                    // is one past the last pixel, so the right zone spans Right-1 to Right+1.
                    Rectangle LeftEdgeRectangle = new Rectangle(item.Bounds.Left - 1, item.Bounds.Top, 3, item.Bounds.Height);

                    Rectangle RightEdgeRectangle = new Rectangle(item.Bounds.Right - 1, item.Bounds.Top, 3, item.Bounds.Height);

                    Rectangle MousePointRectangle = new Rectangle(e.X, e.Y, 1, 1);

                    bool MouseAtEdge = MousePointRectangle.IntersectsWith(LeftEdgeRectangle) || MousePointRectangle.IntersectsWith(RightEdgeRectangle);

                    // A drag starts only with the left button on an item that is already selected
                    // while editing is allowed. A first click on an unselected item falls through
                    // to selection.
                    if (e.Button == MouseButtons.Left && item.Selected && m_AllowEdit)
                    {
                        if (m_AllowItemMove || m_AllowItemResize)
                        {
                            if (m_ViewMode == ViewModes.Tasks || m_DiagramType == DiagramTypes.ResourcePlan)
                            {
                                // Because | binds tighter than &&, this reads: items are selected,
                                // and either Ctrl is up or the pointer is on an edge, and Shift is
                                // up, and the item is not a resource item in a resource plan.
                                if (m_SelectedItems.Count > 0 && !CtrlKeyDown | MouseAtEdge && !ShiftKeyDown
                                    && (m_DiagramType != DiagramTypes.ResourcePlan || item.ItemType != GanttItemType.ResourceItem))
                                {
                                    m_LastSelectedItem = item;
                                    Point Loc;
                                    
                                    // The clip rectangle covers the bar area, from m_BarAreaTop to
                                    // the bottom across the full width. Cursor.Clip takes screen
                                    // coordinates, hence PointToScreen.
                                    Loc = new Point(ClientRectangle.Left, m_BarAreaTop);
                                    Size Size = new Size(ClientRectangle.Width, ClientRectangle.Height - m_BarAreaTop);

                                    // Resizing needs an edge hit, resizing allowed and a
                                    // non-milestone task. Every other case, including edges of
                                    // milestones and groups, falls to moving when moving is
                                    // allowed.
                                    if (MouseAtEdge && m_AllowItemResize && item.ItemType == GanttItemType.TaskItem && !((TaskItem)item).IsMilestone)
                                    {
                                        // A cancel from BeforeResizingItems returns before any
                                        // drag flag is set, so the press neither drags nor changes
                                        // the selection.
                                        if (BeforeResizingItems != null)
                                        {
                                            GanttCancelEventArgs expanding = new GanttCancelEventArgs();
                                            BeforeResizingItems(this, expanding);
                                            if (expanding.Cancel)
                                            {
                                                bMouseMooving = false;
                                                return;
                                            }
                                        }

                                        Cursor = Cursors.VSplit;
                                        Cursor.Clip = new Rectangle(PointToScreen(Loc), Size);

                                        // This flag is set at the start of a move or resize here
                                        // and cleared again by OnMouseDoubleClick.
                                        bSetHistoryOnFirstMoveResizeFlag = true;
                                        bBarSizing = true;
                                        BarSizingItem = item;
                                        // On an item narrow enough that both edge zones overlap,
                                        // the left edge wins.
                                        bBarSizingLeft = MousePointRectangle.IntersectsWith(LeftEdgeRectangle);

                                        // The dates are added after sorting, so BarSizingDates[n]
                                        // belongs to m_SelectedItems[n]. A left-edge drag records
                                        // start dates and a right-edge drag records end dates.
                                        m_SelectedItems.Sort(new GanttItemComparerByBaseDuration());

                                        BarSizingDates = new System.Collections.Generic.List<DateTime>();
                                        foreach (GanttItem i in m_SelectedItems)
                                        {
                                            if (bBarSizingLeft)
                                                BarSizingDates.Add(i.StartDate);
                                            else
                                                BarSizingDates.Add(i.EndDate);
                                        }
                                        // DeltaDays over the width gives days per pixel, which
                                        // splits the span at the pointer. For example, DeltaDays
                                        // 100 and a width of 1000 give 0.1 day per pixel, so a
                                        // press at x 300 yields a left delta of 30 days and a
                                        // right delta of 70 days.
                                        double DaysPerPixel = DeltaDays / ClientRectangle.Width;
                                        BarMovingDeltaLeft = TimeSpan.FromDays((e.X) * DaysPerPixel);
                                        BarMovingDeltaRight = TimeSpan.FromDays((ClientRectangle.Width - e.X) * DaysPerPixel);
                                    }
                                    else if (m_AllowItemMove)
                                    {
                                        if (BeforeMovingItems != null)
                                        {
                                            GanttCancelEventArgs expanding = new GanttCancelEventArgs();
                                            BeforeMovingItems(this, expanding);
                                            if (expanding.Cancel)
                                            {
                                                bMouseMooving = false;
                                                return;
                                            }
                                        }

                                        // Unlike resizing, moving keeps the current cursor.
                                        Cursor.Clip = new Rectangle(PointToScreen(Loc), Size);

                                        bSetHistoryOnFirstMoveResizeFlag = true;
                                        bBarMoving = true;
                                        BarMovingItem = item;
                                        // The press row and the current maximum row index are
                                        // recorded with the move start.
                                        BarMovingStartRowIndex = RowIndexFromPoint(e.Y);
                                        BarMovingMaxRowIndex = MaxRowIndex;

                                        // After sorting by row index, BarMovingStartDates and
                                        // BarMovingRowIndices are filled in parallel with
                                        // m_SelectedItems, one entry per selected item.
                                        m_SelectedItems.Sort(new GanttItemComparerByRowIndex());
                                        BarMovingStartDates = new System.Collections.Generic.List<DateTime>();
                                        BarMovingRowIndices = new System.Collections.Generic.List<int>();
                                        foreach (GanttItem i in m_SelectedItems)
                                        {
                                            BarMovingStartDates.Add(i.StartDate);
                                            BarMovingRowIndices.Add(i.RowIndex);
                                        }
                                        double DaysPerPixel = DeltaDays / ClientRectangle.Width;
                                        BarMovingDeltaLeft = TimeSpan.FromDays((e.X) * DaysPerPixel);
                                        BarMovingDeltaRight = TimeSpan.FromDays((ClientRectangle.Width - e.X) * DaysPerPixel);
                                    }

                                    // Both drag paths return here, so pressing a selected item to
                                    // drag it never changes the selection.
                                    HideTooltip();

                                    bMouseMooving = false;
                                    return;
                                }
                            }
                        }
                    }
                    // ItemClick is raised for every button, before and independently of any
                    // selection change.
                    Cursor = Cursors.Hand;

                    if (ItemClick != null)
                        ItemClick(this, new GanttItemMouseEventArgs(item, e));

                    if (m_SelectionMode != SelectionModes.None && e.Button == MouseButtons.Left)
                    {

                        // The previous selection state and anchor are captured first, because
                        // SelectNone and ItemSelected handlers may change them.
                        bool WasSelected = item.Selected;
                        GanttItem LastSelectedItem = m_LastSelectedItem;
                        bMouseMooving = false;

                        // Selection changes are bracketed by SuspendItemLayout and
                        // ResumeItemLayout. The cancel path below also resumes before returning.
                        SuspendItemLayout(false);
                        // ItemSelected is raised only for items that were not already selected. A
                        // cancel clears the anchor and leaves the selection untouched.
                        if (!WasSelected && ItemSelected != null)
                        {
                            GanttItemCancelEventArgs selecting = new GanttItemCancelEventArgs(item);
                            ItemSelected(this, selecting);
                            if (selecting.Cancel)
                            {
                                m_LastSelectedItem = null;
                                ResumeItemLayout();
                                return;
                            }
                        }
                        // The selection is cleared unless Ctrl is held in multiple-selection mode.
                        // Shift always clears it first, so a Shift range replaces the old
                        // selection.
                        if ((!CtrlKeyDown || m_SelectionMode != SelectionModes.MultipleSelection) | ShiftKeyDown)
                            SelectNone();       
                        
                        // Ctrl toggles the clicked item, and the anchor follows only when the item
                        // becomes selected.
                        if (CtrlKeyDown)
                        {
                            if (WasSelected)
                            {
                                m_LastSelectedItem = null;
                                SelectGanttItem(item, false);
                            }
                            else
                            {
                                m_LastSelectedItem = item;
                                SelectGanttItem(item, true);
                            }
                        }
                        else if (ShiftKeyDown && (m_ViewMode == ViewModes.Tasks || m_DiagramType == DiagramTypes.ResourcePlan))
                        {
                            // Without an anchor, or in single-selection mode, Shift simply selects
                            // the clicked item and makes it the anchor.
                            if (LastSelectedItem == null || m_SelectionMode == SelectionModes.SingleSelection)
                            {
                                SelectGanttItem(item, true);
                                m_LastSelectedItem = item;
                            }
                            else
                            {
                                // In a Gantt chart every task whose row lies between the anchor's
                                // row and the clicked row, inclusive, is selected. For example,
                                // anchor row 7 and clicked row 3 select rows 3 to 7. Groups are
                                // not included.
                                if (m_DiagramType == DiagramTypes.GanttChart)
                                {
                                    int startR = LastSelectedItem.RowIndex;
                                    int endR = item.RowIndex;

                                    if (startR > endR)
                                    {
                                        int temp = startR;
                                        startR = endR;
                                        endR = temp;
                                    }

                                    foreach (GanttItem i in m_Tasks)
                                    {
                                        if (i.RowIndex >= startR && i.RowIndex <= endR)
                                            i.Selected = true;
                                    }
                                }
                                else
                                {
                                    // In a resource plan the range applies only between two tasks.
                                    // m_Tasks is sorted in place with the same comparer, and each
                                    // task ordered between the anchor and the clicked task,
                                    // inclusive, is selected.
                                    if (m_LastSelectedItem != null && m_LastSelectedItem.ItemType == GanttItemType.TaskItem && item.ItemType == GanttItemType.TaskItem)
                                    {
                                        System.Collections.Generic.IComparer<TaskItem> comparer = new TaskItemComparerByRowIndex();
                                        m_Tasks.Sort(comparer);
                                        if (comparer.Compare((TaskItem)item, (TaskItem)m_LastSelectedItem) >= 0)
                                        {
                                            foreach (TaskItem ti in m_Tasks)
                                            {
                                                if (comparer.Compare(ti, (TaskItem)m_LastSelectedItem) >= 0 && comparer.Compare(ti, (TaskItem)item) <= 0)
                                                    ti.Selected = true;
                                            }
                                        }
                                        else
                                        {
                                            foreach (TaskItem ti in m_Tasks)
                                            {
                                                if (comparer.Compare(ti, (TaskItem)m_LastSelectedItem) <= 0 && comparer.Compare(ti, (TaskItem)item) >= 0)
                                                    ti.Selected = true;
                                            }
                                        }
                                    }
                                }
                                // The clicked item becomes the new anchor, so the next Shift click
                                // extends from it.
                                m_LastSelectedItem = item;
                            }
                        }
                        else if (AltKeyDown && (m_ViewMode == ViewModes.Tasks || m_DiagramType == DiagramTypes.ResourcePlan))
                        {
                            // Alt toggles the item. Selecting a task this way also selects it
                            // through SelectPath.
                            if (WasSelected)
                            {
                                m_LastSelectedItem = null;
                                SelectGanttItem(item, false);
                            }
                            else
                            {
                                m_LastSelectedItem = item;
                                SelectGanttItem(item, true);
                                if (item.ItemType == GanttItemType.TaskItem)
                                    SelectPath((TaskItem)item);
                            }
                        }
                        else
                        {
                            // A plain click toggles the item. It reaches this point for a selected
                            // item only when the drag branch above was not taken.
                            if (!item.Selected)
                            {
                                m_LastSelectedItem = item;
                                SelectGanttItem(item, true);
                            }
                            else
                            {
                                m_LastSelectedItem = null;
                                SelectGanttItem(item, false);
                            }

                        }
                        ResumeItemLayout();
                    }
                    else
                        bMouseMooving = (AltKeyDown || CtrlKeyDown);
                }
                else
                {
                    LastMouseDownWasItem = false;
                    if (e.Button == MouseButtons.Left)
                    {
                        // A plain left click on empty space clears the selection unless selection
                        // is disabled.
                        if (!(AltKeyDown || CtrlKeyDown) && m_SelectionMode != SelectionModes.None)
                        {
                            m_LastSelectedItem = null;
                            SelectNone();
                        }

                        // Ctrl on empty space in the task view with multiple selection starts a
                        // rectangle selection from a zero-size rectangle at the press point.
                        if (CtrlKeyDown && m_ViewMode == ViewModes.Tasks && m_SelectionMode == SelectionModes.MultipleSelection)
                        {
                            bMouseMooving = false;
                            bRectangleSelection = true;
                            RectangleSelectionP1 = new Point(e.X, e.Y);
                            RectangleSelectionP2 = new Point(e.X, e.Y);
                            Cursor = Cursors.Default;
                        }
                        else
                        {
                            // Alt keeps the anchor, so a later Alt action still has a reference
                            // item.
                            if (!AltKeyDown)
                                m_LastSelectedItem = null;
                            Cursor = Cursors.NoMoveHoriz;
                        }
                    }
                    else
                    {
                        // For other buttons on empty space, a move stays armed only with Alt or
                        // Ctrl held.
                        if (AltKeyDown || CtrlKeyDown)
                            Cursor = Cursors.NoMoveHoriz;
                        else
                            bMouseMooving = false;
                    }
                }
            }
            /// <summary>
            /// Finds a <see cref="GanttItem"/> in this chart which occupies the given <paramref name="x"/> and <paramref name="y"/> coordinates, or null if none.
            /// </summary>
            /// <param name="x"><see cref="int"/> representing the x-Coordinate to look for.</param>
            /// <param name="y"><see cref="int"/> representing the y-Coordinate to look for.</param>
            /// <returns></returns>
            public GanttItem FindItem(int x, int y)
            {
                // Points above the bar area, such as the headers, never hit an item.
                if (y < m_BarAreaTop)
                    return null;
                Rectangle MousePos = new Rectangle(x, y, 1, 1);
                // In a resource plan the search order is: the anchor item first, then milestones,
                // then other tasks, each from the end of m_Tasks backwards, then groups. Later
                // tasks therefore win over earlier ones when they overlap.
                if (m_DiagramType == DiagramTypes.ResourcePlan)
                {
                    if (m_LastSelectedItem != null)
                    {
                        Rectangle Bounds = m_LastSelectedItem.Bounds;
                        // Rectangle is a struct, so Inflate widens only this local copy. A
                        // selected item gains 2 pixels on each side, for example x 100 with width
                        // 50 becomes 98 to 152.
                        if (m_LastSelectedItem.Selected)
                            Bounds.Inflate(2, 0);
                        if (m_LastSelectedItem.IsVisibleExpanded && Bounds.IntersectsWith(MousePos))
                            return m_LastSelectedItem;
                    }

                    for (int i = m_Tasks.Count - 1; i >= 0; i--)
                    {
                        TaskItem t = m_Tasks[i];
                        if (t.IsMilestone)
                        {
                            Rectangle Bounds = t.Bounds;
                            if (t.Selected)
                                Bounds.Inflate(2, 0);
                            if (t.IsVisibleExpanded && Bounds.IntersectsWith(MousePos))
                                return t;
                        }
                    }
                    for (int i = m_Tasks.Count - 1; i >= 0; i--)
                    {
                        TaskItem t = m_Tasks[i];

                        if (!t.IsMilestone)
                        {
                            Rectangle Bounds = t.Bounds;
                            if (t.Selected)
                                Bounds.Inflate(2, 0);
                            if (t.IsVisibleExpanded && Bounds.IntersectsWith(MousePos))
                                return t;
                        }
                    }

                    foreach (GroupItem g in m_Groups)
                    {
                        Rectangle Bounds = g.Bounds;
                        if (g.Selected)
                            Bounds.Inflate(2, 0);
                        if (g.IsVisibleExpanded && Bounds.IntersectsWith(MousePos))
                            return g;
                    }
                }
                else if (m_ViewMode == ViewModes.Tasks)
                {
                    // In the task view, tasks are searched from the front and the first match
                    // wins. Only tasks get the 2-pixel margin when selected, groups do not.
                    foreach (TaskItem t in m_Tasks)
                    {
                        Rectangle Bounds = t.Bounds;
                        if (t.Selected)
                            Bounds.Inflate(2, 0);
                        if (t.IsVisibleExpanded && Bounds.IntersectsWith(MousePos))
                            return t;
                    }
                    foreach (GroupItem g in m_Groups)
                    {
                        if (g.IsVisibleExpanded && g.Bounds.IntersectsWith(MousePos))
                            return g;
                    }
                }
                else
                {
                    // In the resource view only resource bars are hit-tested, without any margin.
                    foreach (GanttItem t in m_ResourceBars)
                    {
                        if (t.IsVisibleExpanded && t.Bounds.IntersectsWith(MousePos))
                            return t;
                    }
                }
                return null;
            }
            /// <summary>
            /// Raises the MouseDoubleClick event.
            /// </summary>
            /// <param name="e"></param>
            protected override void OnMouseDoubleClick(MouseEventArgs e)
            {
                base.OnMouseDoubleClick(e);
                // Any double click clears the flag that OnMouseDown set when starting a move or
                // resize.
                bSetHistoryOnFirstMoveResizeFlag = false;
                if (e.Button != MouseButtons.Left)
                    return;

                // The item is looked up at the original press point, not at the double-click
                // point.
                GanttItem item = FindItem(MouseStartX, MouseStartY);

                if (item != null)
                {
                    if (!bMouseDownFlag)
                        return;

                    Point CurPos = PointToClient(Control.MousePosition);

                    // More than 16 pixels of drift from the press on either axis is treated as a
                    // drag, not a double click.
                    if (Math.Abs(MouseStartX - CurPos.X) > 16 || Math.Abs(MouseStartY - CurPos.Y) > 16)
                        return;

                    // Stopping the timer, clearing the drag flags and releasing the cursor clip
                    // ensure the first press of the double click leaves no drag in progress.
                    tmrMove.Enabled = false;
                    bBarMoving = false;
                    bBarSizing = false;
                    BarMovingItem = null;
                    BarSizingItem = null;
                    Cursor.Clip = Rectangle.Empty;

                    // ItemDoubleClick is raised only when the double-click point hits the same
                    // item as the press point.
                    if (FindItem(e.X, e.Y) == item && ItemDoubleClick != null)
                    {
                        ItemDoubleClick(this, new GanttItemMouseEventArgs(item, e));
                    }

                }
                else
                {
                    // Empty-space handling is skipped when the press landed on an item. It also
                    // requires the pointer to stay within 8 pixels of the press.
                    if (LastMouseDownWasItem)
                        return;

                    //Too far away from the last Click
                    if (Math.Abs(MouseStartX - e.X) > 8 || Math.Abs(MouseStartY - e.Y) > 8)
                        return;

                    // A double click on or above the bar-area top line adds nothing.
                    if (e.Y <= BarAreaTop)
                        return;

                    if (m_ViewMode == ViewModes.Tasks
                        && m_AllowEdit
                        && m_AllowItemAddNew
                        && m_SelectionMode != SelectionModes.None)
                    {
                        // A new task is added at the clicked point only in the task view with
                        // editing, adding and selection all enabled. The Shift state is passed to
                        // AddTask.
                        AddTask(e.X, e.Y, (ModifierKeys & Keys.Shift) == Keys.Shift);
                        Invalidate();
                    }

                }
            }
            #endregion
    }
}
