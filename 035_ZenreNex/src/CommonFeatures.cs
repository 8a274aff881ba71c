/*
 * Reads and writes workbook settings, builds outline formulas and formatting for hierarchical
 * mapping sheets, and scores ranges to guess what kind of column they hold. Settings are stored as
 * name/value pairs in columns A and B of a dedicated parameter sheet, read through ParameterGet
 * and written through ParameterSet. The sheet-name properties and
 * CheckAndRenameWorksheetParameters keep "Sheet!Cell" position settings in step with sheet names.
 * For outline work, GetRowsWithTotal or GetColumnsWithTotal first finds the parent rows or columns
 * from a level row or column, which ComputeLevels can fill from the numbering.
 * ComputeRowsWithFunction or ComputeColumnsWithFunction and ApplyContentStyles then consume that
 * list, and GroupLevel builds the Excel outline groups recursively.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;

using System.Resources;
using Microsoft.Office.Tools.Excel;
using System.Windows.Forms;

namespace ZenreNex
{
    public class CommonFeatures
    {
        /// <summary>
        /// Stored as "Sheet!Cell". The getter returns the text before the first '!', or the whole
        /// value when there is no '!'. A missing parameter makes Split throw on null, which is
        /// caught and turned into "".
        /// </summary>
        public string CustomerMappingSheetName
            {
            get
            {
                var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
                try
                {
                    return ParamValue.Split('!')[0];
                }
                catch { return ""; }
                }
            set
                {
                // An empty sheet name is ignored, so the stored position can never lose its sheet
                // part this way.
                if (value != "")
                    {
                    var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
                    // With no setting yet, the position defaults to cell A2 of the given sheet.
                    if (string.IsNullOrEmpty(ParamValue)) { ParameterSet(Global.QDVXLS_ParamCustomerStartingPosition, value + "!A2"); return; }
                    // An existing value with no '!' is left untouched.
                    if (ParamValue.IndexOf("!") != -1)
                         {
                        // Only the sheet part is replaced, keeping the segment right after the
                        // first '!'. For example, "Old!B5" set to "New" becomes "New!B5".
                        var SheetName = value + "!" + ParamValue.Split('!')[1];
                        ParameterSet(Global.QDVXLS_ParamCustomerStartingPosition, SheetName);
                        }
                    }
                }
            }

        /// <summary>
        /// Same "Sheet!Cell" handling as CustomerMappingSheetName, but for the QDVC2 customer
        /// position, which defaults to A1 when first set.
        /// </summary>
        public string IXDAZA2CustomerMappingSheetName
            {
            get
            {
                var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPosition);
                try
                {
                    return ParamValue.Split('!')[0];
                }
                catch { return ""; }
                }
            set
                {
                if (value != "")
                    {
                    var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPosition);
                    if (string.IsNullOrEmpty(ParamValue)) { ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPosition, value + "!A1"); return; }
                    if (ParamValue.IndexOf("!") != -1)
                        {
                        var SheetName = value + "!" + ParamValue.Split('!')[1];
                        ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPosition, SheetName);
                        }
                    }
                }
            }


        /// <summary>
        /// Same "Sheet!Cell" handling for the import starting position, also defaulting to A1 on
        /// first set.
        /// </summary>
        public string IXDAZAMappingSheetName
            {
            get
            {
                var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
                try
                {
                    return ParamValue.Split('!')[0];
                }
                catch { return ""; }
            }
            set
                {
                if (value != "")
                    {
                    var ParamValue = ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
                    if (string.IsNullOrEmpty(ParamValue)) { ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, value + "!A1"); return; }
                    if (ParamValue.IndexOf("!") != -1)
                        {
                        var SheetName = value + "!" + ParamValue.Split('!')[1];
                        ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, SheetName);
                        }
                    }
                }
            }

        /// <summary>
        /// Retrieves UI Language
        /// </summary>
        public static string GetExcelLanguageUIAcronym(int lCID)
        {
            // Maps an Excel locale identifier to a two-letter UI language code. Each listed
            // identifier returns its group's code, and anything unlisted falls through to "EN".
            switch (lCID)
            {
                case 1036:
                case 2060:
                case 3084:
                case 4108:
                case 5132:
                case 6156:
                case 7180:
                case 8204:
                case 9228:
                case 10252:
                case 11276:
                case 12300:
                case 13324:
                case 14348:
                case 15372:
                    {
                        return "FR";
                    }
                case 1031:
                case 2055:
                case 3079:
                case 4103:
                case 5127:
                    {
                        return "DE";
                    }
                case 1034:
                case 2058:
                case 3082:
                case 4106:
                case 5130:
                case 6154:
                case 7178:
                case 8202:
                case 9226:
                case 10250:
                case 11274:
                case 12298:
                case 13322:
                case 14346:
                case 15370:
                case 16394:
                case 17418:
                case 18442:
                case 19466:
                case 20490:
                case 21514:
                    {
                        return "ES";
                    }
                default:
                    {
                        return "EN";
                    }
            }
        }

        /// <summary>
        /// Source and Target choose the style-name prefix in ApplyContentStyles.
        /// </summary>
        public enum TypeOfMapping { Source, Target };
        public enum TypeOfStyle { Common, Column }
        /// <summary>
        /// Styles one column of a hierarchical block row by row, based on each row's level. It
        /// returns false at the first row whose level cannot be read or styled, leaving the rows
        /// before it already styled. rowsWithTotal holds absolute sheet row numbers, as returned by
        /// GetRowsWithTotal.
        /// </summary>
        public bool ApplyContentStyles(TypeOfMapping target, TypeOfStyle common, Excel.Range rng, int colIndex,int colIndexLevel,ref List<int> rowsWithTotal)
        {
            string stylePrefix = "";
            // The prefix combines mapping type and style kind, such as "QDVSOurceCommon" or
            // "IXDAZATargetColumn". A level suffix is appended below, so these named styles must
            // exist in the workbook.
            if (target == TypeOfMapping.Source) { stylePrefix = "QDVSOurce"; }
            if (target == TypeOfMapping.Target) { stylePrefix = "IXDAZATarget"; }
            if (common == TypeOfStyle.Common) { stylePrefix += "Common"; }
            if (common == TypeOfStyle.Column) {stylePrefix += "Column"; }
            // colIndex and colIndexLevel are offsets from the range's first column, not absolute
            // column numbers.
            int startRow = rng.Row;
            int endRow = startRow+  rng.Rows.Count-1;
            int startCol = rng.Column ;
            for (int iRow = startRow; iRow <= endRow; iRow++)
            {
                {
                    // An empty level cell converts to 0 and gets the special level-0 style. Text
                    // that is not a number throws, which ends the method with false.
                    dynamic x = rng.Worksheet.Cells[iRow, startCol+colIndexLevel].Value;
                    try
                    {
                        int Level = Convert.ToInt32(x);
                        bool GeneralStyleApplied = false;
                        // is it target unselected?
                        if (target == TypeOfMapping.Target)
                        {
                            try
                            {
                                // On target sheets, a row without "X" in sheet column A gets the
                                // unselected style, and the level styling below is skipped.
                                // Failures reading or styling here are ignored.
                                if ((string)rng.Worksheet.Cells[iRow, 1].Text != "X")
                                {
                                    rng.Worksheet.Cells[iRow, startCol + colIndex].Style = "IXDAZATargetUnselected";
                                    GeneralStyleApplied = true;
                                }
                            } catch { }
                        }
                        if (!GeneralStyleApplied)
                        {
                            if (Level != 0)
                            {
                                // Parent rows get a numbered style capped at 7. For example, level
                                // 9 on a source common column gives "QDVSOurceCommon7".
                                if (rowsWithTotal.Contains(iRow))
                                {
                                    rng.Worksheet.Cells[iRow, startCol + colIndex].Style = stylePrefix + Math.Min(Level, 7).ToString(); // level 0 is a reserved special cases
                                }
                                else
                                {
                                    // Non-parent rows are styled as "LastLevel" on target sheets
                                    // only. On source sheets they keep their current style.
                                    if (target == TypeOfMapping.Target) rng.Worksheet.Cells[iRow, startCol + colIndex].Style = stylePrefix + "LastLevel";
                                }

                            }
                            else
                            {
                                // Level 0 always gets the "0" style, whether or not the row is a
                                // parent.
                                rng.Worksheet.Cells[iRow, startCol + colIndex].Style = stylePrefix + "0";
                            }
                            // When the styled column is the level column itself, the indent shows
                            // the hierarchy depth.
                            if (colIndex == colIndexLevel)
                            {
                                // indentation
                                rng.Worksheet.Cells[iRow, startCol + colIndex].HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                                rng.Worksheet.Cells[iRow, startCol + colIndex].IndentLevel = Level;
                            }
                        }
                    }
                    catch { return false; }
                }
            }
            return true;
        }


        /// <summary>
        /// Keeps the import and customer starting positions pointing at a renamed sheet. For
        /// example, "Old!A1" with oldName "Old" and newName "Data" becomes "Data!A1". The trailing
        /// '!' in the match stops "Old" from matching a setting for "OldSheet".
        /// </summary>
        public void CheckAndRenameWorksheetParameters(string oldName , string newName)
        {
            var Param = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            if (!string.IsNullOrEmpty(Param) && Param.StartsWith(oldName + "!")) Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, newName + Param.Substring(oldName.Length));

            Param = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
            if (!string.IsNullOrEmpty(Param) && Param.StartsWith(oldName + "!")) Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamCustomerStartingPosition, newName + Param.Substring(oldName.Length));

        }

        /// <summary>
        /// SumIf, AverageIf and NumberIf map to the SUMIF, AVERAGEIF and COUNTIF worksheet
        /// functions in the Compute methods.
        /// </summary>
        public enum ExcelFunction { SumIf = 0, AverageIf, NumberIf }
        /// <summary>
        /// Writes a conditional aggregate into row rowIndex for every parent column in
        /// colsWithTotal. The aggregate covers the columns just to its right that are exactly one
        /// level deeper. rowIndex and rowIndexLevel are offsets from the range's first row, while
        /// the entries in colsWithTotal are absolute column numbers.
        /// </summary>
        public void  ComputeColumnsWithFunction(Excel.Range rng, int rowIndex, int rowIndexLevel, ref List<int> colsWithTotal, ExcelFunction Function)
        {
            var shg = rng.Worksheet;
            int colstart = rng.Column;
            int colend = rng.Column + rng.Columns.Count - 1;
            int rowstart = rng.Row;

            string functionName = "SUMIF";
            if (Function == ExcelFunction.AverageIf) functionName = "AVERAGEIF";
            else if (Function == ExcelFunction.NumberIf) functionName = "COUNTIF";

            // Both rows are read once into 1-based object arrays so the loop works in memory. The
            // whole formula row is then written back in one call.
            object[,] cl = ExcelFeatures.GetRange(shg, rowstart + rowIndexLevel, colstart, rowstart + rowIndexLevel, colend).Value2;
            // Reading the existing R1C1 formulas means every column not in colsWithTotal is
            // written back unchanged.
            object[,] fr = ExcelFeatures.GetRange(shg, rowstart + rowIndex, colstart, rowstart + rowIndex, colend).FormulaR1C1;

            for (int i = 0; i < colsWithTotal.Count; i++)
            {
                try
                {
                    int index = colsWithTotal[i];
                    // Converts the absolute column number to a 1-based array index. For example,
                    // with colstart 3, column 5 is index 3.
                    int lineLevel = Convert.ToInt32(cl[1, index - colstart +1]);
                    // the formula needs to end up on the next line not lower or equal level
                    int rowIndexS1 = index+1;
                    // Walks right until a column's level is at or above this one, or the range
                    // ends. An empty or unreadable level cell also stops the walk, since null
                    // converts to 0.
                    while (rowIndexS1 <= colend)
                    {
                        try
                        {
                            if (Convert.ToInt32(cl[1, rowIndexS1 - colstart+1]) <= lineLevel) { break; }
                        }
                        catch { break; }
                        rowIndexS1++;
                    }

                    // Example: parent column 5 at level 1, columns 6 to 8 deeper, column 9 back at
                    // level 1, so the walk ends at 9. With a level row of 2, this gives
                    // =SUMIF(R2C6:R2C8,2,RC[1]:RC[3]).
                    string formula = string.Format("={0}(R{1}C{2}:R{3}C{4},{5},RC[1]:RC[{6}])", functionName,
                  rowstart + rowIndexLevel, index + 1, rowstart + rowIndexLevel, rowIndexS1 - 1, lineLevel + 1, rowIndexS1 - index - 1);
                    // Any failure for one column is swallowed, and that column keeps its previous
                    // formula.
                    fr[1, index - colstart+1] = formula;
                }
                catch { }
            }
            ExcelFeatures.GetRange(shg, rowstart + rowIndex, colstart, rowstart + rowIndex, colend).FormulaR1C1 = fr;
        }

#pragma warning disable CS0618 // Type or member is obsolete
        /// <summary>
        /// Same result as ComputeColumnsWithFunction, but it reads each level cell and writes each
        /// formula through separate cell calls. The level cell is read from column index directly,
        /// without adding the range's start column.
        /// </summary>
        [Obsolete]
        public void ComputeColumnsWithFunction1(Excel.Range rng, int rowIndex, int rowIndexLevel, ref List<int> colsWithTotal, ExcelFunction Function)
        {
            var shg = rng.Worksheet;
            int colend = rng.Column + rng.Columns.Count - 1;
            int rowstart = rng.Row;

            string functionName = "SUMIF";
            if (Function == ExcelFunction.AverageIf) functionName = "AVERAGEIF";
            else if (Function == ExcelFunction.NumberIf) functionName = "COUNTIF";

            for (int i= 0; i< colsWithTotal.Count; i++)
            {
                try
                {
                    int index = colsWithTotal[i];
                    int lineLevel = Convert.ToInt32(shg.Cells[rowstart + rowIndexLevel, index].Value2);
                    // the formula needs to end up on the next line not lower or equal level
                    int rowIndexS1 = index+1;
                        while (rowIndexS1 <= colend)
                        {
                            try
                            {
                                if (Convert.ToInt32(shg.Cells[rowstart + rowIndexLevel, rowIndexS1].Value2) <= lineLevel) { break; }
                            }
                            catch { break; }
                            rowIndexS1++;
                        }

                        string formula = string.Format("={0}(R{1}C{2}:R{3}C{4},{5},RC[1]:RC[{6}])", functionName,
                      rowstart + rowIndexLevel, index + 1, rowstart + rowIndexLevel, rowIndexS1 - 1, lineLevel + 1, rowIndexS1 - index - 1);
                        shg.Cells[rowstart + rowIndex, index].FormulaR1C1 = formula;

                }
                catch { }
            }
        }
#pragma warning restore CS0618 // Type or member is obsolete

        /// <summary>
        /// Fills the level column from the numbering column. Each level is the count of segments
        /// ExplodeSequence returns for the numbering text, and that count also sets the cell's
        /// indent. Rows with empty numbering are skipped. The first failure returns false, and rows
        /// already written stay changed.
        /// </summary>
        public bool ComputeLevels(Excel.Range rng, int colIndexNumbering, int colIndexLevel)
        {
            int startRow = rng.Row;
            int startCol = rng.Column;
            int endRow = startRow + rng.Rows.Count - 1;
            for (int iRow = startRow; iRow <= endRow; iRow++)
            {
                try
                {
                    string numbering = Convert.ToString(rng.Worksheet.Cells[iRow, startCol + colIndexNumbering].Value2);
                    if (!string.IsNullOrEmpty(numbering))
                    {
                        int Level = numbering.ExplodeSequence().Length;
                        Excel.Range levelCell = rng.Worksheet.Cells[iRow, startCol + colIndexLevel];
                        levelCell.Value = Level;
                        levelCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                        levelCell.IndentLevel = Level;
                    }
                }
                catch { return false; }
            }
            return true;
        }

        /// <summary>
        /// Returns the absolute column numbers whose level, read along row rowIndexLevel, is lower
        /// than the next column's level. For example, levels 1,2,2,1 return just the first column.
        /// </summary>
        public List<int> GetColumnsWithTotal(Excel.Range rng,  int rowIndexLevel)
        {
            List<int> colsWithTotal = new List<int>();
            var shg = rng.Worksheet;
            int rowstart = rng.Row;
            int colstart = rng.Column;

            for (int i = 0; i < rng.Columns.Count; i++)
            {
                try
                {
                    int lineLevel = Convert.ToInt32(shg.Cells[rowstart + rowIndexLevel, colstart + i].Value2);
                    // The last column is compared with the cell just past the range. That cell is
                    // usually empty, which converts to 0, so the last column is normally not
                    // added.
                    int nextlineLevel = Convert.ToInt32(shg.Cells[rowstart + rowIndexLevel, colstart + i + 1].Value2); //intentional it ll not be negative where level is zero
                    if (lineLevel < nextlineLevel)
                    {
                        colsWithTotal.Add(colstart + i);
                    }
                }
                catch { }
            }
            return colsWithTotal;
        }

        /// <summary>
        /// Row-wise counterpart of ComputeColumnsWithFunction. For each parent row in
        /// rowsWithTotal, it writes into column colIndex an aggregate of the rows directly below it
        /// that are exactly one level deeper. Both column arguments are offsets from the range's
        /// first column.
        /// </summary>
        public void ComputeRowsWithFunction(Excel.Range rng, int colIndex, int colIndexLevel, ref List<int> rowsWithTotal, ExcelFunction Function)
        {
            var shg = rng.Worksheet;
            int rowend = rng.Row + rng.Rows.Count - 1;
            int colstart = rng.Column;

            string functionName = "SUMIF";
            if (Function == ExcelFunction.AverageIf) functionName = "AVERAGEIF";
            else if (Function == ExcelFunction.NumberIf) functionName = "COUNTIF";

            // Level and formula columns are each read once as 1-based arrays, with the first index
            // being the row. Non-parent rows keep their existing formulas when the array is
            // written back.
            object[,] cl = ExcelFeatures.GetRange(shg, rng.Row, colstart + colIndexLevel, rowend, colstart + colIndexLevel).Value2;
            object[,] fr = ExcelFeatures.GetRange(shg, rng.Row, colstart + colIndex, rowend, colstart + colIndex).FormulaR1C1;

            for (int i = 0; i < rowsWithTotal.Count; i++)
            {
                try
                {
                    int index = rowsWithTotal[i];
                    // Example: the range starts at row 10 and the parent is row 12, so the array
                    // index is 3.
                    int lineLevel = Convert.ToInt32(cl[index - rng.Row +1, 1]);
                    // the formula needs to end up on the next line not lower or equal level
                    int rowIndexS1 = index+1;
                    while (rowIndexS1 <= rowend)
                    {
                        try
                        {
                            if (Convert.ToInt32(cl[rowIndexS1 - rng.Row+1, 1]) <= lineLevel) { break; }
                        }
                        catch { break; }
                        rowIndexS1++;
                    }
                    // Example: row 10 at level 1, rows 11 and 12 at level 2, and row 13 at level 1
                    // stops the walk. With the level column in C4, this gives
                    // =SUMIF(R11C4:R12C4,2,R[1]C:R[2]C) in row 10.
                    string formula = string.Format("={0}(R{1}C{2}:R{3}C{4},{5},R[1]C:R[{6}]C)", functionName,
                index + 1, colstart + colIndexLevel, rowIndexS1 - 1, colstart + colIndexLevel, lineLevel + 1, rowIndexS1 - index - 1);
                    fr[ index-rng.Row+1,1] = formula;
                }
                catch { }
            }
            // A single write of the whole column array replaces the per-cell writes used by
            // ComputeRowsWithFunction1.
            ExcelFeatures.GetRange(shg, rng.Row, colstart + colIndex, rowend, colstart + colIndex).FormulaR1C1 = fr;
        }

#pragma warning disable CS0618 // Type or member is obsolete
        /// <summary>
        /// Same formulas as ComputeRowsWithFunction, built with one cell call per read and per
        /// write.
        /// </summary>
        [Obsolete]
        public void ComputeRowsWithFunction1(Excel.Range rng, int colIndex, int colIndexLevel, ref List<int> rowsWithTotal, ExcelFunction Function)
        {
            var shg = rng.Worksheet;
            int rowend = rng.Row + rng.Rows.Count - 1;
            int colstart = rng.Column;

            string functionName = "SUMIF";
            if (Function == ExcelFunction.AverageIf) functionName = "AVERAGEIF";
            else if (Function == ExcelFunction.NumberIf) functionName = "COUNTIF";

            for (int i = 0; i < rowsWithTotal.Count; i++)
            {
                try
                {
                    int index = rowsWithTotal[i];
                    int lineLevel = Convert.ToInt32(shg.Cells[index, colstart+colIndexLevel].Value2);
                    // the formula needs to end up on the next line not lower or equal level
                    int rowIndexS1 = index + 1;
                    while (rowIndexS1 <= rowend)
                    {
                        try
                        {
                            if (Convert.ToInt32(shg.Cells[rowIndexS1, colstart + colIndexLevel].Value2) <= lineLevel) { break; }
                        }
                        catch { break; }
                        rowIndexS1++;
                    }
                    string formula = string.Format("={0}(R{1}C{2}:R{3}C{4},{5},R[1]C:R[{6}]C)", functionName,
                        index + 1, colstart+colIndexLevel, rowIndexS1 - 1, colstart + colIndexLevel, lineLevel + 1, rowIndexS1 - index - 1);
                    shg.Cells[index, colstart + colIndex].FormulaR1C1 = formula;
                }
                catch { }
            }
        }
#pragma warning restore CS0618 // Type or member is obsolete

        /// <summary>
        /// Returns absolute row numbers whose level is lower than the level of the row below. This
        /// is the list that ComputeRowsWithFunction and ApplyContentStyles expect. An unreadable
        /// level on either row skips that row silently.
        /// </summary>
        public List<int> GetRowsWithTotal(Excel.Range rng, int colIndexLevel = 0)
        {
            List<int> rowsWithTotal = new List<int>();
            var shg = rng.Worksheet;
            int rowstart = rng.Row;
            int colstart = rng.Column;

            for (int i = 0; i < rng.Rows.Count; i++)
            {
                try
                {
                    int lineLevel = Convert.ToInt32(shg.Cells[rowstart + i, colstart + colIndexLevel].Value2);
                    int lineNextlineLevel = Convert.ToInt32(shg.Cells[rowstart + i + 1, colstart + colIndexLevel].Value2); //intentional it ll not be negative where level is zero
                    if (lineLevel < lineNextlineLevel)
                    {
                        rowsWithTotal.Add(rowstart + i);
                    }
                }catch { }
            }
            return rowsWithTotal;
        }


        /// <summary>
        /// Recursively groups rows topline to bottomline into Excel outline groups, using the depth
        /// values in column columnPositionForDepth. The sheet is passed by ref, and the method
        /// works one level per call.
        /// </summary>
        public void GroupLevel(int topline, int bottomline, int level, ref Excel.Worksheet mappingSheet, int columnPositionForDepth)
        {
            // Recursion stops once level passes 8.
            if (level > 8) return;

            int topgrouping = 0;
            int lastlineproceed;
            for (int row = topline; row <= bottomline; row++)
            {
                // is there a grouping to perform at this level ?
                int stylelst = Convert.ToInt32(mappingSheet.Cells[row, columnPositionForDepth].value);
                int stylenextlst = Convert.ToInt32(mappingSheet.Cells[row + 1, columnPositionForDepth].value);

                // A row at this level followed by a row one level deeper opens a group, starting
                // on that deeper row. The check reads row+1 even on the last row, which then sees
                // the cell below the block.
                if (stylelst == level && stylenextlst == level + 1 && topgrouping == 0)
                {
                    //start topgrouping
                    topgrouping = row + 1;
                }
                else if (topgrouping > 0)
                {
                    // An open group closes when the scan returns to this level or shallower, or
                    // reaches bottomline, but not when both this row and the next sit exactly at
                    // this level.
                    if (stylelst <= level || row == bottomline)
                    {
                        if (stylelst != level || stylenextlst != level)
                        {
                            // The group ends on the row before the closing row, or includes
                            // bottomline itself when the scan ran out.
                            lastlineproceed = row < bottomline ? row-1 : row ;
                            // Example at level 1: rows 5 (1), 6 (2), 7 (2), 8 (1) and 9 (2). Row 5
                            // opens the group at 6, and row 8 closes it as rows 6 to 7. The
                            // backward search then keeps 7, the recursion runs on rows 6 to 7 at
                            // level 2, and a new group may start at row 9.
                            mappingSheet.Range[mappingSheet.Cells[topgrouping, columnPositionForDepth], mappingSheet.Cells[lastlineproceed, columnPositionForDepth]].EntireRow.Group();
                            //reduce lastlineproceed until same level as level
                            for (int i = lastlineproceed; i >= topgrouping+1; i--)
                            {
                                if (Convert.ToInt32(mappingSheet.Cells[i, columnPositionForDepth].value) > level)
                                {
                                    lastlineproceed = i; break;
                                }
                            }

                            // Before recursing, the loop above trims the range back to its last
                            // row that is deeper than this level.
                            GroupLevel(topgrouping, lastlineproceed,  level + 1, ref mappingSheet, columnPositionForDepth);
                            topgrouping = row + 1;
                            // A group that closed on a level-0 row ends this call, because level 0
                            // marks the end of the hierarchy block.
                            if (row != bottomline && stylelst == 0) // did we make a grouping finishing at 0
                            {
                                break;
                            }
                        }
                    }
                }
                // A level-0 row anywhere after the first row also stops the scan.
                if (stylelst == 0 && row != topline) break;
            }
        }

        /// <summary>
        /// Scores how likely a range holds long free text. The score is the fraction of non-empty
        /// cells: positive when the longest text reaches 10 characters and at least one cell is all
        /// letters, negative otherwise. A single-cell range returns -1.
        /// </summary>
        public double GuessIfLongText(Excel.Range whereToSearch)
        {
            int minLen = 99999;
            int maxLen = 0;
            bool allLetters = false;
            int histocount = 0;
            int startrow = whereToSearch.Row;
            int endrow = startrow + whereToSearch.Rows.Count - 1;
            int startcol = whereToSearch.Column;
            int endcol = startcol + whereToSearch.Columns.Count - 1;
            if ((endcol == startcol) && (endrow == startrow)) return -1;
            for (int r = startrow; r <= endrow; r++)
            {
                for (int c = startcol; c <= endcol; c++)
                {
                    string sv = whereToSearch.Worksheet.Cells[r, c]?.Text;
                    if (!string.IsNullOrEmpty(sv))
                    {
                        histocount++;
                        minLen = Math.Min(minLen, sv.Length); maxLen = Math.Max(maxLen, sv.Length);
                        // One all-letter cell anywhere is enough to set the flag.
                        if (sv.IsAllLetters()) allLetters = true;
                    }
                }
            }
            // The cell count is stored as a double so the division below gives a fraction. For
            // example, 6 filled cells in a 2x5 range give 0.6 or -0.6.
            double totalCellsInRange = (endcol - startcol + 1) * (endrow - startrow + 1);
            if (maxLen >= 10 && allLetters && histocount > 0)
            {
                return (histocount / totalCellsInRange) * 1;
            }
            {
                            return (histocount / totalCellsInRange) * -1;
            }
        }

        /// <summary>
        /// Scores how likely a range holds hierarchical numbering by classifying each segment from
        /// ExplodeSequence as letters (A), digits (N) or mixed (M). The sign of the result says
        /// whether every cell follows one consistent pattern.
        /// </summary>
        public double GuessIfNumbering(Excel.Range whereToSearch)
        {
            if (whereToSearch.Columns.Count ==0) return -1;
            List <string[]> items = new List<string[]>();

            bool notAllTogether;
            string pattern = "";
            int histocount = 0;
            int startrow = whereToSearch.Row;
            int endrow = startrow + whereToSearch.Rows.Count - 1;
            int startcol = whereToSearch.Column;
            int endcol = startcol + whereToSearch.Columns.Count - 1;
            notAllTogether = false; // one should stop

            for (int r = startrow; r <= endrow; r++)
            {
                for (int c = startcol; c <= endcol; c++)
                {
                    string sv = whereToSearch.Worksheet.Cells[r, c]?.Text;
                    if (!string.IsNullOrEmpty(sv))
                    {
                        histocount++;
                        {
                            // what is the evolution pattern
                            // if there are letters they should appear in chain and start at
                            string[] s1 = sv.ExplodeSequence();
                            // Any cell splitting into more than 10 segments rejects the range with
                            // -1.
                            if (s1.Length > 10) notAllTogether = true;
                            items.Add(s1);
                        }
                    }
                }
            }
            // An empty range, or one with no text at all, also returns -1.
            if (notAllTogether || items.Count < 1) return -1;

            // Each item extends the shared pattern with its extra segments. It must then match the
            // pattern position by position, so ["A","1"] followed by ["B","2","3"] gives "ANN",
            // while a later ["1"] breaks the match.
            foreach(string[] x in items)
            {
                if (x.Length> pattern.Length)
                {
                    for (int u = pattern.Length; u < x.Length; u++)
                    {
                        if (x[u].IsAllLetters()) pattern += "A";
                        else if (x[u].IsAllDigits()) pattern += "N";
                        else pattern += "M";
                    }
                }
                // just verify that all letters are at the start

                for (int u = 0; u < x.Length; u++)
                {
                    string a = x[u];
                    string p;
                    if (a.IsAllLetters()) p = "A";
                    else if (a.IsAllDigits()) p = "N";
                    else p = "M";
                    // The pattern is always at least as long as x here, because it was extended
                    // first.
                    if (p != pattern.Substring(u,1)) notAllTogether = true;
                }
                if (notAllTogether) break;
            }
            // A pattern of a single digit segment returns a fixed 0.1, before the consistency
            // result is considered.
            if (pattern == "N") return 0.1;
            // The same fill fraction as in GuessIfLongText, made positive for a consistent pattern
            // and negative otherwise.
            double totalCellsInRange =(endcol-startcol+1) * (endrow-startrow+1);
            if (!notAllTogether)
            {
                return (histocount / totalCellsInRange) * 1; // we say less than one to make it less preferred than the 'key'
            }
            {
                return (histocount / totalCellsInRange) * -1; // we say less than one to make it less preferred than the 'key'
            }
        }
        /// <summary>
        /// Looks up a setting by name in column A of the parameter sheet and returns the column B
        /// value. An Index other than -1 adds a suffix, so "Foo" with Index 3 looks for "Foo_3".
        /// The default is returned when there is no matching workbook, no parameter sheet, or no
        /// matching name.
        /// </summary>
        public object ParameterGet(string ParamName,object DefaultValue=null, int Index=-1)
        {
            var X = DefaultValue;
            // Reads only when the workbook recorded in Global.goExcelActiveWorkbook is the one
            // currently active. ParameterSet has no such check.
            if (Global.goExcelActiveWorkbook != null && Global.goExcelActiveWorkbook == Globals.ThisAddIn.Application.ActiveWorkbook)
            {
                var workbook = Globals.ThisAddIn.Application.ActiveWorkbook;
                int sheetIndex = workbook.SheetExists(Global.QDVXLS_ParamSheetName, false);
                if (sheetIndex == -1) { return DefaultValue; }
                Excel.Worksheet wsh = workbook.Sheets[sheetIndex];

                var paramName =  ParamName + (Index != -1 ? "_"+Index.ToString() : "");
                var foundCell = ((Excel.Range)wsh.Range["A1:A9999"]).FindTextInRange(paramName, Excel.XlFindLookIn.xlValues);
                if (foundCell != null)
                {
                    int rowstart = foundCell.Row;
                    int columnPositionForValue = 2;
                    // Value2 is returned raw, so numbers come back as double and empty cells as
                    // null.
                    X = wsh.Cells[rowstart, columnPositionForValue].Value2;
                }

            }
            return X;
        }

        /// <summary>
        /// Returns null, not "", when neither the setting nor DefaultValue exists. The sheet-name
        /// getters depend on this and catch the resulting exception.
        /// </summary>
        public string ParameterGetAsString(string ParamName, object DefaultValue= null, int Index = -1)
        {
            return ParameterGet(ParamName, DefaultValue,Index)?.ToString();
        }
        public int? ParameterGetAsInt(string ParamName, object DefaultValue = null, int Index = -1)
        {
            var X = ParameterGet(ParamName, DefaultValue, Index);

            // DefaultValue must be null or a boxed int for this cast to succeed. Stored values go
            // through Convert.ToInt32, so a stored double is rounded.
            return X == null ? (int?)DefaultValue : Convert.ToInt32(X);
        }

        /// <summary>
        /// Writes a setting into the parameter sheet of the active workbook, creating the sheet
        /// when needed. An existing name has its column B value overwritten. A new name is appended
        /// on the row after the sheet's last used cell.
        /// </summary>
        public void ParameterSet(string paramName, object paramValue, int Index = -1)
        {
            if (Globals.ThisAddIn.Application.ActiveWorkbook != null)
            {
                var workbook = Globals.ThisAddIn.Application.ActiveWorkbook;
                int sheetIndex = workbook.SheetCheckAndCreate(Global.QDVXLS_ParamSheetName);
                Excel.Worksheet wsh = workbook.Sheets[sheetIndex];
                // Outside the IDE the sheet is made very hidden, so users cannot unhide it from
                // the Excel UI. When run from the IDE it stays visible for inspection.
                if (Globals.ThisAddIn.IsRunFromIDE)
                {
                    wsh.Visible = Excel.XlSheetVisibility.xlSheetVisible;
                }
                else
                {
                    wsh.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden;
                }
                var fullParamName = paramName + (Index != -1 ? "_" + Index.ToString() : "");
                var foundCell = ((Excel.Range)wsh.Range["A1:A9999"]).FindTextInRange(fullParamName, Excel.XlFindLookIn.xlValues);
                if (foundCell == null)
                {
                    // The last cell of the used area, found through SpecialCells, gives the append
                    // row.
                    var lr = wsh.Range["A1:A9999"].SpecialCells(Excel.XlCellType.xlCellTypeLastCell).Row;
                    foundCell = wsh.Cells[lr + 1, 1];
                    foundCell.Value2 = fullParamName;
                }
                if (foundCell != null)
                {
                    int rowstart = foundCell.Row;
                    int columnPositionForValue = 2;
                    wsh.Cells[rowstart, columnPositionForValue].Value2 = paramValue;
                }                
            }
        }
        /// <summary>
        /// Returns the A/N/M segment pattern built the same way as in GuessIfNumbering, but without
        /// checking that each cell matches it. It returns "" for an empty or text-free range, or
        /// when any cell has more than 10 segments.
        /// </summary>
        public string PatternOfNumbering (Excel.Range whereToSearch)
        {
            if (whereToSearch.Columns.Count == 0) return "";
            List<string[]> items = new List<string[]>();

            bool notAllTogether;
            string pattern = "";
            int histocount = 0;
            int startrow = whereToSearch.Row;
            int endrow = startrow + whereToSearch.Rows.Count - 1;
            int startcol = whereToSearch.Column;
            int endcol = startcol + whereToSearch.Columns.Count - 1;
            notAllTogether = false; // one should stop

            for (int r = startrow; r <= endrow; r++)
            {
                for (int c = startcol; c <= endcol; c++)
                {
                    string sv = whereToSearch.Worksheet.Cells[r, c]?.Text;
                    if (!string.IsNullOrEmpty(sv))
                    {
                        histocount++;
                        {
                            // what is the evolution pattern
                            // if there are letters they should appear in chain and start at
                            string[] s1 = sv.ExplodeSequence();
                            if (s1.Length > 10) notAllTogether = true;
                            items.Add(s1);
                        }
                    }
                }
            }
            if (notAllTogether || items.Count < 1) return "";

            foreach (string[] x in items)
            {
                if (x.Length > pattern.Length)
                {
                    for (int u = pattern.Length; u < x.Length; u++)
                    {
                        if (x[u].IsAllLetters()) pattern += "A";
                        else if (x[u].IsAllDigits()) pattern += "N";
                        else pattern += "M";
                    }
                }
            }
            return pattern;
        }
        /// <summary>
        /// Protects or unprotects a sheet and keeps the ribbon protection button's label in step.
        /// When the sheet is the active one, the label shows the opposite action.
        /// </summary>
        public void ProtectSheet(Excel.Worksheet sh, bool Protection = true, bool NoChangeInProtectedObjects = false)
        {
            if (Protection)
            {
                // With NoChangeInProtectedObjects, Excel's default protection applies. Otherwise
                // only cell contents are locked, formatting stays allowed, drawing objects stay
                // editable, and selection is limited to unlocked cells.
                if (NoChangeInProtectedObjects)
                {
                    sh.Protect();
                }
                else
                {
                    sh.Protect(DrawingObjects: false, Contents: true, AllowFormattingCells: true, AllowFormattingColumns: true, AllowFormattingRows: true);
                    sh.EnableSelection = Excel.XlEnableSelection.xlUnlockedCells;
                }
                if (sh ==Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet)
                    ZenreNexRibbon.ribbon.btnSHEETPROTECTION.Label = Properties.Resources.XLUnprotect;

            }
            else
            {
                sh.Unprotect();
                if (sh == Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet)
                    ZenreNexRibbon.ribbon.btnSHEETPROTECTION.Label = Properties.Resources.XLProtect;
            }

        }
        /// <summary>
        /// save in workbook the last IXDAZA file name used, with its size and date
        /// </summary>
        public bool SaveIxdazaFileNameToWorkbook(string ixdazaFileName)
        {
            // The file name is saved before the file is opened through FileInfo. If the file is
            // missing, reading Length throws after the name is already stored.
            ParameterSet(Global.QDVXLS_ParamQDVFileName, ixdazaFileName);
            // Size and UTC last-write ticks are stored as strings, so they can later be compared
            // against the file on disk.
            FileInfo nFile = new FileInfo(ixdazaFileName);
            ParameterSet(Global.QDVXLS_ParamQDVFileSize, nFile.Length.ToString());
            ParameterSet(Global.QDVXLS_ParamQDVFileDateTime, nFile.LastWriteTimeUtc.Ticks.ToString());
            return true;
        }

        /// <summary>
        /// Sets the window caption to the workbook name, adding " [IXDAZA-&gt;…]" only when
        /// ExtraInfo is not empty. For example, "Book1.xlsx [IXDAZA-&gt;Import]".
        /// </summary>
        public void SetApplicationTitle(string ExtraInfo)
        {
            Globals.ThisAddIn.Application.ActiveWindow.Caption = Globals.ThisAddIn.Application.ActiveWorkbook.Name + (ExtraInfo != "" ? " [IXDAZA->"+ExtraInfo+"]": "");
        }


    }
}
