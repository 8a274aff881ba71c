/*
 * Paints the Gantt control and handles its selection, collapse/expand, vertical scrolling,
 * horizontal shifting and zooming. Painting runs OnPaint → DrawGraphics → DrawHeaders, grid lines
 * and DrawChart. DrawHeaders sets m_BarAreaTop, and every row position below it is computed from
 * that value plus ScrollOffsetY. The visible time window is the shared pair m_StartDate/m_EndDate.
 * Each horizontal move computes a new pair, lets a BeforeHorizontalScroll handler cancel it,
 * assigns it, raises AfterHorizontalScroll and invalidates. Bulk selection and expand/collapse
 * changes are wrapped in SuspendItemLayout/ResumeItemLayout so items are not laid out again one by
 * one.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Security.Permissions;
using System.Windows.Forms;
using Ixdaza.Gantt.Search;
using Ixdaza.Gantt.Headers;
using System.ComponentModel;
using Ixdaza.Gantt.Properties;
using Ixdaza.Gantt.RenderRelations;

namespace Ixdaza.Gantt
{
    /// <summary>
    ///  The gantt chart control.
    /// </summary>
    public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        /// <summary>
        /// <para>Ensures that the specified item is visible, scrolling vertically and horizontally when needed.</para>
        /// </summary>
        /// <param name="itm">The gantt item to scroll into view.</param>
        /// <param name="ForceForResourceView">Also scroll horizontally in the resource view.</param>
        public void EnsureItemVisible(GanttItem itm, bool ForceForResourceView)
        {
            // Returns without scrolling when the item is null, is not IsVisibleExpanded, or has a
            // negative RowIndex and so has no row to scroll to.
            if (itm == null)
            {
                return;
            }
            if (!itm.IsVisibleExpanded)
            {
                return;
            }
            if (itm.RowIndex < 0)
            {
                return;
            }

            // In the resource view with no diagram type, a non-resource item only gets vertical
            // scrolling unless ForceForResourceView is set; the horizontal adjustment below is
            // skipped.
            if (m_ViewMode == ViewModes.Resources
                && m_DiagramType == DiagramTypes.None
                && itm.ItemType != GanttItemType.ResourceItem
                && !ForceForResourceView)
            {
                EnsureRowindexVisible(itm.RowIndex);
                return;
            }
            else
            {
                // The parent is expanded before the vertical scroll, so the item's row is shown
                // when EnsureRowindexVisible runs.
                if (itm.ParentItem != null)
                {
                    itm.ParentItem.Expand();
                }
                EnsureRowindexVisible(itm.RowIndex);
            }

            // Converts pixel margins into days. Example: DeltaDays 30 over a 600-pixel client
            // width gives 0.05 days per pixel, so a 17-pixel visible vertical scroll bar reserves
            // 0.85 days on the right edge.
            double daysScroll = 0;
            double deltaDaysInPixel = DeltaDays / ClientRectangle.Width;
            if (vScrollBar.Visible)
            {
                daysScroll = deltaDaysInPixel * vScrollBar.Width;
            }
            // Keeps a 4-pixel margin before the bar. A milestone adds half its bounds width: with
            // a 12-pixel milestone at 0.05 days per pixel, the margin grows from 0.2 to 0.5 days.
            double PlaceNLeft = deltaDaysInPixel * 4;
            if (itm.ItemType == GanttItemType.TaskItem
                && ((TaskItem)itm).IsMilestone)
            {
                PlaceNLeft += deltaDaysInPixel * (itm.Bounds.Width / 2d);
            }

            // Starts at the client X offset in pixels and adds 18 pixels for each icon this item
            // would show in the left icon column. The bar must then land to the right of the icon
            // strip drawn by DrawIcons.
            double addBeforeBar = ClientRectangle.X;
            if (m_ShowIcons)
            {
                if (m_ViewMode == ViewModes.Tasks ||
                    m_DiagramType == DiagramTypes.ResourcePlan)
                {
                    if (m_ShowStatusIcons
                        && itm.ItemType == GanttItemType.TaskItem
                        
                        && ((TaskItem)itm).Status != TaskItem.TaskStates.spacer)
                    {
                        addBeforeBar += 18;
                    }
                    if (itm.ItemType == GanttItemType.TaskItem && ((TaskItem)itm).Status != TaskItem.TaskStates.Done)
                    {
                        if (m_ShowStatusIcons
                            && itm.ItemType == GanttItemType.TaskItem
                            
                            && ((TaskItem)itm).Estimated)
                        {
                            addBeforeBar += 18;
                        }
                        if (m_ShowPriorityIcons
                            && itm.ItemType == GanttItemType.TaskItem
                            
                            && ((TaskItem)itm).Priority != TaskItem.TaskPriorities.Normal)
                        {
                            addBeforeBar += 18;
                        }
                        if (m_ShowOverDueIcon
                            && itm.ItemType == GanttItemType.TaskItem
                            
                            && ((TaskItem)itm).IsOverDue)
                        {
                            addBeforeBar += 18;
                        }
                        if (m_ShowHappinessIcon
                            && itm.ItemType == GanttItemType.TaskItem
                            
                            && ((TaskItem)itm).Happiness != TaskItem.TaskHappiness.neutral)
                        {
                            addBeforeBar += 18;
                        }
                    }
                    if (m_ShowCustomIcons)
                    {
                        addBeforeBar += itm.Icons.Count * 18;
                    }
                    // The 8-pixel gap is added only when at least one icon was counted. Example: a
                    // status icon plus a priority icon give 36 + 8 = 44 pixels, which is 2.2 days
                    // at 0.05 days per pixel.
                    if (addBeforeBar > ClientRectangle.X)
                    {
                        addBeforeBar += 8;
                    }
                    // From here addBeforeBar is in days, not pixels, so it can be subtracted from
                    // the item's start date.
                    addBeforeBar *= deltaDaysInPixel;
                }
            }

            double deltaDays = DeltaDays;

            DateTime newStartDate;
            DateTime newEndDate;
            // The item starts too far left, including margin and icon strip. The window is moved
            // so it opens exactly that far before the item's start, and its length stays
            // deltaDays.
            if (itm.StartDate.AddDays(-(PlaceNLeft + addBeforeBar)) < m_StartDate)
            {
                newStartDate = itm.StartDate.AddDays(-(PlaceNLeft + addBeforeBar));
                newEndDate = newStartDate.AddDays(deltaDays);
            }
            else if (itm.EndDate.AddDays(daysScroll + PlaceNLeft) > m_EndDate)
            {
                // The window is placed so the item's end lies one day plus the scroll-bar width
                // before the window end. Example: deltaDays 30, daysScroll 0.85, end on day 50
                // gives a start on day 21.85 and an end on day 51.85.
                newStartDate = itm.EndDate.AddDays(-deltaDays + daysScroll + 1);
                // The item is longer than the window allows. The start then wins: the window opens
                // PlaceNLeft before the item's start, and the end may stay out of view.
                if (itm.StartDate < newStartDate)
                {
                    newStartDate = itm.StartDate.AddDays(-PlaceNLeft);
                }
                newEndDate = newStartDate.AddDays(deltaDays);
            }
            else
            {
                // The item already fits horizontally, so no events are raised and nothing is
                // repainted.
                return;
            }

            // A handler that cancels leaves the date window unchanged. The vertical scroll and any
            // parent expansion above have already happened.
            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                       newStartDate, newEndDate,
                       HorizontalScrollActions.EnsureItemVisible);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = newStartDate;
            m_EndDate = newEndDate;

            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.EnsureItemVisible));
            }

            Invalidate();
        }
        /// <summary>
        /// Each time the scroll bar is shown or hidden it is reset to the top. Any exception from
        /// the assignment, such as 0 lying outside Minimum..Maximum, is ignored.
        /// </summary>
        private void vScrollBar_VisibleChanged(object sender, EventArgs e)
        {
            try
            {
                vScrollBar.Value = 0;
            }
            catch
            {

            }
        }

        /// <summary>
        /// The pointer over the scroll bar always shows the default cursor, whatever cursor the
        /// chart area had set on the control.
        /// </summary>
        private void vScrollBar_MouseEnter(object sender, EventArgs e)
        {
            this.Cursor = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Repaints the whole control when it gains focus.
        /// </summary>
        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            Invalidate();
        }

        /// <summary>
        /// Stopping the timer as well as hiding the tooltip means no timed tooltip action carries
        /// on after the pointer has left the control.
        /// </summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            tmrToolTip.Stop();
            HideTooltip();
        }

        /// <summary>
        /// Repaints synchronously with Refresh and raises ScrollChanged only when the value differs
        /// from OldVscrollbarValue and item layout is not suspended. During bulk operations neither
        /// happens.
        /// </summary>
        private void vScrollBar_ValueChanged(object sender, EventArgs e)
        {
            if (OldVscrollbarValue != vScrollBar.Value && !IsItemLayoutSuspended)
            {
                if (!IsItemLayoutSuspended) //suspend refresh when calling collapseall, expandall, selectall...
                {
                    this.Refresh();
                }
                if (ScrollChanged != null)
                {
                    ScrollChanged(this, EventArgs.Empty);
                }
            }
        }

        #region Override Controls Methods

        /// <summary>
        /// The getter returns the stored color, so after Color.Transparent is set it returns the
        /// alpha-0 white value, which does not compare equal to Color.Transparent. The base
        /// property is written only when the value actually changes.
        /// </summary>
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                // Transparent is replaced by 0,255,255,255
                if (value == Color.Transparent)
                {
                    value = Color.FromArgb(0, 255, 255, 255);
                }
                if (base.BackColor != value)
                {
                    base.BackColor = value;
                }
            }
        }
        /// <summary>
        /// The date span and vertical scroll bar are recomputed for the new size before
        /// base.OnResize raises Resize, so Resize handlers see the updated values.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            FixDateSpan();
            SetupVScrollBar(false);
            base.OnResize(e);
            this.Invalidate();
        }

        protected override void OnDockChanged(EventArgs e)
        {
            base.OnDockChanged(e);
            base.Invalidate(this.ClientRectangle);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            DrawGraphics(e.Graphics, ClientRectangle, false);
        }

        /// <summary>
        /// Draws the full client area onto any Graphics, for example a bitmap, without the printing
        /// flag.
        /// </summary>
        public void DrawGraphics(Graphics g)
        {
            DrawGraphics(g, ClientRectangle, false);
        }

        /// <summary>
        /// Headers must be drawn first, because DrawHeaders sets m_BarAreaTop, which the grid lines
        /// and chart rows use. The Printing flag is kept in bPrintingFlag, which stops
        /// BarAreaTopChanged from firing during print output.
        /// </summary>
        public void DrawGraphics(Graphics g, Rectangle Bounds, bool Printing)
        {
            bPrintingFlag = Printing;
            g.SetClip(Bounds);
            DrawHeaders(g, Bounds);
            if (AfterDrawHeader != null)
            {
                // AfterDrawHeader handlers draw clipped to the area from m_BarAreaTop downward, so
                // they cannot paint over the headers.
                Rectangle ChartBounds = new Rectangle(Bounds.X, m_BarAreaTop, Bounds.Width, Bounds.Bottom);
                g.SetClip(ChartBounds, CombineMode.Replace);
                AfterDrawHeader(this, new GanttDrawEventArgs(g, Bounds));
            }
            // Grid lines are drawn before the chart, so bars and icons cover them.
            if (m_GridLines)
            {
                DrawGridLines(g, Bounds);
            }
            // In the resource view with automatic bar drawing, resource bars are rebuilt before
            // the chart is drawn whenever the cached m_bHeaderWorkingHoursVisible differs from the
            // header manager's current WorkingHoursVisible.
            if ((m_ViewMode == ViewModes.Resources) && (m_ResourceBarDrawMode == ResourceBarDrawModes.Auto))
            {
                if (m_bHeaderWorkingHoursVisible != m_HeaderManager.WorkingHoursVisible)
                {
                    CreateResourceBars();
                }
            }
            DrawChart(g, Bounds);
        }

        /// <summary>
        /// Stores barAreaTop before raising BeforeDrawHeader, so handlers that read the bar-area
        /// top during the event see the value passed in.
        /// </summary>
        internal void RaiseBeforeDrawHeader(Graphics gfx, Rectangle Bounds, int barAreaTop)
        {
            m_BarAreaTop = barAreaTop;
            if (BeforeDrawHeader != null)
            {
                BeforeDrawHeader(this, new GanttDrawEventArgs(gfx, Bounds));
            }
        }

        /// <summary>
        /// The clip replaces any header clip and starts at m_BarAreaTop. Paint order sets stacking:
        /// in the task view or resource plan, row backgrounds and groups come first, then task
        /// bounds, relations, task bars, icons and finally the selection rectangle on top. Any
        /// other view draws resources only.
        /// </summary>
        private void DrawChart(Graphics gfx, Rectangle Bounds)
        {
            Rectangle ChartBounds = new Rectangle(Bounds.X, m_BarAreaTop, Bounds.Width, Bounds.Bottom);
            gfx.SetClip(ChartBounds, CombineMode.Replace);
            if (m_ViewMode == ViewModes.Tasks ||
                m_DiagramType == DiagramTypes.ResourcePlan)
            {
                if (m_DiagramType == DiagramTypes.ResourcePlan)
                {
                    // In the resource plan, each resource row's background is painted before
                    // groups and tasks, so those draw over it.
                    for (int i = 0; i < m_Resources.Count; i++)
                    {
                        ResourceItem resource = m_Resources[i];
                        this.DrawRowBackground(resource.RowIndex, resource.RowBackgroundStyle, gfx, Bounds);
                    }
                }
                DrawGroups(gfx, Bounds);
                DrawTasksCalcBounds(gfx, Bounds);
                DrawRelations(gfx, Bounds);
                DrawTasks(gfx, Bounds);
                DrawIcons(gfx);
                DrawSelectionRectangle(gfx);
            }
            else
            {
                DrawResources(gfx, Bounds);
            }
            gfx.ResetClip();
        }

        /// <summary>
        /// Builds a rectangle with positive size from the two drag points, whichever direction the
        /// drag went. Example: P1 (100,80) and P2 (40,120) give width -60, which becomes X 40,
        /// width 60, with Y 80 and height 40 unchanged.
        /// </summary>
        private Rectangle SelectionRectangle()
        {
            Rectangle rectSel = new Rectangle(RectangleSelectionP1.X,
                    RectangleSelectionP1.Y,
                    RectangleSelectionP2.X - RectangleSelectionP1.X,
                    RectangleSelectionP2.Y - RectangleSelectionP1.Y);
            if (rectSel.Width < 0)
            {
                rectSel.Width = System.Math.Abs(rectSel.Width);
                rectSel.X = RectangleSelectionP2.X;
            }
            if (rectSel.Height < 0)
            {
                rectSel.Height = System.Math.Abs(rectSel.Height);
                rectSel.Y = RectangleSelectionP2.Y;
            }
            return rectSel;
        }
        /// <summary>
        /// Drawn only while a rectangle selection is in progress: a translucent fill with alpha 50,
        /// then a dash-dot gray outline over it. Both styles are disposed by the using blocks.
        /// </summary>
        private void DrawSelectionRectangle(Graphics gfx)
        {
            if (!bRectangleSelection)
                return;
            using (LineStyle myStyle = new LineStyle())
            {
                using (BackgroundStyle backstyle = new BackgroundStyle())
                {
                    myStyle.Color = Color.DarkGray;
                    myStyle.LineWidth = 1;
                    myStyle.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot;
                    backstyle.Color = Color.FromArgb(50, Color.CadetBlue);
                    Rectangle rectSel = this.SelectionRectangle();
                    backstyle.FillRectangle(gfx, rectSel);
                    myStyle.DrawBox(gfx, rectSel);
                }
            }
        }

        /// <summary>
        /// Draws the left icon strip. For each visible task whose icon row is on screen, a
        /// background strip is filled first and then 16×16 icons are drawn at 18-pixel steps from
        /// the left edge plus 4. Resource icons follow in the resource view or resource plan, and
        /// group icons in the task view or resource plan.
        /// </summary>
        private void DrawIcons(Graphics gfx)
        {
            if (!m_ShowIcons)
            {
                return;
            }

            int left, numWidth, numIcons;
            BackgroundStyle backgroundstyle;
            int X;
            Icon ico = null;

            Rectangle bounds = ClientRectangle;
            int y;
            left = bounds.Left + 4;
            numWidth = 0;
            backgroundstyle = new BackgroundStyle();
            backgroundstyle.Color = m_BarAreaFormatStyle.Color;
            backgroundstyle.ColorEffect = Color.Transparent;
            backgroundstyle.Gradient = true;
            backgroundstyle.GradientMode = LinearGradientMode.Horizontal;
            foreach (TaskItem item in m_Tasks)
            {
                if (item.IsVisibleExpanded)
                {
                    X = left;
                    // Centers a 16-pixel icon vertically in its row. Example: bar-area top 40,
                    // RowIndex 3, row height 22, ScrollOffsetY -22 gives 40 + 66 + 3 - 22 + 1 =
                    // 88.
                    y = m_BarAreaTop + (item.RowIndex * m_RowHeight) + (int)((m_RowHeight - 16) / 2d) + ScrollOffsetY + 1;
                    // Rows scrolled above the control or below its bottom are skipped. Rows partly
                    // under the header still pass this test, and the clip set in DrawChart hides
                    // what overlaps the header.
                    if (y >= 0 && y <= bounds.Bottom)
                    {
                        numWidth = 0;
                        // Overdue, happiness and priority icons count only for tasks that are not
                        // Done, matching the drawing order below.
                        if (item.Status != TaskItem.TaskStates.Done)
                        {
                            if (m_ShowOverDueIcon && item.IsOverDue)
                            {
                                numWidth += 18;
                            }
                            if (m_ShowHappinessIcon && item.Happiness != TaskItem.TaskHappiness.neutral)
                            {
                                numWidth += 18;
                            }
                            if (m_ShowPriorityIcons && item.Priority !=
                                TaskItem.TaskPriorities.Normal)
                            {
                                numWidth += 18;
                            }
                        }
                        if (m_ShowStatusIcons && item.Status != TaskItem.TaskStates.spacer)
                        {
                            numWidth += 18;
                        }
                        if (item.Status != TaskItem.TaskStates.Done)
                        {
                            if (m_ShowStatusIcons && item.Estimated)
                            {
                                numWidth += 18;
                            }
                        }
                        if (m_ShowAlignmentIcon && item.ASAP)
                        {
                            numWidth += 18;
                        }
                        if (m_ShowCustomIcons)
                        {
                            numWidth += item.Icons.Count * 18;
                        }

                        // One extra 18-pixel slot pads the strip. Example: two icons give 36 + 18
                        // = 54 pixels of background. The strip covers the bar area behind the
                        // icons from the left client edge.
                        if (numWidth > 0)
                        {
                            numWidth += 18;
                            bounds = ClientRectangle;
                            Rectangle rectTask = new System.Drawing.Rectangle(
                                this.ClientRectangle.X,
                                m_BarAreaTop + (item.RowIndex * m_RowHeight) + ScrollOffsetY + 1,
                                numWidth,
                                m_RowHeight - 1);
                            
                            backgroundstyle.FillRectangle(gfx, rectTask);
                        }
                        
                        if (item.Status != TaskItem.TaskStates.Done)
                        {
                            if (m_ShowOverDueIcon)
                            {
                                if (item.IsOverDue && TaskItem.TaskStates.Done != item.Status)
                                {
                                    gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.OverDue,
                                        new Rectangle(X, y, 16, 16));
                                    X += 18;
                                }
                            }
                            if (m_ShowHappinessIcon)
                            {
                                // ico is shared across all the icon switches. The neutral case
                                // sets it to null, so no happiness icon is drawn and X does not
                                // advance.
                                switch (item.Happiness)
                                {
                                    case TaskItem.TaskHappiness.neutral:
                                        {
                                            ico = null;
                                            break;
                                        }
                                    case TaskItem.TaskHappiness.happy:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.happy;
                                            break;
                                        }
                                    case TaskItem.TaskHappiness.unhappy:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.unhappy;
                                            break;
                                        }
                                }
                                if (ico != null)
                                {
                                    gfx.DrawIcon(ico,
                                        new Rectangle(X, y, 16, 16));
                                    X += 18;
                                }
                            }
                            if (m_ShowPriorityIcons)
                            {
                                switch (item.Priority)
                                {
                                    case TaskItem.TaskPriorities.Normal:
                                        {
                                            ico = null;
                                            break;
                                        }
                                    case TaskItem.TaskPriorities.High:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.Priority_High;
                                            break;
                                        }
                                    case TaskItem.TaskPriorities.Low:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.Priority_Low;
                                            break;
                                        }
                                    case TaskItem.TaskPriorities.Higher:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.Priority_Higher;
                                            break;
                                        }
                                    case TaskItem.TaskPriorities.Lower:
                                        {
                                            ico = Ixdaza.Gantt.Properties.Resources.Priority_Lower;
                                            break;
                                        }
                                }
                                if (ico != null)
                                {
                                    gfx.DrawIcon(ico,
                                        new Rectangle(X, y, 16, 16));
                                    X += 18;
                                }
                            }
                        }

                        if (m_ShowStatusIcons)
                        {
                            // A Steady task gets no status icon. A Done task is the only case
                            // where the status icon is drawn while the overdue, happiness and
                            // priority icons are skipped.
                            switch (item.Status)
                            {
                                case TaskItem.TaskStates.Steady:
                                    {
                                        ico = null;
                                        break;
                                    }
                                case TaskItem.TaskStates.Running:
                                    {
                                        ico = Ixdaza.Gantt.Properties.Resources.Status_Running;
                                        break;
                                    }
                                case TaskItem.TaskStates.Paused:
                                    {
                                        ico = Ixdaza.Gantt.Properties.Resources.Status_Paused;
                                        break;
                                    }
                                case TaskItem.TaskStates.Waiting:
                                    {
                                        ico = Ixdaza.Gantt.Properties.Resources.Status_Waiting;
                                        break;
                                    }
                                case TaskItem.TaskStates.Done:
                                    {
                                        ico = Ixdaza.Gantt.Properties.Resources.Status_Done;
                                        break;
                                    }
                            }
                            if (ico != null)
                            {
                                gfx.DrawIcon(ico,
                                    new Rectangle(X, y, 16, 16));
                                X += 18;
                            }
                            // The estimated icon always follows the status icon and is shown only
                            // for tasks that are not Done.
                            if (item.Status != TaskItem.TaskStates.Done)
                            {
                                if (item.Estimated)
                                {
                                    ico = Ixdaza.Gantt.Properties.Resources.Estimated;
                                    gfx.DrawIcon(ico,
                                        new Rectangle(X, y, 16, 16));
                                    X += 18;
                                }
                            }
                        }
                        if (m_ShowAlignmentIcon)
                        {
                            if (item.ASAP)
                            {
                                gfx.DrawIcon(Ixdaza.Gantt.Properties.Resources.ASAP,
                                    new Rectangle(X, y, 16, 16));
                                X += 18;
                            }
                        }
                        // Custom icons are Images rather than Icons, scaled into the same 16×16
                        // slots at 18-pixel steps after all built-in icons.
                        if (m_ShowCustomIcons)
                        {
                            if (item.Icons != null)
                            {
                                foreach (Image image in item.Icons)
                                {
                                    gfx.DrawImage(image,
                                        new Rectangle(X, y, 16, 16));
                                    X += 18;
                                }
                            }
                        }
                    }
                }
            }
            // Resource rows with at least one icon get their strip and icons at the same left
            // position and vertical centering as tasks.
            if (m_ViewMode == ViewModes.Resources || m_DiagramType == DiagramTypes.ResourcePlan)
            {
                foreach (ResourceItem item in m_Resources)
                {
                    if (item.IsVisibleExpanded)
                    {
                        if (item.Icons != null)
                        {
                            if (item.Icons.Count > 0)
                            {
                                X = left;
                                y = m_BarAreaTop + (item.RowIndex * m_RowHeight) + (int)((m_RowHeight - 16) / 2d)
                                    + ScrollOffsetY + 1;
                                if (y >= 0 && y <= bounds.Bottom)
                                {
                                    numIcons = item.Icons.Count * 18;
                                    if (numIcons > 0)
                                    {
                                        numIcons += 18;
                                        bounds = ClientRectangle;
                                        Rectangle rectTask = new System.Drawing.Rectangle(
                                            ClientRectangle.X,
                                            m_BarAreaTop + (item.RowIndex * m_RowHeight) + ScrollOffsetY + 1,
                                            numIcons,
                                            m_RowHeight - 1);
                                        backgroundstyle.FillRectangle(gfx, rectTask);
                                    }
                                    foreach (Image image in item.Icons)
                                    {
                                        gfx.DrawImage(image,
                                            new Rectangle(X, y, 16, 16));
                                        X += 18;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // Group rows with icons are handled the same way, only in the task view or resource
            // plan.
            if (m_ViewMode == ViewModes.Tasks ||
                m_DiagramType == DiagramTypes.ResourcePlan)
            {
                foreach (GroupItem item in m_Groups)
                {
                    if (item.IsVisibleExpanded)
                    {
                        if (item.Icons != null)
                        {
                            if (item.Icons.Count > 0)
                            {
                                X = left;
                                y = m_BarAreaTop + (item.RowIndex * m_RowHeight) + (int)((m_RowHeight - 16) / 2d)
                                    + ScrollOffsetY + 1;
                                if (y >= 0 && y <= bounds.Bottom)
                                {
                                    numIcons = item.Icons.Count * 18;
                                    if (numIcons > 0)
                                    {
                                        numIcons += 18;
                                        bounds = ClientRectangle;
                                        Rectangle rectTask = new System.Drawing.Rectangle(
                                            ClientRectangle.X,
                                            m_BarAreaTop + (item.RowIndex * m_RowHeight) + ScrollOffsetY + 1,
                                            numIcons,
                                            m_RowHeight - 1);
                                        backgroundstyle.FillRectangle(gfx, rectTask);
                                    }
                                    foreach (Image image in item.Icons)
                                    {
                                        gfx.DrawImage(image,
                                            new Rectangle(X, y, 16, 16));
                                        X += 18;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion //Override Controls Methods

        #region internal Drawing Methods

        /// <summary>
        /// An infinite PixelsPerDay is repaired with FixDateSpan before the headers are measured
        /// and drawn.
        /// </summary>
        private void DrawHeaders(Graphics gfx, Rectangle Bounds)
        {
            if (double.IsInfinity(this.PixelsPerDay)) FixDateSpan();

            // The old top is kept and the bar-area top and height are zeroed while the header
            // manager draws. The new top is the header manager's height. Only an actual change
            // resizes the scroll bar and raises BarAreaTopChanged, and that event is skipped while
            // printing.
            int barAreaTop = m_BarAreaTop;
            m_BarAreaTop = 0;
            m_BarAreaHeight = 0;
            m_HeaderManager.DrawHeaders(gfx, Bounds);
            m_BarAreaTop = m_HeaderManager.Height;
            if (m_BarAreaTop != barAreaTop)
            {
                this.SetupVScrollBar(false);

                if ((BarAreaTopChanged != null) && !bPrintingFlag)
                {
                    BarAreaTopChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Draws one horizontal line at each row boundary, shifted by ScrollOffsetY, and skips
        /// lines at or above the header bottom. Example: top 40, row height 20, offset -30 gives a
        /// first y of 30, which is skipped, then 50, 70 and so on to the bottom.
        /// </summary>
        private void DrawGridLines(Graphics gfx, Rectangle Bounds)
        {
            int y = m_BarAreaTop + m_RowHeight + ScrollOffsetY;
            while (y < Bounds.Bottom)
            {
                if (y > m_BarAreaTop)
                {
                    this.m_GridLineStyle.DrawLine(gfx, Bounds.Left, y, Bounds.Right, y);
                }
                y += m_RowHeight;
            }
        }

        /// <summary>
        /// An alpha outside 0..255 becomes fully opaque instead of making Color.FromArgb throw.
        /// Example: -10 or 300 both yield alpha 255.
        /// </summary>
        private Color GetSafeARGBColor(int alpha, Color color)
        {
            if (alpha < 0 || alpha > 255)
            {
                alpha = 255;
            }
            return Color.FromArgb(alpha, color);
        }

        #endregion //internal Drawing Methods

        #region Public Methods


        /// <summary>
        /// Works only in multiple-selection mode. The resource plan selects tasks only, the task
        /// view selects tasks and groups, and the resource view selects resource bars. Layout is
        /// suspended so the item changes are not laid out one by one.
        /// </summary>
        public void SelectAll()
        {
            if (m_SelectionMode != SelectionModes.MultipleSelection)
                return;

            this.SuspendItemLayout(false);

            if (m_DiagramType == DiagramTypes.ResourcePlan)
            {
                foreach (TaskItem i in m_Tasks)
                {
                    i.Selected = true;
                }
            }
            else if (m_ViewMode == ViewModes.Tasks)
            {
                foreach (TaskItem i in m_Tasks)
                {
                    i.Selected = true;
                }
                foreach (GroupItem i in m_Groups)
                {
                    i.Selected = true;
                }
            }
            else
            {
                foreach (TaskItem i in m_ResourceBars)
                {
                    i.Selected = true;
                }
            }

            this.ResumeItemLayout();
        }

        /// <summary>
        /// Runs in any selection mode. The task view clears tasks, groups, resources (in the
        /// resource plan only) and the m_SelectedItems list. The resource view resets only the
        /// resource bars.
        /// </summary>
        public void SelectNone()
        {
            this.SuspendItemLayout(false);
            if (m_ViewMode == ViewModes.Tasks)
            {
                m_Tasks.ResetSelected();
                m_Groups.ResetSelected();
                if (m_DiagramType == DiagramTypes.ResourcePlan)
                {
                    m_Resources.ResetSelected();
                }
                if (m_SelectedItems.Count > 0)
                {
                    m_SelectedItems.Clear(false);
                }
            }
            else
            {
                m_ResourceBars.ResetSelected();
            }
            this.ResumeItemLayout();
        }
        /// <summary>
        /// Toggles every item's selection in multiple-selection mode only. Groups are toggled only
        /// when no diagram type is set; the resource view toggles resource bars.
        /// </summary>
        public void InverseSelection()
        {
            if (m_SelectionMode != SelectionModes.MultipleSelection)
                return;

            this.SuspendItemLayout(false);

            if (m_ViewMode == ViewModes.Tasks)
            {
                foreach (TaskItem i in m_Tasks)
                {
                    i.Selected = !i.Selected;
                }
                if (m_DiagramType == DiagramTypes.None)
                {
                    foreach (GroupItem i in m_Groups)
                    {
                        i.Selected = !i.Selected;
                    }
                }
            }
            else
            {
                foreach (TaskItem i in m_ResourceBars)
                {
                    i.Selected = !i.Selected;
                }
            }
            this.ResumeItemLayout();
        }
        /// <summary>
        /// Selects the given task and every task sharing its connectedcomponent_index, after
        /// clearing the previous selection. SelectNone makes its own suspend/resume pair inside the
        /// outer one. Nothing happens outside the task view or resource plan.
        /// </summary>
        public void SelectPath(TaskItem task)
        {
            if (m_SelectionMode != SelectionModes.MultipleSelection)
                return;

            if ((m_ViewMode == ViewModes.Tasks) ||
                (m_DiagramType == Gantt.DiagramTypes.ResourcePlan))
            {
                SuspendItemLayout();
                SelectNone();
                task.Selected = true;
                int index = task.connectedcomponent_index;
                foreach (TaskItem i in m_Tasks)
                {
                    if (i.connectedcomponent_index == index)
                    {
                        i.Selected = true;
                    }
                }
                ResumeItemLayout();
            }
        }

        /// <summary>
        /// A BeforeCollapseAll handler can cancel before anything changes. The task view collapses
        /// all groups and the resource view collapses all resources. AfterCollapseAll fires only
        /// after layout has resumed.
        /// </summary>
        public  void CollapseAll()
        {
            if (BeforeCollapseAll != null)
            {
                GanttCancelEventArgs ge = new GanttCancelEventArgs();
                BeforeCollapseAll(this, ge);
                if (ge.Cancel)
                    return;
            }
            this.SuspendItemLayout();  //stop item layout
            switch (this.m_ViewMode)
            {
                case ViewModes.Tasks:
                    {
                        foreach (GroupItem g in m_Groups)
                        {
                            g.Collapse();
                        }
                        break;
                    }
                case ViewModes.Resources:
                    {
                        foreach (ResourceItem r in m_Resources)
                        {
                            r.Collapse();
                        }
                        break;
                    }
            }
            this.ResumeItemLayout();

            if (AfterCollapseAll != null)
            {
                AfterCollapseAll(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Mirrors CollapseAll: cancellable through BeforeExpandAll, expands groups or resources by
        /// view mode, and raises AfterExpandAll after layout has resumed.
        /// </summary>
        public void ExpandAll()
        {
            if (BeforeExpandAll != null)
            {
                GanttCancelEventArgs ge = new GanttCancelEventArgs();
                BeforeExpandAll(this, ge);
                if (ge.Cancel)
                    return;
            }
            this.SuspendItemLayout();  //stop item layout
            switch (this.m_ViewMode)
            {
                case ViewModes.Tasks:
                    {
                        foreach (GroupItem g in m_Groups)
                        {
                            g.Expand();
                        }
                        break;
                    }
                case ViewModes.Resources:
                    {
                        foreach (ResourceItem r in m_Resources)
                        {
                            r.Expand();
                        }
                        break;
                    }
            }
            this.ResumeItemLayout();
            if (AfterExpandAll != null)
            {
                AfterExpandAll(this, EventArgs.Empty);
            }
        }

        public void SelectResource(ResourceItem resource)
        {
            SelectResource(resource, true);
        }
        /// <summary>
        /// Selects or deselects the resource header bars whose parent has the resource's key. The
        /// ResourceItem's own Selected flag is not changed here.
        /// </summary>
        public void SelectResource(ResourceItem resource, bool bSelect)
        {
            foreach (TaskItem i in m_ResourceBars)
            {
                if (i.IsResourceHeaderItem)
                {
                    if (i.ParentItem != null)
                    {
                        if (i.ParentItem.Key == resource.Key)
                        {
                            i.Selected = bSelect;
                        }
                    }
                }
            }
        }
        public void SelectGanttItem(GanttItem item)
        {
            SelectGanttItem(item, true);
        }

        /// <summary>
        /// A resource is routed to its header bars. A plain task whose key appears in the resource
        /// bars updates every bar with that key, since the loop does not stop at the first match. A
        /// header bar also updates all header bars with the same parent.
        /// </summary>
        public void SelectGanttItem(GanttItem item, bool bSelect)
        {
            if (item == null)
            {
                return;
            }
            if (item.ItemType == GanttItemType.ResourceItem)
            {
                SelectResource((ResourceItem)item, bSelect);
                return;
            }
            if (item.ItemType == GanttItemType.TaskItem &&
                (!((TaskItem)item).IsResourceHeaderItem) &&
                m_ResourceBars.ContainsKey(item.Key))
            {
                foreach (TaskItem i in m_ResourceBars)
                {
                    if (i.Key == item.Key)
                    {
                        i.Selected = bSelect;
                    }
                }
            }
            item.Selected = bSelect;
            if (item.ItemType == GanttItemType.TaskItem && ((TaskItem)item).IsResourceHeaderItem)
            {
                foreach (TaskItem bar in m_ResourceBars)
                {
                    if (
                        bar.IsResourceHeaderItem
                        && bar.ParentItem != null
                        && bar.ParentItem == item.ParentItem)
                    {
                        bar.Selected = bSelect;
                    }
                }
            }
            // Only selecting, not deselecting, records the item's row in
            // m_SearchSettings.LastRowIndex.
            if (bSelect)
            {
                this.m_SearchSettings.LastRowIndex = item.RowIndex;
            }
        }

        #endregion //Public Methods

        #region Internal Methods

        /// <summary>
        /// The zoom limit is the pixel density the headers need to show their text, measured on a
        /// temporary Graphics that is disposed afterwards. With SmartDayZoom, finer granularities
        /// add the hour and minute headers to the maximum, and an unlisted granularity gives 32.
        /// Otherwise all three headers count.
        /// </summary>
        private double GetZoomMaxPixelsPerDay()
        {
            using (System.Drawing.Graphics dummyGrfx = this.CreateGraphics())
            {
                if (m_MaxZoomLevel == ZoomLevels.SmartDayZoom)
                {
                    switch (m_Granularity)
                    {
                        case Granularities.Day:
                            return m_HeaderManager.DayHeader.NeededPixelsPerDay(dummyGrfx);
                        case Granularities.HalfDay:
                        case Granularities.QuarterDay:
                        case Granularities.Hour:
                            return System.Math.Max(m_HeaderManager.DayHeader.NeededPixelsPerDay(dummyGrfx), m_HeaderManager.HourHeader.NeededPixelsPerDay(dummyGrfx));
                        case Granularities.HalfHour:
                        case Granularities.QuarterHour:
                        case Granularities.TenMinutes:
                        case Granularities.FiveMinutes:
                        case Granularities.Minute:
                            return System.Math.Max(m_HeaderManager.DayHeader.NeededPixelsPerDay(dummyGrfx), System.Math.Max(m_HeaderManager.HourHeader.NeededPixelsPerDay(dummyGrfx), m_HeaderManager.MinuteHeader.NeededPixelsPerDay(dummyGrfx)));
                        default:
                            return 32;
                    }
                }
                else
                {
                    return System.Math.Max(m_HeaderManager.DayHeader.NeededPixelsPerDay(dummyGrfx), System.Math.Max(m_HeaderManager.HourHeader.NeededPixelsPerDay(dummyGrfx), m_HeaderManager.MinuteHeader.NeededPixelsPerDay(dummyGrfx)));
                }
            }
        }
        /// <summary>
        /// Moves up one SmallChange and stops at Minimum.
        /// </summary>
        public void ScrollUp()
        {
            if (this.vScrollBar.Visible)
            {
                this.vScrollBar.Value = System.Math.Max(vScrollBar.Minimum, vScrollBar.Value - vScrollBar.SmallChange);
            }
        }
        /// <summary>
        /// The upper bound is Maximum - LargeChange, the highest value a WinForms scroll bar
        /// reaches by user interaction. The outer Max keeps the result at or above Minimum.
        /// Example: Maximum 100, LargeChange 30, Value 65, SmallChange 10 gives min(70, 75) = 70.
        /// </summary>
        public void ScrollDown()
        {
            if (this.vScrollBar.Visible)
            {
                this.vScrollBar.Value = System.Math.Max(vScrollBar.Minimum, System.Math.Min(this.vScrollBar.Maximum - this.vScrollBar.LargeChange, vScrollBar.Value + vScrollBar.SmallChange));
            }
        }
        /// <summary>
        /// Moves the window later, so content moves left, by DeltaDays / 24 plus one granularity
        /// tick, floored to that granularity. The span is kept. Adding the tick before flooring
        /// makes the new start always later than the old one, even when DeltaDays / 24 is shorter
        /// than a tick.
        /// </summary>
        public void ShiftLeft()
        {
            System.TimeSpan span = this.m_EndDate.Subtract(this.m_StartDate);
            double halfishDay = this.DeltaDays / 24;
            Granularities granularity;
            // Outside SmartDayZoom the step is floored to the minute, whatever m_Granularity is.
            if (this.m_MaxZoomLevel == ZoomLevels.SmartDayZoom)
            {
                granularity = this.m_Granularity;
            }
            else
            {
                granularity = Granularities.Minute;
            }
            double OneTick = 1d / GranularityHelpers.GetDayFactor(granularity);

            DateTime new_start = GranularityHelpers.FloorDate(this.m_StartDate.AddDays(halfishDay + OneTick), granularity);
            DateTime new_end = new_start.Add(span);

            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                        new_start, new_end,
                        HorizontalScrollActions.ScrollLeft);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = new_start;
            m_EndDate = new_end;

            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ScrollLeft));
            }

            Invalidate();
        }
        /// <summary>
        /// Moves the window one day later, floored with m_Granularity whatever the zoom mode. It
        /// reports the same ScrollLeft action as ShiftLeft.
        /// </summary>
        public void ShiftLeftDay()
        {
            System.TimeSpan span = this.m_EndDate.Subtract(this.m_StartDate);

            DateTime new_start = GranularityHelpers.FloorDate(this.m_StartDate.AddDays(1), this.m_Granularity);
            DateTime new_end = new_start.Add(span);

            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                    new_start, new_end,
                    HorizontalScrollActions.ScrollLeft);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = new_start;
            m_EndDate = new_end;
            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ScrollLeft));
            }

            Invalidate();
        }
        /// <summary>
        /// Moves the window earlier by DeltaDays / 24. No extra tick is needed, because flooring an
        /// earlier date can only move it further back.
        /// </summary>
        public void ShiftRight()
        {
            System.TimeSpan span = this.m_EndDate.Subtract(this.m_StartDate);
            double halfishDay = this.DeltaDays / 24;

            Granularities granularity;
            if (this.m_MaxZoomLevel == ZoomLevels.SmartDayZoom)
            {
                granularity = this.m_Granularity;
            }
            else
            {
                granularity = Granularities.Minute;
            }
            DateTime new_start = GranularityHelpers.FloorDate(this.m_StartDate.AddDays(-halfishDay), granularity);
            DateTime new_end = new_start.Add(span);

            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                        new_start, new_end,
                        HorizontalScrollActions.ScrollRight);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = new_start;
            m_EndDate = new_end;
            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ScrollRight));
            }

            Invalidate();
        }
        /// <summary>
        /// Moves the window one day earlier, floored with m_Granularity, and keeps the span
        /// unchanged.
        /// </summary>
        public void ShiftRightDay()
        {
            System.TimeSpan span = this.m_EndDate.Subtract(this.m_StartDate);

            DateTime new_start = GranularityHelpers.FloorDate(this.m_StartDate.AddDays(-1), this.m_Granularity);
            DateTime new_end = new_start.Add(span);

            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                        new_start, new_end,
                        HorizontalScrollActions.ScrollRight);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = new_start;
            m_EndDate = new_end;
            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ScrollRight));
            }
            Invalidate();
        }
        /// <summary>
        /// Refuses when zoom is disabled or PixelsPerDay already meets the header-based maximum.
        /// The check uses the density before this step, so one step can end above that maximum.
        /// </summary>
        public void ZoomIn()
        {
            if (!this.m_AllowZoom)
                return;
            if (PixelsPerDay >= GetZoomMaxPixelsPerDay())
            {
                return;
            }
            // Trims one sixteenth of the span, rounded to whole seconds, from each end, leaving
            // seven eighths of the span. Example: 16 days is 1,382,400 s, so one day comes off
            // each side and 14 days remain.
            double num = System.Math.Round(m_EndDate.Subtract(m_StartDate).TotalSeconds / 16);
            DateTime new_start = m_StartDate.AddSeconds(num);
            DateTime new_end = m_EndDate.AddSeconds(-num);

            if (BeforeHorizontalScroll != null)
            {
                GanttStartEndCancelEventArgs ge = new GanttStartEndCancelEventArgs(
                        new_start, new_end,
                        HorizontalScrollActions.ZoomIn);
                BeforeHorizontalScroll(this, ge);
                if (ge.Cancel)
                    return;
            }
            m_StartDate = new_start;
            m_EndDate = new_end;

            // ZoomChanged fires before AfterHorizontalScroll, and neither fires when a handler
            // cancels.
            if (ZoomChanged != null)
            {
                ZoomChanged(this, EventArgs.Empty);
            }
            if (AfterHorizontalScroll != null)
            {
                AfterHorizontalScroll(this, new GanttHorizontalScrollEventArgs(HorizontalScrollActions.ZoomIn));
            }
            Invalidate();
        }

        #endregion //Internal Methods
    }
}
