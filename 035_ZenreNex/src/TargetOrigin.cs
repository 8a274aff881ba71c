/*
 * Plain data holder for where a target block sits in a workbook: workbook name and file path,
 * sheet name, address, row and column range, and the column positions for level, item,
 * description, value and option. It has no behaviour of its own.
 */
using System.Resources;

using Microsoft.Office.Interop.Excel;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

using System.Windows.Forms;

using System.ComponentModel;
using SpreadsheetGear;

using WinFormsCursors = System.Windows.Forms.Cursors;

using static ZenreNex.Global;

using DefinedName = Microsoft.Office.Interop.Excel.Name;
using Excel = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    public class TargetOrigin
    {
        public string WorkbookName { get; set; }
        public string WorkbookFilePath { get; set; }
        public string WorksheetName { get; set; }
        public string TargetAddress { get; set; }
        /// <summary>
        /// Every integer position starts at -1 rather than 0, and ColPosValueNumberFormat starts as
        /// an empty string, so an instance nobody has filled can be told apart from one set to
        /// zero.
        /// </summary>
        public int StartRow { get; set; } = -1;
        public int StartCol { get; set; } = -1;
        public int LastRow { get; set; } = -1;
        public int LastCol { get; set; } = -1;
        public int ColPosLevel { get; set; } = -1;
        public int ColPosItem { get; set; } = -1;
        public int ColPosDescription { get; set; } = -1;
        public string Description { get; set; }
        public int ColPosValue { get; set; } = -1;
        public int NamePosValue { get; set; } = -1;
        public string ColPosValueNumberFormat { get; set; } = "";
        public int ColPosValueOption { get; set; } = -1;
        public bool ManualLevel { get; set; }
        public bool ManualZone { get; set; }
    }

}
