/*
 * Header row that numbers calendar weeks on the Gantt timeline, drawing a separator and a
 * WeekPrefix-plus-number label for each Monday-based week inside the bounds. Weeks starting before
 * StartDate are skipped, and the first drawn tick then limits the label for the week containing
 * StartDate at the left edge.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt.Headers
{
    public class WeekHeader : HeaderBase
    {
        public WeekHeader(Gantt GanttControl)
            : base(GanttControl)
        {
        }

        /// <summary>
        /// Needs ShowWeeks, the base checks and room for WeekPrefix plus a two-digit number with a
        /// 4 px margin within seven days.
        /// </summary>
        public override bool CanShowHeader(Graphics gfx)
        {
            if (base.CanShowHeader(gfx) && m_GanttControl.ShowWeeks)
            {
                return gfx.MeasureString(m_GanttControl.WeekPrefix + "88", m_FormatStyle.ForegroundStyle.Font).Width + 4 < m_GanttControl.PixelsPerDay * 7;
            }
            return false;
        }

        public override int GetHeight(Graphics gfx)
        {
            return ((int)gfx.MeasureString(m_GanttControl.WeekPrefix + "88", m_FormatStyle.ForegroundStyle.Font).Height) + 6;
        }

        private int GetWeekNumber(DateTime dtPassed)
        {
            // Weeks begin on Monday and week 1 is the first with at least four days in the year,
            // per the current culture's calendar.
            return System.Globalization.CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(dtPassed, System.Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday);
        }

        public override void DrawHeader(Graphics gfx, System.Drawing.Rectangle Bounds, int yTop)
        {
            Pen VerticalPen;
            Brush ForegroundBrush;
            int nLeftX, nRightX;
            string sWeekNumber;
            double PixelsPerDay;
            int nTextWidth;
            int nFirstTickX;
            int nDayOfWeekFromZero;

            VerticalPen = m_FormatStyle.VerticalLineStyle.GetPen();
            ForegroundBrush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color);
            nDayOfWeekFromZero = 7;

            DateTime dtStart = m_GanttControl.StartDate.Date;
            // Shifts by 1 - DayOfWeek days: Wednesday goes back two days to Monday, while Sunday
            // (0) goes forward one.
            dtStart = dtStart.AddDays(1 - (int)dtStart.DayOfWeek);
            DateTime dtTemp = dtStart;

            PixelsPerDay = m_GanttControl.PixelsPerDay;
            nLeftX = (int)(dtTemp.Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            nRightX = (int)(dtTemp.AddDays(7).Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            nFirstTickX = -1;

            while (nLeftX < Bounds.Right)
            {
                // E.g. StartDate on a Wednesday at 10 px/day puts the first Monday at -20, so that
                // week is skipped and the first tick falls at 50.
                if (nLeftX >= 0)
                {
                    if (nFirstTickX < 0)
                        nFirstTickX = nLeftX;

                    sWeekNumber = m_GanttControl.WeekPrefix + GetWeekNumber(dtTemp).ToString();
                    nTextWidth = (int)gfx.MeasureString(sWeekNumber, m_FormatStyle.ForegroundStyle.Font).Width;

                    // No separator where a week starts on the first of a month.
                    if (dtTemp.Day != 1)
                        gfx.DrawLine(VerticalPen, nLeftX+Bounds.X, yTop+Bounds.Y, nLeftX+Bounds.X, Bounds.Bottom);

                    if ((nTextWidth + 3) < (nRightX - nLeftX))
                        gfx.DrawString(sWeekNumber, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, nLeftX + 2 + Bounds.X, yTop + 3 + Bounds.Y);
                }
                // nDayOfWeekFromZero is the next week's day offset from dtStart, growing by 7 each
                // pass.
                dtTemp = dtStart.AddDays(nDayOfWeekFromZero);
                nDayOfWeekFromZero += 7;
                nLeftX = nRightX;
                nRightX = (int)(dtTemp.AddDays(7).Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            }
            // If no tick was drawn, the last computed edge that is positive bounds the StartDate
            // label.
            if (nFirstTickX < 0)
            {
                // no ticks were drawn
                if (nLeftX > 0)
                    nFirstTickX = nLeftX;
                else
                    nFirstTickX = nRightX;
            }
            sWeekNumber = m_GanttControl.WeekPrefix + GetWeekNumber(m_GanttControl.StartDate).ToString();
            // StartDate's week is labelled at the left edge only if it fits before the first tick
            // with 4 px to spare.
            if ((int)gfx.MeasureString(sWeekNumber, m_FormatStyle.ForegroundStyle.Font).Width + 4 < nFirstTickX)
            {
                gfx.DrawString(sWeekNumber, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, 2 + Bounds.X, yTop + 3 + Bounds.Y);
            }
            VerticalPen.Dispose();
            ForegroundBrush.Dispose();
        }
    }
}
