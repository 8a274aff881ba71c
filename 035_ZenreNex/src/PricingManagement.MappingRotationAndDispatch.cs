/*
 * Regenerates a mapping sheet named like "MAPPING#n" in the opposite direction while keeping the
 * constants a user typed into its grid. It also finds which target zone a range falls in, draws
 * borders around named result ranges, and handles a right-click on a mapped cell. Each entry point
 * reads the sheet number from the sheet name, subtracts one, and uses the result as the index into
 * the Global parameter store that holds the mapping mode and input range address. RotateMapping
 * captures typed values with ValuesFromInputRange before it rebuilds the sheet, then writes them
 * back afterwards.
 */
using System;
using Excel=Microsoft.Office.Interop.Excel;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;
using System.Linq;
using log4net;
using System.Diagnostics;

namespace ZenreNex
{
    //------------------------------------------------------------------
    // MANAGE MAPPING GENERATION
    //------------------------------------------------------------------
    public static partial class PricingManagement
    {

        #region MAPPING GENERATION

        /// <summary>
        /// Only validates and changes nothing. It returns a Critical result if the sheet is not a
        /// numbered mapping sheet, or if that mapping has no stored customer position or input
        /// range address.
        /// </summary>
        public static ReturnValue RotateMapping_Check(
                Worksheet       sh
            )
        {
            ReturnValue		retVal = new ReturnValue { ResultOK = true };
            int             idx;

            idx = IndexOfMapping(sh);
            if (idx == -1)
            {
                retVal.ResultOK = false;
                retVal.Message = Properties.Resources.ErrorMustSelectResultingMapping;
                retVal.MessageType = Global.MessageType.Critical;
                return retVal;
            }
            // IndexOfMapping returns the number from the sheet name, and the parameters are stored
            // one lower, so "MAPPING#3" reads parameter index 2.
            idx--;

            // Did we generate the mapping before ?
            if (string.IsNullOrEmpty(Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPosition, "", idx)))
            {
                retVal.ResultOK = false;
                retVal.Message = Properties.Resources.ErrorMustGenerateMapping;
                retVal.MessageType = Global.MessageType.Critical;
                return retVal;
            }

            // Is there a valid input range ?
            if (string.IsNullOrWhiteSpace(Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerInputRange, "", idx)))
            {
                retVal.ResultOK = false;
                retVal.Message = Properties.Resources.ErrorMustGenerateMapping;
                retVal.MessageType = Global.MessageType.Critical;
                return retVal;
            }

            return retVal;
        }

        /// <summary>
        /// Order matters: typed values are collected while the old layout is still in place, the
        /// sheet is unprotected and regenerated, then the new grid's formulas are read, overwritten
        /// where a typed value matches, and written back before the sheet is protected again.
        /// </summary>
        public static ReturnValue RotateMapping(
                Worksheet sh
            )
        {
            ReturnValue		retVal = new ReturnValue { ResultOK = true };
            Range RNG_ExcelInputRange = null;
            Range RNG_QDVInputRange = null;
            Range FullMappingRange = null;
            string			rangeAddress;
            string			directionMapping;
            int				idx;

            idx = IndexOfMapping(sh);
            if (idx == -1)
            {
                Global.MessageCritical(Properties.Resources.ErrorMustSelectResultingMapping, "", "");
                retVal.ResultOK = false;
                return retVal;
            }
            idx--;

            // The mode read here decides both how the typed values are keyed and which generator
            // runs.
            directionMapping = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerMode, "", idx);

            // Construct new value dictionary
            Dictionary<string, object> newValues = ValuesFromInputRange(sh, directionMapping);

            // Do not protect 
            Global.goExcelCommonFeatures.ProtectSheet(sh, false, false);

            // Rebuild spreadseet again
            if (directionMapping == "QDV2CUSTOMER")
            {
                // Generate again ONLY the data formula
                var sw = new Stopwatch();
                sw.Start();
                // In QDV2CUSTOMER mode the Customer2QDV generator runs, and the other way round,
                // so the sheet is rebuilt in the other direction; the elapsed milliseconds go to
                // the status bar.
                GenerateCustomer2QDVMapping(sh, idx);
                sw.Stop();
                Global.ExcelStatusBarWrite(string.Format(Properties.Resources.StatusMappingGenerationTime, sw.ElapsedMilliseconds.ToString()));
            }
            else
            {
                var sw = new Stopwatch();
                sw.Start();
                GenerateQDV2CustomerMapping(sh, idx);
                sw.Stop();
                Global.ExcelStatusBarWrite(string.Format(Properties.Resources.StatusMappingGenerationTime, sw.ElapsedMilliseconds.ToString()));

            }
            // Do not protect 
            Global.goExcelCommonFeatures.ProtectSheet(sh, false, false);


            // Get again the mapping mode
            directionMapping = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerMode, "", idx);

            // Scan new mapping zone (on the end columns and rows)
            rangeAddress = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerInputRange, "", idx);
            // The mode and input range are read again after generation, so the write-back uses
            // what is stored for this index now, not the values read at the start.
            FullMappingRange = sh.Range[rangeAddress];
            var (rng1_FirstRow, rng1_FirstColumn, rng1_LastRow, rng1_LastColumn) = ExcelFeatures.GetCornersOfRange(FullMappingRange);

            // Update mapping with new information
            var FullMappingFormula = (object[,])FullMappingRange.Formula;
            // Column headers come from row 1 and row labels from column 1, over the same span as
            // the grid. Excel arrays are 1-based, so for a grid starting at row 2, sheet row 2 is
            // array row 1.
            var rlngQDVRows = (object[,])ExcelFeatures.GetRange(sh, 1, rng1_FirstColumn, 1, rng1_LastColumn).Value;
            var rlngCustomerVariants = (object[,])ExcelFeatures.GetRange(sh, rng1_FirstRow, 1, rng1_LastRow, 1).Value;


            for (int crntRow = rng1_FirstRow; crntRow <= rng1_LastRow; ++crntRow)
            {

                for (int crntCol = rng1_FirstColumn; crntCol <= rng1_LastColumn; ++crntCol)
                {
                    var crntQDVVariant = rlngCustomerVariants[crntRow - rng1_FirstRow + 1, 1].ToString();
                    var crntQDVpath = rlngQDVRows[1, crntCol - rng1_FirstColumn + 1].ToString();
                    // Key order follows the current mode. A value stored as "P1|V1" (header P1,
                    // row label V1) in the other mode is found again here when P1 is now a row
                    // label and V1 a header.
                    var crntMapKey = (directionMapping == "QDV2CUSTOMER") ?
                                        crntQDVVariant + "|" + crntQDVpath
                                        : crntQDVpath + "|" + crntQDVVariant;

                    // if input value already exists
                    if (newValues.ContainsKey(crntMapKey))
                    {
                        // replace the initial value into formula
                        try
                        {
                            // If this assignment throws, the regenerated formula in that cell is
                            // kept and the loop goes on.
                            FullMappingFormula[crntRow - rng1_FirstRow + 1, crntCol - rng1_FirstColumn + 1] = newValues[crntMapKey];
                        }
                        catch
                        {
                            // do nothing
                        }
                    }
                }
            }

            // A single bulk write puts all formulas and restored constants back in one COM call.
            FullMappingRange.Formula = FullMappingFormula;

            // Protection is turned back on only after the write, because writing into a protected
            // sheet would fail.
            Global.goExcelCommonFeatures.ProtectSheet(sh, true, false);

            if (FullMappingRange != null)
            {
                // FinalReleaseComObject drops the runtime wrapper so Excel is not held by a
                // lingering reference.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FullMappingRange);
            }
            if (RNG_ExcelInputRange != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(RNG_ExcelInputRange);
            }
            if (RNG_QDVInputRange != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(RNG_QDVInputRange);
            }

            return retVal;
        }

        /// <summary>
        /// Returns -1 when the name lacks the "MAPPING#" prefix or has nothing after the "#".
        /// Otherwise it returns the number after the "#", which is not yet reduced to a parameter
        /// index.
        /// </summary>
        public static int IndexOfMapping(Worksheet sh)
        {
            string strZone1;
            string strZone2;

            int idx;

            strZone1 = sh.Name;
            if (!strZone1.StartsWith("MAPPING#"))
            {
                return -1;
            }

            idx = -1;
            strZone2 = clStringEx.Extract(strZone1, 1, "#");
            if (string.IsNullOrEmpty(strZone2))
            {
                return -1;
            }

            try
            {
                // A non-numeric suffix such as "MAPPING#abc" makes the conversion throw; idx then
                // stays at its initial -1.
                idx = Convert.ToInt32(strZone2);
            }
            catch
            {
                // do nothing
            }

            return idx;
        }

        /// <summary>
        /// Returns null when the sheet is not a mapping sheet. Otherwise it returns a key-to-value
        /// map of every grid cell whose content is not a formula, keyed by row label and column
        /// header in the order the mode dictates.
        /// </summary>
        public static Dictionary<string, object> ValuesFromInputRange(
                Worksheet   sh,
                string		mappingMode
            )
        {
            Dictionary<string, object> newValues = new Dictionary<string, object>();
            Range RNG_ExcelInputRange = null;
            string rangeAddress;
            int idx;

            idx = IndexOfMapping(sh);
            if (idx == -1)
            {
                return null;
            }
            idx--;

            rangeAddress = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerInputRange, "", idx);

            RNG_ExcelInputRange = sh.Range[rangeAddress];

            var (rng1_FirstRow, rng1_FirstColumn, rng1_LastRow, rng1_LastColumn) = ExcelFeatures.GetCornersOfRange(RNG_ExcelInputRange);

            var rngExcelInputRangeValues = (object[,])RNG_ExcelInputRange.Value;
            var rngExcelInputRangeFormulas = (object[,])RNG_ExcelInputRange.Formula;

            var rlngQDVRows = (object[,])ExcelFeatures.GetRange(sh, 1, rng1_FirstColumn, 1, rng1_LastColumn).Value2;
            var rlngCustomerVariants = (object[,])ExcelFeatures.GetRange(sh, rng1_FirstRow, 1, rng1_LastRow, 1).Value2;

            for (int crntRow = rng1_FirstRow; crntRow <= rng1_LastRow; ++crntRow)
            {
                for (int crntCol = rng1_FirstColumn; crntCol <= rng1_LastColumn; ++crntCol)
                {
                    // if there is data into cell, not formula 
                    var cellFormula = rngExcelInputRangeFormulas[crntRow - rng1_FirstRow + 1, crntCol - rng1_FirstColumn + 1];
                    // Formula text starting with "=" marks a generated cell; anything else is a
                    // constant the user entered, so its displayed value is kept.
                    if ((cellFormula != null) && (!cellFormula.ToString().StartsWith("=")))
                    {
                        var crntValue = rngExcelInputRangeValues[crntRow - rng1_FirstRow + 1, crntCol - rng1_FirstColumn + 1];
                        var crntQDVVariant = rlngCustomerVariants[crntRow - rng1_FirstRow + 1, 1].ToString();
                        var crntQDVpath = rlngQDVRows[1, crntCol - rng1_FirstColumn + 1].ToString();
                        // QDV2CUSTOMER keys are "rowLabel|header", the other mode uses
                        // "header|rowLabel", and RotateMapping builds its keys the same way. A
                        // repeated key keeps the last cell scanned.
                        if (mappingMode == "QDV2CUSTOMER")
                        {
                            newValues[crntQDVVariant + "|" + crntQDVpath] = crntValue;
                        }
                        else
                        {
                            newValues[crntQDVpath + "|" + crntQDVVariant] = crntValue;
                        }
                    }
                }
               
            }
            
            if (RNG_ExcelInputRange != null)
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(RNG_ExcelInputRange);
            }

            return newValues;
        }
        #endregion

        #region private mapped zone management
        /// <summary>
        /// Checks every target origin with a non-empty address against the range. It returns that
        /// origin's key only when exactly one of them intersects; with no hit or several hits it
        /// returns null.
        /// </summary>
        static private string GetRegionOfRange(Range Range)
        {
            Worksheet sh = Range.Worksheet;
            Range tg = null;
            Range intersect = null;
            List<string> Origins = new List<string>();
            foreach (KeyValuePair<string, TargetOrigin> t in Global.TargetOrigins)
            {
                string d = t.Value.TargetAddress;
                if (!string.IsNullOrEmpty(d))
                {
                    tg = sh.Range[d];
                    if (tg != null)
                    {
                        intersect = Globals.ThisAddIn.Application.Intersect(tg, Range);
                        if (intersect != null)
                        {
                            Origins.Add(t.Key);
                        }
                    }
                }
            }

            if (intersect != null) { System.Runtime.InteropServices.Marshal.FinalReleaseComObject(intersect); }
            if (tg != null) { System.Runtime.InteropServices.Marshal.FinalReleaseComObject(tg); }
            if (sh != null) { System.Runtime.InteropServices.Marshal.FinalReleaseComObject(sh); }

            // Overlap with two target zones is treated the same as overlap with none, so callers
            // get a single unambiguous origin or null.
            if (Origins.Count != 1)
            {
                return null;
            }
            else
            {
                return Origins[0];
            }
        }

        /// <summary>
        /// For each target origin it builds a range name from the text after "#" in its key. It
        /// then draws a double border around that range or clears its borders.
        /// </summary>
        public static void SetBorderAroundFinalColumn(ref Excel.Worksheet sh, Boolean setBorder)
        {
            foreach (KeyValuePair<string, TargetOrigin> t in Global.TargetOrigins)
            {
                // For a key like "X#2" the name becomes "RET_M1Z2".
                string d = "RET_M1Z" + clStringEx.Extract(t.Key, 1, "#");
                try
                {
                    // A name that does not exist on the sheet throws here; the catch skips that
                    // origin and moves on to the next.
                    Range v = sh.Range[d];

                    if (setBorder)
                    {
                        v.BorderAround(
                            LineStyle: XlLineStyle.xlDouble);
                    }
                    else
                    {
                        v.Borders.LineStyle = XlLineStyle.xlLineStyleNone;
                    }

                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(v);
                }
                catch
                {
                    // pass
                }
            }
        }

        /// <summary>
        /// Acts on the cell last right-clicked. It walks from that cell toward the label side to
        /// the nearest formula cell, then hands a SUMIF or AVERAGEIF with an integer criterion to
        /// recursivecomputation together with the cell's current result.
        /// </summary>
        public static void DispatchValue()
        {
            Range iif_0 = null;
            Range rngContext = Globals.ThisAddIn.RightClicRange;

            // intervient sur une seule cellule seulement
            if (rngContext.Cells.Count != 1)
            {
                // A multi-cell selection is ignored.
                return;
            }
            Worksheet sh = Globals.ThisAddIn.RightClicSheet;

            int idx;

            idx = IndexOfMapping(sh);
            if (idx == -1)
            {
                Global.MessageCritical(Properties.Resources.ErrorMustBeInMappingZone, "", "");
                return;
            }
            idx--;

            string rangeAddress = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerInputRange, "", idx);
            if (string.IsNullOrWhiteSpace(rangeAddress))
            {
                Global.MessageCritical(Properties.Resources.ErrorMappingZoneIsNotDefined, "", "");
                return;
            }

            iif_0 = sh.Range[rangeAddress];
            // The clicked cell must lie inside this mapping's stored input range; otherwise the
            // user gets an error.
            if (Globals.ThisAddIn.Application.Intersect(rngContext, iif_0) == null)
            {
                Global.MessageCritical(Properties.Resources.ErrorMustBeInMappingZone, "", "");
                return;
            }

            string mappingMode = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerMode, "", idx);

            // Correction of selection if we click on a looking like label (could happen depending on mapping mode)
            int offsetColLabel = 0;
            int offsetRowLabel = 0;

            // In QDV2CUSTOMER mode the walk goes left along the row, and in the other mode it goes
            // up the column, because typed constants sit beside the formula cell on that side.
            if (mappingMode == "QDV2CUSTOMER")
            {
                // column label filled in mapping
                offsetColLabel = -1;
                offsetRowLabel = 0;
            }
            else
            {
                // row label filled in mapping
                offsetColLabel = 0;
                offsetRowLabel = -1;
            }

            while (true)
            {
                // The walk moves one step while the current cell has no formula and the next step
                // stays on the sheet. Example in QDV2CUSTOMER mode: clicking E5, where E5 and D5
                // hold constants and C5 has a formula, stops at C5. If no formula is found, the
                // walk stops at column 1 or row 1.
                if ((!rngContext.HasFormula) && ((rngContext.Row > 1) || (offsetRowLabel != -1)) && ((rngContext.Column > 1) || (offsetColLabel != -1)))
                {
                    // on cherche a atteindre une cellule qui contient une valeur mappée, on saute les labels identifiés par les offsets
                    rngContext = sh.Cells[rngContext.Row + offsetRowLabel, rngContext.Column + offsetColLabel];
                }
                else
                {
                    break;
                }
            }

            // Reaching the first column or row without finding a formula ends the dispatch
            // silently.
            if (rngContext.HasFormula == false)
            {
                return;
            }

            string selectedTarget = null;
            try
            {
                selectedTarget = rngContext.Formula.ToString();
            }
            catch
            {
                // pass
            }

            // Formulas that are neither SUMIF nor AVERAGEIF are left alone.
            if (string.IsNullOrWhiteSpace(selectedTarget))
            {
                // rien a faire
            }
            else if ((selectedTarget.StartsWith("=SUMIF(")) || (selectedTarget.StartsWith("=AVERAGEIF(")))
            {
                // on a identifié un pattern dans la cellule cible cliquée
                double switchedValue = Convert.ToDouble(rngContext.Value2);
                // Value2 holds the formula's current result, and that number is what gets
                // dispatched.
                string operation = ((selectedTarget.StartsWith("=SUMIF")) ? "SUMIF" : "AVERAGEIF");

                // on cherche si le critère du sumif est sous forme d'un entier
                string sumifArguments = clStringEx.Extract(selectedTarget, 1, "(");
                // The arguments are split by field position. For "=SUMIF(A1:A10,5,C1:C10)" the
                // target range is "A1:A10", the criterion is "5", and the third field "C1:C10)" is
                // cut at ")" to give the sum range "C1:C10".
                string sumifSumRange = clStringEx.Extract(clStringEx.Extract(sumifArguments, 2, ","), 0, ")");
                string sumifTargetRange = clStringEx.Extract(sumifArguments, 0, ",");
                string sumifCriteria = clStringEx.Extract(sumifArguments, 1, ",");

                // Only a criterion made entirely of digits triggers the update; a cell reference
                // or text criterion does nothing.
                if (clStringEx.IsAllDigits(sumifCriteria))
                {
                    // on met a jour le mapping
                    recursivecomputation(ref sh, operation, sumifTargetRange, sumifCriteria, sumifSumRange, switchedValue);
                }
            }
        }

        #endregion
    }
}
