/*
 * Draws the day row of the Gantt timeline header: one cell per calendar day with a vertical
 * separator, the day number, and the weekday name in full or abbreviated form. Each method
 * measures sample strings in the header font and compares them with the pixel width of one day.
 * That width comes from the control's StartDate and PixelsPerDay. GetHeight and DrawHeader use the
 * same fit test, so the height reserved matches what is drawn.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt.Headers
{
    public class DayHeader : HeaderBase
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="GanttControl"></param>
        public DayHeader(Gantt GanttControl) : base(GanttControl) { }

        /// <summary>
        /// Returns the needed pixels to show one day in this header.
        /// </summary>
        /// <param name="gfx"></param>
        /// <returns></returns>
        public override double NeededPixelsPerDay(Graphics gfx)
        {
            // The width of "DO" plus 8 pixels is cached. It is measured again only while the
            // font-changed flag is set or before any width has been stored, since the field starts
            // at -1.
            if (bFontChangedFlag || m_NeededPixelsPerDay < 0)
            {
                m_NeededPixelsPerDay = gfx.MeasureString("DO", m_FormatStyle.ForegroundStyle.Font).Width + 8; // minimum width
            }
            return m_NeededPixelsPerDay;
        }

        public override bool CanShowHeader(Graphics gfx)
        {
            // The row shows only when the two-digit day width plus 2 pixels fits inside one day;
            // e.g. a 14-pixel "88" needs PixelsPerDay above 16.
            double neededWidth = gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width + 2;
            return base.CanShowHeader(gfx) && neededWidth < this.m_GanttControl.PixelsPerDay;
        }

        /// <summary>
        /// Returns the height which is needed to show the header
        /// 
        /// a) either the day number is shown in every cell
        /// b) or the day number is shown in the first cell of the month and the weekday is shown in any cell
        /// </summary>
        /// <param name="gfx"></param>
        /// <returns></returns>
        public override int GetHeight(Graphics gfx)
        {
            int needed_width_day = (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width;
            int needed_width_weekday = (int)gfx.MeasureString("DO", m_FormatStyle.ForegroundStyle.Font).Width;

            double pixelsPerDay = m_GanttControl.PixelsPerDay;

            int HeaderDateGridFlags = 1;			                // Every xx days
            // The sample cell is the first full day after StartDate's midnight, so a time part in
            // StartDate does not shrink it. Example: PixelsPerDay 30 and StartDate at midnight
            // give px_start 30 and px_end 60, a 30-pixel cell; a 14-pixel "88" then passes the 15
            // < 30 test.
            DateTime d1 = m_GanttControl.StartDate.Date.AddDays(HeaderDateGridFlags);
            int px_start = (int)(d1.Subtract(m_GanttControl.StartDate).TotalDays * pixelsPerDay);
            DateTime d2 = d1.AddDays(1);
            int px_end = (int)Math.Ceiling(d2.Subtract(m_GanttControl.StartDate).TotalDays * pixelsPerDay);
            bool can_show_day = (needed_width_day + 1 < px_end - px_start);
            bool can_show_weekday = (needed_width_weekday + 1 < px_end - px_start);

            int Height = 0;

            if (can_show_day) Height += (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Height + 4;
            if (can_show_weekday) Height += (int)gfx.MeasureString("DO", m_FormatStyle.ForegroundStyle.Font).Height + 1;

            return Height;
        }

        public override void DrawHeader(Graphics gfx, Rectangle Bounds, int yTop)
        {
            Pen VPen = m_FormatStyle.VerticalLineStyle.GetPen();
            SolidBrush TextBrush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color);

            int needed_width_day = (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width;
            int needed_width_weekday = (int)gfx.MeasureString("DO", m_FormatStyle.ForegroundStyle.Font).Width;
            int needed_height_day = (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Height;

            int HeaderDateGridFlags = 1;			                // Every xx days
            DateTime d1 = m_GanttControl.StartDate.Date.AddDays(HeaderDateGridFlags);
            DateTime d = d1;
            double pixelsPerDay = m_GanttControl.PixelsPerDay;
            // px is measured from StartDate, so the loop starts at the first midnight after
            // StartDate.Date; the partial cell before it is labelled after the loop, with cur_px
            // as its width.
            int px = (int)(d.Subtract(m_GanttControl.StartDate).TotalDays * pixelsPerDay);
            // w is measured once on the first full day and reused for every cell; the end is
            // rounded up and the start truncated.
            int w = (int)Math.Ceiling(d1.AddDays(1).Subtract(m_GanttControl.StartDate).TotalDays * pixelsPerDay) - px;
            int cur_px = px;
            bool can_show_day = (needed_width_day + 1 < w);
            bool can_show_weekday = (needed_width_weekday + 1 < w);
            
            while (px < Bounds.Right)
            {
                // No separator is drawn on the first day of a month.
                if (d.Day != 1) gfx.DrawLine(VPen, px + Bounds.X, yTop + Bounds.Y, px + Bounds.X, Bounds.Bottom);
                if (can_show_day) gfx.DrawString(d.Day.ToString(), m_FormatStyle.ForegroundStyle.Font, TextBrush, px + 1 + Bounds.X, yTop + 2 + Bounds.Y);
                if (can_show_weekday)
                {
                    String ts = d.ToString("dddd");
                    // The full weekday name needs 6 pixels of slack in the cell; otherwise the
                    // abbreviated name is drawn.
                    if ((int)gfx.MeasureString(ts, m_FormatStyle.ForegroundStyle.Font).Width + 6 < w)
                        gfx.DrawString(ts, m_FormatStyle.ForegroundStyle.Font, TextBrush, px + 1 + Bounds.X, yTop + needed_height_day + 3 + Bounds.Y);
                    else
                        gfx.DrawString(d.ToString("ddd"), m_FormatStyle.ForegroundStyle.Font, TextBrush, px + 1 + Bounds.X, yTop + needed_height_day + 3 + Bounds.Y);
                }
                // Each next date is d1 plus a growing day count, and its x is taken from its
                // distance to StartDate, so rounding errors do not add up across cells.
                d = d1.AddDays(HeaderDateGridFlags);
                px = (int)(d.Subtract(m_GanttControl.StartDate).TotalDays * pixelsPerDay);
                HeaderDateGridFlags++;
            }

            // The leading partial cell gets StartDate's day number only if the number fits in its
            // cur_px width.
            if (can_show_day && needed_width_day + 1 < cur_px)
            {
                gfx.DrawString(m_GanttControl.StartDate.Day.ToString(), m_FormatStyle.ForegroundStyle.Font, TextBrush, 1 + Bounds.X, yTop + 2 + Bounds.Y);
            }

            if (can_show_weekday)
            {
                String ts = m_GanttControl.StartDate.ToString("dddd");
                // The leading cell falls back from the full name to the abbreviation, and draws
                // neither if even the "DO" width does not fit.
                if ((int)gfx.MeasureString(ts, m_FormatStyle.ForegroundStyle.Font).Width + 6 < cur_px)
                {
                    gfx.DrawString(ts, m_FormatStyle.ForegroundStyle.Font, TextBrush, 1 + Bounds.X, yTop + needed_height_day + 3 + Bounds.Y);
                }
                else if (needed_width_weekday + 1 < cur_px)
                {
                    gfx.DrawString(m_GanttControl.StartDate.ToString("ddd"), m_FormatStyle.ForegroundStyle.Font, TextBrush, 1 + Bounds.X, yTop + needed_height_day + 3 + Bounds.Y);
                }
            }

            VPen.Dispose();
            TextBrush.Dispose();
        }

    }
}
