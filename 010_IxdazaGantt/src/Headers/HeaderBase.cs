/*
 * Holds the state and default behaviour shared by the timeline header rows: the owning Gantt
 * control, the format style, visibility and a cached minimum day width. Setting Visible or
 * FormatStyle repaints the control. A font change on the style's foreground marks the cached width
 * for remeasuring. The measuring and drawing methods read m_FormatStyle without a null check, so a
 * style has to be assigned before they run.
 */
using System;
using System.Drawing;
using ZoomSteps = Ixdaza.Gantt.Gantt.ZoomLevels;

namespace Ixdaza.Gantt.Headers
{
    public class HeaderBase
    {
        protected Gantt m_GanttControl;

        protected HeaderFormatStyle m_FormatStyle;

        public override int GetHashCode()
        {
            // Combines the object's base hash with the visibility flag and, when one is set, the
            // format style.
            int hash = base.GetHashCode();
            hash ^= this.m_Visble.GetHashCode();
            if (this.m_FormatStyle != null)
            {
                hash ^= this.m_FormatStyle.GetHashCode();
            }

            return hash;

        }

        /// <summary>
        /// -1 means no width is cached yet; NeededPixelsPerDay fills it on first use.
        /// </summary>
        protected double m_NeededPixelsPerDay = -1;

        protected bool bFontChangedFlag = true;

        protected bool m_Visble = true;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="GanttControl"></param>
        public HeaderBase(Gantt GanttControl)
        {
            m_GanttControl = GanttControl;
        }

        public virtual double NeededPixelsPerDay(Graphics gfx)
        {
            if (bFontChangedFlag || m_NeededPixelsPerDay < 0)
            {
                double w = gfx.MeasureString("88", m_FormatStyle.ForegroundStyle.Font).Width;
                // The "88" width plus 6 pixels is scaled by GranularityHelpers.GetDayFactor. The
                // control's granularity is used when MaxZoomLevel is Low, and the minute
                // granularity otherwise.
                if (m_GanttControl.MaxZoomLevel == ZoomSteps.Low)
                {
                    m_NeededPixelsPerDay = (w + 6) * GranularityHelpers.GetDayFactor(m_GanttControl.Granularity);
                }
                else
                {
                    m_NeededPixelsPerDay = (w + 6) * GranularityHelpers.GetDayFactor(Granularities.Minute);
                }
            }

            return m_NeededPixelsPerDay;
        }

        public virtual int GetHeight(Graphics gfx)
        {
            return 0;
        }

        public virtual bool CanShowHeader(Graphics gfx)
        {
            return this.m_Visble;
        }

        public virtual bool Visible
        {
            get { return m_Visble;  }
            set
            {
                if (m_Visble != value)
                {
                    m_Visble = value;
                    m_GanttControl.Invalidate();
                }
            }
        }

        public virtual HeaderFormatStyle FormatStyle
        {
            get { return m_FormatStyle; }
            set
            {
                if (m_FormatStyle != value)
                {
                    m_FormatStyle = value;
                    // Subscribing here lets a later font change set bFontChangedFlag through
                    // ForegroundStyle_FontChanged.
                    m_FormatStyle.ForegroundStyle.FontChanged += new EventHandler(ForegroundStyle_FontChanged);
                    
                    m_GanttControl.Invalidate();
                }
            }
        }

        public virtual void ForegroundStyle_FontChanged(object sender, EventArgs e)
        {
            bFontChangedFlag = true;
        }

        public virtual void DrawBackground(Graphics gfx, Rectangle Bounds, int yTop)
        {
            // Without an explicit height, the band is as tall as GetHeight reports, which is 0 in
            // this base class.
            DrawBackground(gfx, Bounds, yTop, GetHeight(gfx));
        }

        public virtual void DrawBackground(Graphics gfx, Rectangle Bounds, int yTop, int Height)
        {
            // The band starts yTop pixels below Bounds.Y and spans Bounds' full width.
            Rectangle rck = new Rectangle(Bounds.X, Bounds.Y + yTop, Bounds.Width, Height);

            this.m_FormatStyle.BackgroundStyle.FillRectangle(gfx, rck);
            this.m_FormatStyle.DrawHeaderBorders(gfx, rck);
        }

        public virtual void DrawHeader(Graphics gfx, Rectangle Bounds, int yTop) {	}
    }
}
