/*
 * Shows a worksheet's rows in a grid and lets the user choose a target column, either one of the
 * value columns or a column placed after a chosen number of extra columns. The constructor reads
 * the column keys, their labels, the value count and the saved key from global parameters. The
 * Load handler rebuilds the grid as TYPELINE, DESCRIPTION, VALUE#1..n and then COL1, fills it from
 * the sheet and restores the saved mode. The radio button, checkbox, up-down and combo handlers
 * keep the temporary TMP columns and the highlighted column in step. The OK handler writes the
 * choice back to the parameters.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Collections.Generic;
using Microsoft.Office.Interop.Excel;
using System.Drawing;
using System.Linq;

namespace ZenreNex
{
    public partial class frmAssistToFinalColumn : Form
    {
        /// <summary>
        /// Used only by RefreshSelectedColumn to record exceptions it swallows.
        /// </summary>
        private readonly static log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private Worksheet targetSheet;
        /// <summary>
        /// Saved extra-column count, read in Load before it is assigned to the up-down.
        /// </summary>
        private int udValue;
        /// <summary>
        /// Number of VALUE# grid columns; it also fixes where TMP columns are inserted.
        /// </summary>
        private int? nbValues = 0;
        /// <summary>
        /// Key to display label; the i-th key is matched to grid column VALUE#(i+1), so the key
        /// order must follow the value column order.
        /// </summary>
        private Dictionary<string, string> qdvColumns = new Dictionary<string, string>();
        /// <summary>
        /// Saved key that Load preselects in the combo.
        /// </summary>
        private string qdvCol = "";

        public frmAssistToFinalColumn(Worksheet sh)
        {
            InitializeComponent();
            targetSheet = sh;

            // Retrieve from param List of QDV columns
            string qdvColumnsInit = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns, "*");
            // The parameter holds a JSON object mapping each basket name to its list of column
            // keys.
            Dictionary<string, List<string>> INITIAL = JSONTools.FromJSONString<Dictionary<string, List<string>>>(qdvColumnsInit);
            nbValues = Global.ParameterGetAsInt(Global.QDVXLS_ParamQDVNbValues, 0).Value;
            // An empty map leaves qdvColumns empty, so the combo gets no items.
            if (INITIAL.Count > 0)
            {
                // We could take any basket; INITIAL.Keys.ElementAt(0) is a Basket name
                List<string> qdvKeys = INITIAL.ElementAt(0).Value;

                // If names are exchanged, get them
                qdvColumnsInit = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumnsLabels, "*");
                // The "*" default means no labels are saved, so each key is shown as itself.
                if (qdvColumnsInit == "*") // Take qdv name
                {
                    foreach (string qdvK in qdvKeys)
                    {
                        qdvColumns.Add(qdvK, qdvK);
                    }
                }
                else
                {
                    // Labels pair with keys by position: keys [A, B] and labels ["Cost", "Price"]
                    // give A→Cost and B→Price. The label list must be at least as long as the key
                    // list, or ElementAt throws, and a repeated key makes Add throw.
                    List<string> qdvColumnsLabels = JSONTools.FromJSONString<List<string>>(qdvColumnsInit);
                    for (int i = 0; i < qdvKeys.Count; i++)
                    {
                        qdvColumns.Add(qdvKeys.ElementAt(i), qdvColumnsLabels.ElementAt(i));
                    }
                }
            }

            qdvCol = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerFinalColumnQdvCol, "");
        }

        private void frmAssistToFinalColumn_Load(object sender, EventArgs e)
        {
            // Drops the designer columns so the column order is set here; AdaptToExtraColumns and
            // RefreshSelectedColumn depend on that order.
            dgMODEL.Columns.Clear();

            // 1st column = Line type
            DataGridViewTextBoxColumn typLigneCol = new DataGridViewTextBoxColumn
            {
                Name = "TYPELINE",
                Visible = false,
                SortMode = DataGridViewColumnSortMode.NotSortable
            };
            dgMODEL.Columns.Add(typLigneCol);
            DataGridViewTextBoxColumn descrCol = new DataGridViewTextBoxColumn
            {
                Name = "DESCRIPTION",
                HeaderText = "Description",
                Visible = true,
                AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                ReadOnly = true,
                SortMode = DataGridViewColumnSortMode.NotSortable
            };
            dgMODEL.Columns.Add(descrCol);

            // Create columns for each qdv Value
            if (nbValues != null)
            {
                // With nbValues 3 this adds VALUE#1 to VALUE#3 at indexes 2 to 4.
                for (int v = 1; v <= nbValues; v++)
                {
                    DataGridViewTextBoxColumn valCol = new DataGridViewTextBoxColumn
                    {
                        Name = $"VALUE#{v}",
                        HeaderText = $"Value#{v}",
                        ReadOnly = true,
                        Visible = true,
                        SortMode = DataGridViewColumnSortMode.NotSortable
                    };
                    dgMODEL.Columns.Add(valCol);
                }
            }
            else
            {
                Global.MessageCritical("No value to choose!");
                Close();
            }

            // Column for [Title]
            DataGridViewTextBoxColumn col1Col = new DataGridViewTextBoxColumn
            {
                Name = "COL1",
                HeaderText = " ",
                Visible = true,
                ReadOnly = true,
                SortMode = DataGridViewColumnSortMode.NotSortable
            };
            // COL1 is added last, and TMP columns are inserted before it, so it stays the last
            // column that EXTRA mode selects.
            dgMODEL.Columns.Add(col1Col);

            // Load XLS reference structure
            Range usedRange = targetSheet.UsedRange;
            // UsedRange need not start at row 1. A used range starting at row 3 with 10 rows ends
            // at row 12, so the loop scans sheet rows 1 to 12.
            int lastSheetRow = usedRange.Row + usedRange.Rows.Count - 1;
            for (int i = 0; i < lastSheetRow; i++)
            {
                Range startRange = ExcelFeatures.GetRange(targetSheet, i + 1, 1, i + 1, 1);

                string typeLig = Convert.ToString(startRange.Value);
                // Row 1 is always kept and later rows only when column A is non-empty, so grid row
                // indexes differ from sheet row numbers.
                if (i == 0 || !string.IsNullOrEmpty(typeLig))
                {
                    int index = dgMODEL.Rows.Add();
                    dgMODEL.Rows[index].Cells["TYPELINE"].Value = typeLig;

                    // Column E gives the description; Text returns the cell's formatted display
                    // string.
                    startRange = ExcelFeatures.GetRange(targetSheet, i + 1, 5, i + 1, 5);
                    string value = startRange.Text;
                    // Colours come from the cell's Style, and FromOle converts Excel's OLE colour
                    // integer to a Color.
                    Style styleRange = startRange.Style;
                    Color colback = ColorTranslator.FromOle(Convert.ToInt32(styleRange.Interior.Color));
                    Color colfore = ColorTranslator.FromOle(Convert.ToInt32(styleRange.Font.Color));
                    dgMODEL.Rows[index].Cells["DESCRIPTION"].Value = value;
                    // The Tag keeps the sheet colours with the cell as an anonymous object.
                    dgMODEL.Rows[index].Cells["DESCRIPTION"].Tag = new { def_colfore = colfore, def_colback = colback };
                    dgMODEL.Rows[index].Cells["DESCRIPTION"].Style.BackColor = colback;
                    dgMODEL.Rows[index].Cells["DESCRIPTION"].Style.ForeColor = colfore;

                    for (int v = 1; v <= nbValues; v++)
                    {
                        // Value v comes from sheet column 5+v: with nbValues 2, columns F and G
                        // fill VALUE#1 and VALUE#2.
                        startRange = ExcelFeatures.GetRange(targetSheet, i + 1, 5 + v, i + 1, 5 + v);
                        string valueV = startRange.Text;
                        Style styleV = startRange.Style;
                        Color colbackV = ColorTranslator.FromOle(Convert.ToInt32(styleV.Interior.Color));
                        Color colforeV = ColorTranslator.FromOle(Convert.ToInt32(styleV.Font.Color));
                        dgMODEL.Rows[index].Cells[$"VALUE#{v}"].Value = valueV;
                        dgMODEL.Rows[index].Cells[$"VALUE#{v}"].Tag = new { def_colfore = colforeV, def_colback = colbackV };
                        dgMODEL.Rows[index].Cells[$"VALUE#{v}"].Style.BackColor = colbackV;
                        dgMODEL.Rows[index].Cells[$"VALUE#{v}"].Style.ForeColor = colforeV;
                    }
                }
            }

            // The designer sets FullColumnSelect, so selecting this cell highlights the whole COL1
            // column.
            dgMODEL.Rows[0].Cells["TYPELINE"].Selected = false;
            dgMODEL.Rows[0].Cells["COL1"].Selected = true;

            // A BindingSource over the dictionary lists KeyValuePair items: the label is displayed
            // and SelectedValue is the key.
            cmbAMONG.DataSource = new BindingSource(qdvColumns, null);
            cmbAMONG.DisplayMember = "Value";
            cmbAMONG.ValueMember = "Key";
            cmbAMONG.SelectedValue = qdvCol;

            // -1 means the parameter is absent and falls back to mode 1.
            int? iQDVXLS_ParamCustomerFinalColumnMode = Global.ParameterGetAsInt(Global.QDVXLS_ParamCustomerFinalColumnMode, -1);
            udValue = Global.ParameterGetAsInt(Global.QDVXLS_ParamCustomerFinalColumnExtraCol, 0).Value;
            // Unchecking fires cbNBINTERMEDIATE_CheckedChanged, which zeroes and disables the
            // up-down.
            if (udValue == 0)
            {
                cbNBINTERMEDIATE.Checked = false;
            }
            // A changed value fires udNBINTERMEDIATE_ValueChanged, which syncs the checkbox and
            // the TMP columns. The designer range is 0 to 5, and NumericUpDown throws for a value
            // outside it.
            udNBINTERMEDIATE.Value = udValue;
            if (iQDVXLS_ParamCustomerFinalColumnMode == -1)
            {
                iQDVXLS_ParamCustomerFinalColumnMode = 1;
            }
            if (iQDVXLS_ParamCustomerFinalColumnMode == 1)
            {
                // Checking fires rb_CheckedChanged, which sets which controls are enabled and the
                // highlighted column.
                rbAMONG.Checked = true;
            }
            else
            {
                rbEXTRA.Checked = true;
                AdaptToExtraColumns(udNBINTERMEDIATE.Value);
            }
        }

        /// <summary>
        /// Leaves exactly TMP0..TMP(value-1) in the grid: it keeps the existing ones, removes
        /// higher ones and inserts missing ones. A value of 0 removes all of them.
        /// </summary>
        private void AdaptToExtraColumns(decimal value)
        {
            // Delete all previous temporary column if any
            for (int c = dgMODEL.Columns.Count - 1; c >= 0; c--)
            {
                // The scan runs from last to first so RemoveAt does not shift columns still to be
                // checked. The text after "TMP" is the index, so going from 3 to 1 removes TMP2
                // and TMP1.
                if (dgMODEL.Columns[c].Name.StartsWith("TMP") && (decimal)Convert.ToInt32(dgMODEL.Columns[c].Name.Substring(3)) >= value)
                {
                    dgMODEL.Columns.RemoveAt(c);
                }
            }

            // Add new columns
            List<string> ColumNames = new List<string>();
            // The name snapshot stops a kept TMP column from being inserted twice.
            for (int i = 0; i < dgMODEL.Columns.Count; i++)
            {
                DataGridViewColumn col = dgMODEL.Columns[i];
                ColumNames.Add(col.Name);
            }

            for (int v = 0; (decimal)v < value; v++)
            {
                string nameCol = "TMP" + v;
                if (!ColumNames.Contains(nameCol))
                {
                    DataGridViewColumn tmpCol = new DataGridViewTextBoxColumn();
                    tmpCol.Name = "TMP" + v;
                    tmpCol.SortMode = DataGridViewColumnSortMode.NotSortable;
                    // Inserts after TYPELINE, DESCRIPTION and the VALUE columns: with nbValues 3
                    // and value 2, TMP0 goes to index 5 and TMP1 to index 6, which pushes COL1 to
                    // index 7.
                    dgMODEL.Columns.Insert((2 + nbValues + v).Value, tmpCol);
                }
            }
        }

        /// <summary>
        /// The designer gives this button DialogResult.OK, so the form closes after these saves.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Save Wizard info
            if (rbAMONG.Checked == true)
            {
                // Mode 1 stores the combo's key; with no selection it stores null.
                Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnMode, 1);
                Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnQdvCol, cmbAMONG.SelectedValue?.ToString());
            }
            if (rbEXTRA.Checked == true)
            {
                Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnMode, 2);
                // Stores 0 when the checkbox is unchecked, whatever the up-down shows.
                Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnExtraCol, cbNBINTERMEDIATE.Checked ? udNBINTERMEDIATE.Value : 0);
            }
        }

        /// <summary>
        /// Shared by both radio buttons, so it fires for the one losing its check and the one
        /// gaining it. The Checked tests act only for the newly checked one.
        /// </summary>
        private void rb_CheckedChanged(object sender, EventArgs e)
        {
            if (rbAMONG.Checked == true)
            {
                cmbAMONG.Enabled = true;

                udNBINTERMEDIATE.Enabled = false;
                cbNBINTERMEDIATE.Enabled = false;
                // AMONG mode uses no extra columns, so all TMP columns are removed.
                AdaptToExtraColumns(0);
                RefreshSelectedColumn();
            }
            if (rbEXTRA.Checked == true)
            {
                cmbAMONG.Enabled = false;

                udNBINTERMEDIATE.Enabled = true;
                cbNBINTERMEDIATE.Enabled = true;
                AdaptToExtraColumns(udNBINTERMEDIATE.Value);
                RefreshSelectedColumn();
            }
        }

        /// <summary>
        /// A non-zero value checks the checkbox, and its handler refreshes the highlighted column.
        /// </summary>
        private void udNBINTERMEDIATE_ValueChanged(object sender, EventArgs e)
        {
            if (udNBINTERMEDIATE.Value == 0)
            {
                cbNBINTERMEDIATE.Checked = false;
            }
            else
            {
                cbNBINTERMEDIATE.Checked = true;
            }
            AdaptToExtraColumns(udNBINTERMEDIATE.Value);
        }

        /// <summary>
        /// In AMONG mode it highlights the value column at the combo key's position; in EXTRA mode
        /// it highlights the last column.
        /// </summary>
        private void RefreshSelectedColumn()
        {
            try
            {
                if (rbAMONG.Checked == true)
                {
                    foreach (DataGridViewColumn col in dgMODEL.Columns)
                    {
                        col.Selected = false;
                    }

                    // A combo key second in qdvColumns selects VALUE#2. If that position is beyond
                    // nbValues, the name lookup returns null and the assignment throws, which is
                    // caught below.
                    for (int i = 0; i < qdvColumns.Count; i++)
                    {
                        if (qdvColumns.ElementAt(i).Key == cmbAMONG.SelectedValue.ToString())
                        {
                            dgMODEL.Columns[$"VALUE#{i + 1}"].Selected = true;
                            break;
                        }
                    }
                }
                if (rbEXTRA.Checked == true)
                {
                    foreach (DataGridViewColumn col in dgMODEL.Columns)
                    {
                        col.Selected = false;
                    }

                    // The last column is COL1, after any TMP columns.
                    dgMODEL.Columns[dgMODEL.Columns.Count - 1].Selected = true;
                }
            }
            catch (Exception err)
            {
                // Errors are logged and not rethrown, so the highlight keeps whatever state it
                // reached.
                log.Error("Error with the Final Column Wizard", err);
            }
        }

        private void cmbAMONG_SelectedIndexChanged(object sender, EventArgs e)
        {
            RefreshSelectedColumn();
        }

        private void cbNBINTERMEDIATE_CheckedChanged(object sender, EventArgs e)
        {
            if (cbNBINTERMEDIATE.Checked)
            {
                udNBINTERMEDIATE.Enabled = true;
            }
            else
            {
                // Zeroing fires udNBINTERMEDIATE_ValueChanged, which removes every TMP column.
                udNBINTERMEDIATE.Value = 0;
                udNBINTERMEDIATE.Enabled = false;
            }
            RefreshSelectedColumn();
        }
    }
}
