/*
 * Builds a mapping worksheet that puts the QDV export rows down the left and the customer items
 * marked "X" across the top. A user enters, for each QDV row, a value per customer item: a
 * fraction in P mode, an amount otherwise. The sheet is wiped, and the QDV columns plus the
 * Effect/Delta pair chosen by mappingOffset are copied in. Customer items are transposed into four
 * header rows, and a grid of zeros is laid where rows and items meet. Hidden helper columns 5000
 * columns to the right, total and check columns just right of the QDV block, and SUMIF/AVERAGEIF
 * formulas on total rows turn grid entries into per-item and per-row totals. Parameters under
 * mappingOffset record the sheet and its input range, the customer sheet gets formulas linking
 * back, and both sheets are reprotected.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Data;

using log4net;
using log4net.Repository;
using log4net.Config;
using log4net.Appender;

using Excel = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public static partial class PricingManagement
    {

        #region Managing of mapping between QDV and customer        

        /// <summary>
        /// Generates tab in the Excel to compare QDV generated input with customer file
        /// </summary>
        public static ReturnValue GenerateQDV2CustomerMapping(Excel.Worksheet sh, int mappingOffset)
        {
            // rv is set OK here and again before returning, and no path sets it false, so failures
            // surface only as exceptions thrown by the Excel calls.
            ReturnValue rv = new ReturnValue() { ResultOK = true };
            string strTmp;

            // Parameters
            string strPVMode = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPV, "P", mappingOffset);
            // FirstOrDefault on the dictionary yields a default pair whose Value is null when no
            // origin has a format. The null-conditional turns that case into a null numberFormat,
            // which the formatting blocks near the end test and skip.
            string numberFormat = Global.TargetOrigins.FirstOrDefault(x => string.IsNullOrEmpty(x.Value.ColPosValueNumberFormat) == false).Value?.ColPosValueNumberFormat;

            string strQDVImportStartingPosition = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            string strCustomerImportStartingPosition = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
            // Starting positions are sheet-qualified addresses; the part before '!' names the
            // sheet, while the full string is later resolved as a range on that sheet.
            string strQDVImportStartingSheet = strQDVImportStartingPosition.Split('!')[0];
            string strCustomerStartingSheet = strCustomerImportStartingPosition.Split('!')[0];

            // Offset 0 names the tab MAPPING#1 and offset 1 MAPPING#2. The same offset indexes
            // every parameter written below, so each mapping keeps its own settings.
            sh.Name = "MAPPING#" + (mappingOffset + 1).ToString();
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPosition, sh.Name + "!$A$1", mappingOffset);
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerSheetName, sh.Name, mappingOffset);
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerMode, "QDV2CUSTOMER", mappingOffset);
                

            Excel.Worksheet shQDVExport = ExcelFeatures.GetWorksheet(Global.goExcelActiveWorkbook, strQDVImportStartingSheet);
            Excel.Worksheet shCustomerImport = ExcelFeatures.GetWorksheet(Global.goExcelActiveWorkbook, strCustomerStartingSheet);
                      
         
            Excel.Range rg = null, rg2 = null, rcustomertotal = null;
            Excel.Range rqdv, rgv;
            // rgv keeps the QDV range for the rest of the method, whereas rqdv is reassigned to
            // the customer range further down.
            rgv = rqdv = shQDVExport.Range[strQDVImportStartingPosition];
            

            // Deleting every column A:IV and then rows 1 to 9999 empties the sheet, so a
            // regenerated mapping keeps nothing from the previous run.
            Excel.Range rCleanup = sh.Range["A1:IV1"];
            Excel.Range rCleanup2 = rCleanup.EntireColumn;
            rCleanup2.Delete();

            rCleanup = sh.Range["A1:A9999"];
            rCleanup2 = rCleanup.EntireRow;
            rCleanup2.Delete();

            
            // Copy QDV export sheet to our sheet

            var (qdvFirstRow, qdvFirstCol, qdvLastRow, qdvLastCol) = ExcelFeatures.GetCornersOfRange(rqdv);
            // The copies start at row qdvFirstRow + copyRows - 1 and keep the same rows and
            // columns as on the QDV sheet, so row numbers are shared between the QDV data and the
            // grid.
            int copyRows = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVRowOffset, 0));            
              
            var rg_dst = ExcelFeatures.GetRange(sh, qdvFirstRow + copyRows-1, qdvFirstCol, qdvLastRow, qdvFirstCol);
            var rg_src = ExcelFeatures.GetRange(shQDVExport, qdvFirstRow+copyRows-1, qdvFirstCol, qdvLastRow, qdvFirstCol);
            ExcelFeatures.CopyRangeWithLinkAndFormat(rg_src, rg_dst, false, true, true);      // Position and Label

            rg_dst = ExcelFeatures.GetRange(sh, qdvFirstRow + copyRows-1, qdvFirstCol + 1, qdvLastRow, qdvFirstCol + 1 + 2);
            rg_src = ExcelFeatures.GetRange(shQDVExport, qdvFirstRow+copyRows-1, qdvFirstCol + 1, qdvLastRow, qdvFirstCol + 1 + 2);
            ExcelFeatures.CopyRangeWithLinkAndFormat(rg_src, rg_dst, true, true, true);     // Type, Underlying , Point in Curve

            rg_dst = ExcelFeatures.GetRange(sh, qdvFirstRow + copyRows - 1, qdvFirstCol + 4, qdvLastRow, qdvFirstCol + 4 + 1); // Effect and Delta on 2 columns      
            // Only one Effect/Delta pair is copied, picked by mappingOffset, and it always lands
            // at qdvFirstCol+4..+5. With offset 1 the source is qdvFirstCol+6..+7.
            rg_src = ExcelFeatures.GetRange(shQDVExport, qdvFirstRow + copyRows - 1, qdvFirstCol + 4 + 2*mappingOffset, qdvLastRow, qdvFirstCol + 4 + 1 + 2*mappingOffset);
            ExcelFeatures.CopyRangeWithLinkAndFormat(rg_src, rg_dst, true, true, true);

            // After the increment, qdvFirstRow + copyRows is the first data row below the copied
            // header row, and every data loop below starts there.
            copyRows += 1;

            // Copy Customer import sheet to our sheet

            int customerFirstCol = 4 + rqdv.Column + rqdv.Columns.Count;
            // customerFirstCol, set just above, is four columns past the QDV range's last column.
            // Those four columns hold, left to right, the OK check, the mapped total, the
            // percentage and the Item/Depth labels. Example: a QDV range starting at column 2 with
            // 7 columns puts the first customer item at column 13.
            int customerFirstRow = rqdv.Row;
            
            Excel.Range rCustomer;
            // From here rqdv points at the customer import range, and the item and level copies
            // below read from it.
            rCustomer = rqdv = shCustomerImport.Range[strCustomerImportStartingPosition];

            // Take only what has been reviewed in the customer import            
            List<int> copyColumns = new List<int>();            
            int customerLastCol = rCustomer.Column;
            copyColumns.Clear();            
            int customerRow = rCustomer.Row;
            int customerCol = customerLastCol;
            // The first column of the customer range is read in one call; Value returns a 1-based
            // array, hence the +1 in the index below.
            object[,] data = (object[,])ExcelFeatures.GetRange(shCustomerImport, customerRow, customerCol, ExcelFeatures.LastRow(rCustomer), customerCol).Value;
            for (int row=customerRow;row<= ExcelFeatures.LastRow(rCustomer); row++)
            {
                try
                {                                                                    
                    // copyColumns collects the sheet row numbers of customer rows marked X, and
                    // each one becomes a grid column. An empty cell gives null, whose ToString
                    // throws, and the catch skips that row.
                    if (data[row - customerRow + 1, 1].ToString() == "X") copyColumns.Add(row);
                }
                catch { }                
            }
            // Every customer-side range below spans customerFirstCol to customerFirstCol +
            // customerRowCnt - 1, one column per selected item.
            int customerRowCnt = copyColumns.Count;

            // Position                
            rg_src = ExcelFeatures.RangeToSingleColumnRange(rCustomer, 1, true);
            // Selected customer rows are transposed into header rows, each copy filtered by
            // copyColumns: position in row 1, description in row 2, item in row 3 and level in row
            // 4.
            rg_dst = ExcelFeatures.GetRange(sh, 1, customerFirstCol, 1, customerFirstCol + customerRowCnt - 1);
            ExcelFeatures.CopyRangeWithTranslation(rg_src, rg_dst, copyColumns, 0);
            // Description
            int customerPosDescription = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosDescription, 0));
            rg_src = ExcelFeatures.RangeToSingleColumnRange(rCustomer, customerPosDescription, true);
            rg_dst = ExcelFeatures.GetRange(sh, 2, customerFirstCol, 2, customerFirstCol + customerRowCnt - 1);
            ExcelFeatures.CopyRangeWithTranslation(rg_src, rg_dst, copyColumns, 0);
            rg_dst.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
            rg_dst.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
            rg_dst.Orientation = -45;
            Color BorderColor = Color.Black;
            rg_dst.Borders[Excel.XlBordersIndex.xlEdgeRight].Color = BorderColor;
            rg_dst.Borders[Excel.XlBordersIndex.xlEdgeLeft].Color = BorderColor;
            rg_dst.Borders[Excel.XlBordersIndex.xlInsideVertical].Color = BorderColor;
            // Rate item
            int customerPosItem = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosItem, 0));
            rg_src = ExcelFeatures.RangeToSingleColumnRange(rqdv, customerPosItem, true);
            rg_dst = ExcelFeatures.GetRange(sh, 3, customerFirstCol, 3, customerFirstCol + customerRowCnt - 1);
            ExcelFeatures.CopyRangeWithTranslation(rg_src, rg_dst, copyColumns, 0);
            // Level
            int customerPosLevel = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosLevel, 0));
            rg_src = ExcelFeatures.RangeToSingleColumnRange(rqdv, customerPosLevel, true);
            rg_dst = ExcelFeatures.GetRange(sh, 4, customerFirstCol, 4, customerFirstCol + customerRowCnt - 1);
            ExcelFeatures.CopyRangeWithTranslation(rg_src, rg_dst, copyColumns, 0);                


            // Get columns with total
            rg_src = ExcelFeatures.GetRange(sh, customerFirstRow + 3, customerFirstCol, customerFirstRow + 3, customerFirstCol + customerRowCnt - 1);
            // customerFirstRow + 3 is the level row written above when the ranges start on row 1.
            // The columns it marks as totals drive the SumIf pass and the header styles.
            List<int> customerColumnsWithTotal = Global.goExcelCommonFeatures.GetColumnsWithTotal(rg_src, 0);
            Dictionary<int, int> customerColumnsDepth = new Dictionary<int, int>();
            foreach (int col in customerColumnsWithTotal)
            {
                // Each total column index is mapped to its level, and an empty level cell counts
                // as 0.
                customerColumnsDepth.Add(col, Convert.ToInt32(ExcelFeatures.GetValue(sh, customerFirstRow + 3, col) ?? 0));
            }


            // Get rows with total    
            int qdvPosLevel = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVPosLevel, 0));
            // Scans the QDV level column of the copied data rows for total rows. qdvRowsDepth then
            // maps each such sheet row to its level, with an empty cell counting as 0.
            rg_src = ExcelFeatures.GetRange(sh, qdvFirstRow+copyRows, qdvFirstCol+qdvPosLevel, qdvLastRow, qdvFirstCol + qdvPosLevel);
            List<int> qdvRowsWithTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rg_src, 0);
            Dictionary<int, int> qdvRowsDepth = new Dictionary<int, int>();
            foreach (int row in qdvRowsWithTotal)
            {
                qdvRowsDepth.Add(row, Convert.ToInt32(ExcelFeatures.GetValue(sh, row, qdvFirstCol+qdvPosLevel) ?? 0));
            }

            // Formulas
            //    a) Zero formulas
            Excel.Range rgMap = ExcelFeatures.GetRange(sh, customerFirstRow + copyRows, customerFirstCol, ExcelFeatures.LastRow(rgv), customerFirstCol + customerRowCnt - 1);

            
            // Filling the grid with the constant 0 leaves its cells as plain values. The
            // protection step keeps them unlocked, so they form the user's input area.
            rgMap.Value = 0;
            int lastUsedRow = ExcelFeatures.LastRow(rgMap);

            // The 5000 offset is applied to columns: the helper block sits 5000 columns right of
            // the grid, on the same rows.
            int tmpRow = 5000;
            int posQdvRow = qdvFirstRow + copyRows - 1;
            int firstColumn = customerFirstCol;
            int lastColumn = customerFirstCol + customerRowCnt - 1;

            // rgHidden starts on the copied header row, one row above the first data row. Data row
            // r therefore lands at array index r - (qdvFirstRow + copyRows) + 2.
            Excel.Range rgHidden = ExcelFeatures.GetRange(sh, qdvFirstRow + copyRows - 1, customerFirstCol + tmpRow, qdvLastRow, customerFirstCol + tmpRow + customerRowCnt-1);


            // Reading FormulaR1C1 gives an array sized to the block. Cells not overwritten in the
            // loop, such as the header row and total rows, are written back with their current
            // content.
            data = ((object[,])rgHidden.FormulaR1C1);
            // Holds the header-row formulas of the grid columns, which are written in one
            // assignment after the loop.
            object[,] depth = ((object[,])ExcelFeatures.GetRange(sh, posQdvRow, customerFirstCol, posQdvRow, customerFirstCol + customerRowCnt - 1).FormulaR1C1);
            for (int col=customerFirstCol;col<=customerFirstCol+customerRowCnt-1;col++)
            {
                for (int row =qdvFirstRow+copyRows;row<= qdvLastRow;row++)
                {
                    // Total rows get no helper formula, so their values are not added into the
                    // column sums.
                    if (qdvRowsWithTotal.Contains(row) == false)
                    {
                        if (strPVMode == "P" )
                        {
                            // Example: row 12, column 13 and customerFirstCol 13 give
                            // =R12C13*R12C7, the grid entry times column customerFirstCol - 6 of
                            // the same row.
                            strTmp = string.Format("=R{0}C{1}*R{2}C{3}", row, col, row, (customerFirstCol - 6));
                        }
                        else
                        {
                            strTmp = string.Format("=R{0}C{1}", row, col);
                        }
                        // Example: with qdvFirstRow + copyRows = 6, row 6 goes to index 2, because
                        // index 1 is the header row.
                        data[row-(qdvFirstRow+copyRows)+2, col - customerFirstCol + 1] = strTmp;

                    }
                }

                // Compute sum of the column
                strTmp = string.Format("=SUM(R{0}C{1}:R{2}C{3}", qdvFirstRow + copyRows, col + tmpRow, qdvLastRow, col + tmpRow);
                // The header cell of each grid column sums its hidden helper column over the data
                // rows, which gives that customer item's mapped total.
                depth[1, col - customerFirstCol+1] = strTmp;
            }

            rgHidden.FormulaR1C1 = data;
            
            rgHidden.EntireColumn.Hidden=true;

            ExcelFeatures.GetRange(sh, posQdvRow, customerFirstCol, posQdvRow, customerFirstCol + customerRowCnt - 1).FormulaR1C1 = depth;

            // General Total
            int py = customerFirstCol - 3;
            rg = sh.Cells[qdvFirstRow + copyRows - 1, (customerFirstCol - 3)];
            // Adds up the per-item totals in the header row, but only for columns whose cell in
            // the row above equals 0. Example: header row 5 and grid columns 13 to 20 give a SUMIF
            // over R4C13:R4C20 with criterion 0, summing R5C13:R5C20.
            strTmp = string.Format("=SUMIF(R{0}C{1}:R{2}C{3},0,R{4}C{5}:R{6}C{7})", qdvFirstRow + copyRows - 1-1, customerFirstCol, qdvFirstRow + copyRows - 1-1, customerFirstCol + customerRowCnt - 1,
                qdvFirstRow + copyRows - 1, customerFirstCol, qdvFirstRow + copyRows - 1, customerFirstCol + customerRowCnt - 1);
            rg.FormulaR1C1 = strTmp;

            // This range runs from customerFirstRow to the grid's last row across the grid
            // columns. The shared routine is called once per grid row, with row copyRows + k, the
            // total columns and SumIf.
            rg = ExcelFeatures.GetRange(sh, customerFirstRow, rgMap.Column, rgMap.Row + rgMap.Rows.Count - 1, rgMap.Column + rgMap.Columns.Count - 1);
            for (int k = 0; k < rgMap.Rows.Count; k++)
            {
                Global.goExcelCommonFeatures.ComputeColumnsWithFunction(rg, copyRows + k, customerFirstRow + 3-1, ref customerColumnsWithTotal, CommonFeatures.ExcelFunction.SumIf);
            }

            // Here the range widens left to the QDV range's first column, so the level column at
            // qdvPosLevel is inside it for the AverageIf pass on each grid column.
            rg = ExcelFeatures.GetRange(sh, customerFirstRow, rgv.Column, rgMap.Row + rgMap.Rows.Count-1, rgMap.Column + rgMap.Columns.Count-1);
            for (int k = 0; k < rgMap.Columns.Count; k++) 
            {
                Global.goExcelCommonFeatures.ComputeRowsWithFunction(rg, (customerFirstCol + k - 1), qdvPosLevel, ref qdvRowsWithTotal,CommonFeatures.ExcelFunction.AverageIf);
            }
            
            // Header
            ExcelFeatures.SetValue(sh, customerFirstRow + 2, customerFirstCol - 1, "Item");
            // These labels sit in column customerFirstCol - 1, beside the item and level header
            // rows.
            ExcelFeatures.SetValue(sh, customerFirstRow + 3, customerFirstCol - 1, "Depth");


            // Per Depth formulas % summable                        
            for (int row = customerFirstRow + 5; row <= rgv.Row + rgv.Rows.Count - 1; row = row + 1)
            {
                // This loop fills the percentage column, customerFirstCol - 2.
                if (qdvRowsWithTotal.Contains(row) == true)
                {
                    int level = qdvRowsDepth[row];
                    // maxRow is the first later total row at the same or a shallower level, which
                    // ends this total's block. FirstOrDefault yields Key 0 when nothing matches,
                    // and then one past rgv's last row is used.
                    int maxRow = qdvRowsDepth.FirstOrDefault(x => (x.Key > row) && (x.Value <= level)).Key;
                    if (maxRow == 0)
                    {
                        maxRow = rgv.Row + rgv.Rows.Count;
                    }
                    // Example: total row 10 at level 1, with the next such total at row 15,
                    // averages R[1]C:R[4]C over rows 11 to 14 whose level is 2. Only direct
                    // children are counted.
                    strTmp = string.Format("=AVERAGEIF(R{0}C{1}:R{2}C{3},{4},R[1]C:R[{5}]C", row + 1, rgv.Column + qdvPosLevel, maxRow - 1, rgv.Column + qdvPosLevel, level + 1, maxRow - row - 1);
                }
                else
                {
                    // A data row's percentage is the sum of its grid entries in columns whose
                    // depth row holds 1.
                    strTmp = string.Format("=SUMIF(R{0}C{1}:R{2}C{3},1,RC{4}:RC{5}", customerFirstRow + 3, customerFirstCol, customerFirstRow + 3, customerFirstCol + customerRowCnt - 1,
                        customerFirstCol, customerFirstCol + customerRowCnt - 1);
                }
                rg = ExcelFeatures.SetFormulaR1C1(sh, row, customerFirstCol - 2, strTmp);
                rg.Style = "QDVTargetCommon1";
                // Three-section format: 0.25 shows as 25%, -0.25 as -25%, and zero shows blank.
                rg.NumberFormat = "###%;-###%;";
            }

            // Per Depth formulas not summable
            for (int row = customerFirstRow + copyRows; row <= rgv.Row + rgv.Rows.Count - 1; row = row + 1)
            {
                if (qdvRowsWithTotal.Contains(row) == true)
                {

                    int level = qdvRowsDepth[row];
                    int maxRow = qdvRowsDepth.FirstOrDefault(x => (x.Key > row) && (x.Value <= level)).Key;
                    if (maxRow == 0)
                    {
                        maxRow = rgv.Row + rgv.Rows.Count;
                    }

                    // Uses the same block bounds as the percentage loop, but sums the direct
                    // children instead of averaging them.
                    strTmp = string.Format("=SUMIF(R{0}C{1}:R{2}C{3},{4},R[1]C:R[{5}]C", row + 1, rgv.Column + qdvPosLevel, maxRow - 1, rgv.Column + qdvPosLevel, level + 1, maxRow - row - 1);
                }
                else
                {
                    if (strPVMode == "P")
                    {
                        // In column customerFirstCol - 3, RC[1] is the percentage column and
                        // RC[-3] is column customerFirstCol - 6. This is the same factor the
                        // helper formulas use, so P mode turns the percentage into an amount.
                        strTmp = "=RC[1]*RC[-3]";
                    }
                    else
                    {
                        strTmp = "=RC[1]";
                    }
                }

                rg = ExcelFeatures.SetFormulaR1C1(sh, row, customerFirstCol - 3, strTmp);
                rg.Style = "QDVTargetCommon1";
                rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
            }

            // Comparison accross depth 
            rg = ExcelFeatures.GetRange(sh, customerFirstRow+4, customerFirstCol - 4, rgv.Row + rgv.Rows.Count - 1, customerFirstCol - 4);
            // Compares the mapped total (RC[1]) with column customerFirstCol - 6 (RC[-2]) after
            // rounding to two decimals. For example, 12.344 and 12.341 give OK.
            strTmp = "=IF(ROUND(RC[1],2)=ROUND(RC[-2],2),\"OK\",\"NON OK\")";
            rg.FormulaR1C1 = strTmp;
            rg.Style = "QDVTargetCommon1";

            // Header Styling
            object[,] deptsarray = (object[,])ExcelFeatures.GetRange(sh, customerFirstRow + 3, customerFirstCol, customerFirstRow + 3, ExcelFeatures.LastColumn(rgMap)).Value;
            int styleFirstRow = rgMap.Row;
            int styleLastRow = ExcelFeatures.LastRow(rgMap);
            int lastUsedCol = ExcelFeatures.LastColumn(rgMap);

            for (int j = customerFirstCol; j <= lastUsedCol; j++)
            {
                rg = ExcelFeatures.GetRange(sh, styleFirstRow, j, styleLastRow, j);
                try
                {
                    if (customerColumnsWithTotal.Contains(j) == true)
                    {
                        // A total column at level 2 gets QDVTargetCommon2, and other columns get
                        // QDVTargetCommonLastLevel. Any exception from the lookup or the
                        // assignment is swallowed, leaving that column's style unchanged.
                        int tmpDepth = Convert.ToInt32(deptsarray[1, j - customerFirstCol + 1] ?? 0);
                        string strDepthStyleName = "QDVTargetCommon" + tmpDepth.ToString();
                        rg.Style = strDepthStyleName;
                    }
                    else
                    {
                        rg.Style = "QDVTargetCommonLastLevel";
                    }
                }
                catch { }
            }


            // Content Styling

            int firstContentRow = customerFirstRow + copyRows;

            rg2 = ExcelFeatures.GetRange(sh, firstContentRow, rgv.Column + qdvPosLevel, ExcelFeatures.LastRow(rgv), rgv.Column + qdvPosLevel);
            // depth is reused for the QDV level column of the data rows; index 1 corresponds to
            // firstContentRow.
            depth = ((object[,])rg2.Value);

            for (int row = firstContentRow; row <=ExcelFeatures.LastRow(rgv); row++)
            {
                if (qdvRowsWithTotal.Contains(row) == true)
                {

                    int qdvLastUsedCol = ExcelFeatures.LastColumn(rgv);
                    int lastCol = ExcelFeatures.LastColumn(rgMap);
                        
                    // Total rows are styled from the first column after rgv to the grid's last
                    // column.
                    rg = ExcelFeatures.GetRange(sh, row, qdvLastUsedCol+1, row, lastCol);
                    int actualDepth = Convert.ToInt32(depth[row - firstContentRow + 1, 1] ?? 0);
                    // Levels are capped at 1: level 0 gives QDVSourceCommon0, and level 1 or
                    // higher gives QDVSourceCommon1.
                    actualDepth = Math.Min(actualDepth, 1);
                    string strDepthStyleName = "QDVSourceCommon" + actualDepth.ToString();
                    rg.Style = strDepthStyleName;
                }


            }
            
            // hide A1 row
            rg = sh.Range["A1"];
            rg2 = rg.EntireRow;
            // Row 1 holds the customer positions. It is hidden here, but the link loops below
            // still read its cells.
            rg2.Hidden = true;

            rg = ExcelFeatures.GetRange(sh, customerFirstRow + copyRows - 1, customerFirstCol - 4, customerFirstRow + copyRows - 1, customerFirstCol + customerRowCnt - 1);
            // Styles the header row from the OK column to the last grid column.
            rg.Style = "QDVTargetColumn0";

            if (strPVMode == "P")
            {
                // In P mode the grid and the percentage column show percentages. The origin's
                // number format, when there is one, goes to the header-row totals and to total
                // column py down to lastUsedRow.
                rgMap.NumberFormat = "###%;-###%;";
                rgMap.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;

                rg = ExcelFeatures.GetRange(sh, rgMap.Row, rgMap.Column - 2, ExcelFeatures.LastRow(rgMap), rgMap.Column - 2);
                rg.NumberFormat = "###%;-###%;";
                rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;                        
                                    
                if (string.IsNullOrEmpty(numberFormat) == false)
                {
                    rg = ExcelFeatures.GetRange(sh, posQdvRow, firstColumn, posQdvRow, lastColumn);                         
                    rg.NumberFormat = numberFormat;
                    rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
                    
                    rg = ExcelFeatures.GetRange(sh, posQdvRow, py, lastUsedRow, py);
                    rg.NumberFormat = numberFormat;
                    rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
                }
            }
            else
            {
                if (string.IsNullOrEmpty(numberFormat) == false)
                {
                    // Otherwise the origin's format applies to the grid, the total and percentage
                    // columns, and the header row above the grid. With no format, nothing in this
                    // branch changes.
                    rgMap.NumberFormat = numberFormat;
                    rgMap.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;

                    rg = ExcelFeatures.GetRange(sh, rgMap.Row, rgMap.Column - 3, ExcelFeatures.LastRow(rgMap), rgMap.Column - 2);
                    rg.NumberFormat = numberFormat;
                    rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;

                    rg = ExcelFeatures.GetRange(sh, rgMap.Row - 1, rgMap.Column - 2, rgMap.Row - 1, ExcelFeatures.LastColumn(rgMap));
                    rg.NumberFormat = numberFormat;
                    rg.HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral;
                }
            }




            // Visual alerts 
            if (Global.settings.PricingVisualAlertNonOk != 0)
            {

                // Setting 1 highlights the OK/NON OK column, and setting 2 highlights the mapped
                // total column.
                if (Global.settings.PricingVisualAlertNonOk == 1) rg = ExcelFeatures.GetRange(sh, customerFirstRow + 4, customerFirstCol - 4, rgv.Row + rgv.Rows.Count - 1, customerFirstCol - 4);
                if (Global.settings.PricingVisualAlertNonOk == 2) rg = ExcelFeatures.GetRange(sh, customerFirstRow + 4, customerFirstCol - 3, rgv.Row + rgv.Rows.Count - 1, customerFirstCol - 3);

                try
                {
                    Excel.Range rqdvtotal = ExcelFeatures.GetRange(sh, customerFirstRow + 4, customerFirstCol - 3, rgv.Row + rgv.Rows.Count - 1, customerFirstCol - 3);                        
                    rcustomertotal = ExcelFeatures.GetRange(sh, customerFirstRow + 4, customerFirstCol - 6, rgv.Row + rgv.Rows.Count - 1, customerFirstCol - 6);

                    // The addresses are column-absolute and row-relative, so Excel shifts them row
                    // by row across rg. Each row tests whether its mapped total exceeds its value
                    // in column customerFirstCol - 6.
                    Excel.FormatCondition fc = (Excel.FormatCondition)rg.FormatConditions.Add(Excel.XlFormatConditionType.xlExpression,
                        Excel.XlFormatConditionOperator.xlEqual,
                        "=" + rqdvtotal.get_Address(false, true, Excel.XlReferenceStyle.xlA1) + ">" + rcustomertotal.get_Address(false, true, Excel.XlReferenceStyle.xlA1));

                    // A non-zero setting is read as an ARGB value, and ToOle converts it to the
                    // OLE colour Excel expects. Zero falls back to red text on a light yellow
                    // fill.
                    if (Global.settings.PricingVisualAlertFontColor != 0) fc.Font.Color = ColorTranslator.ToOle(Color.FromArgb(Global.settings.PricingVisualAlertFontColor));
                    else fc.Font.Color = ColorTranslator.ToOle(Color.Red);

                    if (Global.settings.PricingVisualAlertBackColor != 0) fc.Interior.Color = ColorTranslator.ToOle(Color.FromArgb(Global.settings.PricingVisualAlertBackColor));
                    else fc.Interior.Color = ColorTranslator.ToOle(Color.LightYellow);
                } catch(Exception e)
                {
                    // The error is logged and generation carries on without the alert.
                    log.Error("Error on conditional format",e);
                }

                
                
            }
            // Protections
            ExcelFeatures.FreezePane(rgMap, true);
            // Unlocking everything and then locking only formula cells leaves the zero-filled grid
            // editable once the sheet is protected.
            sh.UsedRange.Locked = false;
            Excel.Range r = ExcelFeatures.SelectAllFormulas(sh);
            r.Locked = true;
            
            Global.goExcelCommonFeatures.ProtectSheet(sh, true, false);
            // The customer sheet is unprotected so its columns A:B can be shown and link formulas
            // written; it is protected again further down.
            Global.goExcelCommonFeatures.ProtectSheet(shCustomerImport, false, false);                
            
            rg = shCustomerImport.Range["A1:B1"];
            rg2 = rg.EntireColumn;
            rg2.Hidden = false;
            String tabName = sh.Name;
            // The link column in the customer sheet is F for offset 0, G for offset 1, and so on.
            int colInCustomer = 6 + mappingOffset;
            for (int k = 0; k < copyColumns.Count; k++)
            {
                rg = sh.Cells[1, k + customerFirstCol];
                // Refers to row 5 of item k's grid column on this tab.
                string strDest = string.Format("='{0}'!R5C{1}", tabName, k + customerFirstCol);

                // The item's position text from row 1 is looked up among the customer range's
                // values, and items not found get no link.
                Excel.Range rgTmp = ExcelFeatures.FindTextInRange(rCustomer, rg.Text, Excel.XlFindLookIn.xlValues);
                if (rgTmp != null)
                {
                    rg = shCustomerImport.Cells[rgTmp.Row, colInCustomer];
                    rg.FormulaR1C1 = strDest;
                }

            }

            List<int> RowsWithTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rCustomer,2); // Level column is fixed at 2 in a cutomer MAPPING tab
            Global.goExcelCommonFeatures.ApplyContentStyles(CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Column, rCustomer, colInCustomer-1, 2 , ref RowsWithTotal);

            // Copies each linked source cell's number format after the style pass above, so the
            // links show values as they are formatted on this tab.
            for (int k = 0; k < copyColumns.Count; k++)
            {

                rg = sh.Cells[1, k + customerFirstCol];

                Excel.Range rgTmp = ExcelFeatures.FindTextInRange(rCustomer, rg.Text, Excel.XlFindLookIn.xlValues);
                if (rgTmp != null)
                {
                    rg = shCustomerImport.Cells[rgTmp.Row, colInCustomer];
                    rg2 = sh.Cells[5, k + customerFirstCol];
                    rg.NumberFormat = rg2.NumberFormat;
                }
            }

            rg = shCustomerImport.Range["A1:B1"];
            rg2 = rg.EntireColumn;
            rg2.Hidden = true;

            Global.goExcelCommonFeatures.ProtectSheet(shCustomerImport, true, false);
            // xlNoRestrictions lets users select any cell on the protected customer sheet, locked
            // or not.
            shCustomerImport.EnableSelection = Excel.XlEnableSelection.xlNoRestrictions;

            // Stores the grid's address under this mapping's offset, so the input range can be
            // found again from the parameters.
            Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerInputRange, rgMap.get_Address(), mappingOffset);

            // Releases the COM references still held by these variables before returning.
            if (rg != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rg);
            if (rg2 != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rg2);
            if (rcustomertotal != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rcustomertotal);
            if (rCustomer != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rCustomer);
            if (rgv != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgv);
            if (rqdv != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rqdv);
            if (rg_dst != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rg_dst);
            if (r != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(r);
            if (rgMap != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgMap);
            if (rgHidden != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rgHidden);

            rv.ResultOK = true;
            return rv;
        }

        #endregion
    }
}
