/*
 * Picks, stacks and draws the time-scale header bands of the chart, and shades non-working time
 * beneath them. DrawHeaders walks the six bands from year down to minute. It keeps those whose
 * CanShowHeader and GetHeight allow them and stacks them top to bottom at their measured heights.
 * Before painting, it records the total height and whether hour-level working time is visible.
 * DrawNonWorkingTime reads that flag in the same pass, so the flag must be set first. Height and
 * WorkingHoursVisible hold the values from the last DrawHeaders call.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt.Headers
{
    /// <summary>
    /// Owns the header bands (year, month, week, day, hour, minute), decides which of them fit
    /// the current zoom, draws them above the bar area and shades days off (and hours off when
    /// the hour band shows) across the bar area.
    /// </summary>
    public class HeaderManager
    {
        /// <summary>
        /// The chart the bands read their zoom (PixelsPerDay), visible dates, styles and calendar
        /// from, and whose header events DrawHeaders raises.
        /// </summary>
        private readonly Gantt m_GanttControl;
        private readonly YearHeader m_YearHeader;
        private readonly MonthHeader m_MonthHeader;
        private readonly WeekHeader m_WeekHeader;
        private readonly DayHeader m_DayHeader;
        private readonly HourHeader m_HourHeader;
        private readonly MinuteHeader m_MinuteHeader;
        private int m_Height;
        /// <summary>
        /// Set in DrawHeaders before the shading is drawn; DrawNonWorkingTime shades gaps between
        /// working hours only when it is true.
        /// </summary>
        private bool m_WorkingHoursVisible;

        public HeaderManager(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
            m_YearHeader = new YearHeader(ganttControl);
            m_MonthHeader = new MonthHeader(ganttControl);
            m_WeekHeader = new WeekHeader(ganttControl);
            m_DayHeader = new DayHeader(ganttControl);
            m_HourHeader = new HourHeader(ganttControl);
            m_MinuteHeader = new MinuteHeader(ganttControl);
            // Each band gets its own HeaderFormatStyle instance, so changing one band's colour or
            // font leaves the others unchanged.
            foreach (HeaderBase h in AllHeaders)
            {
                h.FormatStyle = new HeaderFormatStyle();
            }
            m_YearHeader.FormatStyle.ForegroundStyle.Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold);
            SetDefault();
        }

        public YearHeader YearHeader
        {
            get { return m_YearHeader; }
        }

        public MonthHeader MonthHeader
        {
            get { return m_MonthHeader; }
        }

        public WeekHeader WeekHeader
        {
            get { return m_WeekHeader; }
        }

        public DayHeader DayHeader
        {
            get { return m_DayHeader; }
        }

        public HourHeader HourHeader
        {
            get { return m_HourHeader; }
        }

        public MinuteHeader MinuteHeader
        {
            get { return m_MinuteHeader; }
        }

        /// <summary>
        /// The order of this sequence is the top-to-bottom stacking order in DrawHeaders and the
        /// order in which the style setters visit the bands.
        /// </summary>
        private IEnumerable<HeaderBase> AllHeaders
        {
            get
            {
                yield return m_YearHeader;
                yield return m_MonthHeader;
                yield return m_WeekHeader;
                yield return m_DayHeader;
                yield return m_HourHeader;
                yield return m_MinuteHeader;
            }
        }

        /// <summary>
        /// Total height of the bands drawn last.
        /// </summary>
        public int Height
        {
            get { return m_Height; }
        }

        /// <summary>
        /// True when the last drawing showed the hour band with working hours shaded.
        /// </summary>
        public bool WorkingHoursVisible
        {
            get { return m_WorkingHoursVisible; }
        }

        /// <summary>
        /// Draws the shading of non-working time and the bands that fit; sets Height.
        /// </summary>
        public void DrawHeaders(Graphics gfx, Rectangle Bounds)
        {
            // Bands kept for drawing, each with its measured height, in stacking order; the
            // heights are measured once here and reused for layout and for drawing.
            List<KeyValuePair<HeaderBase, int>> shown = new List<KeyValuePair<HeaderBase, int>>();
            int total = 0;
            bool yearShown = false;
            bool hourShown = false;
            foreach (HeaderBase h in AllHeaders)
            {
                if (!h.CanShowHeader(gfx)) continue;
                int height = h.GetHeight(gfx);
                // A band reporting zero or negative height is skipped entirely and adds nothing to
                // the total.
                if (height <= 0) continue;
                shown.Add(new KeyValuePair<HeaderBase, int>(h, height));
                total += height;
                if (ReferenceEquals(h, m_YearHeader)) yearShown = true;
                if (ReferenceEquals(h, m_HourHeader)) hourShown = true;
            }
            // When the year band is hidden, the month band is told to carry the year in its own
            // labels.
            m_MonthHeader.bShowYear = !yearShown;
            m_WorkingHoursVisible = hourShown && m_GanttControl.ShowWorkingHours;
            m_Height = total;
            // Handlers learn the final header height before anything is painted.
            m_GanttControl.RaiseBeforeDrawHeader(gfx, Bounds, total);

            // Shading is drawn before the header background and bands; it starts at Bounds.Y +
            // total, so it only fills the area below the header.
            DrawNonWorkingTime(gfx, Bounds, total);

            if (total > 0 && m_GanttControl.HeaderBackgroundStyle != null)
            {
                m_GanttControl.HeaderBackgroundStyle.FillRectangle(gfx, new Rectangle(Bounds.X, Bounds.Y, Bounds.Width, total));
            }
            // Offsets are relative to the header top, and each band adds Bounds.Y itself; for
            // example, a 20 px year band and an 18 px month band put the month band at yTop 20.
            int yTop = 0;
            foreach (KeyValuePair<HeaderBase, int> pair in shown)
            {
                pair.Key.DrawBackground(gfx, Bounds, yTop, pair.Value);
                pair.Key.DrawHeader(gfx, Bounds, yTop);
                yTop += pair.Value;
            }
            if (total > 0 && m_GanttControl.HeaderBottomLine != null)
            {
                // Drawn on the last pixel row of the header, Bounds.Y + total - 1.
                m_GanttControl.HeaderBottomLine.DrawLine(gfx, Bounds.Left, Bounds.Y + total - 1, Bounds.Right, Bounds.Y + total - 1);
            }
        }

        /// <summary>
        /// Shades the days off of the active calendar (and, with the hour band shown, the hours
        /// off) below the header.
        /// </summary>
        private void DrawNonWorkingTime(Graphics gfx, Rectangle Bounds, int top)
        {
            HeaderFormatStyle style = m_GanttControl.WeekendFormatStyle;
            if (style == null || !m_GanttControl.ShowWeekends) return;
            double pixelsPerDay = m_GanttControl.PixelsPerDay;
            // Nothing is shaded when a day is under two pixels wide or the scale is not a finite
            // number.
            if (double.IsInfinity(pixelsPerDay) || double.IsNaN(pixelsPerDay) || pixelsPerDay < 2) return;
            Calendar calendar = m_GanttControl.ActiveTaskCalendar ?? Calendar.StandardCalendar;
            DateTime start = m_GanttControl.StartDate;
            DateTime end = m_GanttControl.EndDate;
            int y = Bounds.Y + top;
            int height = Bounds.Bottom - y;
            if (height <= 0) return;
            int n = 0;
            // Days start at midnight of the start date, so the first day can begin left of
            // Bounds.X, and the counter caps the walk at 100000 days; for example, a 12:00 start
            // at 48 px per day puts the first x1 at Bounds.X - 24.
            for (DateTime day = start.Date; day < end && n < 100000; day = day.AddDays(1), n++)
            {
                double[] iv = calendar.GetWorkingIntervals(day);
                int x1 = (int)((day - start).TotalDays * pixelsPerDay) + Bounds.X;
                int x2 = (int)((day.AddDays(1) - start).TotalDays * pixelsPerDay) + Bounds.X;
                // A day with no working intervals is shaded whole, at least one pixel wide, with a
                // vertical line at its left edge.
                if (iv.Length == 0)
                {
                    Rectangle r = new Rectangle(x1, y, Math.Max(1, x2 - x1), height);
                    style.BackgroundStyle.FillRectangle(gfx, r);
                    style.VerticalLineStyle.DrawLine(gfx, x1, y, x1, Bounds.Bottom);
                }
                else if (m_WorkingHoursVisible)
                {
                    // Intervals are read as start and end hour pairs, and the gaps around them
                    // from hour 0 to hour 24 are shaded; for example, {8, 12, 13, 17} shades 0-8,
                    // 12-13 and 17-24.
                    double from = 0;
                    for (int i = 0; i <= iv.Length; i += 2)
                    {
                        double to = i < iv.Length ? iv[i] : 24;
                        if (to > from)
                        {
                            int a = (int)((day.AddHours(from) - start).TotalDays * pixelsPerDay) + Bounds.X;
                            int b = (int)((day.AddHours(to) - start).TotalDays * pixelsPerDay) + Bounds.X;
                            if (b > a) style.BackgroundStyle.FillRectangle(gfx, new Rectangle(a, y, b - a, height));
                        }
                        // The next gap begins where the current working interval ends.
                        if (i < iv.Length) from = iv[i + 1];
                    }
                }
            }
        }

        /// <summary>
        /// Sets the text colour of every band.
        /// </summary>
        public void SetForeColor(Color color)
        {
            foreach (HeaderBase h in AllHeaders)
            {
                h.FormatStyle.ForegroundStyle.Color = color;
            }
        }

        /// <summary>
        /// Gives every band the base font; the year band gets it in bold.
        /// </summary>
        public void SetBaseFont(Font font)
        {
            if (font == null) return;
            foreach (HeaderBase h in AllHeaders)
            {
                // For example, an italic 9 pt base font gives the year band italic bold 9 pt and
                // the other bands italic 9 pt; a separate Font is built for each band.
                FontStyle style = ReferenceEquals(h, m_YearHeader) ? (font.Style | FontStyle.Bold) : font.Style;
                h.FormatStyle.ForegroundStyle.Font = new Font(font.FontFamily, font.Size, style);
            }
        }

        /// <summary>
        /// Resets each band's format style through its own SetDefault; the constructor calls this
        /// after the styles are created.
        /// </summary>
        public void SetDefault()
        {
            foreach (HeaderBase h in AllHeaders)
            {
                h.FormatStyle.SetDefault();
            }
        }
    }
}
