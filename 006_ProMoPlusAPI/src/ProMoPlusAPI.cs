/*
 * Supplies locale and spreadsheet helpers for a project. Static fields read the current thread
 * culture's decimal and group separators once, and the list-separator property derives its value
 * from them. Each instance keeps its project directory and the decimal mark it finds at
 * construction. The instance then points a SpreadsheetGear workbook set's search paths at that
 * directory, and turns column positions into letters.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SpreadsheetGear;
using System;
using System.Threading;
using System.Windows.Forms;
namespace ProMoPlus_API
{
    // classe contenant des méthodes non-ProMoPlus pures mais utiles 
    public class ProMoPlusAPI
    {
        private string ProjectDirectory = "";

        private string DecimalMark = "."; // is "." in USA/UK, and "," in France, Germany and Italy.

        /// <summary>
        /// Static initializers run once per type, so later culture changes on the thread are not
        /// seen here.
        /// </summary>
        public static char DecimalSeparator = Conversions.ToChar(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator);
        public static char ThousandSeparator = Conversions.ToChar(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator);
        public static char ListSeparator
        {
            get
            {
                char result;
                // When the culture's list separator equals the decimal separator, ';' is returned
                // so list items stay distinct from decimals.
                if (Operators.CompareString(Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator, Conversions.ToString(ProMoPlusAPI.DecimalSeparator), false) != 0)
                {
                    result = Conversions.ToChar(Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator);
                }
                else
                {
                    result = ';';
                }
                return result;
            }
        }

        public ProMoPlusAPI(string ProjectDirectory)
        {
            this.ProjectDirectory = ProjectDirectory;
            // Formatting 1.1 gives "1.1" or "1,1", and the second character is the decimal mark.
            string Number = Strings.Format(1.1, "0.0");
            this.DecimalMark = Strings.Mid(Number, 2, 1);
        }
        public void SetDefaultStartupPaths(IWorkbookSet WbSet, string AlternatePath = "")
        {
            // An empty override sends all three paths to the project directory.
            if (Operators.CompareString(AlternatePath, "", false) == 0)
            {
                WbSet.StartupPath = this.ProjectDirectory;
                WbSet.AltStartupPath = this.ProjectDirectory;
                WbSet.LibraryPath = this.ProjectDirectory;
                return;
            }
            WbSet.StartupPath = AlternatePath;
            WbSet.AltStartupPath = AlternatePath;
            WbSet.LibraryPath = AlternatePath;
        }
        public string System_ListSparator
        {
            get
            {
                return Conversions.ToString(ProMoPlusAPI.ListSeparator);
            }
        }

        public string System_DecimalMark
        {
            get
            {
                return this.DecimalMark;
            }
        }

        public string GetSpreadsheetColumnLetterFromPosition(int iCol)
        {
            // The index is zero-based: 0 gives "A", and 26 gives i=27, then "A", then i=1, then
            // "AA". Below -1 the result is an empty string, and int.MaxValue overflows.
            int i = checked(iCol + 1);
            string colName = string.Empty;
            while (i > 0)
            {
                int iModulo = (i - 1) % 26;
                colName = Convert.ToChar(65 + iModulo).ToString() + colName;
                i = (int)((i - iModulo) / 26d);
            }
            return colName;
        }


    }
}
