using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZenreNex
{
    public static partial class Global
    {

        #region Public variables

        /// <summary>
        /// Enumeration for MessageType display
        /// </summary>
        /// <remarks>【留意】The enum values must be consecutive (No discontinuity value authorized) </remarks>
        public enum MessageType
        {
            /// <summary>
            /// Values run 0 to 3 with no gaps, as the remark requires; a new member must take the
            /// next free number.
            /// </summary>
            None = 0,
            Info = 1,
            Confirm = 2,
            Critical = 3
        }

        /// <summary>
        /// Global variables. Will contain the estimate name connected
        /// </summary>
        public static string gsEstimateName;

        /// <summary>
        /// Indicates whether the API has been initialized
        /// </summary>
        public static bool gbApiInitialized;

        /// <summary>
        /// Instanciate the main handler to interact with QDV functions
        /// </summary>
        public static DealWithEstimate goDealWithEstimate;

        /// <summary>
        /// Instatance of the main workbook for QDV
        /// </summary>
        public static CommonFeatures goExcelCommonFeatures;

        /// <summary>
        /// Public holder for the application's workbook
        /// </summary>
        public static Microsoft.Office.Interop.Excel.Workbook goExcelActiveWorkbook;

        /// <summary>
        /// These hold the names of stored mapping parameters, not their values, and being
        /// non-readonly statics they can be changed at run time by any code.
        /// </summary>
        public static string gvCUSTOMER_MAPPING = "CUSTOMER_MAPPING";
        public static string gvQDV_MAPPING = "QDV_MAPPING";

        /// <summary>
        /// Standard sheet name for QDV parameters
        /// </summary>
        public static string QDVXLS_ParamSheetName = "__QDV_Param";
        /// <summary>
        /// Parameter standard row for Application name
        /// </summary>
        public static string QDVXLS_ParamApp = "Application";


        /// <summary>
        /// Parameter standard row for QDV fiename
        /// </summary>
        public static string QDVXLS_ParamQDVFileName = "QdvFileName";
        /// <summary>
        /// Parameter standard row for QDV file size
        /// </summary>
        public static string QDVXLS_ParamQDVFileSize = "QdvFileSize";
        /// <summary>
        /// Parameter standard row for QDV file date/time
        /// </summary>
        public static string QDVXLS_ParamQDVFileDateTime = "QdvFileDateTimeUTC";
        /// <summary>
        /// Parameter standard row definint the qdvtoolsexcel version creation
        /// </summary>
        public static string QDVXLS_DLLVersionCreation = "DLLVersionCreation";
        /// <summary>
        /// Parameter standard row definint the qdvtoolsexcel version modification
        /// </summary>
        public static string QDVXLS_DLLVersionModification = "DLLVersionModification";

        /// <summary>
        /// Parameter standard row for columns offset
        /// </summary>
        public static string QDVXLS_ParamQDVImportColumns = "SourceImportColumns";
        /// <summary>
        /// Parameter standard row for columns labels (SourceColumns)
        /// </summary>
        public static string QDVXLS_ParamQDVImportColumnsLabels = "SourceImportColumnsLabels";
        /// <summary>
        /// Parameter standard row for beginning point
        /// </summary>
        public static string QDVXLS_ParamQDVImportStartingPosition = "SourceImportStartingPosition"; // Should be a 26 style (A1)

        /// <summary>
        /// Parameter standard row for level offset
        /// </summary>
        public static string QDVXLS_ParamQDVPosLevel = "ParamQDVPosLevel";
        /// <summary>
        /// Parameter standard row for item offset
        /// </summary>
        public static string QDVXLS_ParamQDVPosItem = "ParamQDVPosItem";
        /// <summary>
        /// Parameter standard row for description offset
        /// </summary>
        public static string QDVXLS_ParamQDVPosDescription = "ParamQDVPosDescription";
        /// <summary>
        /// Parameter standard row for value offset
        /// </summary>
        public static string QDVXLS_ParamQDVPosValue = "ParamQDVPosValue";
        /// <summary>
        /// Parameter standard row for value option offset
        /// </summary>
        public static string QDVXLS_ParamQDVPosValueOption = "ParamQDVPosValueOption";
        /// <summary>
        /// Parameter standard row for Qdv number of positions
        /// </summary>
        public static string QDVXLS_ParamQDVNbValues = "ParamQDVNbValues";

        /// <summary>
        /// Parameter standard row for rows offset
        /// </summary>
        public static string QDVXLS_ParamQDVRowOffset = "QDVXLS_ParamQDVRowOffset";





        /// <summary>
        /// Parameter standard row for beginning point
        /// </summary>
        public static string QDVXLS_ParamCustomerStartingPosition = "CustomerImportStartingPosition";
        /// <summary>
        /// Name of the parameter holding the last customer cell; it is read together with the final
        /// column mode and extra column entries below.
        /// </summary>
        public static string QDVXLS_ParamCustomerFinalPosition = "CustomerImportFinalPosition";
        /// Parameter standard row for final position mode
        public static string QDVXLS_ParamCustomerFinalColumnMode = "CustomerImportFinalColumnMode";
        /// Parameter standard row for final position mode (EXplicit column)
        public static string QDVXLS_ParamCustomerFinalColumnExtraCol = "CustomerImportFinalColumnExtraCol"; // Should be a 26 style (A1) - Used when final position defined explicitely column + number of cells
        /// Parameter standard row for final position mode (QDV source column)
        public static string QDVXLS_ParamCustomerFinalColumnQdvCol = "CustomerImportFinalColumnQdvCol";   // Parameter standard row for Final col mode (com,om using quotes style names for columns)

        /// <summary>
        /// Parameter standard row for level offset
        /// </summary>
        public static string QDVXLS_ParamCustomerPosLevel = "QDVXLS_ParamCustomerPosLevel";
        /// <summary>
        /// Parameter standard row for item offset
        /// </summary>
        public static string QDVXLS_ParamCustomerPosItem = "QDVXLS_ParamCustomerPosItem";
        /// <summary>
        /// Parameter standard row for description offset
        /// </summary>
        public static string QDVXLS_ParamCustomerPosDescription = "QDVXLS_ParamCustomerPosDescription";
        /// <summary>
        /// Parameter standard row for value offset.
        /// Customer column to export QDV values Note- If specified any value (text, empty, etc.) will be written in it.
        /// This is not necessairly a content, just an indication !
        /// </summary>
        public static string QDVXLS_ParamQDVCustomerOffset = "QDVXLS_ParamQDVCustomerOffset";
        /// <summary>
        /// Parameter standard row for values with customer origins
        /// </summary>
        public static string QDVXLS_ParamCustomerOrigins = "QDVXLS_ParamCustomerOrigins";

        // Parameters to import parameters from customer sheets into QDV
        /// <summary>
        /// Parameter standard row for level offset
        /// </summary>
        public static string QDVXLS_ParamQDVC2CustomerPosition = "QDVXLS_ParamQDV2CustomerPosition"; // Should be a 26 style (R1C1)
        /// <summary>
        /// Parameter standard row for import mode (quadratic or linear)
        /// </summary>
        public static string QDVXLS_ParamQDVC2CustomerMode = "QDVXLS_ParamQDV2CustomerMode"; //  values are 'L' or 'Q'
        /// <summary>
        /// Parameter standard row for parameter name to be imported
        /// </summary>
        public static string QDVXLS_ParamQDVC2CustomerPV = "QDVXLS_ParamQDV2CustomerPV"; // Should be a pure valur, not a formula
        /// <summary>
        /// Parameter standard row for source range definition
        /// </summary>
        public static string QDVXLS_ParamQDVC2CustomerInputRange = "QDVXLS_ParamQDV2CustomerInputRange"; //  range, should be a pure 26 style (A1), relative to the sheet name standard cell (QDVXLS_ParamCustomerFinalColumnQdvCol)
        /// <summary>
        /// Parameter standard row for source sheet definition
        /// </summary>
        public static string QDVXLS_ParamQDVC2CustomerSheetName = "QDVXLS_ParamQDV2CustomerSheetName"; // name of the sheet containing the range, shoud be tested to be existing, if empty then tis should be the current sheet

        /// <summary>
        /// REPART parameters
        /// </summary>
        public static string Repart_WBSMnemonicList = "Repart_WBSMnemonicList";
        /// <summary>
        /// Kept next to Repart_WBSMnemonicList; presumably the two are read as a pair, though the
        /// shown code does not prove the lists line up entry for entry.
        /// </summary>
        public static string Repart_WBSHeaderList = "Repart_WBSHeaderList";

        /// <summary>
        /// The Minutes mnemonic and header lists follow the same paired layout as the WBS lists
        /// above.
        /// </summary>
        public static string Repart_MinutesMnemonicList = "Repart_MinutesMnemonicList";
        public static string Repart_MinutesHeaderList = "Repart_MinutesHeaderList";

        /// <summary>
        /// Parameter name under which the Repart settings are stored; the in-memory object for them
        /// is RepartParameter below.
        /// </summary>
        public static string Repart_RepartParameter = "Repart_RepartParameter";

        /// <summary>
        /// Activate showing hover chart
        /// </summary>
        public static string Repart_ShowDescription = "Repart_ShowDescription";

        /// <summary>
        /// Created when the class is first used, so it is never null unless it is replaced later;
        /// it holds the current Repart settings in memory.
        /// </summary>
        public static RepartParameterObject RepartParameter = new RepartParameterObject();

        /// <summary>
        /// Time in ms before rangeselection hover triggers message
        /// </summary>
        public static int HoverTimerRangeSelection = 2000;

        public static event EventHandler TargetOriginsChanged;
        /// <summary>
        /// The sender passed to handlers is the dictionary itself, so subscribers can read the new
        /// contents straight from the sender argument.
        /// </summary>
        private static void OnTargetOriginsChanged() { TargetOriginsChanged?.Invoke(TargetOrigins, EventArgs.Empty); } //## this is used to notify the Checkbox about the new targetorigins

        /// <summary>
        /// Starts as an empty dictionary rather than null, so readers can enumerate TargetOrigins
        /// before anything has been assigned.
        /// </summary>
        private static Dictionary<string, TargetOrigin> targetOrigins = new Dictionary<string, TargetOrigin>();
        public static Dictionary<string, TargetOrigin> TargetOrigins
        {
            get { return targetOrigins; }
            // Only replacing the whole dictionary raises TargetOriginsChanged; adding or removing
            // entries through the getter changes the contents without any notification.
            set { targetOrigins = value; OnTargetOriginsChanged(); }
        }

        /// <summary>
        /// One shared settings instance for the whole add-in, created together with the other
        /// statics.
        /// </summary>
        public static Settings settings = new Settings();


        #endregion
        #region Public functions
        /// <summary>
        /// Implements a critical message format
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="Caption"></param>
        /// <param name="ExtraInfoMsg"></param>
        public static void MessageCritical(string Message, string Caption = "", string ExtraInfoMsg = "")
        {
            // A new dialog is created for each message and disposed straight after Show returns,
            // so no dialog state carries over between calls.
            QDVCustomMessageBox QdvMsgBox = new QDVCustomMessageBox();
            // The result is not returned: a critical message only offers OK, so there is no choice
            // to report back.
            var Result = QdvMsgBox.Show(Message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Error, ExtraInfoMsg);
            QdvMsgBox.Dispose();
        }
        /// <summary>
        /// Implements a confirmation message format
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="Caption"></param>
        /// <param name="ExtraInfoMsg"></param>
        /// <returns></returns>
        public static DialogResult MessageConfirm(string Message, string Caption = "", string ExtraInfoMsg = "")
        {
            QDVCustomMessageBox QdvMsgBox = new QDVCustomMessageBox();
            // OK and Cancel buttons; callers must compare the result with DialogResult.OK to know
            // whether the user agreed.
            var Result = QdvMsgBox.Show(Message, Caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, ExtraInfoMsg);
            QdvMsgBox.Dispose();
            return Result;
        }
        /// <summary>
        /// Implements an information message format
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="Caption"></param>
        /// <param name="ExtraInfoMsg"></param>
        /// <returns></returns>
        public static DialogResult MessageInfo(string Message, string Caption = "", string ExtraInfoMsg = "")
        {
            QDVCustomMessageBox QdvMsgBox = new QDVCustomMessageBox();
            var Result = QdvMsgBox.Show(Message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, ExtraInfoMsg);
            QdvMsgBox.Dispose();
            return Result;
        }


        /// <summary>
        /// Return the current default application workbook
        /// </summary>
        /// <remarks>
        /// May signal an error in case more then 1 workbook (e.g. userform) is active</remarks>
        public static Microsoft.Office.Interop.Excel.Workbook ActiveWorkbook()
        {
            // Reads Excel's current active workbook on every call, so the result can differ from
            // goExcelActiveWorkbook after the user switches windows, and it may be null when no
            // workbook is open.
            return Globals.ThisAddIn.Application.ActiveWorkbook;
        }

        /// <summary>
        /// Write a text in the status bar of the Excel window
        /// </summary>
        /// <param name="StatusText"></param>
        public static void ExcelStatusBarWrite(string StatusText = "")
        {
            // The status bar is reached through the stored workbook rather than through
            // ActiveWorkbook(), so nothing is written until goExcelActiveWorkbook has been set.
            if (goExcelActiveWorkbook != null)
            {
                // Assigning an empty string here writes an empty text to the status bar; the
                // default argument therefore clears the visible message.
                goExcelActiveWorkbook.Application.StatusBar = StatusText;
            }
        }

        /// <summary>
        /// Handles application wait time
        /// </summary>
        /// <param name="Message"></param>
        public static void MakeUserWaitWithMessage(string Message = "")
        {
            // Both branches make the same call, so an empty Message clears the status bar exactly
            // as a non-empty one replaces it.
            if (Message != "")
            {
                ExcelStatusBarWrite(Message);
            }
            else
            {
                ExcelStatusBarWrite(Message);
            }

        }

        public static object ParameterGet(string paramName, object defaultValue = null, int index = -1)
        {
            // Null-conditional call: while goExcelCommonFeatures is unset, every read returns null
            // and the supplied defaultValue is never applied, so callers must handle null as well
            // as their own default.
            return goExcelCommonFeatures?.ParameterGet(paramName, defaultValue, index);
        }

        public static string ParameterGetAsString(string paramName, object defaultValue = null, int index = -1)
        {
            return goExcelCommonFeatures?.ParameterGetAsString(paramName, defaultValue, index);
        }
        public static int? ParameterGetAsInt(string paramName, object defaultValue = null, int index = -1)
        {
            // The int? return can be null for two reasons, an unset goExcelCommonFeatures or
            // whatever the underlying reader returns, so callers cannot tell a missing handler
            // from a missing parameter.
            return goExcelCommonFeatures?.ParameterGetAsInt(paramName, defaultValue, index);
        }
        public static void ParameterSet(string paramName, object paramValue, int index = -1)
        { goExcelCommonFeatures?.ParameterSet(paramName, paramValue, index); }

        #endregion


    }
}
