/*
 * Turns the right-clicked column on the CUSTOMER_MAPPING sheet into the final column of the
 * customer mapping and checks whether a resulting MAPPING# sheet can be used. FinalColumn reads
 * the stored starting cell, inserts a top row when that cell sits on row 1, and moves the stored
 * target origins down with it. It then records the final range, formats the new column and writes
 * R1C1 formulas into each result sheet that point back to it. recursivecomputation spreads a
 * target value over cells chosen by a comparison and recurses into SUMIF and AVERAGEIF formulas.
 * SwitchPercentAndValue_Check reports failure through a ReturnValue instead of a message box.
 */
using InterfaceQDV;
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using static ZenreNex.Global;
using sw = SpreadsheetGear;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        /// <summary>
        /// Works on the range and sheet the add-in kept from the last right-click, so that context
        /// must be set first. When the mapping origin ends up on row 2, it writes the header,
        /// styles and back-reference formulas; otherwise it only updates the stored final position.
        /// </summary>
        public static void FinalColumn()
        {
            string formula = null;
            int start;
            int end;
            int row;
            Microsoft.Office.Interop.Excel.Range range = null;
            Range range2 = null;

            Microsoft.Office.Interop.Excel.Range selection = Globals.ThisAddIn.RightClicRange;
            Worksheet worksheet = Globals.ThisAddIn.RightClicSheet;
            // A selection spanning more than one column leaves silently, with no message.
            if (selection.Columns.Count != 1)
            {
                return;
            }
            if (worksheet.Name != "CUSTOMER_MAPPING")
            {
                MessageCritical(Properties.Resources.ErrorMustBeInCustomerMappingSheet);
                return;
            }
            string oCellName = ParameterGetAsString(QDVXLS_ParamCustomerStartingPosition);
            if (string.IsNullOrEmpty(oCellName))
            {
                MessageCritical(Properties.Resources.ErrorMustGenerateCustomerMapping);
                return;
            }
            // If the stored text is not a valid address, worksheet.Range throws and the user is
            // told to generate the mapping again.
            try
            {
                range = worksheet.Range[oCellName];
            }
            catch
            {
                if (range != null)
                {
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(range);
                }
                MessageCritical(Properties.Resources.ErrorMustGenerateCustomerMapping);
                return;
            }
            // The sheet must be unprotected before rows are inserted and styles or lock flags are
            // changed below.
            goExcelCommonFeatures.ProtectSheet(worksheet, false, false);
            // A mapping starting on row 1 has no room for a header. After a row is inserted, range
            // still points to the same cells, so its address now reads one row lower and is stored
            // again.
            if (range.Row == 1)
            {
                range2 = worksheet.Rows[1];
                range2.Insert();
                oCellName = worksheet.Name + "!" + range.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1];
                ParameterSet(QDVXLS_ParamCustomerStartingPosition, oCellName);
                var newTargetOrigin = new Dictionary<string, TargetOrigin>();
                // Every target origin is moved down one row, for example rows 3 to 10 become rows
                // 4 to 11.
                foreach (KeyValuePair<string, TargetOrigin> entryTargetOrigin in Global.TargetOrigins)
                {
                    TargetOrigin newEntry = entryTargetOrigin.Value;
                    range2 = worksheet.Range[newEntry.TargetAddress];
                    range2 = ExcelFeatures.GetRange(worksheet, range2.Row + 1, range2.Column, ExcelFeatures.LastRow(range2) + 1, ExcelFeatures.LastColumn(range2));
                    newEntry.TargetAddress = range2.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1];
                    newTargetOrigin[entryTargetOrigin.Key] = newEntry;
                }
                // Global.TargetOrigins is rebuilt from the same JSON string that is saved, so the
                // data in memory matches the stored parameter.
                string newJsonString = JSONTools.ToJSONString(newTargetOrigin);
                Global.TargetOrigins = JSONTools.FromJSONString<Dictionary<string, TargetOrigin>>(newJsonString);
                ParameterSet(QDVXLS_ParamCustomerOrigins, newJsonString, -1);
            }

            // The tuple is (first row, first column, last row, last column), so "row" actually
            // holds the origin's last column number.
            var (first, _, last, last2) = ExcelFeatures.GetCornersOfRange(range);
            start = first;
            end = last;
            row = last2;
            // Example: an origin whose last column is 5, with 4 values, gives 5 + 4 - 1 = 8. The
            // final range then runs from column 9 to the selected column, over the origin's rows.
            row += Convert.ToInt32(ParameterGet(QDVXLS_ParamQDVNbValues, 0)) - 1;
            range2 = ExcelFeatures.GetRange(worksheet, start, row + 1, end, selection.Column);
            ParameterSet(QDVXLS_ParamCustomerFinalPosition, worksheet.Name + "!" + range2.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1]);
            // The setup below runs only when the origin is on row 2, which includes the case after
            // the row insert above.
            if (range.Row != 2)
            {
                return;
            }
            range2 = ExcelFeatures.GetRange(worksheet, 1, selection.Column, 1, selection.Column);
            range2.Value2 = Properties.Resources.HeaderFinalColumn;
            // The whole header row, from column 1 to the selected column, gets the common style
            // and is locked.
            range2 = ExcelFeatures.GetRange(worksheet, 1, 1, 1, selection.Column);
            range2.Style = "QDVTargetCommon0";
            range2.Locked = true;
            // Each row copies the style of its last value column (column "row") onto the cells
            // from the next column up to the selection, and unlocks them for input.
            for (int i = start; i <= end; i++)
            {
                range2 = worksheet.Cells[i, row];
                object style = range2.Style;
                range2 = ExcelFeatures.GetRange(worksheet, i, row + 1, i, selection.Column);
                range2.Style = style;
                range2.Locked = false;
            }
            // Entries with no address or sheet name, or whose sheet is not in the active workbook
            // (SheetExists gives -1), are skipped.
            foreach (KeyValuePair<string, TargetOrigin> entryTargetOrigin in Global.TargetOrigins)
            {
                TargetOrigin newEntry = entryTargetOrigin.Value;
                if (string.IsNullOrEmpty(newEntry.TargetAddress) || string.IsNullOrEmpty(newEntry.WorksheetName))
                {
                    continue;
                }
                int ws = ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, newEntry.WorksheetName, false);
                if (ws == -1)
                {
                    continue;
                }
                Worksheet shResult = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[ws];
                range2 = shResult.Range[newEntry.TargetAddress];
                int firstRow = range2.Row;
                int lastRow = ExcelFeatures.LastRow(range2);
                for (int i = newEntry.StartRow; i <= newEntry.LastRow; i++)
                {
                    // Maps result row i to a row on the mapping sheet. For example, StartRow 5 and
                    // a target starting at row 3 make i = 5 refer to row 4.
                    int rowReference = i - newEntry.StartRow + firstRow + 1;
                    int colReference = selection.Column;
                    // The R1C1 reference is absolute, so it names the mapping cell directly,
                    // whatever cell receives the formula.
                    formula = $"={worksheet.Name}!R{rowReference}C{colReference}";
                    ExcelFeatures.SetFormulaR1C1(shResult, i, newEntry.ColPosValue, formula);
                }
            }
            // Marks the selected column over the origin's rows as editable and frames it with a
            // double border.
            range2 = ExcelFeatures.GetRange(worksheet, start, selection.Column, end, selection.Column);
            range2.Locked = false;
            range2.BorderAround(XlLineStyle.xlDouble, XlBorderWeight.xlThin, XlColorIndex.xlColorIndexAutomatic);
        }
        /// <summary>
        /// Scans the comparator range for cells whose displayed text equals comparer. It then acts
        /// on the cell at the same offset in the region range: blank or constant cells receive the
        /// value, SUMIF/AVERAGEIF cells are followed recursively, and other formulas are left
        /// unchanged.
        /// </summary>
        private static void recursivecomputation(ref Worksheet sh, string operation, string comparator, string comparer, string region, double targetValue)
        {
            Microsoft.Office.Interop.Excel.Range rangeComparator = sh.Range[comparator], rangeCompared, rangeCell;
            var (firstRowComparator, firstColComparator, lastRowComparator, lastColComparator) = ExcelFeatures.GetCornersOfRange(rangeComparator);
            var (firstRowRegion, firstColRegion, _, _) = ExcelFeatures.GetCornersOfRange((Range)sh.Range[region]);
            var ilistTarget = new List<Microsoft.Office.Interop.Excel.Range>();
            var ilistNested = new List<string[]>();
            for (int i = firstRowComparator; i <= lastRowComparator; i++)
            {
                for (int j = firstColComparator; j <= lastColComparator; j++)
                {
                    rangeCompared = sh.Cells[i, j];
                    // Compares the cell's displayed Text, not its underlying value, so the number
                    // format affects the match.
                    if ((string)rangeCompared.Text != comparer)
                    {
                        continue;
                    }
                    // Example: a match at row 7, column 4 in a comparator starting at (5, 2), with
                    // a region starting at (10, 8), selects cell (12, 10).
                    rangeCell = sh.Cells[firstRowRegion + i - firstRowComparator, firstColRegion + j - firstColComparator];
                    string formula = rangeCell.Formula;
                    // The formula's first argument becomes the next comparator, the second the
                    // next comparer, and the range up to the closing parenthesis the next region.
                    if (formula.StartsWith("=SUMIF(") || formula.StartsWith("=AVERAGEIF("))
                    {
                        string operationType = formula.StartsWith("=SUMIF") ? "SUMIF" : "AVERAGEIF";
                        string subs = clStringEx.Extract(formula, 1, "(");
                        string rowStr = clStringEx.Extract(clStringEx.Extract(subs, 2, ","), 0, ")");
                        string colStr1 = clStringEx.Extract(subs, 0, ",");
                        string colStr2 = clStringEx.Extract(subs, 1, ",");
                        // Only criteria written as plain digits are followed, and other
                        // SUMIF/AVERAGEIF cells are skipped.
                        if (!clStringEx.IsAllDigits(colStr2))
                            continue;
                        ilistNested.Add(new[] { operationType, colStr1, colStr2, rowStr });
                        continue;
                    }
                    if (!string.IsNullOrWhiteSpace(formula) && rangeCell.HasFormula)
                        continue;
                    ilistTarget.Add(rangeCell);
                }
            }
            for (int i = 0; i < ilistTarget.Count; i++)
            {
                rangeCell = ilistTarget[i];
                int rowCell = rangeCell.Row;
                int colCell = rangeCell.Column;
                // Under SUMIF the value is split equally among all direct targets and nested
                // formulas. For example, 90 over 2 cells and 1 nested formula gives 30 each. Any
                // other operation gives each target the full value.
                rangeCell.Value2 = (operation == "SUMIF") ? targetValue / (ilistTarget.Count + ilistNested.Count) : targetValue;
            }
            foreach (string[] nested in ilistNested)
            {
                // Each nested formula receives the same share as a direct cell and spreads it
                // under its own operation.
                recursivecomputation(ref sh, nested[0], nested[1], nested[2], nested[3], (operation == "SUMIF") ? targetValue / (ilistTarget.Count + ilistNested.Count) : targetValue);
            }
        }
        /// <summary>
        /// Accepts only a sheet named MAPPING#n whose mapping n - 1 has both a customer position
        /// and a customer input range stored. Otherwise it returns ResultOK false with a critical
        /// message.
        /// </summary>
        public static ReturnValue SwitchPercentAndValue_Check(Worksheet sh)
        {
            var retValue = new ReturnValue { ResultOK = true };
            string worksheetName = sh.Name;
            if (!worksheetName.StartsWith("MAPPING#"))
            {
                retValue.ResultOK = false;
                retValue.Message = Properties.Resources.ErrorMustSelectResultingMapping;
                retValue.MessageType = MessageType.Critical;
                return retValue;
            }
            int indexMapping = -1;
            // The text after "MAPPING#" must be numeric or the sheet is rejected; n is 1-based and the
            // parameter index is n - 1, so zero or negative values are rejected.
            if (int.TryParse(clStringEx.Extract(worksheetName, 1, "MAPPING#"), out int mappingIndex) && mappingIndex > 0) indexMapping = mappingIndex - 1;
            else
            {
                retValue.ResultOK = false;
                retValue.Message = Properties.Resources.ErrorMustSelectResultingMapping;
                retValue.MessageType = MessageType.Critical;
                return retValue;
            }
            // The customer position must be non-empty, and the input range below must also contain
            // more than whitespace.
            if (string.IsNullOrEmpty(ParameterGetAsString(QDVXLS_ParamQDVC2CustomerPosition, "", indexMapping)))
            {
                retValue.ResultOK = false;
                retValue.Message = Properties.Resources.ErrorMustGenerateMapping;
                retValue.MessageType = MessageType.Critical;
                return retValue;
            }
            if (string.IsNullOrWhiteSpace(ParameterGetAsString(QDVXLS_ParamQDVC2CustomerInputRange, "", indexMapping)))
            {
                retValue.ResultOK = false;
                retValue.Message = Properties.Resources.ErrorMustGenerateMapping;
                retValue.MessageType = MessageType.Critical;
                return retValue;
            }
            return retValue;
        }
    }
}
