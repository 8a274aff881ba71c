/*
 * Hover-driven scroll strip for a data tip. Resting the mouse on it starts a 200 ms delay timer,
 * which hands over to a 20 ms repeat timer that calls the data tip's Scroll on each tick until the
 * mouse leaves. Both timers are created on first use and disposed with the control. Painting goes
 * to the painter, which is told whether scrolling in this direction is still possible.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    [DesignerCategory("Code")]
    internal class DataTipScrollButton : Control
    {
        private readonly IDataTipInternal dataTip;
        /// <summary>
        /// True for the upward button. It is passed unchanged to Scroll, CanScroll and the painter.
        /// </summary>
        private readonly bool up;
        Timer scrollingTimer;
        Timer scrollingStarterTimer;

        public DataTipScrollButton(IDataTipInternal dataTip, bool up)
        {
            this.dataTip = dataTip;
            this.up = up;
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        /// <summary>
        /// Repeat timer: each 20 ms tick scrolls once in this button's direction for as long as the
        /// timer runs.
        /// </summary>
        Timer ScrollingTimer
        {
            get
            {
                if (this.scrollingTimer == null)
                {
                    this.scrollingTimer = new Timer { Interval = 20 };
                    this.scrollingTimer.Tick += (o, e) => this.dataTip.Scroll(this.up);
                }
                return this.scrollingTimer;
            }
        }

        Timer ScrollingStarterTimer
        {
            get
            {
                if (this.scrollingStarterTimer == null)
                {
                    this.scrollingStarterTimer = new Timer { Interval = 200 };
                    this.scrollingStarterTimer.Tick += (o, e) =>
                    {
                        // Stops itself first, so the delay fires only once, and then starts the
                        // repeating timer.
                        this.scrollingStarterTimer.Stop();
                        this.ScrollingTimer.Start();
                    };
                }
                return this.scrollingStarterTimer;
            }
        }

        /// <summary>
        /// Width 0 leaves the width to the container; only the height comes from the painter.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize) => new Size(0, this.dataTip.Painter.ScrollButtonHeight);

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                Utilities.Dispose(ref this.scrollingStarterTimer);
                Utilities.Dispose(ref this.scrollingTimer);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            this.dataTip.Painter.PaintScrollButton(e.Graphics, this.ClientRectangle, this.dataTip, this.up, this.dataTip.CanScroll(this.up));
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Stopping both timers ends scrolling whether it is still in the delay or already
            // repeating.
            this.ScrollingStarterTimer.Stop();
            this.ScrollingTimer.Stop();
        }

        protected override void OnMouseHover(EventArgs e)
        {
            base.OnMouseHover(e);

            // Hover can be raised again during scrolling; this check keeps the delay from
            // restarting.
            if (this.ScrollingStarterTimer.Enabled || this.ScrollingTimer.Enabled)
                return;

            this.ScrollingStarterTimer.Start();
        }
    }
}
