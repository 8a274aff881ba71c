/*
 * Reads the version stored in a workbook, compares it with fixed milestone versions and runs the
 * matching upgrade steps, oldest first. CheckForUpgrade takes the given or active workbook,
 * GetWorkbookVersion fetches the stored version through the Global parameter helpers, and
 * VersionCompare orders dotted version strings part by part. The two GetCurrentVersion methods
 * format the running add-in's version from VersionInformation.
 */
using Microsoft.Office.Interop.Excel;
using System;
using IXDAZA_VersionInfo;

using static ZenreNex.Global;


namespace ZenreNex
{
    public static class VersionMngt
    {
        public static void CheckForUpgrade(Microsoft.Office.Interop.Excel.Workbook wb = null)
        {
            Microsoft.Office.Interop.Excel.Workbook workbook_ = wb;
            // A null argument falls back to the host application's active workbook.
            if (workbook_ == null)
                workbook_ = Globals.ThisAddIn.Application.ActiveWorkbook;

            string currentVersion = GetWorkbookVersion(workbook_);
            // A workbook without the parameter sheet reports "N/A" and one without a stored
            // version reports an empty string, and neither is upgraded.
            if (currentVersion == "N/A")
                return;

            if (String.IsNullOrEmpty(currentVersion))
                return;

            // Each step is tested separately in ascending order, so a workbook older than both
            // milestones runs both. For example, "7.18.5" ranks below "7.19.722" but not below
            // "7.18.0", so only the second step runs.
            if (VersionCompare(currentVersion, "7.18.0") == -1)
                UpgradeTo_7_18_0();
            if (VersionCompare(currentVersion, "7.19.722") == -1)
                UpgradeTo_7_19_722();

            if (Globals.ThisAddIn.IsRunFromIDE)
                UpgradeInIDE();
        }

        private static void UpgradeInIDE()
        {

        }

        /// <summary>
        /// Fills in values only when they are absent: LastAppUsed on the shared settings, and two
        /// workbook parameters that are written only when their read returns -1 or an empty string.
        /// </summary>
        private static void UpgradeTo_7_19_722()
        {
            if (String.IsNullOrEmpty(Global.settings.LastAppUsed))
                Global.settings.LastAppUsed = "PRICING";

            int? intValue = null;
            intValue = ParameterGetAsInt(Global.QDVXLS_ParamCustomerFinalColumnMode, -1, -1);
            if (intValue == -1)
                ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnMode, 1, -1);

            string stringValue = ParameterGetAsString(Global.QDVXLS_ParamApp, "", -1);
            if (String.IsNullOrEmpty(stringValue))
                ParameterSet(Global.QDVXLS_ParamApp, "PRICING", -1);

        }


        // Upgrade to 7.18.0
        private static void UpgradeTo_7_18_0()
        {

        }


        public static string GetCurrentVersion()
        {
            return VersionInformation.MajorVersion.ToString() + "." + VersionInformation.MinorVersion.ToString() + "." + VersionInformation.BuildVersion.ToString() + "." + (VersionInformation.IsBeta ? "1" : "0");
        }

        public static string GetCurrentVersionWithBeta()
        {
            // Uses the same three parts but appends " beta" instead of a fourth part, and
            // VersionCompare turns that suffix back into ".1".
            return VersionInformation.MajorVersion.ToString() + "." + VersionInformation.MinorVersion.ToString() + "." + VersionInformation.BuildVersion.ToString() + (VersionInformation.IsBeta ? " beta" : "");
        }

        public static string GetWorkbookVersion(Microsoft.Office.Interop.Excel.Workbook wb)
        {
            Microsoft.Office.Interop.Excel.Worksheet wsConfig = null;
            try
            {
                // Indexing Sheets with a name that does not exist throws, and the catch leaves
                // wsConfig null so the method returns "N/A".
                wsConfig = wb.Sheets[Global.QDVXLS_ParamSheetName];
            }
            catch { }
            if (wsConfig == null)
                return "N/A";

            // The modification version is preferred, and the creation version is used only when
            // the modification version is empty.
            string version = ParameterGetAsString(Global.QDVXLS_DLLVersionModification, "", -1);
            if (string.IsNullOrEmpty(version))
                version = ParameterGetAsString(Global.QDVXLS_DLLVersionCreation, "", -1);
            if (string.IsNullOrEmpty(version))
                return "";

            return version;
        }


        /// <summary>
        /// Returns -1, 0 or 1 after comparing the first, second and third dot-separated numbers in
        /// turn, then a fourth beta number. A missing fourth part comes from Extract as null, which
        /// Convert.ToInt32 turns into 0, so "7.19.722 beta" ranks above "7.19.722". A non-numeric
        /// part throws FormatException.
        /// </summary>
        public static int VersionCompare(string version1, string version2)
        {
            string v1 = version1;
            string v2 = version2;

            // A first version with no dot ranks lower; otherwise a second version with no dot
            // ranks higher. The same rule applies again to the second part.
            int locPoint = version1.IndexOf(".");
            if (locPoint == -1)
                return -1;
            string sint1 = version1.Substring(0, locPoint);
            int locPoint2 = version2.IndexOf(".");
            if (locPoint2 == -1)
                return 1;
            string sint2 = version2.Substring(0, locPoint2);
            int int1 = Convert.ToInt32(sint1);
            int int2 = Convert.ToInt32(sint2);
            if (int1 < int2)
                return -1;
            if (int1 > int2)
                return 1;

            v1 = version1.Substring(locPoint + 1);
            v2 = version2.Substring(locPoint2 + 1);
            locPoint = v1.IndexOf(".");
            if (locPoint == -1)
                return -1;
            sint1 = v1.Substring(0, locPoint);
            locPoint2 = v2.IndexOf(".");
            if (locPoint2 == -1)
                return 1;
            sint2 = v2.Substring(0, locPoint2);
            int1 = Convert.ToInt32(sint1);
            int2 = Convert.ToInt32(sint2);
            if (int1 < int2)
                return -1;
            if (int1 > int2)
                return 1;

            v1 = v1.Substring(locPoint + 1).Replace(" beta", ".1");
            v2 = v2.Substring(locPoint2 + 1).Replace(" beta", ".1");
            int1 = Convert.ToInt32(v1.Extract(0, "."));
            int2 = Convert.ToInt32(v2.Extract(0, "."));
            if (int1 < int2)
                return -1;
            if (int1 > int2)
                return 1;

            int int1beta = Convert.ToInt32(v1.Extract(1, "."));
            int int2beta = Convert.ToInt32(v2.Extract(1, "."));
            if (int1beta < int2beta)
                return -1;
            if (int1beta > int2beta)
                return 1;

            return 0;
        }
    }
}
