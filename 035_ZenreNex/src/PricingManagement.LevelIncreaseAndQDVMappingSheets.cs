/*
 * Raises the outline level stored in column 3 for each row of a selection, restyles that block and
 * records the selection's region as manually leveled. It also checks a destination sheet before a
 * QDV-to-customer mapping is built, and runs that mapping once per configured value into sheets
 * named MAPPING#n. LevelIncrease works on the selection's own sheet: it lifts protection for the
 * edit, restores it afterwards and releases the COM objects it took. The region key it gets
 * indexes Global.TargetOrigins, which is saved back to the parameters as JSON after a change.
 * GenerateQDV2CustomerMapping hands each sheet and its zero-based index to an overload and times
 * each call.
 */
using System;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;
using XLSAP = Microsoft.Office.Tools.Excel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;
using SpreadsheetGear;
using ZenreNex.Properties;
using DevExpress.XtraEditors.DXErrorProvider;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.Controls;
using System.Data.SqlClient;
using Microsoft.Office.Interop.Excel;
using InterfaceQDV;
using Microsoft.Win32;
using log4net;
using Microsoft.CSharp.RuntimeBinder;
using DevExpress.Utils;
using System.Security.Cryptography;
using __OIS = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    /// <summary>
    /// This static class contains the different functions related to the management of Prices.
    /// </summary>
    public static partial class PricingManagement
    {
        public static ReturnValue LevelIncrease(__OIS.Range RangeSelection)
        {
            ReturnValue oReturnValue = new ReturnValue() { ResultOK = true };

            // An empty region means the selection maps to no zone, so the method reports failure
            // before touching the sheet.
            string xsCOO = PricingManagement.GetRegionOfRange(RangeSelection);
            if (string.IsNullOrEmpty(xsCOO))
            {
                oReturnValue.ResultOK = false;
                return oReturnValue;
            }
            bool xbUpdated = false;
            Excel.Worksheet xshTarget = RangeSelection.Worksheet;
            bool xbShProtected = xshTarget.ProtectContents;
            Excel.Range xrgCell = null, xrgTargetRange = null, xrgRawData = null;

            // Number of values per row, defaulting to 1 when the parameter is absent.
            int xiNbValues = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 1));

            if (xbShProtected) Global.goExcelCommonFeatures.ProtectSheet(xshTarget, false, false);
            int xiFirstDataCol = -1;
            // Max with -1 always yields 5 plus the value count. For example, 2 values give 7, and
            // the styling call below receives 7 - 5 = 2.
            xiFirstDataCol = Math.Max(xiFirstDataCol, 5 + xiNbValues);
            try
            {

                (int xiRow1, int xiCol1, int xiRow2, int xiCol2) = ExcelFeatures.GetCornersOfRange(RangeSelection);
                for (int xiCurrentRow = xiRow1; xiCurrentRow <= xiRow2; xiCurrentRow++)
                {
                    int xiCurLevelValue = 0;
                    // Empty or non-numeric cells throw in Convert and are swallowed. The level
                    // stays 0, so those rows are skipped like rows already at level 0.
                    try
                    {
                        xrgCell = xshTarget.Cells[xiCurrentRow, 3];
                        xiCurLevelValue = Convert.ToInt32(xrgCell.Value);
                    }
                    catch { }
                    if (xiCurLevelValue != 0)
                    {
                        // A level of 2 becomes 3. Negative levels are incremented too, since only
                        // zero is skipped.
                        xiCurLevelValue++;
                        xrgCell = xshTarget.Cells[xiCurrentRow, 3];
                        xrgCell.Value = xiCurLevelValue;
                        xbUpdated = true;
                    }
                }
                // Styling covers columns 1 to 5, from the selection's first row to its last row.
                xrgTargetRange = ExcelFeatures.GetRange(xshTarget, RangeSelection.Row, 1, ExcelFeatures.LastRow(RangeSelection), 1 + 4);
                ApplyStylesToTarget(xrgTargetRange, xiFirstDataCol - 5);
                SetBorderAroundFinalColumn(ref xshTarget, true);
            }
            catch { }
            finally
            {
                // Protection is restored only when the sheet was protected on entry, so
                // unprotected sheets stay unprotected.
                if (xbShProtected) Global.goExcelCommonFeatures.ProtectSheet(xshTarget, true, true);
                if (xrgCell != null) Marshal.FinalReleaseComObject(xrgCell);
                if (xrgTargetRange != null) Marshal.FinalReleaseComObject(xrgTargetRange);
                if (xrgRawData != null) Marshal.FinalReleaseComObject(xrgRawData);
                if (xshTarget != null) Marshal.FinalReleaseComObject(xshTarget);
            }

            // The zone is marked manual only if at least one cell actually changed. A selection
            // holding only blank or zero levels leaves the stored origins untouched.
            if (xbUpdated)
            {
                TargetOrigin området = Global.TargetOrigins[xsCOO];
                if (!området.ManualLevel)
                    log.Debug("The zone " + xsCOO + " has been promoted to manual leveling");
                området.ManualLevel = true;
                // The modified entry is written back into the collection before the whole
                // collection is serialized.
                Global.TargetOrigins[xsCOO] = området;
                Global.ParameterSet(Global.QDVXLS_ParamCustomerOrigins, JSONTools.ToJSONString(Global.TargetOrigins));
            }
            return oReturnValue;
        }

        public static ReturnValue GenerateQDVMapping_Check(Excel.Worksheet sh)
        {
            ReturnValue oReturnValue = new ReturnValue() { ResultOK = true };
            // Wrapping each reserved sheet name in brackets makes the Contains test match whole
            // names only. A sheet whose name is just part of a reserved name does not match.
            if ($"[{Global.QDVXLS_ParamSheetName}][{Global.goExcelCommonFeatures.IXDAZAMappingSheetName}][{Global.goExcelCommonFeatures.CustomerMappingSheetName}]".Contains($"[{sh.Name}]"))
            {
                oReturnValue.ResultOK = false;
                oReturnValue.MessageType = Global.MessageType.Critical;
                oReturnValue.Message = Resources.ErrorGenerateWrongDestination;
                return oReturnValue;
            }
            if (sh.ProtectContents)
            {
                oReturnValue.ResultOK = false;
                oReturnValue.MessageType = Global.MessageType.Critical;
                oReturnValue.Message = Resources.ErrorSheetIsProtected;
                return oReturnValue;
            }
            // Both the QDV import and customer starting positions must be set, or no mapping can
            // be generated.
            string xsQDVStartingPosition = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            string xsTargetStartingPosition = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamCustomerStartingPosition);
            if (string.IsNullOrEmpty(xsQDVStartingPosition) || string.IsNullOrEmpty(xsTargetStartingPosition))
            {
                oReturnValue.ResultOK = false;
                oReturnValue.MessageType = Global.MessageType.Critical;
                oReturnValue.Message = Resources.ErrorSourceAndTargetMustBeDefined;
                return oReturnValue;
            }
            return oReturnValue;
        }

        public static ReturnValue GenerateQDV2CustomerMapping(Excel.Worksheet sh)
        {
            ReturnValue oReturnValue = new ReturnValue() { ResultOK = true };

            // The default here is 0, so with no configured count no sheet is created and the
            // initial OK result is returned.
            int xiNbMappingsRequested = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 0));
            if (xiNbMappingsRequested > 0)
            {
                for (int i = 0; i < xiNbMappingsRequested; i++)
                {
                    string xsQDVBufferMapping = $"MAPPING#{i + 1}";
                    Excel.Worksheet xshTarget;
                    // When MAPPING#n exists, the code takes the workbook's active sheet right
                    // after the lookup as the target and lifts its protection.
                    if (ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, xsQDVBufferMapping, true) != -1)
                    {
                        xshTarget = Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet;
                        Global.goExcelCommonFeatures.ProtectSheet(xshTarget, false, false);
                    }
                    else
                    {
                        xshTarget = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets.Add();
                        xshTarget.Name = xsQDVBufferMapping;
                    }
                    Stopwatch stopWatch = new Stopwatch();
                    stopWatch.Start();
                    // Each iteration overwrites oReturnValue. With 3 mappings, only the result for
                    // MAPPING#3 is returned, and earlier failures are lost.
                    oReturnValue = GenerateQDV2CustomerMapping(xshTarget, i);
                    stopWatch.Stop();
                    // The status bar shows the elapsed milliseconds for each mapping as it
                    // completes.
                    Global.ExcelStatusBarWrite(string.Format(Resources.StatusMappingGenerationTime, stopWatch.ElapsedMilliseconds.ToString()));
                }

            }
            return oReturnValue;
        }
    }
}
