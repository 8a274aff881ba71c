/*
 * Header row that marks year boundaries on the Gantt timeline, with a separator and four-digit
 * label at each 1 January inside the bounds and StartDate's year labelled at the left edge when
 * room allows. NeededPixelsPerDay gives the scale a year label needs.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt.Headers
{
    public class YearHeader : HeaderBase
    {
        public YearHeader(Gantt GanttControl)
            : base(GanttControl)
        {
        }

        public override int GetHeight(Graphics gfx)
        {
            return ((int)gfx.MeasureString("1234567890", m_FormatStyle.ForegroundStyle.Font).Height) + 8;
        }

        public override double NeededPixelsPerDay(Graphics gfx)
        {
            // Cached in m_NeededPixelsPerDay and recomputed while the font-changed flag is set or
            // the cache is negative: a four-digit sample plus 10 px, scaled by the Day factor and
            // spread over 365 days.
            if (bFontChangedFlag || (m_NeededPixelsPerDay < 0))
            {
                double dWidth;

                dWidth = gfx.MeasureString("8542", m_FormatStyle.ForegroundStyle.Font).Width + 10;
                m_NeededPixelsPerDay = dWidth * GranularityHelpers.GetDayFactor(Granularities.Day) / 365;
            }
            return m_NeededPixelsPerDay;
        }

        public override void DrawHeader(Graphics gfx, Rectangle Bounds, int yTop)
        {
            Pen VerticalPen;
            Brush ForegroundBrush;
            int nLeftX, nRightX;
            string sYear;
            int nYear = 1;
            DateTime dtTemp, dtStart;
            double PixelsPerDay;

            VerticalPen = m_FormatStyle.VerticalLineStyle.GetPen();
            ForegroundBrush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color);

            // Boundaries start at 1 January of the year after StartDate's year; each gets its
            // label 4 px to the right without a width check.
            dtTemp = new DateTime(m_GanttControl.StartDate.Year, 1, 1);
            dtStart = dtTemp.AddYears(nYear);
            dtTemp = dtStart;

            PixelsPerDay = m_GanttControl.PixelsPerDay;
            nLeftX = (int)(dtTemp.Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            while (nLeftX < Bounds.Right)
            {
                gfx.DrawLine(VerticalPen, nLeftX+Bounds.X, yTop, nLeftX+Bounds.X, Bounds.Bottom);
                gfx.DrawString(dtTemp.ToString("yyyy"), m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, nLeftX + 4 + Bounds.X, yTop + 4);

                dtTemp = dtStart.AddYears(nYear);
                nLeftX = (int)(dtTemp.Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
                nYear++;
            }
            // E.g. StartDate 1 Dec at 1 px/day leaves 31 px before the first boundary for
            // StartDate's year label plus 4 px.
            nRightX = (int)(dtStart.Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            sYear = m_GanttControl.StartDate.ToString("yyyy");
            if ((int)gfx.MeasureString(sYear, m_FormatStyle.ForegroundStyle.Font).Width+4 < nRightX)
            {
                gfx.DrawString(sYear, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, 4 + Bounds.X, yTop + 4);
            }
            VerticalPen.Dispose();
            ForegroundBrush.Dispose();
        }
    }
}
