// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Reading and writing single cells through NPOI; formulas are computed by NPOI's formula evaluator.
using System;
using System.Globalization;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal static class CellAccess
    {
        public static ICell GetCell(Worksheet ws, int row, int col) => ws.Sheet.GetRow(row)?.GetCell(col);

        public static ICell GetOrCreate(Worksheet ws, int row, int col)
        {
            var r = ws.Sheet.GetRow(row);
            if (r == null)
            {
                r = ws.Sheet.CreateRow(row);
                if (row >= ws.HiddenRowsFrom) r.ZeroHeight = true;
            }
            var cell = r.GetCell(col);
            if (cell == null)
            {
                cell = r.CreateCell(col);
                var style = r.RowStyle ?? ws.Sheet.GetColumnStyle(col) ?? ws.DefaultStyle;
                if (style != null) cell.CellStyle = style;
            }
            return cell;
        }

        public static bool IsEmpty(Worksheet ws, int row, int col)
        {
            var cell = GetCell(ws, row, col);
            if (cell == null || cell.CellType == CellType.Blank) return true;
            return cell.CellType == CellType.String && string.IsNullOrEmpty(cell.StringCellValue);
        }

        static ValueError ErrorOf(byte code) => Enum.IsDefined(typeof(ValueError), (int)code) ? (ValueError)code : ValueError.Value;

        /// <summary>Computes a formula cell and stores the result in it; false when NPOI cannot compute it.</summary>
        public static bool EvaluateInto(Workbook wb, ICell cell)
        {
            try { wb.Evaluator.EvaluateFormulaCell(cell); return true; }
            catch (Exception) { return false; }
        }

        /// <summary>The value of a cell: double, string, bool, ValueError or null; formulas give their result.</summary>
        public static object GetValue(Workbook wb, ICell cell)
        {
            if (cell == null) return null;
            switch (cell.CellType)
            {
                case CellType.Numeric: return cell.NumericCellValue;
                case CellType.String: var s = cell.StringCellValue; return string.IsNullOrEmpty(s) ? null : s;
                case CellType.Boolean: return cell.BooleanCellValue;
                case CellType.Error: return ErrorOf(cell.ErrorCellValue);
                case CellType.Formula:
                    if (wb.AutomaticCalculation && !EvaluateInto(wb, cell)) return ValueError.Name;
                    switch (cell.CachedFormulaResultType)
                    {
                        case CellType.Numeric: return cell.NumericCellValue;
                        case CellType.String: return cell.StringCellValue;
                        case CellType.Boolean: return cell.BooleanCellValue;
                        case CellType.Error: return ErrorOf(cell.ErrorCellValue);
                        default: return null;
                    }
                default: return null;
            }
        }

        public static object GetValue(Worksheet ws, int row, int col) => GetValue(ws.Owner, GetCell(ws, row, col));

        /// <summary>Stores a value; a string starting with "=" is entered as a formula.</summary>
        public static void SetValue(Worksheet ws, int row, int col, object value)
        {
            if (value == null || value is DBNull || (value is string e && e.Length == 0))
            {
                var existing = GetCell(ws, row, col);
                if (existing != null) { existing.SetBlank(); ws.Owner.Changed(); }
                return;
            }
            var cell = GetOrCreate(ws, row, col);
            // a value takes the place of the cell's formula (NPOI would keep the formula and cache the value)
            if (cell.CellType == CellType.Formula) cell.SetBlank();
            switch (value)
            {
                case string s:
                    // A cell formatted as text ("@") keeps an entry starting with "=" as text.
                    if (s.Length > 1 && s[0] == '=' && FormatModel.Read(ws.Owner, cell).NumberFormat != "@") SetFormula(ws.Owner, cell, s.Substring(1));
                    // a leading apostrophe marks the rest as text and is not part of the value
                    else cell.SetCellValue(s[0] == '\'' ? s.Substring(1) : s);
                    break;
                case bool b: cell.SetCellValue(b); break;
                case DateTime d:
                    cell.SetCellValue(d.ToOADate());
                    if (FormatModel.Read(ws.Owner, cell).NumberFormat == "General")
                        FormatModel.Apply(ws.Owner, cell, f => f.NumberFormat = d.TimeOfDay.Ticks == 0 ? "m/d/yyyy" : "m/d/yyyy h:mm");
                    break;
                case TimeSpan t: cell.SetCellValue(t.TotalDays); break;
                case ValueError v: cell.SetCellErrorValue((byte)v); break;
                case char ch: cell.SetCellValue(ch.ToString()); break;
                case Enum en: cell.SetCellValue(Convert.ToDouble(en)); break;
                case IConvertible conv when IsNumber(value):
                    double n = conv.ToDouble(CultureInfo.InvariantCulture);
                    if (double.IsNaN(n) || double.IsInfinity(n)) cell.SetCellErrorValue((byte)ValueError.Num);
                    else cell.SetCellValue(n);
                    break;
                default: cell.SetCellValue(value.ToString()); break;
            }
            ws.Owner.Changed();
        }

        static bool IsNumber(object value) =>
            value is double || value is float || value is decimal || value is int || value is long || value is short ||
            value is byte || value is sbyte || value is uint || value is ulong || value is ushort;

        /// <summary>
        /// Enters a formula. A name it names that does not exist yet is defined (#NAME? until it is given a value); a formula
        /// naming a sheet that does not exist is kept as written (in xlsx workbooks) and shows #NAME?.
        /// </summary>
        public static void SetFormula(Workbook wb, ICell cell, string formula)
        {
            formula = FormulaText.FromCulture(formula, wb.Set.Culture);
            // Under manual calculation a formula is still computed as it is entered (the cells it feeds wait for Calculate).
            try { Names.DefiningMissingNames(wb, () => cell.SetCellFormula(formula)); if (!wb.AutomaticCalculation) { wb.Changed(); EvaluateInto(wb, cell); } }
            catch (NPOI.SS.Formula.FormulaParseException ex) when (ex.Message.Contains("does not exist"))
            {
                cell.SetCellErrorValue((byte)ValueError.Name);
                if (cell.Row is NPOI.XSSF.UserModel.XSSFRow row)
                {
                    string reference = cell.Address.FormatAsString();
                    var ct = row.GetCTRow().c.Find(c => c.r == reference);
                    if (ct != null) ct.f = new NPOI.OpenXmlFormats.Spreadsheet.CT_CellFormula { Value = formula };
                }
            }
        }

        /// <summary>Enters text as a person types it: formula, number, percent, logical, error or text.</summary>
        public static void SetEntry(Worksheet ws, int row, int col, string text, CultureInfo culture)
        {
            if (string.IsNullOrEmpty(text)) { SetValue(ws, row, col, null); return; }
            if (text.Length > 1 && text[0] == '=') { SetValue(ws, row, col, text); return; }
            if (text[0] == '\'') { GetOrCreate(ws, row, col).SetCellValue(text.Substring(1)); ws.Owner.Changed(); return; }
            SetValue(ws, row, col, ParseConstant(text, culture));
        }

        public static object ParseConstant(string text, CultureInfo culture)
        {
            string t = text.Trim();
            bool percent = t.EndsWith("%");
            if (percent) t = t.Substring(0, t.Length - 1);
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out double n) ||
                double.TryParse(t, NumberStyles.Float | NumberStyles.AllowThousands, culture, out n))
                return percent ? n / 100 : n;
            if (string.Equals(text, "TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (string.Equals(text, "FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            var err = ErrorFromText(text);
            if (err.HasValue) return err.Value;
            return text;
        }

        public static ValueError? ErrorFromText(string text)
        {
            foreach (ValueError v in Enum.GetValues(typeof(ValueError))) if (ErrorText(v) == text) return v;
            return null;
        }

        public static string ErrorText(ValueError e)
        {
            switch (e)
            {
                case ValueError.Null: return "#NULL!";
                case ValueError.Div0: return "#DIV/0!";
                case ValueError.Ref: return "#REF!";
                case ValueError.Name: return "#NAME?";
                case ValueError.Num: return "#NUM!";
                case ValueError.NA: return "#N/A";
                default: return "#VALUE!";
            }
        }

        /// <summary>The formula text: "=..." for formulas, else the constant as typed.</summary>
        public static string GetFormula(ICell cell, Workbook wb = null)
        {
            if (cell == null) return "";
            switch (cell.CellType)
            {
                case CellType.Formula: return "=" + (wb == null ? cell.CellFormula : FormulaText.ToCulture(cell.CellFormula, wb.Set.Culture));
                case CellType.Numeric: return cell.NumericCellValue.ToString("R", CultureInfo.InvariantCulture);
                case CellType.String: return cell.StringCellValue;
                case CellType.Boolean: return cell.BooleanCellValue ? "TRUE" : "FALSE";
                case CellType.Error: return ErrorText(ErrorOf(cell.ErrorCellValue));
                default: return "";
            }
        }

        public static void SetFormulaText(Worksheet ws, int row, int col, string text) => SetEntry(ws, row, col, text, ws.Owner.Set.Culture);

        /// <summary>The text a cell shows: its value through its number format.</summary>
        public static string GetText(Worksheet ws, int row, int col)
        {
            var cell = GetCell(ws, row, col);
            if (cell == null) return "";
            var value = GetValue(ws.Owner, cell);
            return FormatValue(ws.Owner, value, cell.CellStyle);
        }

        public static string FormatValue(Workbook wb, object value, ICellStyle style)
        {
            switch (value)
            {
                case null: return "";
                case string s: return s;
                case bool b: return b ? "TRUE" : "FALSE";
                case ValueError v: return ErrorText(v);
                case double d:
                    string format = style?.GetDataFormatString() ?? "General";
                    short index = style?.DataFormat ?? 0;
                    try { return wb.Formatter.FormatRawCellContents(d, index, format); }
                    catch (Exception) { return d.ToString(wb.Set.Culture); }
                default: return value.ToString();
            }
        }

        /// <summary>Computes a formula that is in no cell, in a scratch cell of the sheet that is removed again.</summary>
        public static object EvaluateFormulaText(Workbook wb, Worksheet ws, string formula)
        {
            if (ws == null) return null;
            if (formula.StartsWith("=")) formula = formula.Substring(1);
            formula = FormulaText.FromCulture(formula, wb.Set.Culture);
            var sheet = ws.Sheet;
            bool hadRow = sheet.GetRow(Ref.MaxRow) != null;
            var row = sheet.GetRow(Ref.MaxRow) ?? sheet.CreateRow(Ref.MaxRow);
            var cell = row.CreateCell(Ref.MaxColumn);
            try
            {
                cell.SetCellFormula(formula);
                var v = wb.Evaluator.Evaluate(cell);
                switch (v.CellType)
                {
                    case CellType.Numeric: return v.NumberValue;
                    case CellType.String: return v.StringValue;
                    case CellType.Boolean: return v.BooleanValue;
                    case CellType.Error: return ErrorOf((byte)v.ErrorValue);
                    default: return null;
                }
            }
            catch (Exception) { return ValueError.Name; }
            finally
            {
                row.RemoveCell(cell);
                if (!hadRow) sheet.RemoveRow(row);
                wb.NeedsRecalc = true;
            }
        }
    }
}
