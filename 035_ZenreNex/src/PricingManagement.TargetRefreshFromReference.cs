/*
 * Rebuilds a summary on the worksheet named in the customer starting position parameter, working
 * through TargetOrigins in dictionary order and moving a row cursor down the sheet. Manual zones
 * are read cell by cell before the old layout is removed and are then written back at the cursor.
 * Every other origin becomes a six-column block whose cells link by formula to its source rows.
 * Those source value cells are then rewritten to read back from a named range on the summary. The
 * updated origins and the new overall address are written back for the next call, and all Excel
 * range references are released in the finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        /// <summary>
        /// Rebuilds the summary area from each TargetOrigin in dictionary order. Each non-manual
        /// origin gets a header row plus one row per surviving source row, and each manual zone is
        /// copied back at its new position. Updated origins are written back into TargetOrigins,
        /// and the new overall address is stored in the customer starting position parameter.
        /// Exceptions are logged and reported through ResultOK and the message.
        /// </summary>
        public static ReturnValue TargetRefreshFromReference(ref Worksheet TargetSheet, ref Dictionary<string, TargetOrigin> TargetOrigins)
        {
            ReturnValue lROK = new ReturnValue();
            lROK.ResultOK = true;

            // Each range variable is reassigned many times. Only the last object held by each
            // variable is released in the finally block.
            Excel.Range objRange = null;
            Excel.Range objRange2 = null;
            Excel.Range objRange3 = null;
            Excel.Range objRange4 = null;
            Excel.Range objRange5 = null;
            Excel.Range objRange6 = null;
            Excel.Range objRangeLevels = null;

            Excel.Range objRangev = null;
            Excel.Worksheet xlsWorksheet = TargetSheet;
            Excel.Range objRangeStart = null;
            Excel.Range objRangevR = null;


            try
            {
                // The parameter holds either "Sheet!A1" or "A1". With no '!', Split returns one
                // element and the address is resolved on the active sheet.
                string lsrCustomerStartingPosition = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition, "", -1);

                string lsrWorkSheetName = "";
                string lsrTargetStartingPosition = "";

                string[] lsrSplitted = lsrCustomerStartingPosition.Split(Convert.ToChar("!"));
                if (lsrSplitted.Length == 2)
                {
                    lsrWorkSheetName = lsrSplitted[0];
                    lsrTargetStartingPosition = lsrSplitted[1];
                }
                if (lsrSplitted.Length == 1)
                {
                    lsrTargetStartingPosition = lsrSplitted[0];
                }
                if (lsrSplitted.Length == 0)
                {
                    lROK.ResultOK = false;
                    lROK.Message = ZenreNex.Properties.Resources.ErrorWrongAreaDefinition;
                    lROK.MessageType = Global.MessageType.Critical;
                    return lROK;
                };

                // The worksheet is chosen by name only when the name exists in the active
                // workbook. Otherwise the active sheet is used, so a misspelt sheet name silently
                // falls back to it.
                if (lsrWorkSheetName != "")
                {
                    int liret = ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, lsrWorkSheetName, false);
                    if (liret != -1)
                    {
                        xlsWorksheet = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[liret];
                    }
                    else
                    {
                        xlsWorksheet = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet;
                    }
                }
                else
                {
                    xlsWorksheet = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet;
                }


                // Manual zones must be captured here, before the columns are deleted below, or
                // their cell contents would be lost.
                Dictionary<string, Dictionary<int, ExcelFeatures.CellObject>> manualZones = new Dictionary<string, Dictionary<int, ExcelFeatures.CellObject>>();
                for (int i = 0; i < TargetOrigins.Count; i++)
                {
                    KeyValuePair<string, TargetOrigin> item = TargetOrigins.ElementAt(i);
                    if (item.Value.ManualZone)
                    {

                        Dictionary<int, ExcelFeatures.CellObject> manualZone = new Dictionary<int, ExcelFeatures.CellObject>();
                        if (!string.IsNullOrEmpty(item.Value.TargetAddress))
                        {
                            objRange = xlsWorksheet.Range[item.Value.TargetAddress];
                            int liStartingRow = objRange.Row;
                            int liStartingColumn = objRange.Column;
                            int liMaxColumn = objRange.Columns.Count;
                            int liMaxRow = objRange.Rows.Count;
                            for (int j = 0; j < liMaxRow; j++)
                            {
                                for (int k = 0; k < liMaxColumn; k++)
                                {
                                    // Encodes the row and column offsets in one key, for example
                                    // row offset 2 and column offset 3 gives 2000003. The restore
                                    // loop rebuilds the same key, and keys stay distinct while
                                    // column offsets are below 1000000.
                                    int key = j * 1000000 + k;
                                    objRange2 = xlsWorksheet.Cells[liStartingRow + j, liStartingColumn + k];
                                    manualZone[key] = ExcelFeatures.ToCellObject(objRange2);
                                }
                            }
                        }
                        // A zone with an empty address is still stored, as an empty dictionary.
                        manualZones[item.Key] = manualZone;
                    }
                }
                // Removes outline grouping, then deletes columns A through IV, wiping the previous
                // summary before it is rebuilt from the starting cell.
                objRange = xlsWorksheet.UsedRange;
                objRange.ClearOutline();
                objRange = xlsWorksheet.Range["A1:IV1"];
                objRange2 = objRange.EntireColumn;
                objRange2.Delete(Type.Missing);

                objRangeStart = xlsWorksheet.Range[lsrTargetStartingPosition];
                int liCol = objRangeStart.Column;
                int liRow = objRangeStart.Row;
                // liRow is the cursor for the next block. liCol0 and liRow0 keep the origin for
                // the final overall address.
                int liCol0 = liCol; int liRow0 = liRow;

                for (int i = 0; i < TargetOrigins.Count; i++)
                {
                    KeyValuePair<string, TargetOrigin> item = TargetOrigins.ElementAt(i);
                    string lskey = item.Key;
                    // The part of the key returned by clStringEx.Extract with "#" must convert to
                    // an int, or Convert.ToInt32 throws into the catch. The number names this
                    // origin's range RET_M1Z{n}.
                    int liok = Convert.ToInt32(clStringEx.Extract(lskey, 1, "#"));
                    TargetOrigin lItem = item.Value;

                    int liole = -1;

                    // liFCol is the row offset inside the current block. The header sits at offset
                    // 0 and data rows at 1..liFCol.
                    int liFCol = 0;
                    string lsDyamicZone = string.Format("RET_M1Z{0}", liok);

                    if (lItem.ManualZone)
                    {
                        if (manualZones.Keys.Contains(lskey))
                        {
                            Dictionary<int, ExcelFeatures.CellObject> manualZone = manualZones[lskey];

                            // The zone keeps its old size but is placed at column liCol, starting
                            // at the current cursor row. liFCol is still 0 here, so StartRow
                            // equals liRow.
                            int maxCol = lItem.LastCol - lItem.StartCol + 1;
                            int maxRow = lItem.LastRow - lItem.StartRow + 1;
                            lItem.StartRow = liRow + liFCol;
                            lItem.LastRow = lItem.StartRow + maxRow - 1;
                            objRange = ExcelFeatures.GetRange(xlsWorksheet, lItem.StartRow, liCol, lItem.LastRow, liCol + maxCol - 1);
                            lItem.TargetAddress = objRange.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing];

                            for (int icol = 0; icol < maxRow; icol++)
                            {
                                for (int lrow = 0; lrow < maxCol; lrow++)
                                {
                                    objRange2 = xlsWorksheet.Cells[liRow + icol, liCol + lrow];
                                    ExcelFeatures.FromCellObject(objRange2, manualZone[icol * 1000000 + lrow]);
                                }
                                // After the zone is restored, liFCol equals its row count. The
                                // cursor step at the end of the loop then leaves one empty row
                                // before the next block.
                                liFCol++;
                            }
                            TargetOrigins[lskey] = lItem;
                        }
                    }
                    else
                    {
                        // liole stays -1 when the origin has no level column. That switches both
                        // the level formula and the row-dropping rule below.
                        if (lItem.ColPosLevel != -1) liole = lItem.ColPosLevel;


                        // Header row: marker "X", the key, level 0, the key again and the
                        // description.
                        objRange = xlsWorksheet.Cells[liRow + liFCol, liCol0];
                        objRange.Value = "X";

                        objRange2 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 1];
                        objRange2.Value = lskey;

                        objRange2 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 2];
                        objRange2.Value = 0;

                        objRange2 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 3];
                        objRange2.Value = lskey;

                        objRange2 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 4];
                        objRange2.Value = lItem.Description;

                        lItem.TargetAddress = lsrWorkSheetName + "!" + objRange.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing];


                        string lsWBNameForLink = "";
                        Excel.Worksheet objWb = null;
                        // For another workbook, the link prefix is built as 'folder\[book]sheet'!
                        // and a critical message is shown. objWb stays null, which disables the
                        // level-text check further down.
                        if (lItem.WorkbookName != Globals.ThisAddIn.Application.ActiveWorkbook.Name)
                        {
                            Global.MessageCritical("You should encounter issues when handling external workbooks!");

                            lsWBNameForLink = new System.IO.FileInfo(lItem.WorkbookFilePath).DirectoryName;
                            lsWBNameForLink = "'" + (lsWBNameForLink.EndsWith("\\") ? lsWBNameForLink : lsWBNameForLink + @"\") + "[" + lItem.WorkbookName + "]" + lItem.WorksheetName + "'";
                            lsWBNameForLink = lsWBNameForLink + "!";

                        }
                        else
                        {
                            lsWBNameForLink = "'" + lItem.WorksheetName + "'!";
                            objWb = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[lItem.WorksheetName];
                        }

                        // The source sheet is reached through the link prefix. Then the value
                        // column from StartRow to LastRow is taken.
                        objRangev = Globals.ThisAddIn.Application.Application.Range[(lsWBNameForLink + "A1")];
                        objRangev = ExcelFeatures.GetRange(objRangev.Worksheet, lItem.StartRow, lItem.ColPosValue, lItem.LastRow, lItem.ColPosValue);
                        ExcelFeatures.GetCornersOfRange(objRangev);

                        // FormulaR1C1 of a single cell is a scalar, not an array. It is wrapped in
                        // a 1-based 1x1 array so pastearray[irow - StartRow + 1, 1] works for any
                        // size, for example StartRow 10 and irow 12 gives index 3.
                        object rawFormulas = objRangev.FormulaR1C1;
                        object[,] pastearray = rawFormulas as object[,];
                        if (pastearray == null)
                        {
                            pastearray = (object[,])Array.CreateInstance(typeof(object), new int[] { 1, 1 }, new int[] { 1, 1 });
                            pastearray[1, 1] = rawFormulas;
                        }
                        for (int irow = lItem.StartRow; irow <= lItem.LastRow; irow++)
                        {
                            // Each source row is first written at the next offset and may be
                            // removed again below.
                            liFCol++;
                            objRange = xlsWorksheet.Cells[liRow + liFCol, liCol0];
                            objRange2 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 1];
                            objRange3 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 2];
                            objRange4 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 3];
                            objRange5 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 4];
                            objRange6 = xlsWorksheet.Cells[liRow + liFCol, liCol0 + 5];

                            objRange.Value = "X";
                            // The second column gets a formula returning a new GUID string, giving
                            // each row its own key.
                            objRange2.Formula = string.Format(@"={0}{1}", "\"", Guid.NewGuid() + "\"");
                            if (liole == -1)
                            {
                                objRange3.Value = 1;
                            }
                            else
                            {
                                objRange3.FormulaR1C1 = "=" + lsWBNameForLink + string.Format(@"R{0}C{1}", irow, lItem.ColPosLevel);
                            }
                            // Appending &"" makes an empty source cell show as empty text instead
                            // of 0. The emptiness test below relies on this.
                            objRange4.FormulaR1C1 = "=" + lsWBNameForLink + string.Format(@"R{0}C{1}", irow, lItem.ColPosItem) + @"&""""";
                            objRange5.FormulaR1C1 = "=" + lsWBNameForLink + string.Format(@"R{0}C{1}", irow, lItem.ColPosDescription) + @"&""""";
                            objRange6.Value = 0;


                            // A row is dropped when, with a level column and a source in this
                            // workbook, its level text is empty or not all digits. Without a level
                            // column, it is dropped when the linked item text is empty. With a
                            // level column and an external source, no row is dropped.
                            bool lbDelRow = false;
                            if (liole != -1)
                            {
                                if (objWb != null)
                                {
                                    objRangevR = objWb.Cells[irow, lItem.ColPosLevel];
                                    string lsLevelText = objRangevR.Text.Trim();
                                    if (string.IsNullOrEmpty(lsLevelText) || !clStringEx.IsAllDigits(lsLevelText)) lbDelRow = true;
                                }
                            }
                            else
                            {
                                if (string.IsNullOrEmpty(objRange4.Text.Trim())) lbDelRow = true;
                            }
                            if (lbDelRow)
                            {
                                // Deleting the row and stepping liFCol back lets the next source
                                // row reuse the same sheet row. The dropped row's source formula
                                // stays unchanged in pastearray.
                                objRange5.EntireRow.Delete(Type.Missing);
                                liFCol = liFCol - 1;
                            }
                            else
                            {
                                // The named range covers the value column from liRow+1 to
                                // liRow+liFCol, so position liFCol is the row just written. For
                                // example, the third kept row reads INDEX(RET_M1Z{n},3,1).
                                pastearray[irow - lItem.StartRow + 1, 1] = $@"=INDEX({lsDyamicZone},{liFCol},1)";

                                objRangevR = objRangev.Worksheet.Cells[irow, lItem.ColPosValue];

                                // A text ("@") format is cleared so that the INDEX formula pasted
                                // later is evaluated rather than shown as text.
                                if (objRangevR.NumberFormat.Equals(@"@")) objRangevR.NumberFormat = "";

                            }

                        }

                        // The stored address is the whole block from header to last kept row
                        // across six columns. It has no sheet prefix, replacing the prefixed
                        // address set earlier.
                        objRange = ExcelFeatures.GetRange(xlsWorksheet, liRow, liCol0, liRow + liFCol, liCol0 + 5);
                        lItem.TargetAddress = objRange.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing];
                        TargetOrigins[lskey] = lItem;

                        // The value column of the data rows, without the header, becomes the
                        // RET_M1Z{n} range.
                        objRange = ExcelFeatures.GetRange(xlsWorksheet, liRow + 1, liCol0 + 5, liRow + liFCol, liCol0 + 5);

                        // Any sheet-level name RET_M1Z{n} on any sheet is deleted before the name
                        // is assigned again. Sheet names containing spaces are quoted to match the
                        // name's full form.
                        foreach (Excel.Worksheet worksheet in Globals.ThisAddIn.Application.ActiveWorkbook.Sheets)
                        {
                            string PertinentName = @"*";
                            string NameQual = worksheet.Name;
                            if (worksheet.Name.Contains(" ")) NameQual = "'" + NameQual + "'";
                            NameQual = NameQual + "!" + lsDyamicZone;

                            foreach (Excel.Name nm in worksheet.Names)
                            {
                                if (nm.Name == NameQual)
                                {
                                    PertinentName = nm.Name;
                                    break;
                                }
                            }
                            if (PertinentName != @"*") worksheet.Names.Item(lsDyamicZone).Delete();
                        }


                        objRange.Name = $"RET_M1Z{liok}";

                        // The INDEX formulas are pasted into the source only after the name
                        // exists, so they resolve against the new range.
                        objRangev.FormulaR1C1 = pastearray;

                        int liFCol2 = 0;
                        for (int irow = liRow + 1; irow <= liRow + liFCol; irow++)
                        {
                            liFCol2++;
                            objRange2 = xlsWorksheet.Cells[liRow + liFCol2, liCol0 + 2];
                            string lslevel = objRange2.Text;
                            objRange3 = xlsWorksheet.Cells[liRow + liFCol2, liCol0 + 3];

                            // Where the linked item text is empty but a level is shown, the level
                            // cell's formula is copied into the item column.
                            if (string.IsNullOrEmpty(objRange3.Text.Trim()))
                            {
                                if (! string.IsNullOrEmpty(lslevel.Trim()))
                                {
                                    objRange3.Formula = objRange2.Formula;
                                }

                            }


                        }

                        objRangeLevels = ExcelFeatures.GetRange(xlsWorksheet, liRow + 1, liCol0, liRow + liFCol, liCol0 + 5);

                        // If ComputeLevels fails, the method returns at once. Changes already made
                        // to both sheets stay in place, and the finally block still runs.
                        if (!Global.goExcelCommonFeatures.ComputeLevels(objRangeLevels, 3, 2))
                        {
                            lROK.ResultOK = false;
                            lROK.MessageType = Global.MessageType.Critical;
                            lROK.Message = ZenreNex.Properties.Resources.ErrorCannotGuessLevels;
                            return lROK;
                        }

                        // Styles and number formats include the header row, unlike the level
                        // computation, which starts one row lower.
                        objRangeLevels = ExcelFeatures.GetRange(xlsWorksheet, liRow, liCol0, liRow + liFCol, liCol0 + 5);
                        ApplyStylesToTarget(objRangeLevels, 1);

                        if (!string.IsNullOrEmpty(lItem.ColPosValueNumberFormat))
                        {
                            for (int irow = liRow; irow <= liRow + liFCol; irow++)
                            {
                                objRange3 = xlsWorksheet.Cells[irow, liCol0 + 5];
                                objRange3.NumberFormat = lItem.ColPosValueNumberFormat;
                            }

                        }

                        // Autofits the column chosen by RangeToSingleColumnRange with index 4.
                        ExcelFeatures.RangeToSingleColumnRange(objRangeLevels, 4, true).EntireColumn.AutoFit();

                        //Grouping
                        Global.goExcelCommonFeatures.GroupLevel(objRangeLevels.Row, objRangeLevels.Row + objRangeLevels.Rows.Count - 1, 0, ref xlsWorksheet, 3);

                    }
                    // Moves the cursor past the block. For example, a header at row 5 with 3 kept
                    // rows ends at row 8, and the next block starts at row 9.
                    liRow += liFCol + 1;
                }

                // When no sheet name was parsed, the stored value begins with "!". The split at
                // the top of the next call reads that back as an empty sheet name.
                objRangeLevels = ExcelFeatures.GetRange(TargetSheet, liRow0, liCol0, liRow - 1, liCol0 + 5);
                string objRangeAdr = lsrWorkSheetName + "!" + objRangeLevels.Address[Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing];
                Global.ParameterSet(Global.QDVXLS_ParamCustomerStartingPosition, objRangeAdr, -1);

                // Hides columns A and B, which hold the marker and key columns when the starting
                // position lies in column A.
                objRange2 = xlsWorksheet.Range["$A$1:$B$1"];
                objRange3 = objRange2.EntireColumn;
                objRange3.Hidden = true;

            }
            catch (Exception ex)
            {
                // Any exception is logged and returned as a critical result carrying the exception
                // message. Work already done is not undone.
                log.Error("Exception in TargetRefreshFromreference ", ex);
                lROK.ResultOK = false;
                lROK.MessageType = Global.MessageType.Critical;
                lROK.Message = ex.Message;

            }
            
            finally
            {
                // Releases the COM references still held by the range variables, on both the
                // success and the failure paths.
                if (objRange != null) Marshal.FinalReleaseComObject(objRange);
                if (objRange2 != null) Marshal.FinalReleaseComObject(objRange2);
                if (objRange3 != null) Marshal.FinalReleaseComObject(objRange3);
                if (objRange4 != null) Marshal.FinalReleaseComObject(objRange4);
                if (objRange5 != null) Marshal.FinalReleaseComObject(objRange5);
                if (objRange6 != null) Marshal.FinalReleaseComObject(objRange6);
                if (objRangeLevels != null) Marshal.FinalReleaseComObject(objRangeLevels);
                if (objRangeStart != null) Marshal.FinalReleaseComObject(objRangeStart);
                if (objRangev != null) Marshal.FinalReleaseComObject(objRangev);
                if (objRangevR != null) Marshal.FinalReleaseComObject(objRangevR);

            }
            return lROK;
        }
    }
}
