/*
 * Sets up and edits the customer-mapping worksheet used for pricing. It defines a workbook name of
 * the form "RET_M1Z" plus a key-derived suffix over the return column of each zone in
 * Global.TargetOrigins, toggles an "X" inclusion mark on selected line blocks, and lowers the
 * hierarchy levels held in column 3. Each zone is found on the sheet through its TargetAddress.
 * SwitchIncludedLineInTarget_Check fills the ref Region with the single zone the selection
 * touches, and SwitchIncludedLineInTarget then uses it as a key into TargetOrigins. Sheet
 * protection is lifted around edits, and LevelDecrease saves the whole TargetOrigins dictionary
 * back to a parameter as JSON.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using log4net;

using Excel = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        //--------------------------------------------------------------------------------------------
        // Get the area to be used to return the prices and adapt the name of M1Z
        //--------------------------------------------------------------------------------------------
        public static ReturnValue AdaptReturnAreaFromCustomerMapping()
        {

            // Never assigned after this, so the method returns the default ReturnValue whether or
            // not names were created.
            ReturnValue lrv = default(ReturnValue);

            // Reused for every range built below; only the range held last is released at the end
            // of the method.
            Excel.Range lrg = null;

            // Current parameters
            int lnbQDVValues = Global.ParameterGetAsInt(Global.QDVXLS_ParamQDVNbValues, 1).Value;
            // Extra offset added to the return column in mode 2 only; it defaults to 0.
            int lnExtraCol = Global.ParameterGetAsInt(Global.QDVXLS_ParamCustomerFinalColumnExtraCol, 0).Value;

            // A result of -1 means the mapping sheet is absent, and the method then returns
            // without touching the workbook.
            int lSheetNo = ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, Global.gvCUSTOMER_MAPPING);
            if (lSheetNo != -1)
            {
                Excel.Worksheet lws = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[lSheetNo];

                // The sheet is unprotected so borders, names and lock flags can be changed, and it
                // is protected again after both modes have run.
                Global.goExcelCommonFeatures.ProtectSheet(lws, false, false);
                // Borders are cleared first and redrawn near the end, so they are rebuilt whatever
                // the mode changed.
                SetBorderAroundFinalColumn(ref lws, false);

                // Mode 1 picks the return column by name from the imported columns, and mode 2
                // computes it from parameter counts. With any other value only the border redraw
                // and reprotection happen.
                int lnMode = Global.ParameterGetAsInt(Global.QDVXLS_ParamCustomerFinalColumnMode, 1).Value;

                // Specific mode, based on other column
                if (lnMode == 1)
                {

                    string lsCustomerColumn = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerFinalColumnQdvCol, "");
                    string lsColsContents = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns, "*");

                    // With the default "*" the column list is not described, so mode 1 creates no
                    // names.
                    if (lsColsContents != "*")
                    {
                        // The JSON maps keys to ordered lists of column names; only the first
                        // entry's list is searched below.
                        Dictionary<string, List<string>> lDescription = JSONTools.FromJSONString<Dictionary<string, List<string>>>(lsColsContents);
                        if (lDescription.Count > 0)
                        {
                            KeyValuePair<string, List<string>> lkvp = lDescription.ElementAt(0);

                            int lnColumnIndex = -1;
                            // The first exact match gives a zero-based position; if the configured
                            // name is absent the index stays -1 and no name is defined.
                            for (int i = 0; i < lkvp.Value.Count; i++)
                            {
                                if (lkvp.Value.ElementAt(i) == lsCustomerColumn)
                                {
                                    lnColumnIndex = i;
                                    break;
                                }
                            }

                            if (lnColumnIndex != -1)
                            {
                                for (int ii = 0; ii < Global.TargetOrigins.Count; ii++)
                                {
                                    KeyValuePair<string, TargetOrigin> lkvpIn = Global.TargetOrigins.ElementAt(ii);

                                    string lsTargetAddress = lkvpIn.Value.TargetAddress;
                                    // The part of the zone key split on "#" becomes the suffix, so
                                    // each zone gets its own RET_M1Z name.
                                    string lsNameAdress = clStringEx.Extract(lkvpIn.Key, 1, "#");
                                    string lsNameToUse = "RET_M1Z" + lsNameAdress;

                                    // The list position is offset by gv_QDV_ColumnsOrders. With an
                                    // offset of 6 and a match at position 2, the column is 8.
                                    int lColCust = Global.gv_QDV_ColumnsOrders + lnColumnIndex;

                                    lrg = lws.Range[lsTargetAddress];
                                    lrg = ExcelFeatures.RangeToSingleColumnRange(lrg, lColCust);
                                    ValueTuple<int, int, int, int> lrcRange = ExcelFeatures.GetCornersOfRange(lrg);

                                    int lRowBegin = lrcRange.Item1;
                                    int lColBegin = lrcRange.Item2;

                                    int lRowEnd = lrcRange.Item3;
                                    int lColEnd = lrcRange.Item4;

                                    // The zone's first row is the name row and is left out. A zone
                                    // spanning rows 10 to 25 gives a name over rows 11 to 25.
                                    lrg = ExcelFeatures.GetRange(lws, lRowBegin + 1, lColBegin, lRowEnd, lColEnd);

                                    // Excel's Names.Add redefines a name that already exists, so
                                    // running this again moves each RET_M1Z name rather than
                                    // failing.
                                    Globals.ThisAddIn.Application.ActiveWorkbook.Names.Add(Name: lsNameToUse, RefersTo: lrg);
                                }
                            }
                        }
                    }

                }


                // Mode 2, based on zone definitions
                if (lnMode == 2)
                {
                    for (int i = 0; i < Global.TargetOrigins.Count; i++)
                    {
                        KeyValuePair<string, TargetOrigin> lkvpIn = Global.TargetOrigins.ElementAt(i);

                        string lsTargetAddress = lkvpIn.Value.TargetAddress;
                        string lsNameAdress = clStringEx.Extract(lkvpIn.Key, 1, "#");
                        string lsNameToUse = "RET_M1Z" + lsNameAdress;

                        // The column is placed after the value columns and the extra offset. With
                        // 3 values, an order offset of 6 and 1 extra column, it is 10.
                        int lColCust = lnbQDVValues + Global.gv_QDV_ColumnsOrders + lnExtraCol;

                        lrg = lws.Range[lsTargetAddress];
                        lrg = ExcelFeatures.RangeToSingleColumnRange(lrg, lColCust);
                        ValueTuple<int, int, int, int> lrcRange = ExcelFeatures.GetCornersOfRange(lrg);

                        int lRowBegin = lrcRange.Item1;
                        int lColBegin = lrcRange.Item2;

                        int lRowEnd = lrcRange.Item3;
                        int lColEnd = lrcRange.Item4;

                        lrg = ExcelFeatures.GetRange(lws, lRowBegin + 1, lColBegin, lRowEnd, lColEnd);
                        Globals.ThisAddIn.Application.ActiveWorkbook.Names.Add(Name: lsNameToUse, RefersTo: lrg);

                        // Locked
                        lrg = ExcelFeatures.GetRange(lws, lRowBegin, 1, lRowEnd, 100);
                        // Every row of the zone, header included, is locked across columns 1 to
                        // 100 before the input block is unlocked. Reversing these two steps would
                        // lock the inputs again.
                        lrg.Locked = true;

                        // Inputs...
                        lrg = ExcelFeatures.GetRange(lws, lRowBegin + 1, 6 + lnbQDVValues, lRowEnd, lColEnd);
                        // Below the header, only columns from 6 plus the number of values up to
                        // the zone's last column remain editable once the sheet is protected.
                        lrg.Locked = false;

                    }
                }

                SetBorderAroundFinalColumn(ref lws, true);
                Global.goExcelCommonFeatures.ProtectSheet(lws, true, false);
                // Selection is opened to all cells after protection, so users can still select
                // locked cells.
                lws.EnableSelection = Excel.XlEnableSelection.xlNoRestrictions;

            }

            if (lrg != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lrg);

            // Return items
            return lrv;

        }

        //--------------------------------------------------------------------------------------------
        // Check if the Selection allows the inclusion of the zone in the targetting file
        //--------------------------------------------------------------------------------------------
        public static ReturnValue SwitchIncludedLineInTarget_Check(Excel.Range RangeSelection, ref string Region)
        {
            // Starts as success; each failed check sets a Critical message and returns at once.
            ReturnValue lrv = new ReturnValue() { ResultOK = true };

            Excel.Worksheet lws = (Excel.Worksheet)RangeSelection.Worksheet;

            List<string> linRegions = new List<string>();
            // Zones with an empty address are skipped, and a selection intersecting none of the
            // others is rejected below.
            foreach (KeyValuePair<string, TargetOrigin> kvp in Global.TargetOrigins)
            {
                string lsAddr = kvp.Value.TargetAddress;

                if (!string.IsNullOrEmpty(lsAddr))
                {
                    Excel.Range lrg = (Excel.Range)lws.Range[lsAddr];
                    if (lrg != null)
                    {
                        // Intersect gives null when the zone and the selection do not overlap.
                        if (Globals.ThisAddIn.Application.Intersect(lrg, RangeSelection) != null)
                        {
                            linRegions.Add(kvp.Key);
                        }
                    }
                }
            }

            if (linRegions.Count == 0)
            {
                lrv.ResultOK = false;
                lrv.MessageType = Global.MessageType.Critical;
                lrv.Message = Properties.Resources.ErrorMustSelectInsideZone;
                return lrv;
            }

            if (linRegions.Count > 1)
            {
                lrv.ResultOK = false;
                lrv.MessageType = Global.MessageType.Critical;
                lrv.Message = Properties.Resources.ErrorMustSelectInOnlyOneZone;
                return lrv;
            }

            // Region is written only once exactly one zone matches; on any earlier failure the
            // caller's value is left as it was.
            Region = linRegions[0];

            // Verify that the selection does not contains the first line (as it is the name row)
            ValueTuple<int, int, int, int> lrowscolscorners = ExcelFeatures.GetCornersOfRange(RangeSelection);
            int lRowBegin = lrowscolscorners.Item1;
            int lRowEnd = lrowscolscorners.Item3;
            for (int iRow = lRowBegin; iRow <= lRowEnd; iRow++)
            {
                // A level of 0 in column 3 marks a zone's name row. Including any such row in the
                // selection rejects it.
                if (lws.Cells[iRow, 3].Value == 0)
                {
                    lrv.ResultOK = false;
                    lrv.MessageType = Global.MessageType.Critical;
                    lrv.Message = Properties.Resources.ErrorMustSelectNotTheHeader;
                    return lrv;
                }
            }

            // Everything is good
            return lrv;
        }


        //--------------------------------------------------------------------------------------------
        // Allows including (or excluding) a specific zone in the targeting file
        //--------------------------------------------------------------------------------------------
        public static ReturnValue SwitchIncludedLineInTarget(Excel.Range RangeSelection, ref string Region)
        {
            ReturnValue lrv = new ReturnValue() { ResultOK = true };

            Excel.Worksheet lws = (Excel.Worksheet)RangeSelection.Worksheet;

            // The original protection state is kept so the sheet is reprotected only if it was
            // protected on entry.
            bool lbSheetIsProtected = lws.ProtectContents;

            int lnbQDVValues = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 1));

            Excel.Range lHeadersRange = null;
            Excel.Range lrgOut = null;
            Excel.Range lrg = null;

            try
            {
                // Get the header range that contains the final file formatting options
                lHeadersRange = lws.Range[Global.TargetOrigins[Region].TargetAddress];
                ValueTuple<int, int, int, int> lrowscolscornersHeader = ExcelFeatures.GetCornersOfRange(lHeadersRange);
                int lColHeaderBegin = lrowscolscornersHeader.Item2;
                int lRowHeaderEnd = lrowscolscornersHeader.Item3;
                int lColHeaderEnd = lrowscolscornersHeader.Item4;

                // Get the selection and expand it as necessary
                ValueTuple<int, int, int, int> lrowscolscornersSelection = ExcelFeatures.GetCornersOfRange(RangeSelection);
                int lRowSelBegin = lrowscolscornersSelection.Item1;
                int lRowSelEnd = lrowscolscornersSelection.Item3;
                // Each selected row is widened to cover its children. These are the following rows
                // whose column-3 level is greater, stopping at the first row whose level is equal
                // or lower, or cannot be converted, or at the zone's last row. lRowSelEnd is
                // re-read by the loop, so added rows are expanded in turn. Example: levels 2, 3,
                // 3, 2 on rows 12 to 15 with row 12 selected stop the scan at row 15, and the end
                // becomes 14.
                for (int iRow = lRowSelBegin; iRow <= lRowSelEnd; iRow++)
                {
                    int lInitialLevel = 0;
                    object lInitialValue = lws.Cells[iRow, 3].Value;
                    try
                    {
                        // Text that cannot be converted leaves the level at 0. Convert.ToInt32
                        // also gives 0 for an empty cell.
                        lInitialLevel = Convert.ToInt32(lInitialValue);
                    }
                    catch
                    {
                        ;
                    }

                    int lRowSelLocalEnd = iRow + 1;

                    for (; lRowSelLocalEnd <= lRowHeaderEnd; lRowSelLocalEnd++)
                    {
                        try
                        {
                            lrg = (Excel.Range)lws.Cells[lRowSelLocalEnd, 3];
                            int lInitialLevelLocal = Convert.ToInt32(lrg.Value);

                            if (lInitialLevelLocal <= lInitialLevel) break;
                        }
                        catch
                        {
                            // An unconvertible level ends the child block.
                            break;
                        }
                    }

                    // The selection only grows, so a child block inside the current selection
                    // leaves its end unchanged.
                    if (lRowSelLocalEnd > lRowSelEnd)
                    {
                        lRowSelEnd = lRowSelLocalEnd - 1;
                    }
                }

                // Get the last column from the header
                int lNbRowHeader = -1;
                // Despite its name, this holds a column: the larger of the header's last column
                // and the last value column. With a header ending at column 8, an offset of 6 and
                // 3 values, it is 9.
                lNbRowHeader = Math.Max(lNbRowHeader, lColHeaderEnd);
                lNbRowHeader = Math.Max(lNbRowHeader, Global.gv_QDV_ColumnsOrders + lnbQDVValues);

                lrgOut = ExcelFeatures.GetRange(lws, lRowSelBegin, lColHeaderBegin, lRowSelEnd, lNbRowHeader);
                // The expanded block is selected, so the user sees exactly which lines were
                // switched.
                lrgOut.Select();


                // Deprotect the sheet in the case it is protected
                if (lbSheetIsProtected)
                {
                    Global.goExcelCommonFeatures.ProtectSheet(lws, false, false);
                }

                // The block's top-left cell decides the toggle, and every row in the block then
                // follows it.
                lrg = lws.Cells[lrgOut.Row, lrgOut.Column];

                // Already marked: the mark column is cleared and the block gets the unselected
                // style. Otherwise the mark is set and target styles are applied across the value
                // columns, lNbRowHeader minus gv_QDV_ColumnsOrders wide.
                if (lrg.Text == "X")
                {
                    Excel.Range lrgin = ExcelFeatures.RangeToSingleColumnRange(lrgOut, 0);
                    lrgin.Value = "";
                    lrgOut.Style = "QDVTargetUnselected";
                    SetBorderAroundFinalColumn(ref lws, true);
                }
                else
                {
                    Excel.Range lrgin = ExcelFeatures.RangeToSingleColumnRange(lrgOut, 0);
                    lrgin.Value = "X";
                    ApplyStylesToTarget(lrgOut, lNbRowHeader - Global.gv_QDV_ColumnsOrders);
                    SetBorderAroundFinalColumn(ref lws, true);
                }

                // Reprotect the sheet in the case it is protected
                if (lbSheetIsProtected)
                {
                    Global.goExcelCommonFeatures.ProtectSheet(lws, true, true);
                }

            }
            catch (Exception ex)
            {
                // Errors are logged with the region and not rethrown, so the returned value stays
                // as initialized.
                log.Error("Error when switching a target " + Region, ex);
            }
            finally
            {
                // The COM ranges are released whether or not the switch succeeded.
                if (lHeadersRange != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lHeadersRange);
                if (lrgOut != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lrgOut);
                if (lrg != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lrg);
            }


            // End
            return lrv;
        }

        //--------------------------------------------------------------------------------------------
        // Allows hierarchy level decrease
        //--------------------------------------------------------------------------------------------
        public static ReturnValue LevelDecrease(Excel.Range RangeSelection)
        {
            ReturnValue lrv = new ReturnValue() { ResultOK = true };

            // In case the selection is outside the targeting area, do nothing
            string lsRegion = GetRegionOfRange(RangeSelection);
            // A selection outside every targeting zone returns ResultOK false without changing the
            // sheet.
            if (string.IsNullOrEmpty(lsRegion))
            {
                lrv.ResultOK = false;
                return lrv;
            }


            // Update the profile
            bool lbProfileChanged = false;

            Excel.Worksheet lws = (Excel.Worksheet)RangeSelection.Worksheet;
            bool lbSheetIsProtected = lws.ProtectContents;

            int lnbQDVValues = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 1));

            Excel.Range lrgOut = null;
            Excel.Range lCleaningRange = null;
            Excel.Range lrg = null;

            // The sheet is unprotected before any level is written, and the finally block restores
            // protection even if the loop fails.
            if (lbSheetIsProtected)
            {
                Global.goExcelCommonFeatures.ProtectSheet(lws, false, false);
            }

            // Get the last column used by the values
            int lNbRowHeader = -1;
            // Comparing against -1 leaves the last value column, gv_QDV_ColumnsOrders plus the
            // value count.
            lNbRowHeader = Math.Max(lNbRowHeader, Global.gv_QDV_ColumnsOrders + lnbQDVValues);

            // Go through all the selected lines
            try
            {
                ValueTuple<int, int, int, int> lrowscolscornersSelection = ExcelFeatures.GetCornersOfRange(RangeSelection);
                int lRowBeginSel = lrowscolscornersSelection.Item1;
                int lRowEndSel = lrowscolscornersSelection.Item3;

                // Each selected row's level in column 3 is lowered by one only when it is above 1,
                // so 1 is the floor. A 3 becomes 2, a 1 stays 1, and unreadable cells count as 0
                // and stay untouched.
                for (int iRow = lRowBeginSel; iRow <= lRowEndSel; iRow++)
                {
                    int lInitialLevel = 0;
                    try
                    {
                        lrg = (Excel.Range)lws.Cells[iRow, 3];
                        lInitialLevel = Convert.ToInt32(lrg.Value);
                    }
                    catch
                    {
                        ;
                    }

                    if (lInitialLevel > 1)
                    {
                        lInitialLevel = lInitialLevel - 1;

                        lrg = (Excel.Range)lws.Cells[iRow, 3];
                        lrg.Value = lInitialLevel;

                        lbProfileChanged = true;
                    }

                }

                // Columns 1 to 5 are restyled from the selection's first row to its last row,
                // whether or not any level changed.
                lrgOut = ExcelFeatures.GetRange(lws, RangeSelection.Row, 1, ExcelFeatures.LastRow(RangeSelection), 5);
                ApplyStylesToTarget(lrgOut, lNbRowHeader - Global.gv_QDV_ColumnsOrders);
                SetBorderAroundFinalColumn(ref lws, true);

            }
            catch
            {
                // Failures are ignored here; the finally block still reprotects the sheet and
                // releases the objects.
                ;
            }
            finally
            {
                if (lbSheetIsProtected)
                {
                    Global.goExcelCommonFeatures.ProtectSheet(lws, true, true);
                }

                if (lrg != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lrg);
                if (lrgOut != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lrgOut);
                if (lCleaningRange != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lCleaningRange);
                // The worksheet COM object is released as well, so lws must not be used after this
                // block.
                if (lws != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(lws);
            }


            // If the profile Changed, mark it with the flag manual override
            if (lbProfileChanged)
            {
                // ManualLevel is set only when at least one level actually dropped.
                TargetOrigin lto = Global.TargetOrigins[lsRegion];
                if (!lto.ManualLevel)
                {
                    // The promotion is logged only the first time a zone becomes manually leveled.
                    log.Debug("The zone " + lsRegion + " has been promoted to manual leveling");
                }

                lto.ManualLevel = true;
                // Writing the entry back stores the change whether TargetOrigin is a class or a
                // struct.
                Global.TargetOrigins[lsRegion] = lto;
                // The whole TargetOrigins dictionary is serialized again, so every zone's current
                // state is saved, not only the one changed.
                Global.ParameterSet(Global.QDVXLS_ParamCustomerOrigins, JSONTools.ToJSONString(Global.TargetOrigins));
            }

            // End
            return lrv;
        }

        //--------------------------------------------------------------------------------------------

    }
}
