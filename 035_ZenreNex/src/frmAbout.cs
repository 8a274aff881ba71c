/*
 * Shows an about dialog with two grids. The first grid lists environment, build, licence and
 * library details, built once in the constructor. The second grid lists entries parsed from the
 * log file of the first rolling file appender, loaded on demand. Both grids take their rows from
 * dgItems: the info grid is bound to the list built at construction, and loading the logs points
 * the field at a new list. Rows whose Type is "T" are section headings and are painted bold.
 * Double-clicking a log cell copies its text to the clipboard.
 */
using DevExpress.XtraEditors;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace ZenreNex
{
    public partial class frmAbout : Form
    {
        /// <summary>
        /// Logger for this class; btnLOGS_Click also searches its repository's appenders to find
        /// which file to read.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// One grid row. In the info grid, Type "T" marks a heading row. In the log grid, Level
        /// holds the first token after the marker, Item holds the text before the marker, and
        /// Explain holds the rest of the message.
        /// </summary>
        class DgItem
        {
            public string Type { get; set; }
            public string Level { get; set; }
            public string Item { get; set; }
            public string Explain { get; set; }

            public DgItem(string type, string level, string item, string explain = "")
            {
                Type = type;
                Level = level;
                Item = item;
                Explain = explain;
            }
        }

        List<DgItem> dgItems = new List<DgItem>();
        Font fontRegular;
        Font fontBold;
        /// <summary>
        /// Checked by dg_RowPrePaint so that it styles rows only once a row list is complete; it is
        /// cleared while logs are being reloaded.
        /// </summary>
        bool readyToShow = false;

        public frmAbout()
        {
            InitializeComponent();
            // The heading font is 1.5 times the form font, so a 10 pt form font gives 15 pt bold
            // headings.
            this.fontRegular = new Font(this.Font, FontStyle.Regular);
            this.fontBold = new Font(this.Font.FontFamily, this.Font.Size * 1.5f, FontStyle.Bold);

            dg.Columns["LEVEL"].Visible = false;

            // DoubleBuffered is a protected property of DataGridView, so it is set through
            // reflection to reduce flicker when rows are repainted.
            typeof(DataGridView).InvokeMember("DoubleBuffered",
            BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.SetProperty,
            null, dg, new object[] { true });

            // The list is filled before binding, so the grid gets every row in one pass.
            FillDataGridView();
            dg.DataSource = dgItems;

        }

        private void FillDataGridView()
        {
            // Clearing first means a second call rebuilds the list instead of appending duplicate
            // rows.
            dgItems.Clear();

            dgItems.Add(new DgItem("T", "", "General"));

            dgItems.Add(new DgItem("", "", "Excel Version", Globals.ThisAddIn.Application.Version));
            dgItems.Add(new DgItem("", "", "32/64 bits", Environment.Is64BitProcess ? "64" : "32"));
            dgItems.Add(new DgItem("", "", "Library path", Globals.ThisAddIn.Application.LibraryPath));
            dgItems.Add(new DgItem("", "", "Execution path", AppDomain.CurrentDomain.BaseDirectory));

            // BUILD

            dgItems.Add(new DgItem("T", "", "Build"));

            var assembly = Assembly.GetExecutingAssembly();
            var version = assembly.GetName().Version;
            var localqdvverion = VersionMngt.GetCurrentVersionWithBeta();
            dgItems.Add(new DgItem("", "", "AddIn Version", localqdvverion));
            dgItems.Add(new DgItem("", "", "Build", version.Build.ToString()));

            System.IO.FileInfo fileInfo = new System.IO.FileInfo(assembly.Location);
            dgItems.Add(new DgItem("", "", "Build date", fileInfo.CreationTime.ToString()));

            // The QDV row is added only when this call leaves myQDV non-null; otherwise the
            // section jumps straight to the libraries.
            Global.goDealWithEstimate.InitializeQDVInterface(true);
            if (Global.goDealWithEstimate.myQDV != null)
            {
                string SoftKey = "";
                string ClientLicenceName = "";
                string strVersion = "";
                bool QDVIsBeta = false;
                bool IsTrial = false;

                Global.goDealWithEstimate.myQDV.GetLicenseInfo(ref SoftKey, ref ClientLicenceName, ref strVersion, ref QDVIsBeta, ref IsTrial);

                string qdvversion;
                // An empty licence name shows the invalid-licence resource text instead of a
                // version string.
                if (ClientLicenceName == "")
                    qdvversion = ZenreNex.Properties.Resources.ErrorInvalidLicence;
                else
                    qdvversion = "QDV " + ClientLicenceName + " " + strVersion + (QDVIsBeta ? " beta" : "");

                dgItems.Add(new DgItem("", "", "QDV", qdvversion));

                VersionMngt.VersionCompare(strVersion, localqdvverion);
            }

            // Referenced assemblies
            dgItems.Add(new DgItem("T", "", "Libraries"));
            var referenced = assembly.GetReferencedAssemblies();
            var loaded = AppDomain.CurrentDomain.GetAssemblies();
            foreach (var name in referenced)
            {
                // Each reference is matched to a loaded assembly by full name. If one is found,
                // its file location is shown; otherwise the CodeBase from the reference is shown.
                var found = loaded.FirstOrDefault(x => x.FullName == name.FullName);
                string s;
                if (found != null)
                    s = found.Location;
                else
                    s = name.CodeBase;
                dgItems.Add(new DgItem("", "", name.Name, s));
            }

            readyToShow = true;
        }

        private void dg_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            if (readyToShow)
            {
                // Cells[0] holds the Type value (its column is hidden), so "T" rows become bold
                // headings and every other row is reset to the regular font.
                if (dg.Rows[e.RowIndex].Cells[0].Value.ToString() == "T")
                {
                    dg.Rows[e.RowIndex].DefaultCellStyle.Font = fontBold;
                }
                else
                {
                    dg.Rows[e.RowIndex].DefaultCellStyle.Font = fontRegular;
                }
            }
        }

        private void btnLOGS_Click(object sender, EventArgs e)
        {
            string fileName = "";
            // Only the first RollingFileAppender counts. If there is none, fileName stays empty
            // and nothing loads, so the log grid stays empty and opening the Logs tab tries again.
            foreach (var appender in log.Logger.Repository.GetAppenders())
            {
                if (appender is log4net.Appender.RollingFileAppender)
                {
                    fileName = ((log4net.Appender.RollingFileAppender)appender).File;
                    break;
                }
            }

            if (fileName != "")
            {
                readyToShow = false;

                dgItems = new List<DgItem>();
                dgLOGS.DataSource = null;

                // FileShare.ReadWrite lets the file be read while the logger still has it open for
                // writing. Closing the reader also closes the stream.
                FileStream file = new FileStream(fileName, FileMode.Open,
                    FileAccess.Read, FileShare.ReadWrite);
                StreamReader reader = new StreamReader(file);
                string logs = reader.ReadToEnd();
                reader.Close();

                // Splitting on both CR and LF with empty entries removed keeps CRLF pairs from
                // producing blank lines, but it also drops blank lines inside messages.
                string[] lines = logs.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);

                int detail = 0;

                dgLOGS.SuspendLayout();
                string type = "";
                int idx = -1;
                string dt = "";
                string msg = "";

                foreach (string line in lines)
                {
                    // A line containing the marker starts a new entry, and the entry being built
                    // is added first. For "A B [VSTA_Main] C D E", Item becomes "A B", Level
                    // becomes "C" (text up to the first space), and the message becomes "D E".
                    if (line.Contains("[VSTA_Main]"))
                    {
                        // a new one , add the previous one
                        if (detail == 1)
                        {
                            dgItems.Add(new DgItem("", dt, type, msg));
                            detail = 0;
                        }

                        // add the new one
                        type = line.Extract(0, "[VSTA_Main]").Trim();
                        string s = line.Extract(1, "[VSTA_Main]").Trim(); ;

                        idx = s.IndexOf(" ");
                        dt = s.Substring(0, idx);
                        msg = s.Substring(idx + 1);

                        detail = 1;
                    }
                    else
                    {
                        // A line without the marker continues the current message on a new line.
                        msg = msg + "\r\n" + line;
                        detail = 1;
                    }
                }

                // The last entry is never followed by a marker line, so it is added here.
                if (detail == 1)
                {
                    dgItems.Add(new DgItem("", dt, type, msg));
                }

                // Sorts null Items first, then the rest in descending order of Item. List.Sort is
                // not stable, so entries with equal Items may change order.
                dgItems.Sort(delegate (DgItem x, DgItem y)
                {
                    if (x.Item == null && y.Item == null)
                        return 0;
                    else if (x.Item == null)
                        return -1;
                    else if (y.Item == null)
                        return 1;
                    else
                        return y.Item.CompareTo(x.Item);
                });

                dgLOGS.DataSource = dgItems;
                // Shows the Level column and hides the Type column, which is always empty for log
                // rows.
                dgLOGS.Columns[1].Visible = true;
                dgLOGS.Columns[0].Visible = false; // type

                dgLOGS.ResumeLayout();
                readyToShow = true;
            }
        }

        private void dgLOGS_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            // Row colour comes from the text in the second column: white for INFO, yellow for
            // DEBUG, red for ERROR. Any other value keeps the existing colour.
            if (dgLOGS.Rows[e.RowIndex].Cells[1].Value.ToString() == "INFO")
                dgLOGS.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.White;
            else if (dgLOGS.Rows[e.RowIndex].Cells[1].Value.ToString() == "DEBUG")
                dgLOGS.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
            else if (dgLOGS.Rows[e.RowIndex].Cells[1].Value.ToString() == "ERROR")
                dgLOGS.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Red;
        }

        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The logs load lazily the first time the Logs tab is shown, and again on any later
            // visit while the grid is still empty.
            if (tabControl1.SelectedIndex == 1 && dgLOGS.Rows.Count == 0)
            {
                btnLOGS_Click(null, null);
            }
        }

        private void dgLOGS_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header cells have negative indices and are skipped. Null or empty values are not
            // copied, because Clipboard.SetText rejects empty text.
            var val = (e.ColumnIndex < 0 || e.RowIndex < 0) ? null : dgLOGS[e.ColumnIndex, e.RowIndex]?.Value?.ToString();

            if (string.IsNullOrEmpty(val))
                return;

            System.Windows.Forms.Clipboard.SetText(val);
            Global.MessageInfo("The value has been copied to the clipboard", "", "");
        }
    }
}
