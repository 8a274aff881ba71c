// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Opening and saving workbooks: .xlsx (NPOI XSSF), .xls (NPOI HSSF) and CSV/text; the other file kind is made by copying.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Workbook
    {
        /// <summary>Reads a workbook file; an .xls encrypted with a password to open is read with the password given
        /// (a wrong or missing one gives "Invalid password").</summary>
        internal static Workbook Load(WorkbookSet set, byte[] bytes, string fileName, string password = null)
        {
            NPOI.SS.UserModel.IWorkbook book;
            FileFormat format;
            if (bytes.Length >= 4 && bytes[0] == 0xD0 && bytes[1] == 0xCF && bytes[2] == 0x11 && bytes[3] == 0xE0)
            {
                // An encrypted .xlsx is refused here whatever password is passed, unlike
                // SpreadsheetGear, which opens such a workbook when it is given the right
                // password.
                if (new NPOI.POIFS.FileSystem.POIFSFileSystem(new MemoryStream(bytes)).Root.HasEntry("EncryptedPackage"))
                    throw new NotSupportedException("An .xlsx workbook encrypted with a password to open cannot be read (NPOI cannot decrypt it).");
                try
                {
                    NPOI.HSSF.Record.Crypto.Biff8EncryptionKey.CurrentUserPassword = string.IsNullOrEmpty(password) ? null : password;
                    book = new HSSFWorkbook(new MemoryStream(bytes));
                }
                catch (NPOI.EncryptedDocumentException ex) { throw new InvalidOperationException("Invalid password.", ex); }
                finally { NPOI.HSSF.Record.Crypto.Biff8EncryptionKey.CurrentUserPassword = null; }
                format = FileFormat.Excel8;
            }
            else if (bytes.Length >= 2 && bytes[0] == (byte)'P' && bytes[1] == (byte)'K')
            {
                book = new XSSFWorkbook(new MemoryStream(bytes));
                // a sheet whose file gives no default row height has the standard one (NPOI reads 0: rows of no height of their own would not show)
                foreach (XSSFSheet sheet in book) if (sheet.GetCTWorksheet().sheetFormatPr == null) sheet.DefaultRowHeightInPoints = 15;
                format = FileFormat.OpenXMLWorkbook;
            }
            else
            {
                book = null;
                format = FileFormat.CSV;
            }
            var wb = new Workbook(set, book, fileName != null ? Path.GetFileName(fileName) : "Book");
            // the grid of a workbook has the columns of the new format whatever file it came from (an .xls is saved back as one)
            if (book is HSSFWorkbook) wb = new Workbook(set, wb.CopyTo(new XSSFWorkbook()), wb.Name);
            if (book == null) wb.ReadText(bytes, fileName);
            wb.SetFile(fileName, format);
            wb.Saved = true;
            return wb;
        }

        /// <summary>Comma (or tab) separated text into the first sheet.</summary>
        void ReadText(byte[] bytes, string fileName)
        {
            string text = new StreamReader(new MemoryStream(bytes), Encoding.Default, true).ReadToEnd();
            char separator = text.Contains('\t') && !text.Contains(',') ? '\t' : text.Contains(';') && !text.Contains(',') ? ';' : ',';
            var ws = SheetList[0];
            if (fileName != null) ws.Name = SafeSheetName(Path.GetFileNameWithoutExtension(fileName));
            int row = 0;
            foreach (var line in text.Replace("\r\n", "\n").Split('\n'))
            {
                if (line.Length == 0) { row++; continue; }
                var fields = SplitCsv(line, separator);
                for (int c = 0; c < fields.Count; c++) CellAccess.SetEntry(ws, row, c, fields[c], Set.Culture);
                row++;
            }
        }

        static string SafeSheetName(string name)
        {
            foreach (char ch in new[] { '[', ']', ':', '*', '?', '/', '\\' }) name = name.Replace(ch, '_');
            return name.Length > 31 ? name.Substring(0, 31) : name.Length == 0 ? "Sheet1" : name;
        }

        static System.Collections.Generic.List<string> SplitCsv(string line, char separator)
        {
            var list = new System.Collections.Generic.List<string>();
            var sb = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char ch = line[i];
                if (quoted)
                {
                    if (ch == '"') { if (i + 1 < line.Length && line[i + 1] == '"') { sb.Append('"'); i++; } else quoted = false; }
                    else sb.Append(ch);
                }
                else if (ch == '"') quoted = true;
                else if (ch == separator) { list.Add(sb.ToString()); sb.Clear(); }
                else sb.Append(ch);
            }
            list.Add(sb.ToString());
            return list;
        }

        public void Save()
        {
            if (fullName == null) throw new InvalidOperationException("The workbook has no file name yet; use SaveAs.");
            SaveAs(fullName, fileFormat);
        }

        public void SaveAs(string fileName, FileFormat fileFormat) => SaveAs(fileName, fileFormat, null);

        public void SaveAs(string fileName, FileFormat fileFormat, string password)
        {
            File.WriteAllBytes(fileName, SaveToMemory(fileFormat, password));
            SetFile(fileName, fileFormat);
            Saved = true;
        }

        public void SaveToStream(Stream stream, FileFormat fileFormat)
        {
            var bytes = SaveToMemory(fileFormat);
            stream.Write(bytes, 0, bytes.Length);
        }

        public byte[] SaveToMemory(FileFormat fileFormat = FileFormat.OpenXMLWorkbook)
        {
            if (AutomaticCalculation) CalculateAll();
            foreach (var ws in SheetList) ws.WriteProtection();
            switch (fileFormat)
            {
                case FileFormat.CSV: return Encoding.UTF8.GetBytes(ToText(','));
                case FileFormat.UnicodeText: return Encoding.Unicode.GetPreamble().Concat(Encoding.Unicode.GetBytes(ToText('\t'))).ToArray();
                case FileFormat.Excel8:
                    return Write(Book is HSSFWorkbook ? Book : CopyTo(new HSSFWorkbook()));
                default:
                    return Write(Book is XSSFWorkbook ? Book : CopyTo(new XSSFWorkbook()));
            }
        }

        /// <summary>Saves with a password to open; "" (or Nothing) saves without one. NPOI cannot encrypt workbooks, so a real password is refused.</summary>
        public byte[] SaveToMemory(FileFormat fileFormat, string password)
        {
            // Any non-empty password throws in this stub, unlike SpreadsheetGear, which writes the
            // workbook encrypted with that password.
            if (!string.IsNullOrEmpty(password)) throw new NotSupportedException("Saving a workbook with a password to open is not supported.");
            return SaveToMemory(fileFormat);
        }

        static byte[] Write(NPOI.SS.UserModel.IWorkbook book)
        {
            var ms = new MemoryStream();
            book.Write(ms, true);
            return ms.ToArray();
        }

        string ToText(char separator)
        {
            var ws = (Worksheet)ActiveWorksheet;
            var used = (Range)ws.UsedRange;
            var sb = new StringBuilder();
            for (int r = 0; r <= used.A.Row2; r++)
            {
                for (int c = 0; c <= used.A.Col2; c++)
                {
                    if (c > 0) sb.Append(separator);
                    string text = CellAccess.GetText(ws, r, c);
                    if (text.IndexOf(separator) >= 0 || text.IndexOf('"') >= 0 || text.IndexOf('\n') >= 0) text = "\"" + text.Replace("\"", "\"\"") + "\"";
                    sb.Append(text);
                }
                sb.Append("\r\n");
            }
            return sb.ToString();
        }

        /// <summary>Copies sheets, cells, formats, sizes, merged areas and names into an NPOI workbook of the other kind.</summary>
        NPOI.SS.UserModel.IWorkbook CopyTo(NPOI.SS.UserModel.IWorkbook target)
        {
            var into = new Workbook(Set, target, Name);
            while (target.NumberOfSheets > 0) target.RemoveSheetAt(0);
            var limits = target.SpreadsheetVersion;
            // The sheets and then the names come first, so that formulas naming them can be copied.
            var sheets = SheetList.Select(ws => target.CreateSheet(ws.Name)).ToList();
            CopyNamesTo(target);
            foreach (var ws in SheetList)
            {
                var sheet = sheets[ws.Index];
                var dst = into.Wrap(sheet);
                int lastCol = Math.Min(limits.LastColumnIndex, ws.LastUsedColumn());
                for (int c = 0; c <= lastCol; c++)
                {
                    sheet.SetColumnWidth(c, Math.Min(255 * 256, ws.Sheet.GetColumnWidth(c)));
                    if (ws.Sheet.IsColumnHidden(c)) sheet.SetColumnHidden(c, true);
                }
                sheet.DefaultRowHeightInPoints = ws.Sheet.DefaultRowHeightInPoints;
                foreach (IRow row in ws.Sheet)
                {
                    if (row.RowNum > limits.LastRowIndex) break;
                    var newRow = sheet.CreateRow(row.RowNum);
                    if (Worksheet.HasOwnHeight(row)) newRow.HeightInPoints = row.HeightInPoints;
                    newRow.ZeroHeight = row.ZeroHeight;
                    foreach (var cell in row.Cells)
                    {
                        if (cell.ColumnIndex > limits.LastColumnIndex) continue;
                        var copy = newRow.CreateCell(cell.ColumnIndex);
                        switch (cell.CellType)
                        {
                            case CellType.Numeric: copy.SetCellValue(cell.NumericCellValue); break;
                            case CellType.String: copy.SetCellValue(cell.StringCellValue); break;
                            case CellType.Boolean: copy.SetCellValue(cell.BooleanCellValue); break;
                            case CellType.Error: copy.SetCellErrorValue(cell.ErrorCellValue); break;
                            case CellType.Formula:
                                try { copy.SetCellFormula(cell.CellFormula); }
                                catch (Exception) { CellAccess.SetValue(dst, cell.RowIndex, cell.ColumnIndex, CellAccess.GetValue(this, cell)); }
                                break;
                        }
                        if (cell.CellStyle != null && cell.CellStyle.Index != 0)
                            copy.CellStyle = FormatModel.StyleFor(into, FormatModel.Read(this, cell.CellStyle));
                        if (cell.CellComment != null) Comments.Add(sheet, copy, cell.CellComment.String?.String ?? "", cell.CellComment.Author);
                    }
                }
                foreach (var m in ws.MergedAreas())
                    if (m.Row2 <= limits.LastRowIndex && m.Col2 <= limits.LastColumnIndex) dst.AddMerged(m);
                int index = target.GetSheetIndex(sheet);
                if (ws.ProtectContents && ws.Password != null) sheet.ProtectSheet(ws.Password);
                // a protection read from an .xls keeps its password's hash (the same 16-bit hash in both formats)
                else if (ws.ProtectContents && ws.Sheet is HSSFSheet protectedSheet && sheet is XSSFSheet openXmlSheet)
                    openXmlSheet.GetCTWorksheet().sheetProtection = new NPOI.OpenXmlFormats.Spreadsheet.CT_SheetProtection { sheet = true, password = protectedSheet.Password.ToString("X4") };
                if (ws.Visible != SheetVisibility.Visible) target.SetSheetHidden(index, ws.Visible == SheetVisibility.Hidden ? SheetState.Hidden : SheetState.VeryHidden);
                string area = Book.GetPrintArea(ws.Index);
                if (!string.IsNullOrEmpty(area)) { try { Ref.SplitSheet(area, out string rest); target.SetPrintArea(index, rest); } catch (Exception) { } }
            }
            if (target.NumberOfSheets > 0) target.SetActiveSheet(Math.Min(Book.ActiveSheetIndex, target.NumberOfSheets - 1));
            return target;
        }

        void CopyNamesTo(NPOI.SS.UserModel.IWorkbook target)
        {
            foreach (var name in Book.GetAllNames())
            {
                if (name.IsDeleted || name.NameName.StartsWith("_xlnm", StringComparison.OrdinalIgnoreCase)) continue;
                try
                {
                    var n = target.CreateName();
                    if (name.SheetIndex >= 0) n.SheetIndex = name.SheetIndex;
                    n.NameName = name.NameName;
                    n.RefersToFormula = name.RefersToFormula;
                }
                catch (Exception) { }
            }
        }
    }
}
