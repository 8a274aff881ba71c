/*
 * Rebuilds a pasted customer table on the mapping sheet into a numbered, totalled and styled
 * target table. Worksheet parameters give the table's starting range and the positions of its
 * level, item and description columns. The single method first scores the columns left of the
 * description column to see whether a second column also looks like numbering, and may copy that
 * column's values into blank cells of the configured item column. It then finds total rows from
 * the level column, writes SUMIF totals into the value columns, styles each column and regroups
 * the rows into an outline.
 */
using DevExpress.XtraEditors;
using Microsoft.Office.Interop.Excel;
using SpreadsheetGear;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Windows.Forms;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        /// <summary>
        /// transform a copied of a table into a Numbered table and adding reference to the aggegated data
        /// </summary>
        public static ReturnValue TargetRefreshFromValue()
        {
            // The result is marked OK up front and no path here changes it, so any failure reaches
            // the caller as an exception from the Excel calls.
            ReturnValue oMyReturn = new ReturnValue();
            oMyReturn.ResultOK = true;

            int iNbColDescription = -1;
            int iColIndexNumbering = -1;
            int iNbColumnHeader = -1;
            int iColIndex = 0;
            ExcelFeatures.ScreenUpdatingStatusSave(false); // Disable Refresh Screen
            // Falls back to the active sheet when the workbook has no sheet with the configured
            // customer mapping name, so everything below then works on that sheet.
            Worksheet eCustomerNumbering = ExcelFeatures.GetWorksheet(Global.goExcelActiveWorkbook, Global.goExcelCommonFeatures.CustomerMappingSheetName) ??
                Global.goExcelActiveWorkbook.ActiveSheet;

            Dictionary<int, string> oColumnName = new Dictionary<int, string>();

            string sRangeForValues = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
            Range rConfiguration = eCustomerNumbering.Range[sRangeForValues];
            // These three positions are used as column offsets inside rConfiguration through
            // RangeToSingleColumnRange.
            iNbColDescription = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosDescription, 0));
            iColIndexNumbering = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosItem, 0));
            iNbColumnHeader = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamCustomerPosLevel, 0));

            Dictionary<int, double> oListColNumbering = new Dictionary<int, double>();
            // Seeding the configured item column with 0.99 keeps it among the candidates even if
            // its own guess is zero, and a positive guess replaces the seed. dScoreMax starts at
            // 0.01, so it reaches 1 only if some column scores exactly 1.
            oListColNumbering[iColIndexNumbering] = 0.99;
            iColIndex = 0;
            double dScoreMax = 0.01;
            Range rColumn = ExcelFeatures.RangeToSingleColumnRange(rConfiguration, iColIndex);
            // Only columns left of the description column are scored. For example, with
            // iNbColDescription 3 the offsets tested are 0, 1 and 2, and the loop also ends early
            // if no column is returned.
            while (rColumn != null)
            {
                double dScore = Global.goExcelCommonFeatures.GuessIfNumbering(rColumn);
                if (dScore > 0)
                {
                    oListColNumbering[iColIndex] = dScore;
                }
                dScoreMax = Math.Max(dScoreMax, dScore);
                iColIndex++;
                if (iColIndex >= iNbColDescription)
                {
                    break;
                }
                rColumn = ExcelFeatures.RangeToSingleColumnRange(rConfiguration, iColIndex);
            }
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rColumn);

            var rNumbering = ExcelFeatures.RangeToSingleColumnRange(rConfiguration, iColIndexNumbering);
            int iRowStartNumbering = rNumbering.Row;
            int iRowEndNumbering = iRowStartNumbering + rNumbering.Rows.Count - 1;
            int icolStartNumbering = rNumbering.Column;

            // A count of 2 means exactly one column besides the configured item column scored
            // above zero. If any column scored exactly 1, nothing is copied.
            if (oListColNumbering.Count == 2)
            {
                if (dScoreMax != 1)
                {
                    int iColNumbering2 = oListColNumbering.Keys.First(x => x != iColIndexNumbering);
                    Range rNumbering2 = ExcelFeatures.RangeToSingleColumnRange(rConfiguration, iColNumbering2);
                    string sPattern1 = Global.goExcelCommonFeatures.PatternOfNumbering(rNumbering);
                    string sPattern2 = Global.goExcelCommonFeatures.PatternOfNumbering(rNumbering2);
                    // When the configured column's pattern begins with the other column's pattern,
                    // the other column's values are used to fill the configured column's blanks.
                    if (sPattern1.StartsWith(sPattern2)) // so we take the 2nd one
                    {
                        int iColumnToCopy = rNumbering2.Column;

                        for (int iRow = iRowStartNumbering; iRow <= iRowEndNumbering; iRow++)
                        {
                            // Cells are converted to strings, so a cell holding a number rather than
                            // text is read as its text form.
                            string sValueNumbering = Convert.ToString((object)eCustomerNumbering.Cells[iRow, icolStartNumbering].Value);
                            string sValueToCopy = Convert.ToString((object)eCustomerNumbering.Cells[iRow, iColumnToCopy].Value);
                            if (String.IsNullOrEmpty(sValueNumbering) &&
                                !String.IsNullOrEmpty(sValueToCopy))
                            {
                                // The value is written as a formula that returns a string literal,
                                // so a copied 1.2 becomes ="1.2" and stays text. Only blank cells
                                // whose partner cell has a value are filled, so existing numbering
                                // is kept.
                                eCustomerNumbering.Cells[iRow, icolStartNumbering].Formula = "=\"" + eCustomerNumbering.Cells[iRow, iColumnToCopy].Value2 + "\"";
                            }
                        }
                    }
                }
            }

            // The level column decides which rows are total rows, and this list is passed by ref
            // to every later call, which may change it.
            List<int> oListRowForSum = Global.goExcelCommonFeatures.GetRowsWithTotal(rConfiguration, iNbColumnHeader);
            iColIndex = iNbColDescription + 1;
            // Each column index from one past the description column, while it is below the
            // range's column count, gets SUMIF results on the total rows.
            for (; iColIndex < rConfiguration.Columns.Count; iColIndex++) // for each column after the header one
            {
                Global.goExcelCommonFeatures.ComputeRowsWithFunction(rConfiguration, iColIndex, iNbColumnHeader, ref oListRowForSum, CommonFeatures.ExcelFunction.SumIf);
            }

            // row levels
            Global.goExcelCommonFeatures.ApplyContentStyles(CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common, rConfiguration, iNbColumnHeader, iNbColumnHeader, ref oListRowForSum);

            // Column numbering
            Global.goExcelCommonFeatures.ApplyContentStyles(CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common, rConfiguration, iColIndexNumbering, iNbColumnHeader, ref oListRowForSum);

            // Column description
            Global.goExcelCommonFeatures.ApplyContentStyles(CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common, rConfiguration, iNbColDescription, iNbColumnHeader, ref oListRowForSum);

            iColIndex = iNbColDescription + 1;
            for (; iColIndex < rConfiguration.Columns.Count; iColIndex++) // for each column after the header one
            {
                // The value columns take the Column style, while the level, item and description
                // columns above take the Common style.
                Global.goExcelCommonFeatures.ApplyContentStyles(CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Column, rConfiguration, iColIndex, iNbColumnHeader, ref oListRowForSum);
            }

            // data
            ExcelFeatures.RangeToSingleColumnRange(rConfiguration, iNbColDescription).EntireColumn.AutoFit();

            // Any existing outline on the range is cleared first, so the grouping below starts
            // from a flat table.
            rConfiguration.ClearOutline();

            // Groups the rows covered by the numbering column at level 1. The last argument is the
            // sheet column of the level field, which is the range's first column plus the level
            // offset.
            Global.goExcelCommonFeatures.GroupLevel(iRowStartNumbering, iRowEndNumbering, 1, ref eCustomerNumbering, rConfiguration.Column + iNbColumnHeader);

            return oMyReturn;
        }
    }
}
