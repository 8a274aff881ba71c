// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Copying cells between places and workbooks: contents, formulas (references moved along), formats and comments.
using System;
using System.Collections.Generic;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    /// <summary>What one cell held, taken before any cell is written (source and destination may overlap).</summary>
    internal sealed class CellSnapshot
    {
        public int Row, Col;
        public CellType Type = CellType.Blank;
        public object Value;          // double, string, bool, byte (error)
        public string Formula;
        public CellFormat Format;
        public ICellStyle Style;
        public string CommentText, CommentAuthor;

        public static CellSnapshot Take(Worksheet ws, int row, int col)
        {
            var s = new CellSnapshot { Row = row, Col = col };
            var cell = CellAccess.GetCell(ws, row, col);
            if (cell == null)
            {
                s.Style = ws.Sheet.GetRow(row)?.RowStyle ?? ws.Sheet.GetColumnStyle(col) ?? ws.DefaultStyle;
                s.Format = FormatModel.Read(ws.Owner, s.Style ?? ws.Owner.Book.GetCellStyleAt(0));
                return s;
            }
            s.Type = cell.CellType;
            s.Style = cell.CellStyle;
            s.Format = FormatModel.Read(ws.Owner, cell.CellStyle ?? ws.Owner.Book.GetCellStyleAt(0));
            switch (cell.CellType)
            {
                case CellType.Numeric: s.Value = cell.NumericCellValue; break;
                case CellType.String: s.Value = cell.StringCellValue; break;
                case CellType.Boolean: s.Value = cell.BooleanCellValue; break;
                case CellType.Error: s.Value = cell.ErrorCellValue; break;
                case CellType.Formula:
                    s.Formula = cell.CellFormula;
                    s.Value = CellAccess.GetValue(ws.Owner, cell);
                    break;
            }
            if (cell.CellComment != null) { s.CommentText = cell.CellComment.String?.String; s.CommentAuthor = cell.CellComment.Author; }
            return s;
        }

        public bool IsBlank => Type == CellType.Blank || (Type == CellType.String && string.IsNullOrEmpty(Value as string));
    }

    internal static class CellCopy
    {
        public static void CopyCell(Worksheet src, int sr, int sc, Worksheet dst, int dr, int dc, PasteType type) =>
            Paste(CellSnapshot.Take(src, sr, sc), src, dst, dr, dc, type, PasteOperation.None, false);

        internal static bool Has(PasteType type, bool contents, bool formats)
        {
            switch (type)
            {
                case PasteType.All: case PasteType.AllUsingSourceTheme: case PasteType.AllExceptBorders: case PasteType.AllMergingConditionalFormats: return contents || formats;
                case PasteType.Values: case PasteType.Formulas: return contents;
                case PasteType.FormulasAndNumberFormats: case PasteType.ValuesAndNumberFormats: return contents || formats;
                case PasteType.Formats: return formats;
                default: return false;
            }
        }

        /// <summary>Writes a snapshot at (row, col) of the destination sheet as the paste type says.</summary>
        public static void Paste(CellSnapshot s, Worksheet src, Worksheet dst, int row, int col, PasteType type, PasteOperation operation, bool skipBlanks)
        {
            if (skipBlanks && s.IsBlank) return;
            bool contents = Has(type, true, false), formats = Has(type, false, true);
            if (type == PasteType.Comments)
            {
                if (s.CommentText != null) new Range(dst, new Area(row, col, row, col)).AddComment(s.CommentText);
                return;
            }
            if (contents)
            {
                bool keepFormula = s.Formula != null && type != PasteType.Values && type != PasteType.ValuesAndNumberFormats;
                if (operation != PasteOperation.None && !keepFormula)
                {
                    object current = CellAccess.GetValue(dst, row, col);
                    double a = current is double d ? d : 0, b = s.Value is double e ? e : 0;
                    if (s.Value is double || s.IsBlank)
                    {
                        switch (operation)
                        {
                            case PasteOperation.Add: a += b; break;
                            case PasteOperation.Subtract: a -= b; break;
                            case PasteOperation.Multiply: a *= b; break;
                            case PasteOperation.Divide: a = b == 0 ? double.NaN : a / b; break;
                        }
                        CellAccess.SetValue(dst, row, col, a);
                    }
                }
                else if (keepFormula)
                {
                    string f = FormulaText.Shift(s.Formula, row - s.Row, col - s.Col);
                    var cell = CellAccess.GetOrCreate(dst, row, col);
                    try { cell.SetCellFormula(f); }
                    catch (Exception) { cell.SetCellErrorValue((byte)ValueError.Ref); }
                    dst.Owner.Changed();
                }
                else if (s.Type == CellType.Error) { CellAccess.SetValue(dst, row, col, (ValueError)(byte)s.Value); }
                else if (s.Formula != null) CellAccess.SetValue(dst, row, col, s.Value);
                else if (s.IsBlank)
                {
                    var cell = CellAccess.GetCell(dst, row, col);
                    if (cell != null && cell.CellType != CellType.Blank) { cell.SetBlank(); dst.Owner.Changed(); }
                }
                else
                {
                    var cell = CellAccess.GetOrCreate(dst, row, col);
                    if (s.Value is string text) cell.SetCellValue(text); else CellAccess.SetValue(dst, row, col, s.Value);
                    dst.Owner.Changed();
                }
            }
            if (formats || type == PasteType.FormulasAndNumberFormats || type == PasteType.ValuesAndNumberFormats)
            {
                var cell = CellAccess.GetCell(dst, row, col);
                if (cell == null && s.Type == CellType.Blank && s.Style == null) return;
                cell = cell ?? CellAccess.GetOrCreate(dst, row, col);
                if (type == PasteType.FormulasAndNumberFormats || type == PasteType.ValuesAndNumberFormats)
                    FormatModel.Apply(dst.Owner, cell, f => f.NumberFormat = s.Format.NumberFormat);
                else if (type == PasteType.AllExceptBorders)
                    FormatModel.Apply(dst.Owner, cell, f =>
                    {
                        var keep = new[] { f.Left, f.Top, f.Right, f.Bottom, f.Diagonal };
                        var copy = s.Format.Clone();
                        CopyFormat(copy, f);
                        f.Left = keep[0]; f.Top = keep[1]; f.Right = keep[2]; f.Bottom = keep[3]; f.Diagonal = keep[4];
                    });
                else if (src.Owner == dst.Owner && s.Style != null) cell.CellStyle = s.Style;
                else cell.CellStyle = FormatModel.StyleFor(dst.Owner, s.Format);
            }
            if ((type == PasteType.All || type == PasteType.AllUsingSourceTheme) && s.CommentText != null)
                new Range(dst, new Area(row, col, row, col)).AddComment(s.CommentText);
        }

        static void CopyFormat(CellFormat from, CellFormat to)
        {
            foreach (var field in typeof(CellFormat).GetFields()) field.SetValue(to, field.GetValue(from));
        }

        /// <summary>Takes every cell of an area, row by row.</summary>
        public static List<CellSnapshot> TakeArea(Worksheet ws, Area a)
        {
            var list = new List<CellSnapshot>();
            for (int r = a.Row1; r <= a.Row2; r++)
                for (int c = a.Col1; c <= a.Col2; c++) list.Add(CellSnapshot.Take(ws, r, c));
            return list;
        }
    }
}
