// Stand-in for DevExpress.XtraPrinting / DevExpress.Export (DevExpress WinForms): the Excel export options and
// the export itself. The grids hand their shown table (texts, values, merged cells) to NPOI, which writes the
// .xls or .xlsx file.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace DevExpress.Export
{
    public enum ExportType { Default, DataAware, WYSIWYG }
}

namespace DevExpress.XtraPrinting
{
    public class XlsExportOptionsEx
    {
        public Export.ExportType ExportType { get; set; } = Export.ExportType.Default;
    }

    public class XlsxExportOptionsEx
    {
        public Export.ExportType ExportType { get; set; } = Export.ExportType.Default;
    }

    /// <summary>One cell of a table the grids show, print and export.</summary>
    internal sealed class TableCell
    {
        public string Text = "";
        /// <summary>A number or date written as such; otherwise the text is written.</summary>
        public object Value;
        public int ColumnSpan = 1;
        public bool Header;
        public bool Bold;
        public Color BackColor = Color.Empty;
        public Utils.HorzAlignment Alignment = Utils.HorzAlignment.Default;
        /// <summary>What the cell stands for (a pivot cell keeps the rows it sums).</summary>
        public object Tag;
    }

    /// <summary>Rows of cells; a cell spanning n columns is followed by n - 1 columns it covers.</summary>
    internal sealed class TableData
    {
        public readonly List<List<TableCell>> Rows = new List<List<TableCell>>();
        public int FrozenRows;

        public int ColumnCount
        {
            get
            {
                int count = 0;
                foreach (var row in Rows)
                {
                    int width = 0;
                    foreach (var cell in row) width += cell.ColumnSpan;
                    count = Math.Max(count, width);
                }
                return count;
            }
        }
    }

    internal static class TableExporter
    {
        /// <summary>Writes the table to an .xls (legacy) or .xlsx workbook, one sheet, merging spanned cells.</summary>
        public static void Export(TableData table, string fileName, bool legacyFormat)
        {
            IWorkbook workbook = legacyFormat ? (IWorkbook)new NPOI.HSSF.UserModel.HSSFWorkbook() : new NPOI.XSSF.UserModel.XSSFWorkbook();
            var sheet = workbook.CreateSheet("Sheet");
            var bold = workbook.CreateFont();
            bold.IsBold = true;
            var headerStyle = workbook.CreateCellStyle();
            headerStyle.SetFont(bold);
            var dateStyle = workbook.CreateCellStyle();
            dateStyle.DataFormat = workbook.CreateDataFormat().GetFormat("yyyy-mm-dd");
            for (int r = 0; r < table.Rows.Count; r++)
            {
                var row = sheet.CreateRow(r);
                int c = 0;
                foreach (var cell in table.Rows[r])
                {
                    var target = row.CreateCell(c);
                    var value = cell.Value;
                    if (value is DateTime)
                    {
                        target.SetCellValue((DateTime)value);
                        target.CellStyle = dateStyle;
                    }
                    else if (value != null && value != DBNull.Value && IsNumber(value))
                        target.SetCellValue(Convert.ToDouble(value));
                    else
                        target.SetCellValue(cell.Text ?? "");
                    if (cell.Header || cell.Bold) target.CellStyle = headerStyle;
                    if (cell.ColumnSpan > 1)
                    {
                        for (int k = 1; k < cell.ColumnSpan; k++) row.CreateCell(c + k);
                        sheet.AddMergedRegion(new CellRangeAddress(r, r, c, c + cell.ColumnSpan - 1));
                    }
                    c += cell.ColumnSpan;
                }
            }
            string folder = Path.GetDirectoryName(Path.GetFullPath(fileName));
            if (!string.IsNullOrEmpty(folder)) Directory.CreateDirectory(folder);
            using (var stream = new FileStream(fileName, FileMode.Create, FileAccess.Write)) workbook.Write(stream);
        }

        internal static bool IsNumber(object value)
        {
            switch (Type.GetTypeCode(value.GetType()))
            {
                case TypeCode.Byte: case TypeCode.SByte: case TypeCode.Int16: case TypeCode.UInt16: case TypeCode.Int32:
                case TypeCode.UInt32: case TypeCode.Int64: case TypeCode.UInt64: case TypeCode.Single: case TypeCode.Double:
                case TypeCode.Decimal:
                    return true;
            }
            return false;
        }
    }
}
