/*
 * Holds one chart's print options and uses them to set up, preview and print it through a
 * GanttPrintDocument. The page settings and printer settings are created on first read. The
 * document is cached after its first read through PrintDocument, and each later read copies the
 * current options into it. PrintPageSetup writes the page and printer settings the user picks back
 * into the helper and into any cached document. Print can ask for the options first, then shows
 * the print dialog and prints. Errors thrown while a dialog is shown or the chart is printed are
 * reported by Helpers.ErrMsgBox and not rethrown.
 */
using System;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Page setup, preview and printing of the chart (optionally with its data grid) through a
    /// GanttPrintDocument; the page settings are kept between calls.
    /// </summary>
    public class PrintHelper
    {
        private readonly Gantt m_GanttControl;
        private PageSettings m_PageSettings;
        private PrinterSettings m_PrinterSettings;
        private GanttDataGrid m_GanttDataGrid;
        private bool m_MultiPage = true;
        private bool m_IncludeGrid = true;
        private int m_OverlappingPixels = 20;
        private string m_DocumentName = "Gantt";
        private bool m_ShowOptions;
        /// <summary>
        /// Cached document: CreateDocument builds it on the first read of PrintDocument, and
        /// PrintPageSetup updates its page and printer settings once it exists.
        /// </summary>
        private GanttPrintDocument m_PrintDocument;

        public PrintHelper(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
        }

        /// <summary>
        /// Data grid printed left of the chart when IncludeGrid is set.
        /// </summary>
        public GanttDataGrid GanttDataGrid
        {
            get { return m_GanttDataGrid; }
            set { m_GanttDataGrid = value; }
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
            // Negative overlaps are clamped, so -5 is stored as 0.
            set { m_OverlappingPixels = Math.Max(0, value); }
        }

        public string DocumentName
        {
            get { return m_DocumentName; }
            set { m_DocumentName = value ?? ""; }
        }

        public PageSettings PageSettings
        {
            get
            {
                // Built from PrinterSettings, so reading PageSettings also creates default printer
                // settings if none are set yet.
                if (m_PageSettings == null) m_PageSettings = new PageSettings(PrinterSettings);
                return m_PageSettings;
            }
            set { m_PageSettings = value; }
        }

        /// <summary>
        /// The page settings used for printing (same as PageSettings).
        /// </summary>
        public PageSettings PrintPageSettings
        {
            get { return PageSettings; }
            set { PageSettings = value; }
        }

        /// <summary>
        /// When set, Print first shows the print options dialog.
        /// </summary>
        public bool ShowOptions
        {
            get { return m_ShowOptions; }
            set { m_ShowOptions = value; }
        }

        /// <summary>
        /// The print document of the chart, kept between calls and brought up to date with the
        /// current options each time it is read.
        /// </summary>
        public GanttPrintDocument PrintDocument
        {
            get
            {
                // The first read goes through CreateDocument, which also sets the name, printer
                // and page settings.
                if (m_PrintDocument == null)
                {
                    m_PrintDocument = CreateDocument();
                }
                else
                {
                    // Later reads refresh only the chart, grid and layout options. DocumentName,
                    // printer and page settings keep the values set at creation or by
                    // PrintPageSetup, so a name changed afterwards does not reach the cached
                    // document.
                    m_PrintDocument.GanttControl = m_GanttControl;
                    m_PrintDocument.GanttDataGridControl = m_GanttDataGrid;
                    m_PrintDocument.MultiPage = m_MultiPage;
                    m_PrintDocument.IncludeGrid = m_IncludeGrid;
                    m_PrintDocument.OverlappingPixels = m_OverlappingPixels;
                }
                return m_PrintDocument;
            }
        }

        /// <summary>
        /// Asks for the print options (data grid included, several pages, overlap); true when
        /// confirmed.
        /// </summary>
        public bool ShowPrintOptionsDialog()
        {
            using (Form dlg = new Form())
            {
                dlg.Text = Properties.Resources.PrintOptionsTitle;
                dlg.FormBorderStyle = FormBorderStyle.FixedDialog;
                dlg.MaximizeBox = false;
                dlg.MinimizeBox = false;
                dlg.ShowInTaskbar = false;
                dlg.StartPosition = FormStartPosition.CenterParent;
                dlg.ClientSize = new System.Drawing.Size(300, 140);
                dlg.Font = System.Drawing.SystemFonts.IconTitleFont;
                CheckBox chkGrid = new CheckBox();
                chkGrid.Text = Properties.Resources.PrintIncludeGrid;
                chkGrid.SetBounds(12, 12, 280, 20);
                chkGrid.Checked = m_IncludeGrid;
                // Without a data grid the box is disabled but keeps its checked state, so
                // confirming writes IncludeGrid back unchanged.
                chkGrid.Enabled = m_GanttDataGrid != null;
                CheckBox chkMulti = new CheckBox();
                chkMulti.Text = Properties.Resources.PrintMultiPage;
                chkMulti.SetBounds(12, 36, 280, 20);
                chkMulti.Checked = m_MultiPage;
                Label lbl = new Label();
                lbl.Text = Properties.Resources.PrintOverlappingPixels;
                lbl.SetBounds(12, 64, 180, 18);
                NumericUpDown num = new NumericUpDown();
                // Minimum stays at the default 0, which matches the clamp in OverlappingPixels.
                num.Maximum = 1000;
                // Capped because NumericUpDown throws when Value is outside its range. A stored
                // 1500 shows as 1000, and confirming then saves 1000.
                num.Value = Math.Min(1000, m_OverlappingPixels);
                num.SetBounds(200, 62, 90, 22);
                Button ok = new Button();
                ok.Text = Properties.Resources.ButtonOK;
                ok.DialogResult = DialogResult.OK;
                ok.SetBounds(134, 104, 75, 26);
                Button cancel = new Button();
                cancel.Text = Properties.Resources.ButtonCancel;
                cancel.DialogResult = DialogResult.Cancel;
                cancel.SetBounds(215, 104, 75, 26);
                dlg.Controls.AddRange(new Control[] { chkGrid, chkMulti, lbl, num, ok, cancel });
                dlg.AcceptButton = ok;
                dlg.CancelButton = cancel;
                // Cancel, Escape or closing the form returns false and leaves every option as it
                // was. The values are copied only after OK.
                if (dlg.ShowDialog(m_GanttControl) != DialogResult.OK) return false;
                m_IncludeGrid = chkGrid.Checked;
                m_MultiPage = chkMulti.Checked;
                m_OverlappingPixels = (int)num.Value;
                return true;
            }
        }

        public PrinterSettings PrinterSettings
        {
            get
            {
                if (m_PrinterSettings == null) m_PrinterSettings = new PrinterSettings();
                return m_PrinterSettings;
            }
            set { m_PrinterSettings = value; }
        }

        /// <summary>
        /// A print document for the chart with the current settings.
        /// </summary>
        public GanttPrintDocument CreateDocument()
        {
            GanttPrintDocument doc = new GanttPrintDocument();
            doc.GanttControl = m_GanttControl;
            doc.GanttDataGridControl = m_GanttDataGrid;
            doc.MultiPage = m_MultiPage;
            doc.IncludeGrid = m_IncludeGrid;
            doc.OverlappingPixels = m_OverlappingPixels;
            doc.DocumentName = m_DocumentName;
            // Reading PrinterSettings and PageSettings here creates their defaults when none exist
            // yet.
            doc.PrinterSettings = PrinterSettings;
            doc.DefaultPageSettings = PageSettings;
            return doc;
        }

        public void PrintPageSetup()
        {
            try
            {
                using (PageSetupDialog dlg = new PageSetupDialog())
                {
                    dlg.PageSettings = PageSettings;
                    dlg.PrinterSettings = PrinterSettings;
                    if (dlg.ShowDialog(m_GanttControl) == DialogResult.OK)
                    {
                        // Stored back, and pushed into an existing document as well, because the
                        // PrintDocument getter never refreshes page or printer settings.
                        m_PageSettings = dlg.PageSettings;
                        m_PrinterSettings = dlg.PrinterSettings;
                        if (m_PrintDocument != null)
                        {
                            m_PrintDocument.DefaultPageSettings = m_PageSettings;
                            m_PrintDocument.PrinterSettings = m_PrinterSettings;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The message box replaces the exception. A failure before OK leaves the stored
                // settings unchanged.
                Helpers.ErrMsgBox(ex.Message);
            }
        }

        public void PrintPreview()
        {
            try
            {
                // The getter creates the cached document or refreshes its options before the
                // preview uses it.
                GanttPrintDocument doc = PrintDocument;
                using (PrintPreviewDialog dlg = new PrintPreviewDialog())
                {
                    // Runs on every preview, before the document is handed to the dialog that
                    // renders it.
                    doc.InitPrintPreview();
                    dlg.Document = doc;
                    dlg.ShowDialog(m_GanttControl);
                }
            }
            catch (Exception ex)
            {
                Helpers.ErrMsgBox(ex.Message);
            }
        }

        public void Print()
        {
            try
            {
                // The options dialog must come before the PrintDocument read on the next line so
                // its choices are copied into the document. Cancelling it ends Print with nothing
                // printed.
                if (m_ShowOptions && !ShowPrintOptionsDialog()) return;
                GanttPrintDocument doc = PrintDocument;
                using (PrintDialog dlg = new PrintDialog())
                {
                    dlg.Document = doc;
                    // Uses the newer style of the Windows print dialog.
                    dlg.UseEXDialog = true;
                    if (dlg.ShowDialog(m_GanttControl) == DialogResult.OK)
                    {
                        // The printer chosen in the dialog is kept for later calls, for example as
                        // the PrinterSettings that a later PageSetup or CreateDocument starts
                        // from.
                        m_PrinterSettings = dlg.PrinterSettings;
                        doc.Print();
                    }
                }
            }
            catch (Exception ex)
            {
                Helpers.ErrMsgBox(ex.Message);
            }
        }
    }
}
