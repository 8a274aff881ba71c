/*
 * Draws three kinds of item and the relation lines between them, and adds new tasks, milestones,
 * groups and resources to the chart. Milestones are drawn as diamonds, and groups as bracket lines
 * or, in a resource plan, as full-row bands. Relation lines run between two task items and end in
 * an arrow. Each draw method stores the item's Bounds and grows m_BarAreaHeight as it goes.
 * DrawRelation later picks a route shape from those stored Bounds, so relations follow whatever
 * positions the last drawing pass left on the bars. When exactly one task is selected in Gantt
 * view with path dimming on, items outside that task's connected component get the dimmed style. A
 * click-driven add goes AddTask(X, Y) to AddTask(dates) to AddTask(TaskItem), and the
 * m_AddingByClick flag keeps AfterAdd from being raised twice.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Ixdaza.Gantt;


namespace Ixdaza.Gantt
{
    #region Usercontrol

    /// <summary>
    /// Custom Gantt chart control
    /// </summary>
    public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        #region Properties

        /// <summary>
        /// Running counter used to number tasks created by clicking; AddTask(X, Y) increments it
        /// before building the name, so setting it to 4 makes the next clicked task end in "(5)".
        /// It is not changed by the programmatic AddTask overloads.
        /// </summary>
        [Browsable(false), DefaultValue(0)]
        public int NewTaskCount
        {
            get { return m_NewTaskCount; }
            set { m_NewTaskCount = value; }
        }

        #endregion

        #region Events

        #region DrawGroup
        /// <summary>
        /// Draws a milestone as a diamond centred on its start date's x and vertically centred in
        /// its row. It records the bounds and grows the bar area, then paints only when the diamond
        /// meets the clip rectangle; its display text is drawn whether or not it was painted.
        /// </summary>
        void DrawMilestone(TaskItem bar, Graphics gfx, Rectangle Bounds)
        {
            // Half the diagonal of a square whose side is the bar height, so the diamond is as
            // tall as that square rotated 45 degrees; with m_BarHeight 10 this is sqrt(200)/2 =
            // 7.07, truncated to 7.
            int BarHalfWidth = (int)(Math.Sqrt((float)(m_BarHeight * m_BarHeight * 2)) / 2);
            int BarBegin = GetX(bar.StartDate);
            // Row top plus the centring margin plus the half width, minus one; with row height 20
            // and half width 7 the margin is (20 - 14) / 2 = 3, so the centre sits 3 + 7 - 1 = 9
            // pixels below the row top.
            int BarVertCenter = m_BarAreaTop + ScrollOffsetY + bar.RowIndex * m_RowHeight + (int)((m_RowHeight - (BarHalfWidth * 2)) / 2.0) + BarHalfWidth - 1;

            Point[] points = new Point[4] {
                new Point (BarBegin - BarHalfWidth, BarVertCenter),
                new Point (BarBegin, BarVertCenter - BarHalfWidth),
                new Point (BarBegin + BarHalfWidth, BarVertCenter),
                new Point (BarBegin, BarVertCenter + BarHalfWidth),
            };

            // Shifts the points into the caller's coordinate space only when that space does not
            // start at the origin, skipping the loop in the usual case.
            if (Bounds.Left != 0 || Bounds.Top != 0)
            {
                for (int i = 0; i < 4; i++)
                {
                    points[i].Offset(Bounds.Location);
                }
            }

            // Bounding box of the diamond: left point to right point horizontally, top point to
            // bottom point vertically.
            Rectangle r = new Rectangle(points[0].X, points[1].Y, points[2].X - points[0].X, points[3].Y - points[1].Y);

            // Bottom edge of the diamond; the bar area height only ever grows here, so it ends up
            // at least as tall as the lowest milestone drawn.
            int minimum = BarVertCenter + BarHalfWidth;

            if (minimum > m_BarAreaHeight)
            {
                m_BarAreaHeight = minimum;
            }

            // Stored even when the diamond is outside the clip rectangle, because relation drawing
            // reads these bounds.
            bar.Bounds = r;

            if (r.IntersectsWith(Bounds))
            {
                BarFormatStyle showFormatStyle;
                // Dimming applies only in Gantt view with exactly one selected item, which must be
                // a task, and only when a dimmed style exists; a milestone in the selected task's
                // connected component keeps its own style.
                if (m_PathDimming && m_ViewMode == ViewModes.Gantt && m_LastSelectedItem != null && m_LastSelectedItem.ItemType == GanttItemType.TaskItem && m_DimmedBarFormatStyle != null && m_SelectedItems.Count == 1)
                {
                    if (((TaskItem)m_LastSelectedItem).connectedcomponent_index == bar.connectedcomponent_index)
                    {
                        showFormatStyle = bar.FormatStyle;
                    }
                    else
                    {
                        showFormatStyle = m_DimmedBarFormatStyle;
                    }
                }
                else
                {
                    showFormatStyle = bar.FormatStyle;
                }

                // The row background is painted before the diamond so the diamond lands on top of
                // it.
                if (bar.RowBackgroundStyle != null)
                {
                    DrawRowBackground(bar.RowIndex, bar.RowBackgroundStyle, gfx, Bounds);
                }

                // A handler that sets Cancel ends the method here, so neither the diamond nor the
                // display text is drawn.
                if (BeforeDrawItem != null)
                {
                    GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(bar, gfx, Bounds);
                    BeforeDrawItem(this, e);
                    if (e.Cancel)
                    {
                        return;
                    }
                }

                // The fill uses the rectangle and the leftmost point nudged one pixel right, while
                // the border is drawn with the original leftmost point. The leftmost point is then
                // nudged right again, and the percent inset below starts from that value.
                r.Offset(1, 0);
                points[0].X += 1;
                showFormatStyle.BackgroundStyle.FillPolygon(gfx, points, r);
                points[0].X -= 1;
                showFormatStyle.BorderStyle.DrawPolygon(gfx, points);
                points[0].X += 1;

                // The selection border follows the rectangle shifted one pixel right above.
                if (bar.Selected)
                {
                    DrawSelectionBorder(r, 4, gfx);
                }

                // A milestone shows no partial progress: the inner fill appears only when
                // PercentDone exceeds 0.99.
                if (bar.PercentDone > 0.99)
                {
                    // Inset along each diagonal, derived from the deflate width; with width 2 it
                    // is ceil(sqrt(8)) = 3, and it is never less than 1.
                    int d = (int)Math.Max(1, Math.Ceiling(Math.Sqrt(m_PercentBarDeflate.Width * m_PercentBarDeflate.Width * 2)));

                    points[0].X += d;
                    points[1].Y += d;
                    points[2].X -= d;
                    points[3].Y -= d;

                    Rectangle pr = new Rectangle(points[0].X, points[1].Y, points[2].X - points[0].X, points[3].Y - points[1].Y);
                    showFormatStyle.PercentBarFillStyle.FillPolygon(gfx, points, pr);
                }

                // The warning icon is placed 8 pixels up and left of the diamond's bounding-box
                // corner.
                if (bar.HasRuleErrors)
                {
                    gfx.DrawIcon(Properties.Resources.warning, r.X - 8, r.Y - 8);
                }

                // Both start limits set gives the plain pin. Otherwise the left pin shows when
                // only the earliest limit is set and the start has reached it, and the right pin
                // when only the latest limit is set and the start has reached it. Each pin is
                // drawn 8 pixels up and left of the bounding-box centre.
                if (bar.EarliestStartDate != DateTime.MinValue && bar.LatestStartDate != DateTime.MaxValue)
                {
                    gfx.DrawIcon(Properties.Resources.pinned, r.X + (int)(r.Width / 2.0) - 8, r.Y + (int)(r.Height / 2.0) - 8);
                }
                else if (bar.EarliestStartDate != DateTime.MinValue && bar.StartDate <= bar.EarliestStartDate)
                {
                    gfx.DrawIcon(Properties.Resources.pinned_left, r.X + (int)(r.Width / 2.0) - 8, r.Y + (int)(r.Height / 2.0) - 8);
                }
                else if (bar.LatestStartDate != DateTime.MaxValue && bar.StartDate >= bar.LatestStartDate)
                {
                    gfx.DrawIcon(Properties.Resources.pinned_right, r.X + (int)(r.Width / 2.0) - 8, r.Y + (int)(r.Height / 2.0) - 8);
                }

                // Cancelling here also skips the display text, since the return leaves the whole
                // method.
                if (AfterDrawItem != null)
                {
                    GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(bar, gfx, Bounds);
                    AfterDrawItem(this, e);
                    if (e.Cancel)
                    {
                        return;
                    }
                }
            }
            // Uses the bar's own foreground style, so the text is not dimmed even when the diamond
            // is.
            DrawItemDisplayText(bar, gfx, Bounds, bar.FormatStyle.ForegroundStyle);
        }

        /// <summary>
        /// Gets the bounds of the row
        /// </summary>
        /// <param name="rowindex"></param>
        /// <returns></returns>
        public Rectangle RowBounds(int rowindex)
        {
            // Full client width at the row's on-screen y; with bar area top 40, scroll offset -60,
            // row 5 and row height 20 the rectangle starts at y = 40 - 60 + 100 = 80.
            return new Rectangle(ClientRectangle.Left, m_BarAreaTop + ScrollOffsetY + rowindex * m_RowHeight, ClientRectangle.Width, m_RowHeight);
        }

        private void DrawGroup(GroupItem group, Graphics gfx, Rectangle Bounds)
        {
            // Collapsed-away groups and groups without a row are neither drawn nor given bounds.
            if (!group.IsVisibleExpanded || group.RowIndex < 0)
            {
                return;
            }
            // In a Gantt chart a group whose StartDate is still DateTime.MaxValue has no drawable
            // extent, so it is skipped.
            if ((group.StartDate == DateTime.MaxValue) && m_DiagramType == DiagramTypes.GanttChart)
            {
                return;
            }
            // In a resource plan a group is a band across the whole row. This branch draws no
            // selection border and no display text, and it returns before the bracket code.
            if (m_DiagramType == DiagramTypes.ResourcePlan)
            {
                group.Bounds = RowBounds(group.RowIndex);
                if (group.Bounds.IntersectsWith(Bounds))
                {
                    if (group.RowBackgroundStyle != null)
                    {
                        DrawRowBackground(group.RowIndex, group.RowBackgroundStyle, gfx, Bounds);
                    }

                    if (BeforeDrawItem != null)
                    {
                        GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(group, gfx, Bounds);
                        BeforeDrawItem(this, e);
                        if (e.Cancel)
                        {
                            return;
                        }
                    }

                    group.FormatStyle.BackgroundStyle.FillRectangle(gfx, group.Bounds);

                    if (AfterDrawItem != null)
                    {
                        GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(group, gfx, Bounds);
                        AfterDrawItem(this, e);
                        if (e.Cancel)
                        {
                            return;
                        }
                    }
                }
                return;
            }

            int BarBegin = GetX(group.StartDate);
            int BarEnd = GetX(group.EndDate);

            // Half the bracket height in pixels; the bracket spans 2 * thickness = 8 pixels.
            int thickness = 4;
            // Despite the name, this is the top of the 8-pixel bracket, centred in the row; with
            // row height 20 it is 6 pixels below the row top.
            int BarVertCenter = m_BarAreaTop + ScrollOffsetY + group.RowIndex * m_RowHeight + (int)((m_RowHeight - (thickness * 2)) / 2.0);

            // Grows the bar area by a full row height below the bracket top rather than by the
            // bracket height.
            if (BarVertCenter + m_RowHeight > m_BarAreaHeight)
            {
                m_BarAreaHeight = BarVertCenter + m_RowHeight;
            }

            // Unlike the points below, this rectangle is offset unconditionally; both approaches
            // give the same result, because an offset by (0, 0) is a no-op.
            Rectangle r = new Rectangle(BarBegin, BarVertCenter, BarEnd - BarBegin, 2 * thickness);
            r.Offset(Bounds.Location);
            group.Bounds = r;
            group.Bounds.Inflate(0, 4);

            if (r.IntersectsWith(Bounds))
            {
                if (group.RowBackgroundStyle != null)
                {
                    DrawRowBackground(group.RowIndex, group.RowBackgroundStyle, gfx, Bounds);
                }

                if (BeforeDrawItem != null)
                {
                    GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(group, gfx, Bounds);
                    BeforeDrawItem(this, e);
                    if (e.Cancel)
                    {
                        return;
                    }
                }

                // Horizontal midpoint where the bracket's peak sits.
                int BarMiddle = BarBegin + (int)((BarEnd - BarBegin) / 2.0);

                // The outline has legs dropping to the bottom at both ends, a horizontal line at
                // mid height, and a peak rising to the top at the midpoint.
                Point[] points = new Point[7] {
                new Point (BarBegin, BarVertCenter + 2*thickness),
                new Point (BarBegin+thickness, BarVertCenter + thickness),
                new Point (BarMiddle-thickness, BarVertCenter + thickness),
                new Point (BarMiddle, BarVertCenter),
                new Point (BarMiddle+thickness, BarVertCenter + thickness),
                new Point (BarEnd-thickness, BarVertCenter + thickness),
                new Point (BarEnd, BarVertCenter + 2*thickness)
              };


                if ((Bounds.Left != 0) || (Bounds.Top != 0))
                {
                    for (int i = 0; i < 7; i++)
                    {
                        points[i].Offset(Bounds.Location);
                    }
                }

                // The border style draws the open polyline, using r as its reference rectangle.
                group.FormatStyle.BorderStyle.DrawLines(gfx, points, r);

                if (group.Selected)
                {
                    DrawSelectionBorder(r, 4, gfx);
                }

                if (AfterDrawItem != null)
                {
                    GanttItemDrawEventArgs e = new GanttItemDrawEventArgs(group, gfx, Bounds);
                    AfterDrawItem(this, e);
                    if (e.Cancel)
                    {
                        return;
                    }
                }
            }

            // Text appears only for groups that have children and a positive duration, and it is
            // drawn even when the bracket was outside the clip rectangle.
            if (group.ChildCount > 0 && group.Duration > TimeSpan.Zero)
            {
                this.DrawItemDisplayText(group, gfx, Bounds, group.FormatStyle.ForegroundStyle);
            }
        }

        #endregion
        #region Drawrelation

        /// <summary>
        /// Route used when bar2 starts well to the right of bar1's end. A horizontal line runs from
        /// the middle of bar1's right edge to a point above or below bar2, and a vertical arrow
        /// then goes into bar2.
        /// </summary>
        void DrawRelationRight(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, bool bDimmed)
        {
            Point P1;
            Point P2;

            int arrowsize = m_RelationLineArrowWidth;
            P1 = new Point(bar1.Bounds.Right, bar1.Bounds.Top + (int)(bar1.Bounds.Height / 2.0));

            if (bar2.IsMilestone)
            {
                // A milestone target is hit at its centre; a task target is hit half a bar height
                // in from its left edge.
                P2 = new Point(bar2.Bounds.Left + (int)(bar2.Bounds.Width / 2.0), bar2.Bounds.Top - 1);
            }
            else
            {
                P2 = new Point(bar2.Bounds.Left + (int)(bar2.Bounds.Height / 2.0), bar2.Bounds.Top - 1);
            }

            // When bar2 sits in a higher row the arrow ends at bar2's bottom edge and points up.
            if (bar2.RowIndex < bar1.RowIndex)
            {
                P2.Y = bar2.Bounds.Bottom;
            }

            // Keeps the horizontal run at least one arrow width long; with P1.X 100, P2.X 105 and
            // arrow width 8, P2.X becomes 108.
            if (P2.X - P1.X < arrowsize)
            {
                P2.X = P1.X + arrowsize;
            }

            Point[] points = new Point[2];
            points[0] = P1;
            points[1] = new Point(P2.X, P1.Y);
            // The dimmed style is a clone of the dimmed border, so setting its line width to the
            // relation width leaves the shared dimmed style unchanged. The critical-path style is
            // used only when critical paths are shown.
            LineStyle lineStyle = null;
            if (bDimmed)
            {
                lineStyle = (LineStyle)m_DimmedBarFormatStyle.BorderStyle.Clone();
                lineStyle.LineWidth = m_RelationLineStyle.LineWidth;
            }
            else if (CriticalPath && m_ShowCriticalPath)
            {
                lineStyle = m_CriticalPathLineStyle;
            }
            else
            {
                lineStyle = m_RelationLineStyle;
            }

            // The pen is disposed after both the line and the arrow; the arrow renderer draws the
            // vertical leg from the corner to P2.
            using (Pen pen = lineStyle.GetPen())
            {
                gfx.DrawLines(pen, points);
                Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                {
                    renderer.DrawArrow(gfx, pen, brush, new PointF(P2.X, P1.Y), new PointF(P2.X, P2.Y));
                }
            }
        }

        /// <summary>
        /// Route used when bar1 starts right of bar2's entry point. A horizontal line runs left
        /// from the middle of bar1's left edge to above or below bar2, and a vertical arrow then
        /// goes into bar2. Unlike DrawRelationRight, there is no minimum run length.
        /// </summary>
        void DrawRelationLeft(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, bool bDimmed)
        {
            Point P1 = new Point(bar1.Bounds.Left, bar1.Bounds.Top + (int)(bar1.Bounds.Height / 2.0));
            Point P2;
            if (bar2.IsMilestone)
            {
                P2 = new Point(bar2.Bounds.Left + (int)(bar2.Bounds.Width / 2.0), bar2.Bounds.Top - 1);
            }
            else
            {
                P2 = new Point(bar2.Bounds.Left + (int)(bar2.Bounds.Height / 2.0), bar2.Bounds.Top - 1);
            }
            if (bar2.RowIndex < bar1.RowIndex)
            {
                // With bar2 in a higher row the arrow stops one pixel below bar2's bottom edge.
                P2.Y = bar2.Bounds.Bottom + 1;
            }

            Point[] points = new Point[2];
            points[0] = P1;
            points[1] = new Point(P2.X, P1.Y);
            LineStyle lineStyle;
            if (bDimmed)
            {
                lineStyle = (LineStyle)m_DimmedBarFormatStyle.BorderStyle.Clone();
                lineStyle.LineWidth = m_RelationLineStyle.LineWidth;
            }
            else if (CriticalPath && m_ShowCriticalPath)
            {
                lineStyle = m_CriticalPathLineStyle;
            }
            else
            {
                lineStyle = m_RelationLineStyle;
            }

            using (Pen pen = lineStyle.GetPen())
            {
                gfx.DrawLines(pen, points);

                Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                {
                    renderer.DrawArrow(gfx, pen, brush, new PointF(P2.X, P1.Y), new PointF(P2.X, P2.Y));
                }
            }
        }

        /// <summary>
        /// Route used when bar2 starts clearly right of bar1's start. A vertical line leaves bar1's
        /// bottom or top, and a horizontal arrow enters the middle of bar2's left edge.
        /// </summary>
        void DrawRelationDown(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, bool bDimmed)
        {
            Point P1;
            Point P2;

            // Twice the arrow width, used as the minimum horizontal run before bar2.
            int arrowsize = m_RelationLineArrowWidth * 2;

            P2 = new Point(bar2.Bounds.Left - 1, bar2.Bounds.Top + (int)(bar2.Bounds.Height / 2.0));
            if (bar1.IsMilestone)
            {
                P1 = new Point(bar1.Bounds.X + (int)(bar1.Bounds.Width / 2.0), bar1.Bounds.Top + bar1.Bounds.Height);
            }
            else
            {
                if (m_ItemTextDisplay == ItemTextDisplayModes.OnBar)
                {
                    // Picks the later of one bar height before bar1's end and bar1's middle, caps
                    // it at two arrow widths before bar2, and never goes left of bar1's left edge.
                    // With bar1 100..160, bar height 12, P2.X 200 and arrow width 8, this gives
                    // max(148, 131) = 148, then min(148, 184) = 148, then max(101, 148) = 148.
                    P1 = new Point(Math.Max(bar1.Bounds.Left + 1, Math.Min(Math.Max(bar1.Bounds.Right - m_BarHeight, (bar1.Bounds.Left + 1 + (int)(bar1.Bounds.Width / 2.0))), P2.X - arrowsize)), bar1.Bounds.Top + bar1.Bounds.Height + 1);
                }
                else
                {
                    // When text is not on the bar, the line drops exactly two arrow widths before
                    // bar2.
                    P1 = new Point(P2.X - arrowsize, bar1.Bounds.Top + bar1.Bounds.Height + 1);
                }
            }
            // With bar2 in a higher row the line starts at bar1's top and runs upward.
            if (bar2.RowIndex < bar1.RowIndex)
            {
                P1.Y = bar1.Bounds.Top;
            }

            LineStyle lineStyle;
            if (bDimmed)
            {
                lineStyle = (LineStyle)m_DimmedBarFormatStyle.BorderStyle.Clone();
                lineStyle.LineWidth = m_RelationLineStyle.LineWidth;
            }
            else if (CriticalPath && m_ShowCriticalPath)
            {
                lineStyle = m_CriticalPathLineStyle;
            }
            else
            {
                lineStyle = m_RelationLineStyle;
            }

            using (Pen pen = lineStyle.GetPen())
            {
                // Vertical leg from bar1 down or up to bar2's mid height; the arrow then covers
                // the horizontal leg into bar2.
                gfx.DrawLine(pen, P1.X, P1.Y, P1.X, P2.Y);
                Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                {
                    renderer.DrawArrow(gfx, pen, brush, new PointF(P1.X, P2.Y), new PointF(P2.X, P2.Y));
                }
            }
        }

        /// <summary>
        /// Fallback route when no simpler shape fits. The line goes left from bar1's left edge to a
        /// column left of both bars, then vertically to bar2's row, and an arrow runs right into
        /// bar2's left edge.
        /// </summary>
        void DrawRelationSpecialCase(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, bool bDimmed)
        {
            //					  bar1
            //  bar2							  bar2
            Point P1 = new Point(bar1.Bounds.Left, bar1.Bounds.Top + (int)(bar1.Bounds.Height / 2.0));
            Point P2 = new Point(bar2.Bounds.Left - 1, bar2.Bounds.Top + (int)(bar2.Bounds.Height / 2.0));
            // The detour column starts at the further-left of the two entry points and is pushed
            // further left below.
            int XMostPoint = Math.Min(P1.X, P2.X);

            if (bar1.IsMilestone)
            {
                if (P2.X > P1.X)
                {
                    // For a milestone source whose target starts only a little to its right, the
                    // column moves left so the arrow has room; with P1.X 100, P2.X 105 and arrow
                    // width 8 it becomes 100 - (-5 + 12) = 93. When the gap is already at least
                    // arrow width + 4, the column stays at P1.X.
                    if (P2.X - P1.X < m_RelationLineArrowWidth + 4)
                    {
                        XMostPoint -= (P1.X - P2.X) + m_RelationLineArrowWidth + 4;
                    }
                }
                else
                {
                    XMostPoint -= m_RelationLineArrowWidth + 4;
                }
            }
            else
            {
                XMostPoint -= m_RelationLineArrowWidth + 4;
            }

            LineStyle lineStyle;
            if (bDimmed)
            {
                lineStyle = (LineStyle)m_DimmedBarFormatStyle.BorderStyle.Clone();
                lineStyle.LineWidth = m_RelationLineStyle.LineWidth;
            }
            else if (CriticalPath && m_ShowCriticalPath)
            {
                lineStyle = m_CriticalPathLineStyle;
            }
            else
            {
                lineStyle = m_RelationLineStyle;
            }

            using (Pen pen = lineStyle.GetPen())
            {
                Point[] points = new Point[3];
                // This expression evaluates to XMostPoint itself.
                int XorkThrough = P1.X - (P1.X - XMostPoint);
                points[0] = P1;
                points[1] = new Point(XorkThrough, P1.Y);
                points[2] = new Point(XorkThrough, P2.Y);
                gfx.DrawLines(pen, points);

                Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                {
                    renderer.DrawArrow(gfx, pen, brush, new PointF(XorkThrough, P2.Y), new PointF(P2.X, P2.Y));
                }
            }
        }

        /// <summary>
        /// Straight arrow between two items in the same row, drawn in whichever direction separates
        /// them. When the bars overlap, or bar2 is left of bar1 by no more than an arrow width,
        /// nothing is drawn.
        /// </summary>
        void DrawRelationSameRow(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, bool bDimmed)
        {
            Point P1;
            Point P2;

            LineStyle lineStyle;
            if (bDimmed)
            {
                lineStyle = (LineStyle)m_DimmedBarFormatStyle.BorderStyle.Clone();
                lineStyle.LineWidth = m_RelationLineStyle.LineWidth;
            }
            else if (CriticalPath && m_ShowCriticalPath)
            {
                lineStyle = m_CriticalPathLineStyle;
            }
            else
            {
                lineStyle = m_RelationLineStyle;
            }

            // Created outside a using block and released in the finally below, so the pen is
            // disposed on every path.
            Pen pen = lineStyle.GetPen();

            try
            {
                int arrowsize = m_RelationLineArrowWidth;
                if (bar2.Bounds.Left > bar1.Bounds.Right)
                {
                    P1 = new Point(bar1.Bounds.Right + 1, bar1.Bounds.Top + (int)(bar1.Bounds.Height / 2.0));
                    P2 = new Point(bar2.Bounds.Left, bar2.Bounds.Top + (int)(bar2.Bounds.Height / 2.0));
                    gfx.DrawLine(pen, P1, P2);
                    // The arrowhead is drawn only when the gap is longer than one arrow width;
                    // shorter gaps get a plain line.
                    if (P2.X - P1.X > arrowsize)
                    {
                        Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                        using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                        {
                            renderer.DrawArrow(gfx, pen, brush, new PointF(P1.X, P1.Y), new PointF(P2.X, P2.Y));
                        }
                    }

                }
                else if (bar2.Bounds.Right < bar1.Bounds.Left - arrowsize)
                {
                    P1 = new Point(bar1.Bounds.Left, bar1.Bounds.Top + (int)(bar1.Bounds.Height / 2.0));
                    P2 = new Point(bar2.Bounds.Right + 1, bar2.Bounds.Top + (int)(bar2.Bounds.Height / 2.0));
                    gfx.DrawLine(pen, P1, P2);
                    if (P1.X - P2.X > arrowsize)
                    {
                        Arrows.ArrowRenderer renderer = new Arrows.ArrowRenderer(m_RelationLineArrowWidth, 1, true, 0);
                        using (SolidBrush brush = new SolidBrush(lineStyle.Color))
                        {
                            renderer.DrawArrow(gfx, pen, brush, new PointF(P1.X, P1.Y), new PointF(P2.X, P2.Y));
                        }
                    }
                }
            }
            finally
            {
                if (pen != null) pen.Dispose();
            }
        }

        /// <summary>
        /// Draws one relation from bar1 to bar2 in four steps. It first filters out null, self,
        /// hidden and off-clip pairs, then lets BeforeDrawRelation cancel. It then decides dimming
        /// from bar1's connected component and dispatches to one of the route shapes based on the
        /// bars' stored Bounds.
        /// </summary>
        void DrawRelation(TaskItem bar1, TaskItem bar2, bool CriticalPath, Graphics gfx, Rectangle Bounds)
        {
            if (bar1 == null || bar2 == null)
            {
                return;
            }
            // Two items with the same Key count as the same item and get no relation line.
            if (bar1.Key == bar2.Key)
            {
                return;
            }
            if (!bar1.IsVisibleExpanded || !bar2.IsVisibleExpanded)
            {
                return;
            }
            // The union of both bounds is tested, so a line is drawn if either end or the space
            // between them is in the clip rectangle.
            Rectangle Union = Rectangle.Union(bar1.Bounds, bar2.Bounds);
            if (!Union.IntersectsWith(Bounds))
            {
                return;
            }

            if (BeforeDrawRelation != null)
            {
                GanttRelationDrawEventArgs e = new GanttRelationDrawEventArgs(bar1, bar2, gfx, Bounds, CriticalPath);
                BeforeDrawRelation(this, e);
                if (e.Cancel)
                {
                    return;
                }
            }

            bool bDimmed = false;

            // Same dimming rule as for items, but decided only by bar1's component.
            if (m_PathDimming && m_ViewMode == ViewModes.Gantt && m_LastSelectedItem != null && m_LastSelectedItem.ItemType == GanttItemType.TaskItem && m_DimmedBarFormatStyle != null && m_SelectedItems.Count == 1)
            {
                if (((TaskItem)m_LastSelectedItem).connectedcomponent_index == bar1.connectedcomponent_index)
                {
                    bDimmed = false;
                }
                else
                {
                    bDimmed = true;
                }
            }
            else
            {
                bDimmed = false;
            }

            int arrowsize = m_RelationLineArrowWidth;
            int x1, x2;
            // Entry window on bar2: a task's span inset by one arrow width on each side, or a
            // milestone's single centre x.
            if (bar2.IsMilestone)
            {
                x2 = bar2.Bounds.X + (int)(bar2.Bounds.Width / 2.0);
                x1 = x2;
            }
            else
            {
                x1 = bar2.Bounds.X + arrowsize;
                x2 = (bar2.Bounds.X + bar2.Bounds.Width) - arrowsize;
            }

            // With text on the bar a right-going route is never used, so the line cannot cross the
            // text. The order tried is left, then down, then the fallback.
            if (m_ItemTextDisplay == ItemTextDisplayModes.OnBar)
            {
                if (bar1.RowIndex == bar2.RowIndex)
                {
                    DrawRelationSameRow(bar1, bar2, CriticalPath, gfx, bDimmed);
                }
                else
                {
                    if ((bar1.Bounds.X - (m_RelationLineArrowWidth + 2)) > x1)// kan niet door r2 heen
                    {
                        DrawRelationLeft(bar1, bar2, CriticalPath, gfx, bDimmed);
                    }
                    else if ((bar1.Bounds.X + m_BarHeight + m_RelationLineArrowWidth + 2) < bar2.Bounds.X)
                    {
                        DrawRelationDown(bar1, bar2, CriticalPath, gfx, bDimmed);
                    }
                    else
                    {
                        DrawRelationSpecialCase(bar1, bar2, CriticalPath, gfx, bDimmed);
                    }
                }
            }
            else
            {
                if (bar1.RowIndex == bar2.RowIndex)
                {
                    DrawRelationSameRow(bar1, bar2, CriticalPath, gfx, bDimmed);
                }
                else
                {
                    // The right route needs bar1's end plus an arrow width and 2 pixels to fall
                    // before bar2's inset end; with arrow width 8, bar1 0..100 and bar2 90..200
                    // the test is 110 < 192, so it is taken.
                    if ((bar1.Bounds.X + bar1.Bounds.Width + m_RelationLineArrowWidth + 2) < x2)
                    {
                        DrawRelationRight(bar1, bar2, CriticalPath, gfx, bDimmed);
                    }
                    else
                    {

                        if ((bar1.Bounds.X - (m_RelationLineArrowWidth + 2)) > x1)// kan niet door r2 heen
                        {
                            DrawRelationLeft(bar1, bar2, CriticalPath, gfx, bDimmed);
                        }
                        else
                        {
                            // Down is chosen when bar2 starts more than one bar height plus an
                            // arrow width and 2 pixels right of bar1's start.
                            if ((bar1.Bounds.X + m_BarHeight + m_RelationLineArrowWidth + 2) < bar2.Bounds.X)
                            {
                                DrawRelationDown(bar1, bar2, CriticalPath, gfx, bDimmed);
                            }
                            else
                            {
                                DrawRelationSpecialCase(bar1, bar2, CriticalPath, gfx, bDimmed);
                            }
                        }
                    }

                }
            }

            // Cancel has no effect here because nothing follows.
            if (AfterDrawRelation != null)
            {
                GanttRelationDrawEventArgs e = new GanttRelationDrawEventArgs(bar1, bar2, gfx, Bounds, CriticalPath);
                AfterDrawRelation(this, e);
                if (e.Cancel)
                {
                    return;
                }
            }

        }

        #endregion

        #endregion
        #region Actions

        #region Add

        #region Tasks

        ///<summary>
        /// Adds a task
        ///</summary>
        ///<param name="task"></param>
        public void AddTask(TaskItem task)
        {
            // In a resource plan a task with no resources, placed on a row, is assigned the
            // resource occupying that row; a group or empty row leaves it unassigned.
            if (m_DiagramType == DiagramTypes.ResourcePlan && task.Resources.Count == 0 && task.RowIndex >= 0)
            {
                GanttItem item = ItemByRowIndex(task.RowIndex);
                if (item != null)
                {
                    if (item.ItemType == GanttItemType.ResourceItem)
                    {
                        task.AddResource((ResourceItem)item);
                    }
                }
            }
            m_Tasks.Add(task);

            // Recalculates only after the task is in m_Tasks.
            task.Recalculate(true);
            // A pre-selected task becomes the last selected item and joins the selection list.
            if (task.Selected)
            {
                m_LastSelectedItem = task;
                m_SelectedItems.Add(task);
            }
            AutoMoveItemsUpdate();
            // A task added by a click raises AfterAdd once it is complete, in AddTask(X, Y).
            if (AfterAdd != null && !m_AddingByClick)
            {
                AfterAdd(this, new GanttItemEventArgs(task));
            }
        }

        /// <summary>
        /// True only while AddTask(X, Y) runs its inner AddTask call; it is reset in a finally, so
        /// an exception cannot leave AfterAdd suppressed.
        /// </summary>
        private bool m_AddingByClick;

        ///<summary>
        /// Adds a task
        ///</summary>
        ///<param name="StartDate"></param>
        ///<param name="EndDate"></param>
        ///<param name="Text">Taskname</param>
        ///<returns>TaskItem</returns>
        public TaskItem AddTask(DateTime StartDate, DateTime EndDate, string Text)
        {
            // Row -1 means no row, so the resource-plan auto-assignment in AddTask(TaskItem) is
            // skipped.
            return AddTask(StartDate, EndDate, Text, -1);
        }

        ///<summary>
        ///Adds a task
        ///</summary>
        ///<param name="StartDate" type="DateTime">
        ///  <para>
        ///     Start date of the task
        ///  </para>
        /// </param>
        ///<param name="EndDate" type="DateTime">
        ///  <para>
        ///     End date of the task
        ///  </para>
        /// </param>
        ///<param name="Text" type="string">
        ///  <para>
        ///     Task name
        ///  </para>
        /// </param>
        ///<param name="RowIndex" type="int">
        ///  <para>
        ///     row position in the resource plan
        ///  </para>
        /// </param>
        ///<returns>TaskItem</returns>
        public TaskItem AddTask(DateTime StartDate, DateTime EndDate, string Text, int RowIndex)
        {
            TaskItem task = new TaskItem(m_Granularity);

            // We may not use all methods of task.
            // Some methods don't work becausethis task doesn't belong to this Gantt.
            // We may only use task-methods, not to assign values to instancevariables of the task

            task.GanttControl = this;
            task.BeginEdit();
            // Type and duration type come from the control's defaults, and milestone status is
            // explicitly cleared.
            task.IsMilestone = false;
            task.TaskType = m_DefaultTaskType;
            task.DurationType = m_DefaultDurationType;
            task.StartDate = StartDate;
            task.EndDate = EndDate;
            task.Text = Text;
            task.RowIndex = RowIndex;
            // only call EndEdit() AFTER all relevant instancevariables have been assigned values
            task.EndEdit(false);
            AddTask(task);
            return task;
        }

        /// <summary>
        /// Adds a new task to the gantt
        /// </summary>
        /// <param name="X"></param>
        /// <param name="Y"></param>
        /// <param name="MileStone"></param>
        private void AddTask(int X, int Y, bool MileStone)
        {
            // Adds a task where the user clicked. X is turned into a start date, and the duration
            // is one eighth of DeltaDays. The task is named from m_NewTaskName plus the counter,
            // then selected, and the add and select events are raised.
            if (!m_AllowItemAddNew)
            {
                return;
            }
            int rowindex = RowIndexFromPoint(Y);

            // In a resource plan, clicks below the last row add nothing.
            if (m_DiagramType == DiagramTypes.ResourcePlan && rowindex > m_MaxRowIndex)
            {
                return;
            }

            // BeforeAdd runs before the undo point and the counter, so a cancelled add leaves
            // neither.
            if (BeforeAdd != null)
            {
                GanttCancelEventArgs e = new GanttCancelEventArgs();
                BeforeAdd(this, e);
                if (e.Cancel)
                {
                    return;
                }
            }

            HistorySetUndoPoint();

            double DeltaDays_ = 1 / PixelsPerDay; //1 tick for every pixel : duration = 1 px

            // With PixelsPerDay 20 and X 100, the start is 100 * 0.05 = 5 days after the chart's
            // start.
            DateTime BeginDate = StartDate.AddDays(X * DeltaDays_);
            double d = (double)DeltaDays / (double)8;
            DateTime endDate = BeginDate.AddDays(d);

            // When the chart range covers more than one whole day, the start is floored and the
            // end ceiled at day granularity.
            if ((m_EndDate - m_StartDate).Days > 1)
            {
                BeginDate = GranularityHelpers.FloorDate(BeginDate, Granularities.Day);
                endDate = GranularityHelpers.CeilDate(endDate, Granularities.Day);
            }

            // With name "Task" and counter 2, the new task is called "Task (3)".
            m_NewTaskCount++;

            TaskItem task;
            m_AddingByClick = true;
            try
            {
                task = AddTask(BeginDate, endDate, m_NewTaskName + " (" + m_NewTaskCount.ToString() + ")", rowindex);
            }
            finally
            {
                m_AddingByClick = false;
            }
            // The milestone flag is set after the inner AddTask, so the task was recalculated as a
            // normal task first.
            if (MileStone)
            {
                task.IsMilestone = true;
            }

            // Assigned again after SelectNone and the selection change, so it ends as the new task
            // whatever those calls do to it.
            m_LastSelectedItem = task;
            SelectNone();
            task.Selected = true;
            m_LastSelectedItem = task;
            EnsureItemVisible(task);
            // Raised once, when the milestone flag and the selection are set.
            if (AfterAdd != null)
            {
                AfterAdd(this, new GanttItemEventArgs(task));
            }
            // Raised after AfterAdd; the Cancel value of these arguments is not read.
            if (ItemSelected != null)
            {
                ItemSelected(this, new GanttItemCancelEventArgs(task));
            }
            // Only the click path raises the items-changed notification here; the other add
            // methods in this class do not.
            RaiseItemsChanged();
        }

        /// <summary>
        /// Adds a new milestone to the gantt
        /// </summary>
        /// <param name="StartDate"></param>
        /// <param name="Text"></param>
        /// <returns></returns>
        public TaskItem AddMilestone(DateTime StartDate, string Text)
        {
            // Defaults to row 0, unlike AddTask(StartDate, EndDate, Text), which defaults to row
            // -1.
            return AddMilestone(StartDate, Text, 0);
        }

        /// <summary>
        /// Adds a new milestone to the gantt
        /// </summary>
        /// <param name="StartDate"></param>
        /// <param name="Text"></param>
        /// <param name="RowIndex"></param>
        /// <returns></returns>
        public TaskItem AddMilestone(DateTime StartDate, string Text, int RowIndex)
        {
            // Only the start date is set, through SetStartDateDirect, and no BeginEdit/EndEdit
            // bracket or GanttControl assignment is used, unlike AddTask.
            TaskItem task = new TaskItem(m_Granularity);
            task.SetStartDateDirect(StartDate);
            task.Text = Text;
            task.RowIndex = RowIndex;
            task.IsMilestone = true;
            AddTask(task);
            return task;
        }
        #endregion

        #region Groups 

        /// <summary>
        /// Adds a new group to the gantt
        /// </summary>
        /// <param name="Text"></param>
        /// <returns></returns>
        public GroupItem AddGroup(string Text)
        {
            return AddGroup(Text, 0);
        }

        /// <summary>
        /// Adds a new group to the gantt
        /// </summary>
        /// <param name="Text"></param>
        /// <param name="RowIndex"></param>
        /// <returns></returns>
        public GroupItem AddGroup(string Text, int RowIndex)
        {
            GroupItem group = new GroupItem(m_Granularity);
            group.Text = Text;
            group.RowIndex = RowIndex;
            AddGroup(group);
            return group;
        }

        /// <summary>
        /// Adds a new group to the gantt
        /// </summary>
        /// <param name="group"></param>
        public void AddGroup(GroupItem group)
        {
            // A pre-selected group becomes the last selected item but, unlike a task, is not added
            // to m_SelectedItems.
            m_Groups.Add(group);
            if (group.Selected)
            {
                m_LastSelectedItem = group;
            }
            if (m_DiagramType == DiagramTypes.ResourcePlan)
            {
                // Counts are taken after the add, so the group counts itself; with 3 resources and
                // one earlier group the new group gets position 3 + 2 = 5.
                group.RowPosition = m_Resources.Count + m_Groups.Count;
                // A new bold font is built from the current family and size, so only the style
                // changes.
                group.FormatStyle.ForegroundStyle.Font = new Font(group.FormatStyle.ForegroundStyle.Font.FontFamily, group.FormatStyle.ForegroundStyle.Font.Size, FontStyle.Bold);
                group.FormatStyle.ForegroundStyle.FontAlign = ContentAlignment.MiddleCenter;

                group.FormatStyle.BackgroundStyle.Color = Color.FromArgb(180, SystemColors.ActiveCaption);
                group.FormatStyle.BackgroundStyle.GlossGradient = true;
                group.FormatStyle.BackgroundStyle.GlossBlendStyle = GradientBlendStyle.Blend25;
                // The grid row gets a clone, so later changes to the bar background do not carry
                // over to the grid row.
                group.DataGridRowBackgroundStyle = (GlossyBackgroundStyle)group.FormatStyle.BackgroundStyle.Clone();
            }
            if (AfterAdd != null)
            {
                AfterAdd(this, new GanttItemEventArgs(group));
            }
        }

        /// <summary>
        /// Adds a childtask to a group
        /// </summary>
        /// <param name="group"></param>
        /// <param name="ChildItem"></param>
        public void AddItem2Group(GroupItem group, TaskItem ChildItem)
        {
            // Delegates to the group; no collection is changed and AfterAdd is not raised here.
            group.AddChild(ChildItem);
        }

        /// <summary>
        /// Adds a childgroup to a group
        /// </summary>
        /// <param name="group"></param>
        /// <param name="ChildItem"></param>
        public void AddItem2Group(GroupItem group, GroupItem ChildItem)
        {
            // Same as the task overload: the group owns the link and no AfterAdd is raised.
            group.AddChild(ChildItem);
        }

        #endregion

        #region Resources

        /// <summary>
        /// Adds a resource to the gantt
        /// </summary>
        /// <param name="Text"></param>
        /// <returns></returns>
        public ResourceItem AddResource(string Text)
        {
            // Empty role and zero cost per hour.
            return AddResource(Text, "", 0);
        }

        /// <summary>
        /// Add a resource to the gantt
        /// </summary>
        /// <param name="Text">Resourcename</param>
        /// <param name="ResourceRole">Role of the resource</param>
        /// <returns></returns>
        public ResourceItem AddResource(string Text, string ResourceRole)
        {
            return AddResource(Text, ResourceRole, 0);
        }

        /// <summary>
        /// Add a resource to the gantt
        /// </summary>
        /// <param name="Text">Resourcename</param>
        /// <param name="ResourceRole">Role of the resource</param>
        /// <param name="CostPerHour">Resource Cost pet hour</param>
        /// <returns></returns>
        public ResourceItem AddResource(string Text, string ResourceRole, double CostPerHour)
        {
            ResourceItem resource = new ResourceItem();

            resource.Text = Text;
            resource.Role = ResourceRole;
            resource.CostPerHour = CostPerHour;

            AddResource(resource);

            return resource;
        }

        /// <summary>
        /// Add a resource to the gantt
        /// </summary>
        /// <param name="resource"></param>
        public void AddResource(ResourceItem resource)
        {
            m_Resources.Add(resource);
            if (m_DiagramType == DiagramTypes.ResourcePlan)
            {
                AutoMoveItemsUpdate();
                // Uses the same numbering as AddGroup, counting the new resource, and is assigned
                // after AutoMoveItemsUpdate has run.
                resource.RowPosition = m_Resources.Count + m_Groups.Count;
            }
            if (AfterAdd != null)
            {
                AfterAdd(this, new GanttItemEventArgs(resource));
            }
        }

        #endregion

        #endregion

        #region Recalc
        /// <summary>
        /// Recalculates the minimum date/time of the graph that fits all items
        /// </summary>
        public void CalcParams()
        {
            // Delegates with false.
            CalcParams(false);
        }

        #endregion

        #endregion
    }

    #endregion
}
