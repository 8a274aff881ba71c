/*
 * Holds an outcome as a success flag, a message kind, a message and an extra message text.
 */
namespace ZenreNex
{
    using System.Data.SqlClient;
    using System.Windows.Forms;

    using InterfaceQDV;
    using SpreadsheetGear;
    using SpreadsheetGear.Data;
    using Microsoft.Office.Interop.Excel;

    using Ixdaza.UserApi;
    using Newtonsoft.Json;
    using DevExpress.XtraEditors;

    public static partial class PricingManagement
    {
        /// <summary>
        /// Being a struct, a default instance has ResultOK false and both strings null.
        /// </summary>
        public struct ReturnValue
        {
            public bool ResultOK;
            public Global.MessageType MessageType;
            public string Message;
            public string ExtraMessage;
        }
    }
}
