/*
 * Checks, before a source refresh, that the stored import column mapping names exactly one source
 * type, and makes sure an import starting position parameter exists, storing a default when none
 * is set.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using ZenreNex;
using ZenreNex.Properties;
using AxTypes = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public static partial class PricingManagement
    {
        public static ReturnValue SourceRefresh_Check(AxTypes.Worksheet sh)
        {
            ReturnValue RV = new ReturnValue { ResultOK = true };
            int CELLS_COUNT = 0;

            AxTypes.Worksheet activeSheet = (AxTypes.Worksheet)Global.goExcelActiveWorkbook.ActiveSheet;

            Dictionary<string, List<string>> oMapping = new Dictionary<string, List<string>>();

            string JSON_Mapping = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns,"",-1);

            // An empty or missing parameter leaves the mapping empty, which then fails the
            // single-source check below.
            if (!string.IsNullOrEmpty(JSON_Mapping))
            {
                oMapping = ZenreNex.JSONTools.FromJSONString<Dictionary<string, List<string>>>(JSON_Mapping);
            }
            foreach (var Key in oMapping.Keys)
            {
                CELLS_COUNT+=oMapping[Key].Count;   
            }
            // A mapping with zero keys or with two or more keys returns a critical failure before
            // the starting position is touched.
            if (oMapping.Keys.Count != 1)
            {
                RV.ResultOK = false;
                RV.Message = Resources.ErrorOnlyOneTypeOfSource;
                RV.ExtraMessage = Resources.ErrorOnlyOneTypeOfSourceExtra;
                RV.MessageType = Global.MessageType.Critical;
                return RV;
            }
            string SH_START = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition, null,-1);
            if (string.IsNullOrEmpty(SH_START))
            {
                SH_START = "QDV_MAPPING!$A$1";
                // Writing the default back means later reads of this parameter find it already
                // set.
                Global.ParameterSet(Global.QDVXLS_ParamQDVImportStartingPosition, SH_START,  -1);
            }            
            return RV;
        }
    }
}
