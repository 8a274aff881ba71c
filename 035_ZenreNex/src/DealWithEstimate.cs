/*
 * Opens estimate files through an external estimating interface and reads free-list data from the
 * overhead workbook of an estimate's current version. Initialization creates the interface object,
 * runs its own initialization, then requires a readable licence whose level is ULTIMATE; the
 * outcome is kept in a static flag that all instances share. GetEstimate and EstimateOpen depend
 * on that flag, retrying initialization on the calling thread if needed, and keep the open
 * estimate in myEstimate so that a repeat request for the same path reuses it. The free-list
 * readers take a read-only workbook copy and find LIST BOX sheets by marker cells in column IV.
 */
using Ixdaza.QdvInterface;
using Ixdaza.UserApi;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using ZenreNex.Properties;
using SpreadsheetGear;
using log4net;


namespace ZenreNex
{
    /// <summary>
    /// Each instance holds its own interface object and at most one open estimate, which
    /// EstimateOpen replaces and EstimateClose closes.
    /// </summary>
    public class DealWithEstimate
    {
        /// <summary>
        /// Created by the initialization path; stays null until then and is set back to null by
        /// ReleaseQDVInterface.
        /// </summary>
        public Ixdaza.QdvInterface.Qdv myQDV;
        /// <summary>
        /// Last estimate opened by GetEstimate; EstimateOpen compares its FullPath with the
        /// requested file to decide whether to reuse it.
        /// </summary>
        public IEstimate myEstimate;

        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        static extern long FindExecutable(
           string lpFile,
           string lpDirectory,
           StringBuilder lpResult
           );
        /// <summary>
        /// Logger named after this class; used here to record failures to open an estimate.
        /// </summary>
        private static readonly log4net.ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        // Start in the thread pool. The method will initialize the QDV interface in a background thread in order to
        // free up the main thread and in doing so we do not want to freeze or delay Excel from opening.
        public void InitializeQDVInterface(bool WaitForCompleted = false)
        {

            // Without waiting, initialization runs on a thread-pool task and this returns at once,
            // so callers must read interfaceIsInitialized later rather than right after the call.
            if (!WaitForCompleted)
            {
                Task.Run(() =>
                {
                    InitializeQDVInterfaceInBackground(WaitForCompleted);
                });
            }
            else
            {
                // Waiting runs the setup on the calling thread, so failure messages are shown and
                // the flag is settled when this returns.
                InitializeQDVInterfaceInBackground(WaitForCompleted);
            }


        }

        /// <summary>
        /// Static, so it is shared by every instance: one instance's success, licence failure or
        /// release changes what all others see.
        /// </summary>
        public static bool interfaceIsInitialized = false;

        public void ReleaseQDVInterface()
        {
            // State is cleared only when the shared flag is set and this instance holds an
            // interface object; the object is dropped by setting it to null, with no call made on
            // it.
            if (interfaceIsInitialized)
            {
               
                    if (myQDV != null)
                {
                    myQDV = null;
                    interfaceIsInitialized = false;

                }
            }
        }

        private void InitializeQDVInterfaceInBackground(bool WaitForCompleted = false)
        {
            // Skips the whole setup when the shared flag is already set.
            if (interfaceIsInitialized)
            {

                return;
            }

            string s_WinHelpFile = System.Reflection.Assembly.GetExecutingAssembly().Location;
            s_WinHelpFile = Path.GetDirectoryName(s_WinHelpFile);
            SystemEx sys = new SystemEx();
            // Looks up the program registered for the .qdv extension; when the lookup returns a
            // path, the interface is built from that program's folder, otherwise from the empty
            // result.
            s_WinHelpFile = sys.GetExecutableFromExtension(".qdv");
            if (!string.IsNullOrEmpty(s_WinHelpFile))
            {
                s_WinHelpFile = new FileInfo(s_WinHelpFile).DirectoryName;
            }

            // Make sure our external assemblies are in the right place - This is for QDV interface calls.
            Globals.ThisAddIn.LoadExternalAssemblies();

           myQDV = new Ixdaza.QdvInterface.Qdv(s_WinHelpFile);

            // Initialization is attempted once, with a status bar note while it runs.
            if (!myQDV.IsInitialized)
            {
                Global.ExcelStatusBarWrite(Resources.InitializingInterface);
                myQDV.Initialize(true, "<SERIAL-KEY>");
            }

            // On failure only a waiting caller gets a message and an early return; a background
            // call continues to the licence check below.
            if (!myQDV.IsInitialized)
            {
                if (WaitForCompleted)
                {
                    Global.MessageCritical(Resources.ErrorInitializingInterface, Resources.ErrorInitializingInterfaceTitle);
                    return;
                }
            }

            // Marked ready before the licence check so that either licence branch below can clear
            // it again.
            interfaceIsInitialized = true;

            bool bRunFromIde = Globals.ThisAddIn.IsRunFromIDE;
            string s_LicenceError = "";
            string s_LicenceInfo = "";
            string s_LicenceInfoLabel = "";
            bool b_LicenceIsGrandfathered = false;
            bool b_OveheadControlIsValid = false;
            // The licence query must succeed and report exactly ULTIMATE (case-sensitive); any
            // other outcome leaves the shared flag false. Messages appear only for waiting
            // callers, so a background failure shows nothing.
            if (!myQDV.GetLicenseInfo(ref s_LicenceError, ref s_LicenceInfo, ref s_LicenceInfoLabel, ref b_LicenceIsGrandfathered, ref b_OveheadControlIsValid))
            {
                if (WaitForCompleted)
                    Global.MessageCritical(s_LicenceError, Resources.ErrorInvalidLicence);
                interfaceIsInitialized = false;
            }
            // Has to be "ULTIMATE"
            else if (s_LicenceInfo != "ULTIMATE")
            {
                if (WaitForCompleted)
                    Global.MessageCritical(string.Format(Resources.ErrorWrongLicence, s_LicenceInfo), Resources.ErrorInvalidLicence);
                interfaceIsInitialized = false;
            }

            // Status bar feedback is also limited to waiting callers.
            if (interfaceIsInitialized)
            {

                if (WaitForCompleted)
                    Global.ExcelStatusBarWrite(Resources.InterfaceInitialized);
            }
            else
            {
                if (WaitForCompleted)
                    Global.ExcelStatusBarWrite(Resources.InterfaceNotInitialized);
            }




        }

        // Open the Estimate  
        public IEstimate GetEstimate(string pathToFile, bool readOnly)
        {

            //Retry QDV initialization if it still isn't initialized yet.
            if (!interfaceIsInitialized)
            {
                // Retries synchronously so any initialization or licence message is shown now and
                // the shared flag is settled before it is read again.
                InitializeQDVInterface(true);

                if (!interfaceIsInitialized)
                {
                    // The global API flag is written only in this retry path; an interface that
                    // was already ready leaves it untouched.
                    Global.gbApiInitialized = false;
                    Global.MessageCritical(Resources.ErrorQDVInterfaceMustBeInitialized, Resources.ErrorQDVInterfaceTitle);
                    return null;
                }
                else Global.gbApiInitialized = true;
            }

            // Only null is rejected here; an empty path falls through to the existence check,
            // where File.Exists returns false.
            if (pathToFile == null)
            {
                Global.MessageCritical(Resources.ErrorOpenFileMustProvidePath, Resources.ErrorOpenFileTitle);
                return null;
            }

            bool bFileNotFound = true;
            // Default detail text for the error message; replaced by the exception message if the
            // existence check throws.
            string sError = "\n\n" + Resources.ErrorFileNotFound;
            try
            {
                if (File.Exists(pathToFile))
                {
                    bFileNotFound = false;
                }
            }
            catch (Exception ex)
            {
                sError = "\n\n" + ex.Message;
            }

            if (bFileNotFound)
            {
                Global.MessageCritical(string.Format(Resources.ErrorOpenFile, pathToFile), Resources.ErrorOpenFileTitle, sError);
                return null;
            }

            // Open the estimate
            try
            {
                // A failure to open is shown and logged at debug level rather than thrown; the
                // method then returns null when myEstimate is null.
                myEstimate = myQDV.QdvUserApiManager.EstimateFactory.GetEstimate(pathToFile, true);
            }
            catch (Exception ex)
            {
                Global.MessageCritical(string.Format(Resources.ErrorOpenFile + "\n\n", pathToFile), Resources.ErrorOpenFileTitle, ex.Message);
                log.Debug(string.Format(Resources.ErrorOpenFileWhenOpening, pathToFile), ex);
            }

            if (myEstimate == null)
            {
                return null;
            }



            return myEstimate;
        }

        /// <summary>
        /// Reads a read-only copy of the overhead workbook (xlsx, formulas kept, unprotected) and
        /// lists every sheet whose IV2 reads LIST BOX, keyed by the name in IV4. Empty names are
        /// skipped, and for duplicate names only the first sheet is kept.
        /// </summary>
        public FreeListsInfo GetFreeListsInfoFromEstimate(IEstimate estimate)
        {
            WorkbookParameters DefaultExportParams = new WorkbookParameters
            {
                FileFormat = WorkbookFileFormat.Xlsx,
                KeepFormulas = true,
                KeepProtected = false,
                ShowHeadingsAndGridlines = true
            };
            IWorkbook book = estimate.CurrentVersion.Overhead.GetReadOnlyCopyOfWorkbook(DefaultExportParams);

            FreeListsInfo list = new FreeListsInfo();
            list.sheetNamesAndColumns = new Dictionary<string, List<string>>();

            foreach (IWorksheet sheet in book.Worksheets)
            {
                string sCellIV2Text = sheet.Range["IV2"].Text;
                if (sCellIV2Text == "LIST BOX")
                {

                    string sFreeListName = sheet.Range["IV4"].Text;

                    if (!list.sheetNamesAndColumns.ContainsKey(sFreeListName) & (sFreeListName != ""))
                    {

                        List<string> freeListData = new List<string>();
                        // Cells indexes are zero-based in SpreadsheetGear, so column 2 is sheet
                        // column C and row 5 is sheet row 6. The scan stops at the column marked
                        // [LAST_COLUMN] or at index UsedRange.ColumnCount - 1, whichever comes
                        // first.
                        for (int col = 2; col <= sheet.UsedRange.ColumnCount - 1; col++)
                        {
                            if (sheet.Cells[5, col].Text == "[LAST_COLUMN]")
                            {
                                break;
                            }
                            StringBuilder stringBuilder = new StringBuilder("");
                            // Each entry joins the trimmed text of zero-based rows 4 to 9, six
                            // cells, each followed by the separator /|\; cells A, B and four
                            // empties give A/|\B/|\/|\/|\/|\/|\.
                            for (int cellRow = 4; cellRow <= 9; cellRow++)
                            {
                                stringBuilder.Append(sheet.Cells[cellRow, col].Text.Trim() + "/|\\");
                            }

                            freeListData.Add(stringBuilder.ToString());
                        }

                        list.sheetNamesAndColumns.Add(sFreeListName, freeListData);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Builds a table for one named free list: seven fixed WBS columns plus, for each requested
        /// name, a double value column and a matching _OPTION column. Row 0 is a TOTAL row summing
        /// every added line; if no LIST BOX sheet carries FreeListName, the table has its columns
        /// but no rows. FreeListDisplayNames needs at least ColNames.Length elements and gets
        /// entries only for names found.
        /// </summary>
        public DataTable GetValueFromFreeList(IEstimate estimate, string FreeListName, string[] ColNames, ref string[] FreeListDisplayNames)
        {
            DataTable dt = new DataTable();
            int colCnt = ColNames.Length;

            dt.Columns.Add("WBS_Guid", typeof(string));
            dt.Columns.Add("WBS_HexIndex", typeof(string));
            dt.Columns.Add("WBS_RowWithTotal", typeof(int));
            dt.Columns.Add("WBS_Level", typeof(int));
            dt.Columns.Add("WBS_Item", typeof(string));
            dt.Columns.Add("WBS_Description", typeof(string));
            dt.Columns.Add("WBS_IsOptional", typeof(double));            
            foreach (string colname in ColNames)
            {
                dt.Columns.Add(colname, typeof(double));
                dt.Columns.Add(colname + "_OPTION", typeof(double));                
            }


            WorkbookParameters DefaultExportParams = new WorkbookParameters
            {
                FileFormat = WorkbookFileFormat.Xlsx,
                KeepFormulas = true,
                KeepProtected = false,
                ShowHeadingsAndGridlines = true
            };
            IWorkbook book = estimate.CurrentVersion.Overhead.GetReadOnlyCopyOfWorkbook(DefaultExportParams);
                        
            // An index of 0 marks a requested name that was not found; it cannot clash with a real
            // column because the header scan starts at 2.
            int[] columnIndex = new int[colCnt];
            double[] colidxTotal = new double[colCnt];
            double[] colidxTotalOption = new double[colCnt];            

            foreach (IWorksheet sheet in book.Worksheets)
            {
                if (sheet.Range["IV2"].Text == "LIST BOX")
                {
                    if (sheet.Range["IV4"].Text == FreeListName)
                    {
                        //Get the column index
                        int col = 2;
                        string colText = sheet.Cells[4, col].Text;
                        // Header names come from zero-based row 4 and the [LAST_COLUMN] marker
                        // from row 5, with the scan capped below column 500. A name repeated in
                        // ColNames only ever matches its first position through Array.IndexOf.
                        while (sheet.Cells[5, col].Text != "[LAST_COLUMN]" && col < 500)
                        {
                            int colidx = Array.IndexOf(ColNames, colText);
                            if (colidx != -1)
                            {
                                columnIndex[colidx] = col;
                                colidxTotal[colidx] = 0;
                                colidxTotalOption[colidx] = 0;

                                FreeListDisplayNames[colidx] = sheet.Cells[5, col].Text;
                            }
                            col += 1;
                            colText = sheet.Cells[4, col].Text;
                        }

                        //Find the total line to locate the options block
                        int row = 12; //First page line
                        //Find the total line
                        while (sheet.Cells[string.Format("IV{0}", row)].Text != "TOTAL CORE ESTIMATE")
                        {
                            row += 1;
                        }
                        // If TOTAL CORE ESTIMATE is in sheet row 20, this gives ((20 - 12) - 1 +
                        // 3) * 2 = 20, so a line in sheet row 12 takes its option values from
                        // sheet row 32.
                        int rowOption = ((row - 12) - 1 + 3) * 2; //second estimate block corresponding row

                        // Reserves row 0 for the TOTAL line, which is filled in once all lines
                        // have been summed.
                        dt.Rows.Add(new object[] { });

                        //Process the page lines to build our matrix and accumulate the TOTAL LINE                        
                        row = 12; //First page line
                        double wbsTotal = 0;
                        double wbsTotalOption = 0;
                       
                        // Lines run from sheet row 12 while column IV is empty; the first row with
                        // any IV marker ends the block. Range[row - 1, c] turns the one-based A1
                        // row into a zero-based index, so item and description come from columns A
                        // and B.
                        while (sheet.Range[string.Format("IV{0}", row)].Text == "")
                        {
                            DataRow dr = dt.NewRow();
                            // The same column A text fills both WBS_Guid and WBS_Item.
                            dr["WBS_Guid"] = sheet.Range[row-1,0].Text;
                            dr["WBS_HexIndex"] = "";
                            dr["WBS_RowWithTotal"] = 0;
                            dr["WBS_Level"] = 1;
                            dr["WBS_Item"] = sheet.Range[row-1, 0].Text;
                            dr["WBS_Description"] = sheet.Range[row-1, 1].Text;                                                        
                            // A line is skipped, and left out of the totals, only when both item
                            // and description are empty.
                            if (!(string.IsNullOrEmpty(dr["WBS_Item"].ToString()) && string.IsNullOrEmpty(dr["WBS_Description"].ToString())))
                            {
                                for (int i = 0; i < colCnt; i++)
                                {
                                    // An empty cell reads as 0. A column name that never matched
                                    // keeps column index 0 and reads as 0.
                                    double v = columnIndex[i] == 0 ? 0 : Convert.ToDouble(sheet.Range[row - 1, columnIndex[i]].Value ?? 0);
                                    dr[ColNames[i]] = v;
                                    colidxTotal[i] += v;

                                    // The option value is read from the same column, rowOption
                                    // rows further down.
                                    v = columnIndex[i] == 0 ? 0 : Convert.ToDouble(sheet.Range[row + rowOption - 1, columnIndex[i]].Value ?? 0);
                                    dr[ColNames[i]+ "_OPTION"] = v;
                                    colidxTotalOption[i] += v;
                                }
                                dt.Rows.Add(dr);                                
                            }

                            row += 1;                            
                        }//while 

                        //Build the TOTAL LINE in the 0 position of the table with the calculated data
                        dt.Rows[0]["WBS_HexIndex"] = "";
                        // The total row is marked by level 0 and item T; its WBS_Guid and
                        // WBS_IsOptional stay empty.
                        dt.Rows[0]["WBS_RowWithTotal"] = 1;
                        dt.Rows[0]["WBS_Level"] = 0;
                        dt.Rows[0]["WBS_Item"] = "T";
                        dt.Rows[0]["WBS_Description"] = "TOTAL";

                        for (int i = 0; i < colCnt; i++)
                        {
                            string colname = ColNames[i];
                            wbsTotal = colidxTotal[i];
                            wbsTotalOption = colidxTotalOption[i];
                            dt.Rows[0][colname] = wbsTotal;
                            dt.Rows[0][colname+ "_OPTION"] = wbsTotalOption;  
                        }
                        // Only the first sheet that matches is used.
                        break; //When we find the freelist we leave
                    }
                }
            }//foreach

            return dt;
        }

        /// <summary>
        /// Returns true at once when the open estimate already has this exact path (ordinal,
        /// case-sensitive); otherwise closes the current one, opens the new file and returns
        /// whether that succeeded.
        /// </summary>
        public bool EstimateOpen(string EstimateFileName)
        {


            if(myEstimate != null)
            {
                if(myEstimate.FullPath != EstimateFileName)
                {
                    myEstimate.Close();
                    myEstimate = null;
                } else
                {
                    return true;
                }
            }



            Global.ExcelStatusBarWrite(Resources.OpeningEstimate);
            myEstimate = GetEstimate(EstimateFileName, true);
            // Clears the status bar note whether or not opening succeeded.
            Global.ExcelStatusBarWrite("");

            if (myEstimate == null)
                return false;
            else return true;


        }

        /// <summary>
        /// Can be called with nothing open; it always returns true.
        /// </summary>
        public bool EstimateClose()
        {
            if (myEstimate != null)
            {
                myEstimate.Close();
            }
            myEstimate = null;
            return true;
        }
    }
}
