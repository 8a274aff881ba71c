/*
 * Draws the hour and minute header bands, each of which measures the two-digit label "88" to
 * decide whether it fits the current zoom. Both bands place ticks by converting the time since
 * StartDate into pixels with PixelsPerDay, offset by Bounds.X. They stop at the right edge of
 * Bounds or after 100000 ticks. Each band's height is the label text height plus 6 pixels, with
 * labels drawn 3 pixels below the band top.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt.Headers
{
    /// <summary>
    /// Header band with the hours of the day.
    /// </summary>
    public class HourHeader : HeaderBase
    {
        public HourHeader(Gantt GanttControl)
            : base(GanttControl)
        {
        }

        private double LabelWidth(Graphics gfx)
        {
            return gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width;
        }

        public override bool CanShowHeader(Graphics gfx)
        {
            // An hour must be wider than a two-digit label plus 4 px; for example, PixelsPerDay
            // 480 gives 20 px per hour, which fits a 14 px label since 18 < 20.
            return base.CanShowHeader(gfx) && LabelWidth(gfx) + 4 < m_GanttControl.PixelsPerDay / 24.0;
        }

        public override int GetHeight(Graphics gfx)
        {
            return (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Height + 6;
        }

        public override void DrawHeader(Graphics gfx, Rectangle Bounds, int yTop)
        {
            double pixelsPerDay = m_GanttControl.PixelsPerDay;
            DateTime start = m_GanttControl.StartDate;
            // The first tick is the first whole hour at or after StartDate: 09:30 starts at 10:00,
            // while 09:00 stays at 09:00.
            DateTime hour = new DateTime(start.Year, start.Month, start.Day, start.Hour, 0, 0);
            if (hour < start) hour = hour.AddHours(1);
            using (Pen pen = m_FormatStyle.VerticalLineStyle.GetPen())
            using (SolidBrush brush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color))
            {
                // Hour width truncated to whole pixels; a label is drawn only when it is more than
                // 2 px narrower than this.
                int width = (int)(pixelsPerDay / 24.0);
                int n = 0;
                while (n++ < 100000)
                {
                    int x = (int)((hour - start).TotalDays * pixelsPerDay);
                    if (x >= Bounds.Width) break;
                    // Midnight lines belong to the day header.
                    if (hour.Hour != 0) gfx.DrawLine(pen, x + Bounds.X, yTop + Bounds.Y, x + Bounds.X, Bounds.Bottom);
                    string label = hour.Hour.ToString("00");
                    if (gfx.MeasureString(label, m_FormatStyle.ForegroundStyle.Font).Width + 2 < width)
                    {
                        gfx.DrawString(label, m_FormatStyle.ForegroundStyle.Font, brush, x + 1 + Bounds.X, yTop + 3 + Bounds.Y);
                    }
                    hour = hour.AddHours(1);
                }
            }
        }
    }

    /// <summary>
    /// Header band with minutes, in steps of 1, 5, 10, 15 or 30 minutes, the smallest step whose
    /// labels fit.
    /// </summary>
    public class MinuteHeader : HeaderBase
    {
        private static readonly int[] Steps = new int[] { 1, 5, 10, 15, 30 };

        public MinuteHeader(Gantt GanttControl)
            : base(GanttControl)
        {
        }

        /// <summary>
        /// Minutes between two labels, or 0 when no step fits.
        /// </summary>
        private int GetStep(Graphics gfx)
        {
            double w = gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width + 4;
            // Steps are tried smallest first, and the first whose span exceeds the label width
            // plus 4 px wins; for example, PixelsPerDay 14400 is 10 px per minute, so an 18 px
            // label rejects 1 minute (10 px) and takes 5 minutes (50 px).
            double pixelsPerMinute = m_GanttControl.PixelsPerDay / 1440.0;
            foreach (int step in Steps)
            {
                if (w < step * pixelsPerMinute) return step;
            }
            return 0;
        }

        public override bool CanShowHeader(Graphics gfx)
        {
            return base.CanShowHeader(gfx) && GetStep(gfx) > 0;
        }

        public override int GetHeight(Graphics gfx)
        {
            return (int)gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Height + 6;
        }

        public override void DrawHeader(Graphics gfx, Rectangle Bounds, int yTop)
        {
            int step = GetStep(gfx);
            if (step <= 0) return;
            double pixelsPerDay = m_GanttControl.PixelsPerDay;
            DateTime start = m_GanttControl.StartDate;
            // Ticks start from the whole hour and advance by the step until they reach StartDate,
            // so they fall on multiples of the step past the hour; for example, 09:07 with step 5
            // starts at 09:10.
            DateTime t = new DateTime(start.Year, start.Month, start.Day, start.Hour, 0, 0);
            while (t < start) t = t.AddMinutes(step);
            using (Pen pen = m_FormatStyle.VerticalLineStyle.GetPen())
            using (SolidBrush brush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color))
            {
                int n = 0;
                while (n++ < 100000)
                {
                    int x = (int)((t - start).TotalDays * pixelsPerDay);
                    if (x >= Bounds.Width) break;
                    // No line is drawn at minute 00, where an hour tick sits; labels are drawn
                    // every time because the chosen step already fits them.
                    if (t.Minute != 0) gfx.DrawLine(pen, x + Bounds.X, yTop + Bounds.Y, x + Bounds.X, Bounds.Bottom);
                    gfx.DrawString(t.Minute.ToString("00"), m_FormatStyle.ForegroundStyle.Font, brush, x + 1 + Bounds.X, yTop + 3 + Bounds.Y);
                    t = t.AddMinutes(step);
                }
            }
        }
    }
}
