/*
 * Prepares the customer mapping sheet before a target refresh, and styles a target range.
 * TargetRefresh_Check works in one of two ways. When no customer origins are stored, it scans the
 * used range of the mapping sheet column by column to infer the description, item and level
 * columns, stores their zero-based offsets as parameters and computes levels. When origins are
 * stored as JSON, it checks every origin and writes the fixed positions 2, 3 and 4.
 * TargetDefineArea renames the selection's sheet to the customer mapping name and records its
 * start cell, first renaming any earlier mapping sheet with an "_old" suffix. ApplyStylesToTarget
 * styles columns 2 to 4 and then one column per value.
 */
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using IXDAZA_VersionInfo;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        /// <summary>
        /// Check the customer mapping before refreshing the target.
        /// Without defined origins, guess the description, item and level columns
        /// of the mapping and store their positions.
        /// With defined origins, check that every zone is fully defined and not in the cloud.
        /// </summary>
        /// <returns>True if all is OK</returns>
        public static PricingManagement.ReturnValue TargetRefresh_Check()
        {
            #region declare variables
            // The result starts as a success. Each failing check below sets ResultOK to false,
            // sets a message type and message, and returns at once, so only the first problem
            // found is reported.
            PricingManagement.ReturnValue ReturnedResult = new PricingManagement.ReturnValue() { ResultOK = true };
            // The value -1 means not found. Positions are zero-based offsets from the first column
            // of the used range, as RangeToSingleColumnRange takes them, not sheet column numbers.
            int ColPosDescription = -1; // pos of description column in mapping
            int ColPosNumbering = -1; // pos of item column in mapping
            int ColPosLevel = -1; // pos of level column in mapping
            int iColLoop = 0;
            // The name is set on the shared common-features object before the lookup. When no
            // sheet with that name exists, the active sheet is used instead.
            Global.goExcelCommonFeatures.CustomerMappingSheetName = "CUSTOMER_MAPPING";

            //
            Microsoft.Office.Interop.Excel.Worksheet SelectedMappingSheet = (Microsoft.Office.Interop.Excel.Worksheet)ExcelFeatures.GetWorksheet(
                Global.goExcelActiveWorkbook, Global.goExcelCommonFeatures.CustomerMappingSheetName) ?? Global.goExcelActiveWorkbook.ActiveSheet;

            // Because UsedRange is the base, every offset below counts from the first used column,
            // not from column A.
            Microsoft.Office.Interop.Excel.Range RngBase = SelectedMappingSheet.UsedRange;
            string customerOriginAsJSON = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerOrigins, String.Empty);
            Dictionary<string, TargetOrigin> dicoCustomerOrigins = new Dictionary<string, TargetOrigin>();
            try
            {
                // If deserialization throws, the assignment never happens and the dictionary stays
                // empty, which leads into the guessing branch. Only a null returned by the call
                // reaches the error branch.
                dicoCustomerOrigins = JSONTools.FromJSONString<Dictionary<string, TargetOrigin>>(customerOriginAsJSON);
            }
            catch
            {
                // avoid crash, in all cases, if not deserializable, dico is null
            }
            #endregion declare variables

            // Unsaved zone edits in the pricing task panel need confirmation. Any answer other
            // than OK aborts with MessageType.None and no message text.
            if ((Globals.ThisAddIn.TaskPanelPricingTool.isModified) && (Global.MessageConfirm(Properties.Resources.QuestionContinueWithoutSavingZones) != System.Windows.Forms.DialogResult.OK))
            {
                ReturnedResult.ResultOK = false;
                ReturnedResult.MessageType = Global.MessageType.None;
                return ReturnedResult;
            }

            // For a null dictionary, `?.Count == 0` is false, so null goes to the else branch and
            // is reported there. Only an empty dictionary, with no defined origins, runs the
            // column guessing.
            if (dicoCustomerOrigins?.Count == 0)
            {
                iColLoop = 0;
                // Every column is tested until RangeToSingleColumnRange returns null past the last
                // one. Later matches overwrite earlier ones, so the rightmost column with a
                // long-text ratio above 0.5 wins. For example, if columns 1 and 3 both qualify,
                // the description is column 3.
                var myRngColLoop = ExcelFeatures.RangeToSingleColumnRange(RngBase, iColLoop, false);
                while (myRngColLoop != null)
                {
                    // find long text
                    if (Global.goExcelCommonFeatures.GuessIfLongText(myRngColLoop) > 0.5)
                    {
                        ColPosDescription = iColLoop;
                    }
                    iColLoop++;
                    myRngColLoop = ExcelFeatures.RangeToSingleColumnRange(RngBase, iColLoop, false);
                }

                if (ColPosDescription == -1)
                {
                    // ERROR : Description column has not been found
                    ReturnedResult.ResultOK = false;
                    ReturnedResult.MessageType = Global.MessageType.Critical;
                    ReturnedResult.Message = Properties.Resources.ErrorCannotGuessDescription;
                    return ReturnedResult;
                }

                Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamCustomerPosDescription, ColPosDescription, -1);

                // search for item
                Dictionary<int, double> dicNumbers = new Dictionary<int, double>();
                iColLoop = 0;
                // Only columns left of the description are considered numbering candidates. The
                // break comes after the increment, so column 0 is always tested. With the
                // description at offset 3, columns 0, 1 and 2 are tested; with it at 0, only
                // column 0 is.
                var rng = ExcelFeatures.RangeToSingleColumnRange(RngBase, iColLoop, true);
                while (rng != null)
                {
                    double ratioNumbering = Global.goExcelCommonFeatures.GuessIfNumbering(rng);
                    if (ratioNumbering > 0)
                    {
                        dicNumbers[iColLoop] = ratioNumbering;
                    }
                    iColLoop++;
                    if (iColLoop >= ColPosDescription)
                    {
                        break;
                    }
                    rng = ExcelFeatures.RangeToSingleColumnRange(RngBase, iColLoop, true);
                }

                // The column with the highest positive ratio becomes the item column. The strict
                // comparison keeps the leftmost column on a tie. If no column scored above 0, the
                // dictionary is empty and ColPosNumbering stays -1.
                double maxValue = -1;
                foreach (var myItem in dicNumbers)
                {
                    if (myItem.Value > maxValue)
                    {
                        maxValue = myItem.Value;
                        ColPosNumbering = myItem.Key;
                    }
                }

                if (ColPosNumbering == -1)
                {
                    // ERROR : Item column has not been found
                    ReturnedResult.ResultOK = false;
                    ReturnedResult.MessageType = Global.MessageType.Critical;
                    ReturnedResult.Message = Properties.Resources.ErrorCannotGuessItem;
                    return ReturnedResult;
                }

                Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamCustomerPosItem, ColPosNumbering, -1);

                // Row and Column here are absolute sheet indexes, unlike the offsets, because the
                // Cells access below needs them.
                Microsoft.Office.Interop.Excel.Range RngColItem = ExcelFeatures.RangeToSingleColumnRange(RngBase, ColPosNumbering, true);
                int FirstRow = RngColItem.Row;
                int LastRow = FirstRow + RngColItem.Rows.Count - 1;
                int PosCol = RngColItem.Column;

                // The other candidate is treated as a second numbering column only when exactly
                // two candidates exist and the best ratio is not exactly 1.
                if ((dicNumbers.Count == 2) && (maxValue != 1))
                {
                    // We have a second numbering column
                    // Candidate : the other numbering column
                    int iCand = dicNumbers.Keys.First(x => (x != ColPosNumbering));
                    Microsoft.Office.Interop.Excel.Range RngCand = ExcelFeatures.RangeToSingleColumnRange(RngBase, iCand, true);
                    string patItem = Global.goExcelCommonFeatures.PatternOfNumbering(RngColItem);
                    string patCand = Global.goExcelCommonFeatures.PatternOfNumbering(RngCand);

                    // When the item pattern begins with the candidate's pattern, each blank item
                    // cell whose row has a value in the candidate column gets a formula that
                    // returns that value as quoted text, which fills the gaps in the item column.
                    if (patItem.StartsWith(patCand))
                    {
                        int CandColumn = RngCand.Column;
                        for (int rw = FirstRow; rw <= LastRow; rw++)
                        {
                            if ((string.IsNullOrEmpty(Convert.ToString(SelectedMappingSheet.Cells[rw, PosCol].Value))) &&
                                (!string.IsNullOrEmpty(Convert.ToString(SelectedMappingSheet.Cells[rw, CandColumn].Value))))
                            {
                                // Copy formula is something is present into the second cell
                                SelectedMappingSheet.Cells[rw, PosCol].Formula = "=\"" + SelectedMappingSheet.Cells[rw, CandColumn].Value2 + "\"";
                            }
                        }
                    }
                }

                // search for level
                for (iColLoop = RngBase.Column; iColLoop < (RngBase.Column + ColPosDescription); iColLoop++)
                {
                    // The level is the first column from the left of the used range, before the
                    // description, that is not the item column; it is stored as an offset.
                    // Example: the range starts at sheet column 2, the item is sheet column 2 and
                    // the description is at offset 3. Column 2 is skipped and column 3 gives
                    // ColPosLevel = 1. If no such column exists, -1 is stored and passed on.
                    if (PosCol != iColLoop)
                    {
                        ColPosLevel = iColLoop - RngBase.Column;
                        break;
                    }
                }

                // store position of level
                Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamCustomerPosLevel, ColPosLevel, -1);

                // ComputeLevels receives the offsets of the item and level columns. A false result
                // ends the check with a critical error.
                if (!Global.goExcelCommonFeatures.ComputeLevels(RngBase, ColPosNumbering, ColPosLevel))
                {
                    // ERROR : Levels cannot be computed
                    ReturnedResult.ResultOK = false;
                    ReturnedResult.MessageType = Global.MessageType.Critical;
                    ReturnedResult.Message = Properties.Resources.ErrorCannotGuessLevels;
                    return ReturnedResult;
                }
            }
            else
            {
                //
                if (dicoCustomerOrigins == null)
                {
                    // A null origin dictionary is reported with the same message as a missing item
                    // column.
                    ReturnedResult.ResultOK = false;
                    ReturnedResult.MessageType = Global.MessageType.Critical;
                    ReturnedResult.Message = String.Format(Properties.Resources.ErrorCannotGuessItem); ;
                    return ReturnedResult;
                }

                foreach (var myOrigin in dicoCustomerOrigins)
                {
                    string curWorkbookName = myOrigin.Key;
                    // Every origin must define item, description and value positions. The first
                    // origin with a -1 position stops the check with an Info message naming its
                    // key.
                    if ((myOrigin.Value.ColPosItem == -1) ||
                        (myOrigin.Value.ColPosDescription == -1) ||
                        (myOrigin.Value.ColPosValue == -1))
                    {
                        ReturnedResult.ResultOK = false;
                        ReturnedResult.MessageType = Global.MessageType.Info;
                        ReturnedResult.Message = String.Format(Properties.Resources.ErrorZoneHasMissingDefinition, curWorkbookName);
                        return ReturnedResult;
                    }

                    // A workbook path starting with "http" counts as cloud-hosted and is rejected.
                    if (myOrigin.Value.WorkbookFilePath.StartsWith("http"))
                    {
                        ReturnedResult.ResultOK = false;
                        ReturnedResult.MessageType = Global.MessageType.Critical;
                        ReturnedResult.Message = String.Format(Properties.Resources.ErrorZoneComesFromCloud, curWorkbookName);
                        ReturnedResult.ExtraMessage = Properties.Resources.ErrorZoneComesFromCloudExtra;
                        return ReturnedResult;
                    }
                }

                // Once all origins pass, the fixed positions are written through
                // Global.ParameterSet, not through the common-features ParameterSet used in the
                // guessing branch.
                Global.ParameterSet(Global.QDVXLS_ParamCustomerPosLevel, 2);
                Global.ParameterSet(Global.QDVXLS_ParamCustomerPosItem, 3);
                Global.ParameterSet(Global.QDVXLS_ParamCustomerPosDescription, 4);
            }
            return ReturnedResult;
        }


        #region TARGET SPECIFIC METHODS
        /// <summary>
        /// Define the sheet of the current selection as customer mapping sheet
        /// </summary>
        /// <returns>True if the customer mapping sheet is defined</returns>
        public static bool TargetDefineArea()
        {
            // parameter :CUSTOMER_STARTING_RANGE is set if
            // - user has selected a range
            // - user has decided to create a new startegy
            // if not set --> it is the end of story
            Microsoft.Office.Interop.Excel.Range rng = Global.goExcelActiveWorkbook.Application.Selection;
            if (rng == null)
            {
                // A null selection shows the short text "empty" and defines nothing.
                Global.MessageCritical("empty");
                return false;
            }

            // A non-blank starting position means a mapping was defined earlier. If the active
            // sheet already has the mapping name, nothing changes.
            if (!String.IsNullOrWhiteSpace(Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition)))
            {
                // all is OK if target mapping sheet already current
                if (Globals.ThisAddIn.ActiveSheetName == Global.gvCUSTOMER_MAPPING)
                {
                    return true;
                }
                // away from target mapping sheet
                // offer to rename old mapping
                if (Global.MessageConfirm(Properties.Resources.QuestionUseNewCustomerMapping) != System.Windows.Forms.DialogResult.OK)
                {
                    return false;
                }

                // rename potential old target mapping sheet
                int myPos = ExcelFeatures.SheetExists(Global.goExcelActiveWorkbook, Global.gvCUSTOMER_MAPPING, false);

                // SheetExists returns -1 when no sheet has the mapping name. Otherwise that sheet
                // gets "_old" appended, which frees the name for the selection's sheet.
                if (myPos != -1)
                {
                    Global.goExcelActiveWorkbook.Sheets[myPos].Name += "_old";
                }
            }

            // The selection's sheet is renamed even when no earlier mapping existed. The stored
            // start is always A1 of that sheet, whatever cells were selected.
            rng.Worksheet.Name = Global.gvCUSTOMER_MAPPING;
            Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamCustomerStartingPosition,
                rng.Worksheet.Name + "!$A$1");
            return true;
        }

        /// <summary>
        /// Apply list of styles starting from first column of range given in <paramref name="RngTarget"/>
        /// over the number given in <paramref name="NbValues"/>
        /// </summary>
        /// <param name="RngTarget">Range of target</param>
        /// <param name="NbValues">Total number of values associated to target</param>
        public static void ApplyStylesToTarget(Microsoft.Office.Interop.Excel.Range RngTarget, int NbValues)
        {
            // fragmentation
            List<int> lstSubTotalLines = Global.goExcelCommonFeatures.GetRowsWithTotal(RngTarget, 2);

            // apply styles according to columns of target (starting from col 2)
            Global.goExcelCommonFeatures.ApplyContentStyles(
                CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common,
                RngTarget, 2, 2, ref lstSubTotalLines);
            // The subtotal row list, taken from column 2 of the target, is passed by ref to every
            // call, so any change one call makes is seen by the next. Columns 2, 3 and 4 each get
            // the common style.
            Global.goExcelCommonFeatures.ApplyContentStyles(
                CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common,
                RngTarget, 3, 2, ref lstSubTotalLines);
            Global.goExcelCommonFeatures.ApplyContentStyles(
                CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Common,
                RngTarget, 4, 2, ref lstSubTotalLines);

            // Value columns start at column 5. For example, NbValues 3 styles columns 5, 6 and 7
            // with the column style, while 0 or a negative count styles none.
            for (int i = 0; i < NbValues; i++)
            {
                Global.goExcelCommonFeatures.ApplyContentStyles(
                    CommonFeatures.TypeOfMapping.Target, CommonFeatures.TypeOfStyle.Column,
                    RngTarget, 5 + i, 2, ref lstSubTotalLines);
            }
        }
        #endregion TARGET SPECIFIC METHODS
    }
}
