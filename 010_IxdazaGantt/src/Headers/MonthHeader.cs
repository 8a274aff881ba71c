/*
 * Header row that marks month boundaries on the Gantt timeline, placing each date at its days
 * since the control's StartDate times PixelsPerDay. CanShowHeader and CanShowMonthNames compare
 * measured text with the pixel width of the longest and shortest month. DrawHeader walks month
 * starts from the month after StartDate until it passes the right edge, drawing a separator and
 * the widest label that fits. It then labels the partial first month at the left edge.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt.Headers
{
    public class MonthHeader : HeaderBase
    {
        /// <summary>
        /// When true, labels carry the year and a separator is also drawn at January boundaries.
        /// </summary>
        public bool bShowYear;

        public MonthHeader(Gantt GanttControl)
            : base(GanttControl)
        {
        }

        /// <summary>
        /// Compares a sample abbreviated label with February's minimum width of 28 days.
        /// </summary>
        public bool CanShowMonthNames(Graphics gfx)
        {
            return (gfx.MeasureString("Feb 0000", m_FormatStyle.ForegroundStyle.Font).Width  < m_GanttControl.PixelsPerDay*28);
        }

        /// <summary>
        /// A two-digit month number plus 2 px must fit within 31 days of pixels, on top of the base
        /// checks.
        /// </summary>
        public override bool CanShowHeader(Graphics gfx)
        {
            double dWidth;

            dWidth = gfx.MeasureString("12", m_FormatStyle.ForegroundStyle.Font).Width + 2;
            return base.CanShowHeader(gfx) && (dWidth < m_GanttControl.PixelsPerDay*31);
        }

        public override int GetHeight(Graphics gfx)
        {
            // Font height plus 8 px, leaving room for labels drawn 4 px below yTop.
            return ((int)gfx.MeasureString("AUg", m_FormatStyle.ForegroundStyle.Font).Height) + 8;
        }

        public override void DrawHeader(Graphics gfx, System.Drawing.Rectangle Bounds, int yTop)
        {
            Pen VerticalPen;
            Brush ForegroundBrush;
            string sDayOfMonth, sMonth, sMonthAndYear;
            int nLeftX, nRightX;
            int nDayOfMonthWidth, nMonthWidth, nMonthAndYearWidth;
            DateTime dtTemp, dtStart;
            int nMonth = 1;
            double PixelsPerDay;

            VerticalPen = m_FormatStyle.VerticalLineStyle.GetPen();
            dtTemp = new DateTime(m_GanttControl.StartDate.Year, m_GanttControl.StartDate.Month, 1);
            // Boundaries start on the first of the month after StartDate's month.
            dtStart = dtTemp.AddMonths(nMonth);
            dtTemp = dtStart;

            PixelsPerDay = m_GanttControl.PixelsPerDay;
            // E.g. StartDate 15 Jan 2023 at 2 px/day gives dtStart 1 Feb, nLeftX 34 and nRightX
            // 90, a 56 px wide February.
            nLeftX = (int)(dtTemp.Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            nRightX = (int)(dtTemp.AddMonths(1).Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);

            ForegroundBrush = new SolidBrush(m_FormatStyle.ForegroundStyle.Color);

            while (nLeftX < Bounds.Right)
            {
                // The separator is skipped only at a 1 January boundary while bShowYear is false.
                if ((dtTemp.Day != 1) || (dtTemp.Month != 1) || bShowYear)
                    gfx.DrawLine(VerticalPen, nLeftX+Bounds.X, yTop+Bounds.Y, nLeftX+Bounds.X, Bounds.Bottom);

                // sDayOfMonth holds the month number, used as the last-resort label.
                sDayOfMonth = dtTemp.Month.ToString();
                if (bShowYear)
                {
                    sMonth = dtTemp.ToString("MMM") + " " + dtTemp.Year.ToString();
                    sMonthAndYear = dtTemp.ToString("MMMM") + " " + dtTemp.Year.ToString();
                }
                else
                {
                    sMonth = dtTemp.ToString("MMM");
                    sMonthAndYear = dtTemp.ToString("MMMM");
                }
                nDayOfMonthWidth = (int)gfx.MeasureString(sDayOfMonth, m_FormatStyle.ForegroundStyle.Font).Width;
                nMonthWidth = (int)gfx.MeasureString(sMonth, m_FormatStyle.ForegroundStyle.Font).Width;

                // Picks the widest label that fits with 2 px to spare: full name, then
                // abbreviation, then month number, else nothing.
                if (((int)gfx.MeasureString(sMonthAndYear, m_FormatStyle.ForegroundStyle.Font).Width)+2 < (nRightX-nLeftX))
                {
                    gfx.DrawString(sMonthAndYear, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, nLeftX + 2+Bounds.X, yTop + 4+Bounds.Y);
                }
                else if ((nMonthWidth+2) < (nRightX-nLeftX))
                    gfx.DrawString(sMonth, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, nLeftX + 2 + Bounds.X, yTop + 4 + Bounds.Y);
                else if (nDayOfMonthWidth <= (nRightX-nLeftX))
                    gfx.DrawString(sDayOfMonth, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, nLeftX + 1 + Bounds.X, yTop + 4 + Bounds.Y);

                // Each month start is taken from dtStart again, and the old right edge becomes the
                // new left edge, so neighbouring months share one computed boundary.
                dtTemp = dtStart.AddMonths(nMonth);
                nMonth++;

                nLeftX = nRightX;
                nRightX = (int)(dtTemp.AddMonths(1).Subtract(m_GanttControl.StartDate).TotalDays * PixelsPerDay);
            }
            // The span from the left edge to the first boundary limits StartDate's own month
            // label, which only tries the full and abbreviated names.
            nRightX = (int)(dtStart.Subtract(m_GanttControl.StartDate).TotalDays * m_GanttControl.PixelsPerDay);
            if (bShowYear)
            {
                sMonth = m_GanttControl.StartDate.ToString("MMM") + " " + m_GanttControl.StartDate.Year.ToString();
                sMonthAndYear = m_GanttControl.StartDate.ToString("MMMM") + " " + m_GanttControl.StartDate.Year.ToString();
            }
            else
            {
                sMonth = m_GanttControl.StartDate.ToString("MMM");
                sMonthAndYear = m_GanttControl.StartDate.ToString("MMMM");
            }
            nMonthWidth = (int)gfx.MeasureString(sMonth, m_FormatStyle.ForegroundStyle.Font).Width;
            if ((int)gfx.MeasureString(sMonthAndYear, m_FormatStyle.ForegroundStyle.Font).Width + 2 < nRightX)
            {
                gfx.DrawString(sMonthAndYear, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, 2 + Bounds.X, yTop + 4 + Bounds.Y);
            }
            else if ((nMonthWidth+2) < nRightX)
                gfx.DrawString(sMonth, m_FormatStyle.ForegroundStyle.Font, ForegroundBrush, 2 + Bounds.X, yTop + 4 + Bounds.Y);

            ForegroundBrush.Dispose();
            VerticalPen.Dispose();
        }
    }
}
