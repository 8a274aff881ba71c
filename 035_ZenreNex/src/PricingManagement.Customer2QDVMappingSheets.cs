/*
 * Ensures that sheets MAPPING#1 through MAPPING#n exist in the active workbook, where n is an
 * integer read from a global parameter. Existing sheets are unprotected and missing ones are
 * added. Each sheet is then passed, with its zero-based index, to the two-argument overload of
 * GenerateCustomer2QDVMapping.
 */
using System;
using Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public static partial class PricingManagement
    {

        /////////////////////////////////////////////////////////////////////////////
        public static ReturnValue GenerateCustomer2QDVMapping(Worksheet sh)
        /////////////////////////////////////////////////////////////////////////////
        {
            // Starts as success, so a count of zero or less returns OK without touching any sheet.
            ReturnValue rvResult = new ReturnValue() { ResultOK = true };
            string strSheetName = "MAPPING";
            Worksheet shMAP = null;

            int nMaxMappingACAS = System.Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 0));
            if(nMaxMappingACAS > 0)
            {
                for(int ii=0; ii< nMaxMappingACAS; ii++)
                {
                    // Names are one-based: index 0 gives MAPPING#1.
                    strSheetName = "MAPPING#" + (ii + 1).ToString();
                    // SheetExists returns -1 when the sheet is missing.
                    if (ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, strSheetName) != -1)
                    {
                        shMAP = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[strSheetName];
                        // On deprotege la feuille pour pouvoir la modifier.
                        Global.goExcelCommonFeatures.ProtectSheet(shMAP, false);
                      }
                    else
                    {
                        // Creation de la feuille.
                        shMAP = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets.Add();

                        shMAP.Name = strSheetName;
                    }
                    // Each call overwrites rvResult, so only the last sheet's result is returned.
                    rvResult = GenerateCustomer2QDVMapping(shMAP,ii);
                    }
            }

            return rvResult;
        }
    }
}
