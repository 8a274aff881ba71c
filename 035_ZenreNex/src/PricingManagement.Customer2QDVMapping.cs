/*
 * Builds a mapping worksheet in the active Excel workbook that spreads QDV source rows over the
 * customer rows marked "X", working through COM interop. The given sheet is cleared and renamed.
 * Marked customer rows are listed down columns A to D from row 8, and the QDV source rows are laid
 * across the top from column F. The sheet gets a value grid, hidden link formulas 5000 columns to
 * the right, total and check formulas, styles, number formats and optional conditional formatting.
 * The sheet is then protected and back-link formulas are written into the customer sheet. Workbook
 * parameters stored per mappingOffset supply the positions and record the sheet name, mode and
 * input range.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Microsoft.Office.Interop.Excel;
using Ixdaza;
using Excel = Microsoft.Office.Interop.Excel;

#pragma warning disable IDE0059 // Remove unnecessary value assignment

namespace ZenreNex
{
    /// <summary>
    /// Methods for pricing tool
    /// </summary>
    public static partial class PricingManagement
    {

        #region Pricing
        /// <summary>
        /// Generates pricing data input sheet for Customer 2 QDV
        /// </summary>
        /// <param name="sh"></param>
        /// <param name="mappingOffset"></param>
        /// <returns></returns>
        public static ReturnValue GenerateCustomer2QDVMapping(Excel.Worksheet sh, int mappingOffset)
        {
            // ResultOK starts true and is set true again at the end; no path in this method
            // reports failure through it.
            ReturnValue ret = new ReturnValue { ResultOK = true };

            const string compAdd = "MAPPING#";
            Excel.Worksheet shSource, shCustomer;
            Excel.Range rgTmp, rg, rgTopLevel, rgCustomer, rgSource, rgFormulas, rgValues, rgLink, rgTarget, rgAllFormulas;
            int rowStartM, colStartM, rowEndM, colEndM;
            int rowStartMV, colStartMV, colEndMV;
            Dictionary<int, int> colWithTotal, rowWithTotal;
            List<int> colsWithTotal, rowsWithTotal;

            // Mode "P" (the default) treats grid entries as shares of each QDV value; any other
            // mode treats them as direct amounts.
            string mode = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPV, "P", mappingOffset);

            string customerAddress = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            string txtCustomer = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
            string formula;

            #region Range preparation

            // Both parameters are "Sheet!Address" strings, so the text before '!' is the sheet
            // name and the full string is passed to get_Range.
            string sourceSheetName = customerAddress.Split('!')[0];
            string targetSheetName = txtCustomer.Split('!')[0];

            // mappingOffset is zero-based, so offset 0 produces the sheet name "MAPPING#1".
            sh.Name = $"{compAdd}{mappingOffset+1}";

            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPosition, $"{sh.Name}!$A$1", mappingOffset);
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerSheetName, sh.Name, mappingOffset);
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerMode, "CUSTOMER2QDV", mappingOffset);

            shSource = Global.goExcelActiveWorkbook.GetWorksheet(sourceSheetName);
            shCustomer = Global.goExcelActiveWorkbook.GetWorksheet(targetSheetName);

            rgFormulas = null;
            // rgSource and rgCustomer refer to the same customer starting range; both are released
            // at the end.
            rgCustomer = rgSource = shCustomer.get_Range(txtCustomer);

            // Position parameters are column offsets measured from the start column of their
            // range.
            var customerPosLevel = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosLevel));
            var customerPosItem = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosItem));
            var customerPosDescription = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosDescription));
            var qdvPosLevel = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosLevel));
            var qdvPosItem = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosItem));
            var qdvPosDescription = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosDescription));
            var qdvPosValue = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosValue));
            var qdvPosValueOption = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosValueOption));

            // Deleting columns A:IV and rows 1:9999 empties the mapping sheet before it is
            // rebuilt.
            rgTmp = sh.get_Range("A1:IV1");
            rgTmp.EntireColumn.Delete(Type.Missing);
            rgTmp = sh.get_Range("A1:A9999");
            rgTmp.EntireRow.Delete(Type.Missing);

            List<int> listRowToKeep = new List<int>();

            colStartM = rgSource.Column;
            rowStartM = rgSource.Row;
            rowEndM = rgSource.LastRow();

            // The first column of the customer range holds the selection flag read by the loop
            // below.
            object[,] values = shCustomer.GetRange(rowStartM, colStartM, rowEndM, colStartM).Value;
            

            for (int row = rowStartM; row <= rowEndM; row++)
            {
                try
                {
                    // Only rows whose flag is exactly "X" are kept. An empty cell throws on
                    // ToString, and the catch skips that row.
                    if (values[row - rowStartM + 1, 1].ToString() == "X") listRowToKeep.Add(row);
                }
                catch
                {
                    //
                }
            }

            var nRows = listRowToKeep.Count;
            
            // Mapping rows start at sheet row 8. Rows 1 to 6 hold the transposed source headers
            // and row 7 holds the checks. For example, marked rows 12, 15 and 20 become rows 8, 9
            // and 10, so endRow is 10.
            var startRow = 8;
            var endRow = startRow + nRows - 1;
            var activeCELL = startRow;

            // At least one row must be marked, because Min and Max throw on an empty list.
            var minRow = listRowToKeep.Min();
            var maxRow = listRowToKeep.Max();
            // The widest customer position decides how many columns to the right of the flag
            // column are read in one call.
            var cornerCol = Math.Max(customerPosLevel, Math.Max(customerPosItem, customerPosDescription));
            
            object[,] customerValues = shCustomer.GetRange(minRow, colStartM + 1, maxRow, colStartM + cornerCol + 1).Value;
            
            // The grid spans maxRow - minRow + 1 rows, but only the first nRows are filled. The
            // rows beyond them keep what was read back from the cleared sheet.
            object[,] valuesSheet = sh.GetRange(startRow, 1, maxRow - minRow + startRow, 4).FormulaR1C1;

            #region VBA Legacy

            foreach (int rowM in listRowToKeep)
            {
                var rowCustomerValues = customerValues[rowM - minRow + 1, 1].ToString();
                // Column A holds the customer key as a quoted string formula. Later it is hidden
                // and used to find the row again in the customer sheet.
                valuesSheet[activeCELL - startRow + 1, 1] = "=\"" + rowCustomerValues + "\"";

                var cCELL = colStartM + customerPosLevel;
                // Columns B, C and D link by R1C1 reference to the level, item and description
                // cells of the same customer row.
                valuesSheet[activeCELL - startRow + 1, 2] = $"='{txtCustomer.Split('!')[0]}'!R{rowM}C{cCELL}";

                var depth = 0;
                try
                {
                    // If the depth cell is empty or not numeric, depth stays 0, and the row gets
                    // the style "QDVTargetCommon0".
                    depth = Convert.ToInt32(customerValues[rowM - minRow + 1, customerPosLevel - colStartM + 1]);
                }
                catch
                {
                }

                cCELL = colStartM + customerPosItem;
                valuesSheet[activeCELL - startRow + 1, 3] = $"='{txtCustomer.Split('!')[0]}'!R{rowM}C{cCELL}";

                cCELL = colStartM + customerPosDescription;
                valuesSheet[activeCELL - startRow + 1, 4] = $"='{txtCustomer.Split('!')[0]}'!R{rowM}C{cCELL}";

                rgTmp = sh.GetRange(activeCELL, 2, activeCELL, 5);
                // Columns B to E of the row take a target style chosen by depth.
                rgTmp.Style = "QDVTargetCommon" + depth;

                activeCELL += 1;
            }

            // The whole grid is written back in one call instead of cell by cell.
            sh.GetRange(startRow, 1, maxRow - minRow + startRow, 4).FormulaR1C1 = valuesSheet;
            #endregion

            // Despite its name, startRowFromSource is used as a column index: the source rows
            // become columns starting at column 6 (F).
            var startRowFromSource = 6;
            var startRowQDV = 1;

            rgTopLevel = shSource.get_Range(customerAddress);
            var (customerRow, customerColumn, customerLastRow, customerLastColumn)
                = rgTopLevel.GetCornersOfRange();

            var valueColumnRowOffset = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVRowOffset));
            // The first valueColumnRowOffset rows of the QDV import range are skipped.
            // rowEndMappingH counts the rows left, and each one becomes a mapping column.
            rgTopLevel = shSource.GetRange(customerRow + valueColumnRowOffset, customerColumn, customerLastRow, customerLastColumn);
            var rowEndMappingH = customerLastRow - customerRow - valueColumnRowOffset + 1;
            
            var endRowFromSource = startRowFromSource + rowEndMappingH - 1;

            var configOffsetColumn = 0;
            // Each source field is copied from one source column into one row of the mapping
            // sheet. Row 1 holds the key column, row 2 the description, row 3 the item, row 4 the
            // level, row 5 the value and row 6 the value option.
            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + configOffsetColumn);
            
            rgTarget = sh.GetRange(1, startRowFromSource, 1, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);

            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + qdvPosDescription);

            rgTarget = sh.GetRange(2, startRowFromSource, 2, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);
             
            // The description headers are rotated by -45 degrees and get black vertical borders so
            // that long texts fit above narrow columns.
            rgTarget.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
            rgTarget.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
            rgTarget.Orientation = -45;
            Color myColor = Color.Black;
            rgTarget.Borders[Excel.XlBordersIndex.xlEdgeRight].Color = myColor;
            rgTarget.Borders[Excel.XlBordersIndex.xlEdgeLeft].Color = myColor;
            rgTarget.Borders[Excel.XlBordersIndex.xlInsideVertical].Color = myColor;

            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + qdvPosItem);
            
            rgTarget = sh.GetRange(3, startRowFromSource, 3, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);

            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + qdvPosLevel);

            rgTarget = sh.GetRange(4, startRowFromSource, 4, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);

            // Each mapping uses its own pair of source columns, so value and option move right by
            // two per mappingOffset.
            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + qdvPosValue + 2 * mappingOffset);

            rgTarget = sh.GetRange(5, startRowFromSource, 5, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);

            rowStartMV = rgTarget.Row;
            colStartMV = rgTarget.Column;
            colEndMV = rgTarget.LastColumn();
            rgTmp = shSource.Cells[rgTmp.Row, rgTmp.Column];
            // The number format of the first source value cell is reused for amounts on the
            // mapping sheet and the customer sheet.
            string targetNFormat = rgTmp.NumberFormat;
            rgTmp = rgTopLevel.RangeToSingleColumnRange(customerColumn - 1 + qdvPosValueOption + 2 * mappingOffset);

            rgTarget = sh.GetRange(6, startRowFromSource, 6, endRowFromSource);
            rgTmp.CopyRangeWithTranslation(rgTarget);
            
            // The range starts at row 4 (the level row), so the helper can find the total columns
            // from the header levels.
            rg = sh.GetRange(startRow - 4, startRowFromSource, endRow, endRowFromSource);

            colsWithTotal = Global.goExcelCommonFeatures.GetColumnsWithTotal(rg, 0);
            colWithTotal = new Dictionary<int, int>();
            // Each total column is mapped to its level, read from row 4. A blank level counts as
            // 0.
            foreach (int colM in colsWithTotal)
                colWithTotal.Add(colM, Convert.ToInt32(sh.GetValue(startRowQDV + 3, colM) ?? 0));

            // Need to extract row with total
            rg = sh.GetRange(startRow, 2, endRow, 2);
            // Total rows are found from the level column B of the mapping rows.
            rowsWithTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rg, 0);

            rowWithTotal = new Dictionary<int, int>();
            foreach (int row in rowsWithTotal)
                rowWithTotal.Add(row, Convert.ToInt32(sh.GetValue(row, customerColumn + qdvPosLevel) ?? 0));

            rgValues = sh.GetRange(startRow, startRowFromSource, endRow, endRowFromSource);
            // The editable value grid (rows 8 to endRow, columns F onward) is reset to 0.
            rgValues.set_Value(Type.Missing, 0);

            // These variables are reused here to describe column E from row 7 to endRow, which is
            // formatted later.
            rowStartM = startRow - 1;
            rowEndM = endRow;
            colStartM = 5;

            // The link block sits 5000 columns to the right of the value grid and mirrors it cell
            // for cell. It is hidden after it is filled.
            var numberOfRows = 5000;
            rgLink = sh.GetRange(startRow, startRowFromSource + numberOfRows, endRow, endRowFromSource + numberOfRows);

            valuesSheet = rgLink.FormulaR1C1;
            object[,] customerValLink = sh.GetRange(startRow, 5, endRow, 5).FormulaR1C1;
            object[,] customerValues2 = sh.GetRange(6, startRowFromSource, 6, endRowFromSource).Value;

            for (int row = startRow; row <= endRow; row++)
            {
                if (!rowsWithTotal.Contains(row))
                {
                    for (int col = startRowFromSource; col <= endRowFromSource; col++)
                    {
                        var p = customerValues2[1, col - startRowFromSource + 1]?.ToString();
                        // No link formula is written for total columns or for columns whose row-6
                        // option cell has any text.
                        if (colsWithTotal.Contains(col) || !string.IsNullOrWhiteSpace(p)) continue;

                        // In mode P a link is the share times the QDV value in row 5. For example,
                        // 0.25 under a value of 1000 gives 250. In other modes the link is the
                        // grid value itself.
                        formula = mode == "P"
                            ? $"=R{row}C{col}*R5C{col}"
                            : $"=R{row}C{col}";

                        valuesSheet[row - startRow + 1, col - startRowFromSource + 1] = formula;
                    }

                    // Column E of each non-total row sums that row's hidden link cells, giving the
                    // amount allocated to the customer line.
                    formula = $"=SUM(R{row}C{startRowFromSource + numberOfRows - 1}:R{row}C{startRowFromSource + numberOfRows + rowEndMappingH - 1}";
                    customerValLink[row - startRow + 1, 1] = formula;
                }
            }

            rgLink.FormulaR1C1 = valuesSheet;
            rgLink.EntireColumn.Hidden = true;

            sh.GetRange(startRow, 5, endRow, 5).FormulaR1C1 = customerValLink;

            rgTmp = sh.Cells[startRow - 1, 5];
            // E7 adds the column E amounts of level-0 rows only, as a top-level grand total.
            formula = $"=SUMIF(R{startRow}C2:R{endRow}C2,0,R{startRow}C5:R{endRow}C5)";
            rgTmp.FormulaR1C1 = formula;

            // Need some computation on top of table
            // First compute
            rgTmp = sh.GetRange(1, rgValues.Column, rgValues.LastRow(), rgValues.LastColumn());

            for (int rowM = 0; rowM < rgValues.Rows.Count - 1; rowM++)
            {
                // Shared helpers fill the total columns, one call per grid row, and then the total
                // rows, one call per grid column.
                Global.goExcelCommonFeatures.ComputeColumnsWithFunction(rgTmp, startRow + rowM, 3, ref colsWithTotal, CommonFeatures.ExcelFunction.AverageIf);
            }

            rgTmp = sh.GetRange(startRow, 1, rgValues.LastRow(), rgValues.LastColumn());

            for (int colM = 0; colM < rgValues.Columns.Count; colM++)
            {
                Global.goExcelCommonFeatures.ComputeRowsWithFunction(rgTmp, startRowFromSource + colM - 1, 1, ref rowsWithTotal, CommonFeatures.ExcelFunction.SumIf);
            }

            // Row labels in column E for the item row and the depth row of the header.
            sh.SetValue(3, startRowFromSource - 1, "Item");
            sh.SetValue(4, startRowFromSource - 1, "Depth");

            object[,] numbers = sh.GetRange(startRow, 2, endRow, 2).Value;

            for (var row = startRow; row <= endRow; row++)
            {
                if (rowsWithTotal.Contains(row))
                {
                    var level = rowWithTotal[row];
                    // The closing row is the first total row added after this one whose level is
                    // the same or higher in the hierarchy (value <= level). If there is none, the
                    // range runs to the end of the table.
                    var rM = rowWithTotal.FirstOrDefault(r => r.Key > row && r.Value <= level).Key;
                    if (rM == 0)
                    {
                        // manage range at the same level
                        rM = endRow + 1;
                    }
                    // A total row sums column E of the rows below it that are exactly one level
                    // deeper. For example, a level-1 total at row 10 with the next such total at
                    // row 15 sums rows 11 to 14 where the level is 2.
                    formula = $"=SUMIF(R{row+1}C2:R{rM-1}C2,{level+1},R[1]C:R[{rM-row-1}]C";
                    var rCell = sh.SetFormulaR1C1(row, 5, formula);

                    // Level-0 totals use style 0, and all deeper totals share style 1.
                    if (Convert.ToInt32(numbers[row - startRow + 1, 1]) == 0) rCell.Style = "QDVTargetCommon0";
                    else rCell.Style = "QDVTargetCommon1";
                }
            }

            // Check of totals
            for (int col = startRowFromSource; col <= endRowFromSource; col++)
            {
                if (mode == "P")
                {
                    // In mode P each column's top-level shares must add up to 1. Otherwise the
                    // top-level sum, rounded to two decimals, must equal the QDV value in row 5.
                    // Row 7 then shows "OK" or "NON OK".
                    formula = $"=IF(SUMIF(R{startRow}C2:R{endRow}C2,0,R{startRow}C{col}:R{endRow}C{col})=1,\"OK\",\"NON OK\")";
                }
                else
                {
                    formula = $"=IF(ROUND(SUMIF(R{startRow}C2:R{endRow}C2,0,R{startRow}C{col}:R{endRow}C{col}),2)=ROUND(R{startRow-3}C{col},2),\"OK\",\"NON OK\")";

                }

                rgTmp = sh.SetFormulaR1C1(startRow - 1, col, formula);

                rgTmp.Style = "QDVSourceCommon1";

            }

            colEndM = rgValues.LastColumn();
            dynamic val = sh.GetRange(startRowQDV + 3, startRowFromSource, startRowQDV + 3, colEndM).get_Value(Type.Missing);
            var values3 = (object[,])val;

            for (var col = startRowFromSource; col <= colEndM; col++)
            {
                rgTmp = sh.GetRange(rgValues.Row, col, rgValues.LastRow(), col);

                try
                {
                    string colorCellName;

                    // A column's style follows its level in row 4, and total columns are always
                    // styled as level 1. If the style is missing or the level cannot be converted,
                    // the catch leaves the column unstyled.
                    var vColorCell = Convert.ToInt32(values3[1, col - startRowFromSource + 1] ?? 0);
                    
                    if (colsWithTotal.Contains(col)) colorCellName = "QDVSourceCommon1";
                    else colorCellName = "QDVSourceCommon" + vColorCell;

                    rgTmp.Style = colorCellName;
                }
                catch
                {
                    //
                }
            }

            for (var row = startRow; row <= endRow; row++) {
                if (rowsWithTotal.Contains(row))
                {
                    rgTmp = sh.GetRange(row, 6, row, rgValues.LastColumn());
                    var style = Convert.ToInt32(sh.GetValue(row, rgTopLevel.Column + qdvPosLevel) ?? 0);
                    // Total rows use at most two target styles: level 0 or 1 and above.
                    style = Math.Min(style, 1);

                    var tST = "QDVTargetCommon" + style;
                    rgTmp.Style = tST;

                }
            }

            #endregion

            // Hide column/row headers and set column width
            rgTmp = sh.get_Range("A1", Type.Missing);
            // Row 1 and column A hold raw keys and are hidden.
            rg = rgTmp.EntireRow;
            rg.Hidden = true;

            rg = rgTmp.EntireColumn;
            rg.Hidden = true;

            if (mode == "P")
            {
                // In mode P the grid shows percentages, while the QDV value row and column E keep
                // the source amount format.
                rgValues.NumberFormat = PercentFormat;

                rgTmp = sh.GetRange(rgValues.Row, rgValues.Column - 2, rgValues.LastRow(), rgValues.Column - 2);
                rgTmp.NumberFormat = PercentFormat;
                rgTmp = sh.GetRange(rowStartMV, colStartMV, rowStartMV, colEndMV);
                rgTmp.NumberFormat = targetNFormat;
                rgTmp = sh.GetRange(rowStartM, colStartM, rowEndM, colStartM);
                rgTmp.NumberFormat = targetNFormat;
            }
            else
            {
                rgValues.NumberFormat = targetNFormat;
                rgTmp = sh.GetRange(rgValues.Row, rgValues.Column - 2, rgValues.LastRow(), rgValues.Column - 2);
                rgTmp.NumberFormat = targetNFormat;
                rgTmp = sh.GetRange(rowStartMV, colStartMV, rowStartMV, colEndMV);
                rgTmp.NumberFormat = targetNFormat;
                rgTmp = sh.GetRange(rowStartM, colStartM, rowEndM, colStartM);
                rgTmp.NumberFormat = targetNFormat;
                rgTmp.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
            }

            var firstColor = "";
            // The first target origin with a non-empty value format, if any, sets the format of
            // column E from row 7 down. FirstOrDefault on an empty match gives a pair whose Value
            // is null, hence the null check.
            TargetOrigin foundOneInDictionary = Global.TargetOrigins.Where(x => !String.IsNullOrEmpty(x.Value.ColPosValueNumberFormat)).FirstOrDefault().Value;
            if (foundOneInDictionary != null)
            {
                firstColor = foundOneInDictionary.ColPosValueNumberFormat;
                if (!String.IsNullOrEmpty(firstColor))
                {
                    rg = sh.GetRange(rgValues.Row - 1, rgValues.Column - 1, rgValues.LastRow(), rgValues.Column - 1);
                    rg.NumberFormat = firstColor;
                    rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
                }
            }

            rgTmp = (Excel.Range)sh.GetRange(1,4, 1,4);
            rg = rgTmp.EntireColumn;
            rg.AutoFit();
            
            // Each auto-fitted column gets one extra character of width.
            rg.ColumnWidth = rg.ColumnWidth + 1;

            rgTmp = sh.GetRange(1, 5, 1, 5);
            rg = rgTmp.EntireColumn;
            rg.AutoFit();

            rg.ColumnWidth = rg.ColumnWidth + 1;

            // Manage conditional format
            // 2 scenario managed: delta on row between source and QDV, delta on top of QDV result column
            if (Global.settings.PricingVisualAlertNonOk != 0)
            {
                // Setting 1 highlights the check row (row 7), and setting 2 highlights the QDV
                // value row (row 5).
                if (Global.settings.PricingVisualAlertNonOk == 1) rgTmp = sh.GetRange(startRow - 1, startRowFromSource, startRow - 1, endRowFromSource);
                if (Global.settings.PricingVisualAlertNonOk == 2) rgTmp = sh.GetRange(startRow - 3, startRowFromSource, startRow - 3, endRowFromSource);

                //Manage formula
                try
                {
                    var rI = startRow;
                    var rF = endRow;

                    rg = sh.GetRange(rI - 3, startRowFromSource, rI - 3, startRowFromSource);
                    rgFormulas = sh.GetRange(rI, startRowFromSource + numberOfRows, rF, startRowFromSource + numberOfRows);
                    // Absolute rows with relative columns let the single condition shift across
                    // the highlighted row. Each column compares its rounded hidden link sum with
                    // its own row-5 value.
                    formula = "=ROUND(SUM(" + rgFormulas.Address[true, false, Excel.XlReferenceStyle.xlA1] + "),2)>ROUND(" + rg.Address[true, false, Excel.XlReferenceStyle.xlA1] + ",2)";
                    // The formula is built in English A1 syntax and converted to the workbook's
                    // locale before it is handed to FormatConditions.Add.
                    formula = sh.GetLocalizedFormula(formula);
                    FormatCondition fcTmp = rgTmp.FormatConditions.Add(XlFormatConditionType.xlExpression, XlFormatConditionOperator.xlEqual, formula);

                    var firstVisualAlertFontColor = Global.settings.PricingVisualAlertFontColor;
                    // A zero colour setting means none is configured; the defaults are red text on
                    // a light yellow fill.
                    if (firstVisualAlertFontColor != 0)
                        fcTmp.Font.Color = ColorTranslator.ToOle(Color.FromArgb(firstVisualAlertFontColor));
                    else
                        fcTmp.Font.Color = ColorTranslator.ToOle(Color.Red);

                    var firstVisualAlertBackColor = Global.settings.PricingVisualAlertBackColor;
                    if (firstVisualAlertBackColor != 0)
                        fcTmp.Interior.Color = ColorTranslator.ToOle(Color.FromArgb(firstVisualAlertBackColor));
                    else
                        fcTmp.Interior.Color = ColorTranslator.ToOle(Color.LightYellow);
                }
                catch (Exception ex)
                {
                    // A failure here is only logged, and the sheet is still produced without the
                    // alert.
                    log.Error("Error on conditional format", ex);
                }
            }

            rgValues.FreezePane(false);

            #region protection
            //Define on which value, protection should be applied

            //Worksheet cannot be readonly!
            sh.UsedRange.Locked = false;

            // After all cells are unlocked, only formula cells are locked, so the value grid stays
            // editable once the sheet is protected.
            rgAllFormulas = sh.SelectAllFormulas();
            rgAllFormulas.Locked = true;

            Global.goExcelCommonFeatures.ProtectSheet(sh);
            // The customer sheet is unprotected so that its mapping column can be written, and it
            // is protected again further down.
            Global.goExcelCommonFeatures.ProtectSheet(shCustomer, false);

            // Customer columns A:B are shown while the sheet is written and hidden again
            // afterwards.
            rgTmp = shCustomer.get_Range("A1:B1", Type.Missing);
            rg = rgTmp.EntireColumn;
            rg.Hidden = false;

            var sheetNameM = sh.Name;
            // Each mapping writes to its own customer column, one to the right per offset,
            // starting at column 6.
            var colTgt = 6 + mappingOffset;

            values = sh.GetRange(startRow, 1, endRow, 1).Value2;

            val = rgCustomer.Value2;
            var vals = (object[,])val;

            val = rgCustomer.RangeToSingleColumnRange(colTgt - 1).FormulaR1C1;
            var valuesTgtMapping = (object[,])val;

            rowStartM = rgCustomer.Row;

            for (var row = startRow; row <= endRow; row++)
            {
                var vRM = values[row - startRow + 1, 1]?.ToString();
                formula = $"='{sheetNameM}'!R{row}C5";
                // The key from hidden column A is looked up in the customer range. Item1 is -1
                // when it is not found, and otherwise it is a 1-based row within the range.
                var pos = vals.CoordinatesOf<object>(vRM, 1);
                if (pos.Item1 != -1)
                {
                    try
                    {
                        // The matched customer row gets a formula pointing to column E of the
                        // mapping sheet, so it shows the allocated amount.
                        valuesTgtMapping[pos.Item1, 1] = formula;
                    }
                    catch(Exception ex)
                    {
                        // The message is reported to the user through Global.MessageCritical, and
                        // the loop continues with the next row.
                        Global.MessageCritical("This should not occur!", "Error", ex.Message);
                    }
                }
            }
            // All back-links are written to the customer sheet in one array assignment.
            rgCustomer.RangeToSingleColumnRange(colTgt - 1).FormulaR1C1 = valuesTgtMapping;

            rowsWithTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rgCustomer, colIndexLevel: 2);
            Global.goExcelCommonFeatures.ApplyContentStyles(target: CommonFeatures.TypeOfMapping.Target, common: CommonFeatures.TypeOfStyle.Column, rng: rgCustomer, colIndex: colTgt - 1, colIndexLevel: 2, rowsWithTotal: ref rowsWithTotal);

            for (var row = startRow; row <= endRow; row++)
            {
                var vRM = values[row - startRow + 1, 1]?.ToString();

                if (vals.CoordinatesOf<object>(vRM, 1).Item1 != -1)
                {
                    // The customer cell takes the number format of its mapping row's column E, so
                    // the displayed amounts match.
                    rgTmp = shCustomer.Cells[rowStartM + vals.CoordinatesOf<object>(vRM, 1).Item1 - 1, colTgt];
                    rg = sh.Cells[row, 5];
                    rgTmp.NumberFormat = rg.NumberFormat;
                }
            }

            rgTmp = shCustomer.get_Range("A1:B1", Type.Missing);
            rg = rgTmp.EntireColumn;
            rg.Hidden = true;

            Global.goExcelCommonFeatures.ProtectSheet(shCustomer, true);

            shCustomer.EnableSelection = XlEnableSelection.xlNoRestrictions;

            // The address of the value grid is stored per mappingOffset as the input range of this
            // mapping.
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerInputRange, rgValues.Address[Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1], mappingOffset);

            #endregion protection

            // Each COM range wrapper is released explicitly so Excel does not keep references to
            // them; worksheet objects are not released here.
            if (rgTmp != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgTmp);
            if (rg != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rg);
            if (rgFormulas != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgFormulas);
            if (rgCustomer != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgCustomer);
            if (rgTopLevel != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgTopLevel);
            if (rgSource != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgSource);
            if (rgTarget != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgTarget);
            if (rgAllFormulas != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgAllFormulas);
            if (rgValues != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgValues);
            if (rgLink != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgLink);

            ret.ResultOK = true;

            return ret;
        }
        #endregion
    }
}
