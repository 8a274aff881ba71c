// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System.Globalization;
using System.IO;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    /// <summary>Creates workbook sets and workbooks.</summary>
    public static class Factory
    {
        public static IWorkbookSet GetWorkbookSet() => new WorkbookSet(CultureInfo.CurrentCulture);
        public static IWorkbookSet GetWorkbookSet(CultureInfo culture) => new WorkbookSet(culture ?? CultureInfo.CurrentCulture);
        public static IWorkbook GetWorkbook() => GetWorkbookSet().Workbooks.Add();
        public static IWorkbook GetWorkbook(CultureInfo culture) => GetWorkbookSet(culture).Workbooks.Add();
        public static IWorkbook GetWorkbook(string fileName) => GetWorkbookSet().Workbooks.Open(fileName);
        public static IWorkbook GetWorkbook(string fileName, CultureInfo culture) => GetWorkbookSet(culture).Workbooks.Open(fileName);
        public static IWorkbook GetWorkbook(string fileName, CultureInfo culture, string password) => GetWorkbookSet(culture).Workbooks.Open(fileName, password);
        public static IWorkbook GetWorkbook(Stream stream) => GetWorkbookSet().Workbooks.OpenFromStream(stream);
    }
}
