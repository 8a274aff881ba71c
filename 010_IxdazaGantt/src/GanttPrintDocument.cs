/*
 * Prints a Gantt chart either tiled across several pages or scaled onto one page. In multi-page
 * mode, OnBeginPrint renders one large bitmap: the data grid when IncludeGrid is on and a grid is
 * set, otherwise the chart. OnPrintPage then cuts that bitmap into margin-sized tiles, moving left
 * to right and then top to bottom, and OnEndPrint disposes it. In single-page mode, each page
 * renders its own bitmap sized to the page and disposes it after drawing. The tile cursor fields
 * and the first-page flag carry state between these callbacks.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Imaging;

namespace Ixdaza.Gantt
{
    public class GanttPrintDocument : PrintDocument
    {

        protected bool m_MultiPage = true;
        protected bool m_IncludeGrid = true;
        protected Gantt m_GanttControl = null;
        protected GanttDataGrid m_GanttDataGridControl = null;
        /// <summary>
        /// Pixels each tile repeats from the previous one; OnPrintPage clamps this to at least 8
        /// less than the margin width and height.
        /// </summary>
        protected int m_OverlappingPixels;
        protected Bitmap m_Bitmap = null;
        /// <summary>
        /// Top-left corner, in bitmap pixels, of the next tile to print.
        /// </summary>
        protected int m_multipageColumn = 0;
        protected int m_multipageRow = 0;
        /// <summary>
        /// While set, pages are drawn without the hard-margin offset; InitPrintPreview sets it and
        /// the last multi-page tile clears it.
        /// </summary>
        protected bool bFirstPrintPageFlag = false;

        public Gantt GanttControl
        {
            get { return m_GanttControl; }
            set { m_GanttControl = value; }
        }

        public GanttDataGrid GanttDataGridControl
        {
            get { return m_GanttDataGridControl; }
            set { m_GanttDataGridControl = value; }
        }

        public bool MultiPage
        {
            get { return m_MultiPage; }
            set { m_MultiPage = value; }
        }

        public bool IncludeGrid
        {
            get { return m_IncludeGrid; }
            set { m_IncludeGrid = value; }
        }

        public int OverlappingPixels
        {
            get { return m_OverlappingPixels; }
            set { m_OverlappingPixels = value; }
        }

        public void InitPrintPreview()
        {
            bFirstPrintPageFlag = true;
        }

        protected void ResetBitmap()
        {
            if (m_Bitmap != null)
            {
                m_Bitmap.Dispose();
                m_Bitmap = null;
            }
        }

        protected override void OnBeginPrint(System.Drawing.Printing.PrintEventArgs e)
        {
            base.OnBeginPrint(e);

            // The bitmap is built once here so that every page slices the same image.
            if (m_MultiPage)
            {
                try
                {
                    Helpers.CursorWait();

                    if ((IncludeGrid) && (m_GanttDataGridControl != null))
                    {
                        m_Bitmap = m_GanttDataGridControl.GetBitmap(new System.Drawing.Printing.Margins(40, 40, 0, 16), true, true);
                    }
                    else
                    {
                        m_Bitmap = m_GanttControl.GetBitmap(new System.Drawing.Printing.Margins(40, 40, 0, 16), 0);
                    }
                }
                catch (System.Exception ex)
                {
                    if (m_Bitmap != null)
                    {
                        m_Bitmap.Dispose();
                        m_Bitmap = null;

                        e.Cancel = true;
                    }
                    Helpers.CursorDefault();
                    Helpers.ErrMsgBox(ex.Message);
                    return;
                }
                finally
                {
                    Helpers.CursorDefault();
                }
                // Resetting the cursor makes each print run start from the top-left tile.
                m_multipageColumn = 0;
                m_multipageRow = 0;
            }
            else
            {
                // Single-page mode renders per page, so no bitmap is kept from an earlier run.
                this.ResetBitmap();
            }
        }

        protected override void OnEndPrint(System.Drawing.Printing.PrintEventArgs e)
        {
            base.OnEndPrint(e);
            this.ResetBitmap();

        }


        protected override void OnPrintPage(System.Drawing.Printing.PrintPageEventArgs e)
        {
            base.OnPrintPage(e);

            Rectangle dstRect = new Rectangle(e.MarginBounds.Location, e.MarginBounds.Size);
            if (!bFirstPrintPageFlag)
            {
                // Shifts the destination back by the printer's hard margins, so the margin bounds
                // land at the intended place on paper.
                dstRect.Offset(-(int)e.PageSettings.HardMarginX, -(int)e.PageSettings.HardMarginY);
            }

            if (m_MultiPage)
            {
                if (m_Bitmap == null)
                {
                    return;
                }

                Rectangle srcRect = new Rectangle(m_multipageColumn, m_multipageRow, e.MarginBounds.Width, e.MarginBounds.Height);
                Bitmap tmpBitmap = null;
                try
                {
                    GraphicsUnit pixel = GraphicsUnit.Pixel;

                    // Clamps the tile to the bitmap, so tiles at the right or bottom edge clone
                    // only the part that exists.
                    Rectangle rect = Rectangle.Intersect(srcRect, Rectangle.Truncate(m_Bitmap.GetBounds(ref pixel)));
                    tmpBitmap = m_Bitmap.Clone(rect, PixelFormat.Undefined);

                    // The clone starts at its own origin, so the source rectangle is moved to 0,0
                    // while keeping the margin size.
                    srcRect.Offset(-srcRect.Left, -srcRect.Top);
                    e.Graphics.DrawImage(tmpBitmap, dstRect, srcRect, GraphicsUnit.Pixel);

                }
                catch (System.Exception ex)
                {
                    Helpers.ErrMsgBox(ex.Message);
                    e.Cancel = true;
                }
                finally
                {
                    if (tmpBitmap != null)
                    {
                        tmpBitmap.Dispose();
                        tmpBitmap = null;
                    }
                }

                // Clamping keeps the step (margin size minus overlap) at no less than 8 pixels, so
                // the cursor always moves on.
                OverlappingPixels = System.Math.Min(OverlappingPixels, e.MarginBounds.Width - 8);
                OverlappingPixels = System.Math.Min(OverlappingPixels, e.MarginBounds.Height - 8);


                // Example: with margins 700 wide, an overlap of 20 and a bitmap 1500 wide, the
                // columns run 0, 680 and 1360. The next value, 2040, exceeds 1500, so the column
                // resets and the row steps by the height minus the overlap. Once the row passes
                // the bitmap height, printing stops.
                m_multipageColumn += e.MarginBounds.Width - OverlappingPixels;
                if (m_multipageColumn > m_Bitmap.Width)
                {
                    m_multipageColumn = 0;
                    m_multipageRow += e.MarginBounds.Height - OverlappingPixels;
                    if (m_multipageRow > m_Bitmap.Height)
                    {
                        e.HasMorePages = false;
                        bFirstPrintPageFlag = false;
                        return;
                    }
                }
                e.HasMorePages = true;

            }
            else
            {
                // Ratio of the control width to the printable width. For example, 1400 px over 700
                // gives 2, so with a 1000-high margin a 2000-pixel-high bitmap is requested,
                // matching the page's proportions.
                double mul = (double)m_GanttControl.ClientRectangle.Width / e.MarginBounds.Width;

                
                m_Bitmap = m_GanttControl.GetBitmap(new System.Drawing.Printing.Margins(0, 0, 0, 16), 0,false, (int)(e.MarginBounds.Height * mul));
                if (m_Bitmap == null)
                {
                    return;
                }

                Rectangle srcRect = new Rectangle(0, 0, m_Bitmap.Width, m_Bitmap.Height);

                double mul2 = (double)e.MarginBounds.Width / (double)m_Bitmap.Width;
                double mul3 = (double)e.MarginBounds.Height / (double)m_Bitmap.Height;
                
                // The height is scaled by the width ratio divided by the height ratio, which
                // equals the bitmap height times the width ratio and keeps the aspect. Clipping to
                // the margins cuts off any overflow.
                dstRect = new Rectangle(e.MarginBounds.Location.X, e.MarginBounds.Location.Y, e.MarginBounds.Width, (int)(e.MarginBounds.Height * mul2 / mul3));
                try
                {
                    e.Graphics.SetClip(e.MarginBounds);
                    e.Graphics.DrawImage(m_Bitmap, dstRect, new Rectangle(0, 0, m_Bitmap.Width, m_Bitmap.Height), GraphicsUnit.Pixel);
                }
                catch (System.Exception ex)
                {
                    Helpers.ErrMsgBox(ex.Message);
                    e.Cancel = true;
                }
                // The per-page bitmap is disposed right away, and only one page is printed.
                this.ResetBitmap();
                e.HasMorePages = false;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_Bitmap != null)
                {
                    m_Bitmap.Dispose();
                    m_Bitmap = null;
                }
            }
            base.Dispose(disposing);
        }
    }
}
