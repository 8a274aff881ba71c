using QDAPI;
using QDAPI.My.Resources;
using QdvM2O = LorsaTro.Ui.WorkbookView;
using MinutesField = QDAPI.ColumnDefiner;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;

namespace LorsaTro.Ui.Solver
{
    public class frmSolverForQuantities : Form
    {
        // This object contains the name of the fields as key and the new value of the fields as value
        public Dictionary<string, double> returnedFields;

        // It identifies the field that has been adjusted for propagation purpose
        public string theFieldSelectedForCompensation;
        public bool cancelled;

        // A list of fields to understand what are the cells whose value can be set
        private List<string> fieldsAllowedForAdjustment;

        // At which row we have to allow editing
        private int rowToEdit;

        private Dictionary<string, MinutesField> _ColsMinutes;

        // Indicates whether the form completed the resolution of the editable cells
        private bool formLoaded;

        // The formula of the cell being adjusted
        private string formulaOfActiveCell;
        private bool rangeChangedMeanwhile;
        private string theStringValueEntered;
        private string theFieldToAdjustAtGoalSeek;
        private string _CurrentColumnID;
        private bool _RowComesFromBase;

        // Coordinate of the active cell, used to position the form so that it seems a cell into the worksheet
        public int topOfActiveCell;

        private IContainer components;
        private QdvWorkbookView WorkbookView1;
        private Panel Panel1;
        private Label Label1;
        private System.Windows.Forms.Timer Timer1;

        public frmSolverForQuantities(Dictionary<string, MinutesField> ColsMinutes, Dictionary<string, object> FieldsEditableExisingInLayout, Dictionary<string, object> FieldsAdjustableExisingInLayout, string currentColumnID, string fieldToAdjust, double qEval, double qEvalWBS, double qWBS, double quantityOfParent, bool rowBelongsToASet, bool rowComesFromBase)
        {
            returnedFields = new Dictionary<string, double>();
            theFieldSelectedForCompensation = "";
            fieldsAllowedForAdjustment = new List<string>();
            rowToEdit = -1;
            formulaOfActiveCell = "";
            InitializeComponent();
            Label1.Text = Resources.Solver;
            _ColsMinutes = ColsMinutes;
            _CurrentColumnID = currentColumnID;
            _RowComesFromBase = rowComesFromBase;
            CultureInfo sysCulture = new CultureInfo(Thread.CurrentThread.CurrentCulture.Name);
            WorkbookView1.ActiveWorkbookSet.BackgroundCalculation = false;
            var bytearray = WorkbookView1.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8);
            WorkbookView1.ActiveWorkbookSet.Workbooks.Close();
            WorkbookView1.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(sysCulture);
            WorkbookView1.ActiveWorkbookSet.BackgroundCalculation = false;
            WorkbookView1.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1;
            var Wkb = WorkbookView1.ActiveWorkbookSet.Workbooks.OpenFromMemory(bytearray);
            WorkbookView1.ActiveWorkbook = Wkb;
            var worksheet = WorkbookView1.ActiveWorkbook.Worksheets[0];
            var vb = new QdvM2O.QdvWorkbookView.ViewBehavior();
            vb.OwnEdit = true;
            WorkbookView1.SetBehavior(vb);
            string Fmt_ROUND_QUANTITY_Value = null;
            string Fmt_ROUND_QUANTITYFORQEVAL_Value = null;
            var ixQEval = 0;
            var ixQEvalWBS = 0;
            for (var i = 1; i < worksheet.UsedRange.RowCount; i++)
            {
                if (worksheet.Cells[i, 1].Text.Trim() == "QEval")
                {
                    ixQEval = i;
                    worksheet.Cells[i, 4].Value = qEval;
                }
                else if (worksheet.Cells[i, 1].Text.Trim() == "QEval_WBS")
                {
                    ixQEvalWBS = i;
                    worksheet.Cells[i, 4].Value = qEvalWBS;
                }
                else if (worksheet.Cells[i, 1].Text.Trim() == "QWBS")
                    worksheet.Cells[i, 4].Value = qWBS;
                else if (worksheet.Cells[i, 1].Text.Trim() == "QUANTITY_OF_PARENT")
                {
                    if (rowBelongsToASet)
                        worksheet.Cells[i, 4].Value = quantityOfParent;
                    else
                        worksheet.Cells[i, 4].Value = 1;
                }
            }

            if (!rowBelongsToASet)
                worksheet.Cells[ixQEval, 4].Formula = "=E" + (ixQEvalWBS + 1);
            foreach (var element in FieldsAdjustableExisingInLayout)
            {
                for (var i = 1; i < worksheet.UsedRange.RowCount; i++)
                {
                    var fieldName = element.Key;
                    if (element.Key == "QuantityPerUnit") continue;
                    if (element.Key == "EVALUATED_QUANTITY")
                        fieldName = "FORMULA_FOR_QUANTITY";
                    if (worksheet.Cells[i, 1].Text.Trim() == fieldName)
                    {
                        if (fieldName == "ROUND_QUANTITY" || fieldName == "ROUND_QUANTITYFORQEVAL")
                        {
                            var fmt = (string)element.Value;
                            if (fieldName == "ROUND_QUANTITY")
                                Fmt_ROUND_QUANTITY_Value = fmt;
                            else
                                Fmt_ROUND_QUANTITYFORQEVAL_Value = fmt;
                            worksheet.Cells[i, 0].Value = "X";
                            if (fmt.StartsWith("Ceiling"))
                            {
                                var SteppingForCeiling = Convert.ToInt32(fmt.Replace("Ceiling", "").Trim());
                                worksheet.Cells[i, 4].Value = SteppingForCeiling;
                                var newFormula = worksheet.Cells[7, 4].Formula;
                                newFormula = newFormula.Replace("ROUNDDOWN(", "ROUNDUP(");
                                worksheet.Cells[7, 4].Formula = newFormula;
                            }
                            else if (fmt.StartsWith("Round"))
                            {
                                var SteppingForRound = Convert.ToInt32(fmt.Replace("Round", "").Trim());
                                worksheet.Cells[i, 4].Value = SteppingForRound;
                                var newFormula = worksheet.Cells[7, 4].Formula;
                                newFormula = newFormula.Replace("ROUNDDOWN(", "ROUND(");
                                worksheet.Cells[7, 4].Formula = newFormula;
                            }
                            else if (fmt.StartsWith("Floor"))
                            {
                                var SteppingForFloor = Convert.ToInt32(fmt.Replace("Floor", "").Trim());
                                worksheet.Cells[i, 4].Value = SteppingForFloor;
                            }
                        }
                        else
                        {
                            var thevalue = (double)element.Value;
                            if (fieldName == "QUANTITY_NUMBER" && (FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_1") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_2") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_3") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_4")))
                            {
                                continue;
                            }
                            else if (fieldName == "FORMULA_FOR_QUANTITY" && FieldsAdjustableExisingInLayout.ContainsKey("QUANTITY_NUMBER"))
                            {
                                thevalue /= (double)FieldsAdjustableExisingInLayout["QUANTITY_NUMBER"];
                            }

                            worksheet.Cells[i, 4].Value = thevalue;
                            worksheet.Cells[i, 4].Interior.ColorIndex = 6;
                            if (fieldName == "QUANTITY_PERCENTAGE" || fieldName == "QUANTITY_FACTOR")
                                worksheet.Cells[i, 0].Value = "X";
                        }

                        break;
                    }
                }
            }
            foreach (var element in FieldsAdjustableExisingInLayout)
            {
                if (element.Key == "ROUND_QUANTITY" || element.Key == "ROUND_QUANTITYFORQEVAL") continue;
                if (!_RowComesFromBase || element.Key != "THROUGHPUT_PACE")
                {
                    if (!(element.Key == "QUANTITY_NUMBER" && (FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_1") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_2") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_3") || FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_4"))))
                    {
                        if (element.Key != "QuantityPerUnit")
                            fieldsAllowedForAdjustment.Add(element.Key.ToUpper().Trim());
                    }
                }
            }
            if (fieldsAllowedForAdjustment.Count == 0)
            {
                cancelled = true;
                return;
            }

            var coll = new Dictionary<string, int>();
            for (var i = 1; i < worksheet.UsedRange.RowCount; i++)
            {
                var txt = worksheet.Cells[i, 1].Text.Trim();
                if (!string.IsNullOrEmpty(txt))
                    coll.Add(txt.ToUpper().Trim(), i);
            }

            var coll2 = new Dictionary<int, MinutesField>();
            var coll3 = new List<int>();
            foreach (var el in _ColsMinutes)
            {
                if (FieldsEditableExisingInLayout.ContainsKey(el.Key) || FieldsAdjustableExisingInLayout.ContainsKey(el.Key))
                {
                    if (el.Value.PositionOfField > 0 && el.Value.PositionOfField < 1000)
                    {
                        coll2.Add(el.Value.PositionOfField, el.Value);
                        coll3.Add(el.Value.PositionOfField);
                    }
                }
            }

            coll3.Sort();
            var wsh = WorkbookView1.ActiveWorkbook.Worksheets[1];
            var i1 = 0;
            double yOfForm = 0;
            var yTopOfSelectedCellFromFormAtSheet = -1;
            var yTopOfSelectedCellFromScreen = -1;
            foreach (var element in coll3)
            {
                var mf = coll2[element];
                wsh.Cells[i1, 0].Value = mf.ColumnId.ToUpper().Trim();
                wsh.Cells[i1, 1].Value = mf.ShownFieldNameLCur("", true);
                wsh.Cells[i1, 2].NumberFormat = clGlobalization.FormatNumberToGlobalByReplacing(mf.NumberFormat);
                if (coll.ContainsKey(mf.ColumnId.ToUpper().Trim()))
                {
                    if (mf.ColumnId.ToUpper().Trim() == "ROUND_QUANTITY")
                    {
                        wsh.Cells[i1, 2].Value = Fmt_ROUND_QUANTITY_Value;
                    }
                    else if (mf.ColumnId.ToUpper().Trim() == "ROUND_QUANTITYFORQEVAL")
                    {
                        wsh.Cells[i1, 2].Value = Fmt_ROUND_QUANTITYFORQEVAL_Value;
                    }
                    else
                    {
                        var ixRowInSheet0 = coll[mf.ColumnId.ToUpper().Trim()];
                        wsh.Cells[i1, 2].Formula = "=Sheet0!E" + (ixRowInSheet0 + 1);
                    }

                    if (fieldsAllowedForAdjustment.Contains(mf.ColumnId.ToUpper().Trim()))
                    {
                        wsh.Cells[i1, 2].Interior.Color = SpreadsheetGear.Colors.LightGreen;
                        if (yTopOfSelectedCellFromFormAtSheet == -1)
                            yTopOfSelectedCellFromFormAtSheet = i1;
                        if (mf.ColumnId.ToUpper().Trim() == fieldToAdjust.ToUpper().Trim())
                        {
                            yTopOfSelectedCellFromScreen = i1;
                            wsh.Cells[i1, 1].Interior.Color = SpreadsheetGear.Colors.GreenYellow;
                            theFieldToAdjustAtGoalSeek = mf.ColumnId.ToUpper().Trim();
                        }
                    }

                    if (FieldsEditableExisingInLayout.ContainsKey(mf.ColumnId.Trim()) && mf.ColumnId.Trim() == currentColumnID.Trim())
                    {
                        formulaOfActiveCell = wsh.Cells[i1, 2].Formula;
                        wsh.Cells[i1, 2].Interior.Color = SpreadsheetGear.Colors.Red;
                        wsh.Cells[i1, 2].Font.Color = SpreadsheetGear.Colors.White;
                        wsh.Cells[i1, 2].Font.Bold = true;
                        rowToEdit = i1;
                    }
                }

                yOfForm += wsh.Cells[i1, 0].EntireRow.Height;
                i1++;
            }

            if (rowToEdit == -1)
            {
                cancelled = true;
                return;
            }

            if (yTopOfSelectedCellFromScreen == -1)
            {
                yTopOfSelectedCellFromScreen = yTopOfSelectedCellFromFormAtSheet;
                wsh.Cells[yTopOfSelectedCellFromScreen, 1].Interior.Color = SpreadsheetGear.Colors.GreenYellow;
                theFieldToAdjustAtGoalSeek = wsh.Cells[yTopOfSelectedCellFromScreen, 0].Text.ToUpper().Trim();
            }

            var frmScale = WorkbookView1.CreateGraphics();
            var ScaleY = frmScale.DpiY / 72f;
            var ScaleX = frmScale.DpiX / 72f;
            wsh.Cells[0, 0].EntireColumn.Hidden = true;
            wsh.Cells[0, 1].ColumnWidth = 30d;
            wsh.Cells[0, 2].ColumnWidth = ColsMinutes[currentColumnID].Width;
            wsh.WindowInfo.DisplayHeadings = false;
            wsh.Workbook.WindowInfo.DisplayVerticalScrollBar = false;
            wsh.Workbook.WindowInfo.DisplayHorizontalScrollBar = false;
            wsh.Workbook.WindowInfo.DisplayWorkbookTabs = false;
            WorkbookView1.ActiveWorksheet = wsh;
            WorkbookView1.Dock = DockStyle.None;
            WorkbookView1.Top = Panel1.Height + 1;
            WorkbookView1.Left = 0;
            yOfForm *= ScaleY;
            WorkbookView1.Height = (int)yOfForm + 2 + 2;
            var xOfForm = (wsh.Cells[0, 1].EntireColumn.Width + wsh.Cells[0, 2].EntireColumn.Width) * ScaleX;
            WorkbookView1.Width = (int)xOfForm + 2 + 2;
            wsh.Cells.Locked = true;
            wsh.Cells[rowToEdit, 2].Locked = false;

            WorkbookView1.RangeSelection = wsh.Cells[rowToEdit, 2];
            WorkbookView1.AllowChartExplorer = false;
            WorkbookView1.AllowRangeExplorer = false;
            WorkbookView1.AllowShapeExplorer = false;
            WorkbookView1.AllowWorkbookDesigner = false;
            WorkbookView1.AllowWorkbookExplorer = false;
            WorkbookView1.AllowEditCommands = false;
            WorkbookView1.DisplayReference = "Sheet1!B1:C" + wsh.UsedRange.RowCount;
            wsh.Protect("", true, true, true, false, false, false, false, false, false, false, false, false, false, false, false);
            FormBorderStyle = FormBorderStyle.None;
            Height = WorkbookView1.Height + 2 + Panel1.Height + 2;
            Width = WorkbookView1.Width + 2;
            Label1.BorderStyle = BorderStyle.FixedSingle;
            var toLeft = WorkbookView1.PointToScreen(WorkbookView1.Location).X;
            var toTop = WorkbookView1.PointToScreen(WorkbookView1.Location).Y;
            var left = 0;
            var width = 0;
            var top = 0;
            var height = 0;

            WorkbookView1.GetCoordinatesOfActivecell(ref left, ref width, ref top, ref height, null);
            topOfActiveCell = height;
            formLoaded = true;
        }

        private void workbookView1_RangeSelectionChanged(object sender, SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs e)
        {
            if (formLoaded == false)
                return;
            rangeChangedMeanwhile = true;
            WorkbookView1.CancelEdit();
            WorkbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Formula = formulaOfActiveCell;
            var ixRow = WorkbookView1.RangeSelection.Row;
            if (fieldsAllowedForAdjustment.Contains(WorkbookView1.ActiveWorksheet.Cells[ixRow, 0].Text.ToUpper().Trim()))
            {
                WorkbookView1.ActiveWorksheet.Unprotect("");
                WorkbookView1.ActiveWorksheet.Range[0, 0, WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1, 1].Interior.Color = WorkbookView1.ActiveWorksheet.Range[200, 0].Interior.Color;
                WorkbookView1.ActiveWorksheet.Cells[ixRow, 1].Interior.Color = SpreadsheetGear.Colors.GreenYellow;
                theFieldToAdjustAtGoalSeek = WorkbookView1.ActiveWorksheet.Cells[ixRow, 0].Text.ToUpper().Trim();
                WorkbookView1.ActiveWorksheet.Protect("", true, true, true, false, false, false, false, false, false, false, false, false, false, false, false);
            }

            WorkbookView1.RangeSelection = WorkbookView1.ActiveWorksheet.Cells[rowToEdit, 2];
        }

        private void workbookView1_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                cancelled = true;
                Dispose();
            }
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
            Timer1.Enabled = false;
            if (!rangeChangedMeanwhile)
            {
                var stringValueEntered = theStringValueEntered;
                double doubleValueEntered = 0;
                var err = false;
                try
                {
                    doubleValueEntered = Convert.ToDouble(stringValueEntered);
                }
                catch (Exception)
                {
                    err = true;
                }

                WorkbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Formula = formulaOfActiveCell;
                if (err)
                {
                    MessageBox.Show(string.Format(Resources.InputInvalid, stringValueEntered), Resources.WrongValue, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }

                var ValToReach = doubleValueEntered;
                SpreadsheetGear.IRange TargetField = null;
                SpreadsheetGear.IRange SourceField = null;
                var ixRowTarget = -1;
                var nameOfTarget = theFieldToAdjustAtGoalSeek;
                if (nameOfTarget == "EVALUATED_QUANTITY")
                    nameOfTarget = "FORMULA_FOR_QUANTITY";
                for (var i = 1; i < WorkbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; i++)
                {
                    if (WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 1].Text.ToUpper().Trim() == nameOfTarget)
                    {
                        TargetField = WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 4];
                        ixRowTarget = i;
                        break;
                    }
                }

                for (var i = 1; i < WorkbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; i++)
                {
                    if (WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 1].Text.ToUpper().Trim() == _CurrentColumnID.ToUpper().Trim())
                    {
                        SourceField = WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 4];
                        break;
                    }
                }

                var _throughputPaceHasBeenEdited = false;
                if (nameOfTarget == "LOCAL_THROUGHPUT")
                {
                    WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[5, 4].Formula = "=LOCAL_THROUGHPUT";
                }
                else if (nameOfTarget == "THROUGHPUT_PACE")
                {
                    for (var i = 1; i < WorkbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; i++)
                    {
                        if (WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 1].Text.ToUpper().Trim() == "LOCAL_THROUGHPUT".ToUpper().Trim())
                        {
                            if ((double)WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 4].Value == 1d)
                            {
                                break;
                            }
                            else
                            {
                                WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[i, 4].Value = 1;
                                _throughputPaceHasBeenEdited = true;
                                break;
                            }
                        }
                    }
                }

                var result = SourceField.GoalSeek(ValToReach, TargetField);
                if (!result)
                {
                    MessageBox.Show(string.Format(Resources.SolverCannotResolve, stringValueEntered, "\r\n"), Resources.SolverCannotReach, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    cancelled = true;
                }
                else
                {
                    var valTarget = (double)WorkbookView1.ActiveWorkbook.Worksheets[0].Cells[ixRowTarget, 4].Value;
                    returnedFields.Add(theFieldToAdjustAtGoalSeek, valTarget);
                    if (_throughputPaceHasBeenEdited)
                        returnedFields.Add("LOCAL_THROUGHPUT", 1);
                    theFieldSelectedForCompensation = theFieldToAdjustAtGoalSeek;
                    cancelled = false;
                }

                Close();
            }
        }

        private void workbookView1_MyEndEdit(QdvM2O.QdvWorkbookView sender, QdvM2O.QdvWorkbookView.QdvWbkViewEventArgs e)
        {
            if (WorkbookView1.RangeSelection.Address == WorkbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Address)
            {
                theStringValueEntered = e.Entry.Trim();
                rangeChangedMeanwhile = false;
                Timer1.Enabled = true;
            }
        }

        private bool KeysDecimal;

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Decimal)
            {
                if (QDAPI.Common.DecimalSeparator == ',')
                {
                    var newKeyDown = new KeyEventArgs(Keys.Oemcomma);
                    KeysDecimal = true;
                    base.OnKeyDown(newKeyDown);
                    return;
                }
            }

            KeysDecimal = false;
            base.OnKeyDown(e);
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Decimal && KeysDecimal)
            {
                var newKeyDown = new KeyEventArgs(Keys.Oemcomma);
                base.OnKeyUp(newKeyDown);
                return;
            }

            base.OnKeyUp(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (e.KeyChar == '.' && KeysDecimal)
                e.KeyChar = ',';
            base.OnKeyPress(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmSolverForQuantities));
            WorkbookView1 = new QdvWorkbookView();
            Panel1 = new Panel();
            Label1 = new Label();
            Timer1 = new System.Windows.Forms.Timer(components);
            Panel1.SuspendLayout();
            SuspendLayout();
            // 
            // WorkbookView1
            // 
            WorkbookView1.Dock = DockStyle.Fill;
            WorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue;
            WorkbookView1.FormulaBar = null;
            WorkbookView1.Location = new Point(0, 21);
            WorkbookView1.Name = "workbookView1";
            WorkbookView1.Size = new Size(901, 720);
            WorkbookView1.TabIndex = 0;
            WorkbookView1.WorkbookSetState = resources.GetString("workbookView1.WorkbookSetState");
            WorkbookView1.MyEndEdit += new QdvWorkbookView.MyEndEditEventHandler(workbookView1_MyEndEdit);
            WorkbookView1.RangeSelectionChanged += new SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventHandler(workbookView1_RangeSelectionChanged);
            WorkbookView1.KeyDown += new KeyEventHandler(workbookView1_KeyDown);
            // 
            // Panel1
            // 
            Panel1.Controls.Add(Label1);
            Panel1.Dock = DockStyle.Top;
            Panel1.Location = new Point(0, 0);
            Panel1.Name = "panel1";
            Panel1.Size = new Size(901, 21);
            Panel1.TabIndex = 1;
            // 
            // Label1
            // 
            Label1.Dock = DockStyle.Fill;
            Label1.Location = new Point(0, 0);
            Label1.Name = "label1";
            Label1.Size = new Size(901, 21);
            Label1.TabIndex = 0;
            Label1.Text = "Solver";
            Label1.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // Timer1
            // 
            Timer1.Tick += new EventHandler(timer1_Tick);
            // 
            // frmSolverForQuantities
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(901, 741);
            Controls.Add(WorkbookView1);
            Controls.Add(Panel1);
            KeyPreview = true;
            Name = "frmSolverForQuantities";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Form1";
            Panel1.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
