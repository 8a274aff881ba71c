// Stand-in for the Stimulsoft reporting engine's Excel database reader: the workbook is opened with NPOI and
// every sheet becomes a table (first row: column names when FirstRowIsHeader, values typed as read).
using System;
using System.Data;
using System.IO;
using NPOI.SS.UserModel;

namespace Stimulsoft.Report.Dictionary
{
    internal static class ExcelReader
    {
        public static DataSet Read(string path, bool firstRowIsHeader, string dataSetName)
        {
            var data = new DataSet(string.IsNullOrEmpty(dataSetName) ? "Excel" : dataSetName);
            if (string.IsNullOrEmpty(path) || !File.Exists(path)) throw new FileNotFoundException("The Excel data file was not found.", path);
            IWorkbook workbook;
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                workbook = WorkbookFactory.Create(stream);
            var formatter = new DataFormatter();
            for (int s = 0; s < workbook.NumberOfSheets; s++)
            {
                var sheet = workbook.GetSheetAt(s);
                var table = data.Tables.Add(sheet.SheetName);
                int first = sheet.FirstRowNum, last = sheet.LastRowNum;
                var header = sheet.GetRow(first);
                if (header == null) continue;
                int columns = header.LastCellNum;
                for (int c = 0; c < columns; c++)
                {
                    string name = firstRowIsHeader ? formatter.FormatCellValue(header.GetCell(c)) : "Column" + (c + 1);
                    if (string.IsNullOrEmpty(name)) name = "Column" + (c + 1);
                    while (table.Columns.Contains(name)) name += "_";
                    table.Columns.Add(name, typeof(object));
                }
                for (int r = firstRowIsHeader ? first + 1 : first; r <= last; r++)
                {
                    var row = sheet.GetRow(r);
                    if (row == null) continue;
                    var values = new object[columns];
                    for (int c = 0; c < columns; c++) values[c] = CellValue(row.GetCell(c), formatter);
                    table.Rows.Add(values);
                }
            }
            return data;
        }

        private static object CellValue(ICell cell, DataFormatter formatter)
        {
            if (cell == null) return DBNull.Value;
            var type = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
            switch (type)
            {
                case CellType.Numeric:
                    return DateUtil.IsCellDateFormatted(cell) ? (object)cell.DateCellValue : cell.NumericCellValue;
                case CellType.Boolean:
                    return cell.BooleanCellValue;
                case CellType.Blank:
                    return DBNull.Value;
                case CellType.String:
                    return cell.StringCellValue;
                default:
                    return formatter.FormatCellValue(cell);
            }
        }
    }
}
