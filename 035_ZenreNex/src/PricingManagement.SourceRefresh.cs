/*
 * Rebuilds the given worksheet as a mapping table. It wipes the sheet, reads the attributes to
 * import from a JSON parameter and, when the estimate named by another parameter opens, writes a
 * title, a header row and one row per source row. The rows come from the estimate's WBS data when
 * the first key is "[WBS]", and otherwise from a free list looked up by that key. Each data row
 * holds a GUID, level, item, description and one value/Option column pair per attribute, styled by
 * a local helper from level, total flag, position and option flag. It then renames the sheet,
 * stores the table address, column positions, row offset and attribute labels back into
 * parameters, hides column A, records the estimate file's size and write time, and closes the
 * estimate.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using System.Resources;

using Ixdaza.UserApi;
using Ixdaza.UserApi.Fields;
using SpreadsheetGear;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Excel;
using DevExpress.XtraBars;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        #region General information routines
        /// <summary>
        /// Construire le tableau source de manière à pouvoir effectuer le mapping
        /// </summary>
        public static ReturnValue SourceRefresh(Microsoft.Office.Interop.Excel.Worksheet sh)
        {
            // ResultOK is set here and never changed, so callers always get true. Only the
            // sheet-clearing step below is wrapped in try/catch; any other failure leaves the
            // method as an exception.
            ReturnValue xReturnValue = new ReturnValue();
            xReturnValue.ResultOK = true;

            // Maps a cell to a style name. pos 1 is used for the level, item and description
            // cells, and pos 2 for the value and option cells. The returned name is assigned to
            // the cell's Style without checking that the style exists.
            string GetStyleFromLevelAndPosition(int level, bool total, int pos, bool option)
            {
                // Level 0 ignores both total and option: pos 1 gives QDVSourceCommon0, and every
                // other pos gives QDVSourceColumn0.
                if (level == 0)
                {
                    if (pos == 1)
                    {
                        return $@"QDVSourceCommon0";
                    }
                    else
                    {
                        return $@"QDVSourceColumn0";
                    }
                }
                else
                {
                    // Rows with a total are styled as depth 1 whatever their level. For example,
                    // level 4 with pos 2 and option true gives QDVSourceOption1.
                    if (total)
                    {
                        if (pos == 1)
                        {
                            return $@"QDVSourceCommon1";
                        }
                        else
                        {
                            if (option)
                            {
                                return $@"QDVSourceOption1";
                            }
                            else
                            {
                                return $@"QDVSourceColumn1";
                            }
                        }
                    }
                    else
                    {
                        // Rows without a total keep their level in the name. For example, level 3
                        // with pos 2 and option true gives "QDVSourceOption3", while pos 1 gives
                        // "QDVSourceCommon3" whatever the option flag.
                        return $@"{((pos == 1) ? @"QDVSourceCommon" : ((option) ? @"QDVSourceOption" : @"QDVSourceColumn"))}{level.ToString()}";
                    }
                }
            }


            // Get columns to import
            var columnsToImport = new Dictionary<string, List<string>>();
            // Summed over every key's list, not just the first. The WBS header range and the
            // free-list title merge are sized with it.
            int NbValues = 0;

            // These COM range variables are reassigned many times. Only the object each one holds
            // when the method ends is passed to FinalReleaseComObject at the bottom.
            Microsoft.Office.Interop.Excel.Range xlRange = null;
            Microsoft.Office.Interop.Excel.Range xlCells = null;
            Microsoft.Office.Interop.Excel.Range xlTmp = null;
            Microsoft.Office.Interop.Excel.Range xlCellToMerge = null;
            Microsoft.Office.Interop.Excel.Range xlCell = null;
            Microsoft.Office.Interop.Excel.Range xlHeaders = null;

            // If the parameter is missing or empty, the dictionary stays empty and the first-key
            // lookup below throws.
            string importColumnsJson = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns, string.Empty);
            if (!string.IsNullOrEmpty(importColumnsJson))
            {
                columnsToImport = JSONTools.FromJSONString<Dictionary<string, List<string>>>(importColumnsJson);
            }

            Microsoft.Office.Interop.Excel.Worksheet xlSourceSheet = sh;

            try
            {
                // Clears any outline, then deletes every column and every row of A1:IV9999 so
                // nothing from a previous build remains. The range is fetched again before the row
                // delete. A failure is only logged at debug level, and building continues on
                // whatever the sheet still holds.
                xlRange = xlSourceSheet.Range["A1:IV9999"];
                xlRange.ClearOutline();
                xlCells = xlRange.EntireColumn;
                xlCells.Delete();
                xlRange = xlSourceSheet.Range["A1:IV9999"];
                xlCells = xlRange.EntireRow;
                xlCells.Delete();

            }
            catch (Exception ex)
            {
                log.Debug(Properties.Resources.ErrorRefreshingSource, ex);
            }


            // Where do values begin?
            var importStartingPosition = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            // Only the Row and Column of this range are used later. Because the address written
            // back at the end covers the whole table, its top-left cell becomes the start cell on
            // the next refresh.
            xlCell = xlSourceSheet.Range[importStartingPosition];


            // How many columns are they?
            foreach (var columnsKey in columnsToImport.Keys)
            {
                NbValues += columnsToImport[columnsKey].Count;
            }

            // Requires at least one key. Only the first key and its list drive the table; other
            // keys add to NbValues only.
            var firstKey = columnsToImport.Keys.ToList()[0];

            // Header
            var firstAttribut = columnsToImport.ElementAt(0);
            // The number format of this first attribute's WBS field is applied to every value
            // column in the WBS branch.
            var firstTitle = firstAttribut.Value[0];
            // firstKey does not change, so exactly one of the two branches below runs: this one or
            // the free-list one.
            if (firstKey == "[WBS]")
            {
                var NbColumns = columnsToImport.Values.ElementAt(0).Count;

                int row = xlCell.Row;
                int col = xlCell.Column;

                // The right edge of the WBS table is col + 3 + 2 × attribute count. For example,
                // with col = 2 and one attribute, the edge is 2 + 3 + 2 = 7. The stored range runs
                // from col to this column.
                int topRightMappingTable = col + 3 + (NbColumns * 2); // Largeur de row + Value + Option + Types(titles, values, options) pour le mapping                

                var ImportAttributesTitles = new List<string>();  // for future save

                // When the estimate does not open, nothing is written and no parameter is updated.
                // Column A is still hidden, the file details are still recorded and EstimateClose
                // is still called.
                if (Global.goDealWithEstimate.EstimateOpen(Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName)))
                {
                    var wbsFields = Global.goDealWithEstimate.myEstimate.WbsFieldsRepository.GetAllFields().ToList();
                    // FirstOrDefault returns null when no WBS field has the first mnemonic, and
                    // then reading Formatting throws. The first attribute must therefore be a WBS
                    // field mnemonic.
                    var format = wbsFields.FirstOrDefault(x => x.Mnemonic == firstTitle).Formatting.DataFormatting.NumberFormat;

                    System.Data.DataTable dt = Global.goDealWithEstimate.myEstimate.CurrentVersion.Wbs.GetFullData(true);
                    // These seven columns, plus every attribute mnemonic added below, must exist
                    // in the full WBS data. ToTable(false, …) keeps only those columns and does
                    // not remove duplicate rows.
                    var listFieldNames = new List<string>
                    {
                        "WBS_Guid",
                        "WBS_HexIndex",
                        "WBS_RowWithTotal",
                        "WBS_Level",
                        "WBS_Item",
                        "WBS_IsOptional",
                        "WBS_Description",
                    };

                    for (int i = 0; i < NbColumns; i++)
                    {
                        listFieldNames.Add(columnsToImport.Values.ElementAt(0)[i]);
                    }

                    // Determine end
                    int endRow = row;

                    //
                    // Table of attribut names in left column
                    //
                    using (System.Data.DataTable wbs = new DataView(dt).ToTable(false, listFieldNames.ToArray()))
                    {
                        // Titre
                        xlRange = xlSourceSheet.Cells[row, col + 1];
                        xlRange.Value2 = @"QDV MAPPING";
                        // The title spans from col+1 to col+3+2×NbColumns. For example, with col =
                        // 2 and one attribute it runs from column 3 to column 7, over the level,
                        // item, description and first value/Option pair.
                        xlCellToMerge = ExcelFeatures.GetRange(xlSourceSheet, xlRange.Row, xlRange.Column, xlRange.Row, xlRange.Column + 2 + 2 * NbColumns);
                        Microsoft.Office.Interop.Excel.Style titleStyle = null;
                        // If the workbook lacks QDVSourceCommonTitleMain, an empty style name is
                        // assigned.
                        xlCellToMerge.Style = (QDVStylesInExcel.CheckStyle(Global.goExcelActiveWorkbook, @"QDVSourceCommonTitleMain", out titleStyle) ? @"QDVSourceCommonTitleMain" : ""); ;
                        ExcelFeatures.MergeAndCenter(xlCellToMerge);

                        // Headers
                        xlHeaders = xlSourceSheet.Range[xlSourceSheet.Cells[xlRange.Row + 3, xlRange.Column], xlSourceSheet.Cells[xlRange.Row + 3, xlRange.Column + 3 + NbValues - 1]];
                        // The header row is row+3, leaving two empty rows under the title. The
                        // three fixed labels fill col+1 to col+3, above the level, item and
                        // description cells.
                        xlHeaders.Value = new string[] { "Depth", "Item", "Description" };

                        for (int i = 0; i < NbColumns; i++)
                        {
                            var mnemonic = columnsToImport.Values.ElementAt(0)[i];
                            // First() throws if no WBS field has this mnemonic. The localized
                            // field name becomes both the column header and the saved label.
                            var columnTitle = Global.goDealWithEstimate.myEstimate.WbsFieldsRepository.EvaluateLocalizedFormula(wbsFields.Where(x => x.Mnemonic == mnemonic).First().FieldName);
                            // Attribute i takes its title at col+4+2i and "Option" at col+5+2i.
                            // For example, with col = 2 and i = 1, these are columns 8 and 9,
                            // matching the data cells written below.
                            xlRange = xlSourceSheet.Cells[xlHeaders.Row, xlHeaders.Column + 3 + 2 * i];
                            xlRange.Value2 = columnTitle;
                            xlRange = xlSourceSheet.Cells[xlHeaders.Row, xlHeaders.Column + 3 + 2 * i + 1];
                            xlRange.Value2 = "Option";

                            ImportAttributesTitles.Add(columnTitle); // Title for future save
                        }

                        if (wbs != null)
                        {
                            //
                            // Create table
                            //
                            int actualRow = xlCell.Row + 4;
                            // Data starts at row+4, directly under the header row. The row-offset
                            // parameter stored at the end is set to 4 to match.
                            int actualCol = col;
                            int actualOffsetRow = 0;

                            foreach (DataRow wbsRow in wbs.Rows)
                            {
                                // withTotal needs the value to be exactly 1, while any non-zero
                                // WBS_IsOptional marks the row optional.
                                bool withTotal = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf("WBS_RowWithTotal")]) == 1);
                                bool optional = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf("WBS_IsOptional")]) != 0);
                                int level = Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf("WBS_Level")]);
                                var v1 = wbsRow["WBS_Guid"];

                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol];
                                // The GUID goes in the start column with no style; the styled
                                // cells begin at col+1.
                                xlRange.Value = v1;

                                v1 = wbsRow["WBS_Level"];

                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 1];
                                xlRange.Value = v1;
                                xlRange.Style = GetStyleFromLevelAndPosition(level, withTotal, 1, optional);

                                v1 = wbsRow["WBS_Item"];

                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 2];
                                xlRange.Value = v1;
                                xlRange.Style = GetStyleFromLevelAndPosition(level, withTotal, 1, optional);

                                v1 = wbsRow["WBS_Description"];

                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 3];
                                // Level 0 rows always show "Total" in place of their description.
                                xlRange.Value = (level == 0) ? "Total" : v1;
                                xlRange.Style = GetStyleFromLevelAndPosition(level, withTotal, 1, optional);

                                for (int i = 0; i < NbColumns; i++)
                                {
                                    v1 = wbsRow[columnsToImport.Values.ElementAt(0)[i]];
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + 2 * i];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition(level, withTotal, 2, optional);
                                    // The value cell gets the first attribute's number format,
                                    // even for the other attributes.
                                    xlRange.NumberFormat = format;

                                    // The mark follows the row's WBS_IsOptional flag, so every
                                    // attribute pair on a row gets the same ✓ or a single space.
                                    v1 = (optional) ? @"✓" : @" ";
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + 2 * i + 1];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition(level, withTotal, 2, optional);
                                }
                                // Each WBS row takes exactly one sheet row in this branch; option
                                // rows are never added here.
                                actualOffsetRow++;
                            }

                            // endRow is the last written data row. If the table is null, it stays
                            // at row, and the stored address then covers only the title row.
                            endRow = actualRow + actualOffsetRow - 1;
                        }
                    }


                    // Colonne autofit
                    xlRange = xlSourceSheet.Cells[2, xlCell.Column + 3];
                    // Row 2 only picks the column. The whole column col+3, holding descriptions
                    // and the "Description" header, is auto-fitted.
                    xlRange.EntireColumn.AutoFit();
                    // The sheet is renamed before its Name is read below, so the stored address is
                    // qualified with the new name.
                    xlSourceSheet.Name = Global.gvQDV_MAPPING;

                    // The table runs from (row, col) to (endRow, col+3+2×NbColumns). For example,
                    // with a start at B5, one attribute and ten WBS rows, endRow is 5+4+10−1 = 18
                    // and the range is B5:G18.
                    var mappingAddress = xlSourceSheet.Range[xlSourceSheet.Cells[row, col], xlSourceSheet.Cells[endRow, topRightMappingTable]].Address;
                    string mappingPosition = xlSourceSheet.Name + "!" + mappingAddress;
                    // This overwrites the parameter that supplied the start cell with the
                    // sheet-qualified address of the whole table.
                    Global.ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, mappingPosition);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVNbValues, NbColumns);
                    // These positions are offsets from the start column: level at +1, item at +2,
                    // description at +3, and the first value/Option pair at +4 and +5.
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosLevel, 1);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosItem, 2);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosDescription, 3);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosValue, 4);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosValueOption, 5);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVNbValues, NbColumns);
                    Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamQDVRowOffset, 4);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVImportColumnsLabels, JSONTools.ToJSONString<List<string>>(ImportAttributesTitles));
                }
            }

            // This is a separate if rather than an else, but it cannot run after the WBS branch
            // because firstKey is unchanged.
            if (firstKey != "[WBS]")
            {
                var NbColumns = columnsToImport.Values.ElementAt(0).Count;

                int row = xlCell.Row;
                int col = xlCell.Column;

                // The free-list right edge is col + 3 + 2 × attribute count. For example, with col =
                // 2 and one attribute, the edge is 2 + 3 + 2 = 7, the last option column.
                int topRightMappingTable = col + 3 + (NbColumns * 2); // Largeur de row + Value + Option + Types(titles, values, options) pour le mapping                

                var ImportAttributesTitles = new List<string>();  // for future save


                if (Global.goDealWithEstimate.EstimateOpen(Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName)))
                {
                    var xStepKey = columnsToImport.Keys.ToList()[0];
                    var xAttributes = columnsToImport.ElementAt(0).Value;

                    string[] attributeNames = xAttributes.ToArray();
                    // GetValueFromFreeList fills attributeTitles through ref. Its entries are used as the
                    // column titles and saved as labels.
                    string[] attributeTitles = new string[NbColumns];

                    // Determine end
                    int endRow = row;

                    // attributeTitles is pre-sized to NbColumns and filled through ref. The table
                    // must hold the WBS_ columns read below, each attribute column and a matching
                    // "<attribute>_OPTION" column.
                    using (System.Data.DataTable wbs = Global.goDealWithEstimate.GetValueFromFreeList(Global.goDealWithEstimate.myEstimate, xStepKey, attributeNames, ref attributeTitles))
                    {
                        // Header - Titre
                        xlRange = xlSourceSheet.Cells[row, col + 1];
                        xlRange.Value2 = @"QDV MAPPING";
                        // The title spans col+1 to col+3+2×NbValues, counted over all keys, while
                        // the headers use only the first key's count. The two widths agree when
                        // there is a single key.
                        xlCellToMerge = ExcelFeatures.GetRange(xlSourceSheet, xlRange.Row, xlRange.Column, xlRange.Row, xlRange.Column + 2 + 2 * NbValues);
                        Microsoft.Office.Interop.Excel.Style titleStyle = null;
                        xlCellToMerge.Style = (QDVStylesInExcel.CheckStyle(Global.goExcelActiveWorkbook, @"QDVSourceCommonTitleMain", out titleStyle) ? @"QDVSourceCommonTitleMain" : ""); ;
                        ExcelFeatures.MergeAndCenter(xlCellToMerge);

                        // Headers
                        xlHeaders = ExcelFeatures.GetRange(xlSourceSheet, xlRange.Row + 3, xlRange.Column, xlRange.Row + 3, xlRange.Column + 2 + 2 * NbColumns);
                        // The header range is col+1 to col+3+2×NbColumns at row+3. The three fixed
                        // labels fill its first three cells.
                        xlHeaders.Value = new string[] { "Depth", "Item", "Description" };

                        for (int i = 0; i < NbColumns; i++)
                        {
                            var mnemonic = attributeNames[i];
                            var columnTitle = attributeTitles[i];
                            // xlHeaders.Column is col+1, so the title lands at col+4+2i and
                            // "Option" at col+5+2i, the same layout as the WBS branch.
                            xlCellToMerge = xlSourceSheet.Cells[xlHeaders.Row, xlHeaders.Column + 4 + 2 * i - 1];
                            xlCellToMerge.Value2 = columnTitle;
                            xlCellToMerge = xlSourceSheet.Cells[xlHeaders.Row, xlHeaders.Column + 4 + 2 * i];
                            xlCellToMerge.Value2 = "Option";

                            ImportAttributesTitles.Add(columnTitle); // Title for future save
                        }


                        if (wbs != null)
                        {
                            //
                            // Create table
                            //
                            int actualRow = xlCell.Row + 4;
                            int actualCol = col;
                            int actualOffsetRow = 0;

                            foreach (DataRow wbsRow in wbs.Rows)
                            {
                                // Below, the level is reduced to 0 or 1 before styling, so only
                                // depth-0 and depth-1 styles are used in this branch.
                                int level = Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf("WBS_Level")]);
                                bool withTotal = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf("WBS_RowWithTotal")]) == 1);

                                bool optional = false;
                                bool atLeastOneOption = false;
                                // atLeastOneOption becomes true if any attribute's _OPTION value
                                // is non-zero. optional keeps only the last attribute's result.
                                for (int i = 0; i < NbColumns; i++)
                                {
                                    optional = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf(attributeNames[i] + "_OPTION")]) != 0);
                                    if (optional)
                                    {
                                        atLeastOneOption = true;
                                    }
                                }


                                var v1 = wbsRow["WBS_Guid"];

                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol];
                                xlRange.Value = v1;

                                v1 = wbsRow["WBS_Level"];
                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 1];
                                xlRange.Value = v1;
                                // The first three styled cells use the option style whenever any
                                // attribute on the row has an option. For example, level 3 without
                                // a total gives pos 1 → QDVSourceCommon1.
                                xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);
                                v1 = wbsRow["WBS_Item"];
                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 2];
                                xlRange.Value = v1;
                                xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);
                                v1 = wbsRow["WBS_Description"];
                                xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 3];
                                // Unlike the WBS branch, level 0 keeps its own description here.
                                xlRange.Value = v1;
                                xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);


                                // The flags are reset and computed again in the next loop, which
                                // yields the same atLeastOneOption as the first pass.
                                atLeastOneOption = false;
                                optional = false;

                                for (int i = 0; i < NbColumns; i++)
                                {
                                    optional = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf(attributeNames[i] + "_OPTION")]) != 0);
                                    if (optional)
                                    {
                                        atLeastOneOption = true;
                                    }

                                    v1 = wbsRow[attributeNames[i]];
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + i * 2];
                                    xlRange.Value = v1;
                                    // Main-row value and option cells are always styled as
                                    // non-option, and the option cells are left empty.
                                    xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 2, false);


                                    v1 = "";
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + i * 2 + 1];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 2, false);
                                }

                                // Line of option, only if at least one option was defined
                                if ((atLeastOneOption) && (level > 0))
                                {
                                    // An extra row is added directly below for rows with an
                                    // option, but never for level 0. For example, a level-2 row
                                    // with one non-zero _OPTION value takes two sheet rows.
                                    actualOffsetRow++;

                                    // Suffixing the GUID keeps the option row's key distinct from
                                    // the main row's key in the first column.
                                    v1 = wbsRow["WBS_Guid"].ToString() + "_OPTION";


                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol];
                                    xlRange.Value = v1;

                                    v1 = wbsRow["WBS_Level"];
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 1];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);
                                    v1 = wbsRow["WBS_Item"];
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 2];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);
                                    v1 = wbsRow["WBS_Description"];
                                    xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 3];
                                    xlRange.Value = v1;
                                    xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 1, atLeastOneOption);

                                    for (int i = 0; i < NbColumns; i++)
                                    {
                                        optional = (Convert.ToInt32(wbsRow.ItemArray[wbs.Columns.IndexOf(attributeNames[i] + "_OPTION")]) != 0);

                                        // The option row shows each attribute's _OPTION value. A ✓
                                        // is placed beside it only when that value is non-zero;
                                        // otherwise the cell is blank and unstyled as an option.
                                        v1 = wbsRow[attributeNames[i] + "_OPTION"];
                                        xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + i * 2];
                                        xlRange.Value = v1;
                                        xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 2, true);


                                        xlRange = xlSourceSheet.Cells[actualRow + actualOffsetRow, actualCol + 4 + i * 2 + 1];
                                        if (optional)
                                        {
                                            xlRange.Value = "✓";
                                            xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 2, true);
                                        }
                                        else
                                        {
                                            xlRange.Value = "";
                                            xlRange.Style = GetStyleFromLevelAndPosition((level > 0) ? 1 : 0, withTotal, 2, false);
                                        }
                                    }
                                }

                                // Moves past the main row, or past the option row when one was
                                // added.
                                actualOffsetRow++;
                            }

                            // endRow counts option rows too, so the stored table address covers
                            // them.
                            endRow = actualRow + actualOffsetRow - 1;
                        }
                    }

                    // On gère le niveau, hiérarchie
                    var sourceRangeQTView3 = ExcelFeatures.GetRange(xlSourceSheet, row + 4, col, endRow, topRightMappingTable);

                    // Only the data rows, from row+4 to endRow and across the full table width,
                    // are passed here; the title and header rows are left out. GroupLevel gets the
                    // same row span.
                    Global.goExcelCommonFeatures.GetRowsWithTotal(sourceRangeQTView3, 0);
                    Global.goExcelCommonFeatures.GroupLevel(row + 4, endRow, 0, ref xlSourceSheet, 2);

                    // Colonne autofit
                    xlRange = xlSourceSheet.Cells[2, xlCell.Column + 3];
                    xlRange.EntireColumn.AutoFit();
                    xlSourceSheet.Name = Global.gvQDV_MAPPING;

                    var mappingAddress = xlSourceSheet.Range[xlSourceSheet.Cells[row, col], xlSourceSheet.Cells[endRow, topRightMappingTable]].Address;
                    string mappingPosition = xlSourceSheet.Name + "!" + mappingAddress;
                    // The same parameters as the WBS branch are stored, so later readers find one
                    // layout whichever branch ran.
                    Global.ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, mappingPosition);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVNbValues, NbColumns);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosLevel, 1);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosItem, 2);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosDescription, 3);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosValue, 4);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVPosValueOption, 5);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVRowOffset, 4);
                    Global.ParameterSet(Global.QDVXLS_ParamQDVImportColumnsLabels, JSONTools.ToJSONString<List<string>>(ImportAttributesTitles));
                }
            }

            // masquer première colonne
            xlRange = xlSourceSheet.Range["A1"];
            // Column A is hidden whichever branch ran. It is the GUID column only when the start
            // cell lies in column A.
            xlCells = xlRange.EntireColumn;
            xlCells.Hidden = true;

            // Get infos on workbook - All folders are not opened
            var qdvFileName = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName, string.Empty);
            // FileInfo.Length throws if the recorded path no longer exists. The write time is
            // stored as UTC ticks and the size in bytes.
            if (!string.IsNullOrEmpty(qdvFileName))
            {
                var fileInfo = new System.IO.FileInfo(qdvFileName);
                long fileSize = fileInfo.Length;
                long fileDateTime = fileInfo.LastWriteTimeUtc.Ticks;
                // in Bytes
                Global.ParameterSet(Global.QDVXLS_ParamQDVFileSize, fileSize);
                Global.ParameterSet(Global.QDVXLS_ParamQDVFileDateTime, fileDateTime);
            }

            // EstimateClose is called on every path that reaches here, including when EstimateOpen
            // returned false.
            Global.goDealWithEstimate.EstimateClose();

            if (xlTmp != null)
            {
                // FinalReleaseComObject drops the runtime wrapper's reference to the Excel object
                // that the variable currently holds.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlTmp);
            }
            if (xlCell != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlCell);
            }
            if (xlCells != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlCells);
            }
            if (xlRange != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlRange);
            }
            if (xlCellToMerge != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlCellToMerge);
            }
            if (xlHeaders != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(xlHeaders);
            }
            // The result reaches this line only when no exception was thrown after the clearing
            // step, and it always reports ResultOK true.
            return xReturnValue;
        }
        #endregion
    }
}
