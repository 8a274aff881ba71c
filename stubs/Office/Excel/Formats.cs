// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// font, fill, borders and conditional formats of a range, written to the NPOI cell styles.
using System;
using System.Collections;
using System.Collections.Generic;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>The font of a range (or of a style when no range is given).</summary>
    public class Font
    {
        private readonly Range _range;
        private readonly Dictionary<string, object> _own = new Dictionary<string, object>();
        internal Font(Range range) { _range = range; }

        private IFont Current => _range == null ? null : _range.Sheet.Workbook.Book.GetFontAt(_range.FirstStyle.FontIndex);

        private void Change(Action<IFont> set, string key, object value)
        {
            if (_range == null) { _own[key] = value; return; }
            var book = _range.Sheet.Workbook.Book;
            _range.ChangeStyle(s =>
            {
                var old = book.GetFontAt(s.FontIndex);
                var f = book.CreateFont();
                f.FontName = old.FontName; f.FontHeightInPoints = old.FontHeightInPoints; f.IsBold = old.IsBold;
                f.IsItalic = old.IsItalic; f.Underline = old.Underline; f.Color = old.Color; f.IsStrikeout = old.IsStrikeout;
                set(f);
                s.SetFont(f);
            });
        }

        private object Own(string key, object fallback) => _own.TryGetValue(key, out var v) ? v : fallback;

        public dynamic Name { get => _range == null ? Own("Name", "Calibri") : Current.FontName; set => Change(f => f.FontName = Convert.ToString(value), "Name", (object)value); }
        public dynamic Size { get => _range == null ? Own("Size", 11.0) : Current.FontHeightInPoints; set => Change(f => f.FontHeightInPoints = Convert.ToDouble(value), "Size", (object)value); }
        public dynamic Bold { get => _range == null ? Own("Bold", false) : Current.IsBold; set => Change(f => f.IsBold = Convert.ToBoolean(value), "Bold", (object)value); }
        public dynamic Italic { get => _range == null ? Own("Italic", false) : Current.IsItalic; set => Change(f => f.IsItalic = Convert.ToBoolean(value), "Italic", (object)value); }
        public dynamic Strikethrough { get => _range == null ? Own("Strikethrough", false) : Current.IsStrikeout; set => Change(f => f.IsStrikeout = Convert.ToBoolean(value), "Strikethrough", (object)value); }
        public object Underline
        {
            // Any underline reads back as 2 (single), and any value other than -4142 writes a
            // single underline, so Excel's double and accounting underlines are lost.
            get => _range == null ? Own("Underline", -4142) : (Current.Underline == FontUnderlineType.None ? -4142 : 2);
            set => Change(f => f.Underline = Convert.ToInt32(value) == -4142 ? FontUnderlineType.None : FontUnderlineType.Single, "Underline", (object)value);
        }
        /// <summary>Colour as an RGB number (red in the low byte), as Excel gives it.</summary>
        public dynamic Color { get => Own("Color", 0); set { _own["Color"] = value; } }
        /// <summary>
        /// Color and ColorIndex stay in this object and never reach the cells, unlike Excel, which
        /// colours the text; a new Font of a range reads 0 and automatic.
        /// </summary>
        public dynamic ColorIndex { get => Own("ColorIndex", XlColorIndex.xlColorIndexAutomatic); set { _own["ColorIndex"] = value; } }
    }

    /// <summary>The fill of a range.</summary>
    public class Interior
    {
        private readonly Range _range;
        private object _color = 16777215.0, _colorIndex = XlColorIndex.xlColorIndexNone, _pattern = XlPattern.xlPatternNone;
        internal Interior(Range range) { _range = range; }

        /// <summary>Colour as an RGB number (red in the low byte), a Double as Excel gives it; written to the cells as a solid fill.</summary>
        public object Color
        {
            // Range.Interior makes a new Interior on each call, so a filled cell reads back the
            // default white here rather than its fill colour as in Excel.
            get => _range == null ? _color : (_range.FirstStyle.FillPattern == FillPattern.NoFill ? 16777215.0 : _color);
            set
            {
                _color = Convert.ToDouble(value);
                if (_range == null) return;
                int rgb = Convert.ToInt32(value);
                var bytes = new[] { (byte)(rgb & 0xFF), (byte)((rgb >> 8) & 0xFF), (byte)((rgb >> 16) & 0xFF) };
                // An .xls (HSSF) workbook gets a fixed 25% grey fill whatever colour is asked for;
                // only XSSF cells get the RGB colour.
                _range.ChangeStyle(s =>
                {
                    s.FillPattern = FillPattern.SolidForeground;
                    if (s is NPOI.XSSF.UserModel.XSSFCellStyle x) x.SetFillForegroundColor(new NPOI.XSSF.UserModel.XSSFColor(bytes));
                    else s.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.Grey25Percent.Index;
                });
            }
        }
        public object ColorIndex
        {
            get => _range != null && _range.FirstStyle.FillPattern == FillPattern.NoFill ? (object)XlColorIndex.xlColorIndexNone : _colorIndex;
            set
            {
                _colorIndex = value;
                if (_range != null && Convert.ToInt32(value) == (int)XlColorIndex.xlColorIndexNone) _range.ChangeStyle(s => s.FillPattern = FillPattern.NoFill);
            }
        }
        public object Pattern
        {
            get => _pattern;
            set
            {
                _pattern = value;
                if (_range != null) _range.ChangeStyle(s => s.FillPattern = Convert.ToInt32(value) == (int)XlPattern.xlPatternNone ? FillPattern.NoFill : FillPattern.SolidForeground);
            }
        }
        public object PatternColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
    }

    /// <summary>The borders of a range, by edge.</summary>
    public class Borders : IEnumerable
    {
        private readonly Range _range;
        internal Borders(Range range) { _range = range; }
        public Border this[XlBordersIndex index] => new Border(_range, index);
        public object LineStyle { get => this[XlBordersIndex.xlEdgeTop].LineStyle; set { foreach (Border b in this) b.LineStyle = value; } }
        public object Weight { get => this[XlBordersIndex.xlEdgeTop].Weight; set { foreach (Border b in this) b.Weight = value; } }
        public dynamic Color { get; set; }
        public dynamic ColorIndex { get; set; }
        public IEnumerator GetEnumerator()
        {
            foreach (var i in new[] { XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeRight })
                yield return new Border(_range, i);
        }
    }

    /// <summary>One border edge of a range.</summary>
    public class Border
    {
        private readonly Range _range;
        private readonly XlBordersIndex _index;
        private object _weight = XlBorderWeight.xlThin;
        internal Border(Range range, XlBordersIndex index) { _range = range; _index = index; }

        private BorderStyle Read()
        {
            var s = _range.FirstStyle;
            switch (_index)
            {
                case XlBordersIndex.xlEdgeLeft: return s.BorderLeft;
                case XlBordersIndex.xlEdgeRight: case XlBordersIndex.xlInsideVertical: return s.BorderRight;
                case XlBordersIndex.xlEdgeTop: return s.BorderTop;
                // Inside-horizontal and both diagonals read and write the bottom edge here, where
                // Excel keeps them as borders of their own.
                default: return s.BorderBottom;
            }
        }

        private void Write(BorderStyle b)
        {
            _range.ChangeStyle(s =>
            {
                switch (_index)
                {
                    case XlBordersIndex.xlEdgeLeft: s.BorderLeft = b; break;
                    case XlBordersIndex.xlEdgeRight: case XlBordersIndex.xlInsideVertical: s.BorderRight = b; break;
                    case XlBordersIndex.xlEdgeTop: s.BorderTop = b; break;
                    default: s.BorderBottom = b; break;
                }
            });
        }

        public object LineStyle
        {
            // Dashed and dotted edges read back as continuous.
            get { var b = Read(); return b == BorderStyle.None ? XlLineStyle.xlLineStyleNone : b == BorderStyle.Double ? XlLineStyle.xlDouble : XlLineStyle.xlContinuous; }
            set
            {
                int v = Convert.ToInt32(value);
                Write(v == (int)XlLineStyle.xlLineStyleNone ? BorderStyle.None : v == (int)XlLineStyle.xlDouble ? BorderStyle.Double
                    : v == (int)XlLineStyle.xlDash ? BorderStyle.Dashed : v == (int)XlLineStyle.xlDot ? BorderStyle.Dotted : BorderStyle.Thin);
            }
        }
        public object Weight
        {
            get => _weight;
            set
            {
                _weight = value;
                int v = Convert.ToInt32(value);
                // Weight writes a new style over the edge, so a dashed or double edge turns solid.
                if (Read() != BorderStyle.None || v != (int)XlBorderWeight.xlThin)
                    Write(v == (int)XlBorderWeight.xlThick ? BorderStyle.Thick : v == (int)XlBorderWeight.xlMedium ? BorderStyle.Medium : v == (int)XlBorderWeight.xlHairline ? BorderStyle.Hair : BorderStyle.Thin);
            }
        }
        public dynamic Color { get; set; } = 0;
        public dynamic ColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
    }

    /// <summary>A conditional format of a range.</summary>
    public class FormatCondition
    {
        internal FormatCondition(XlFormatConditionType type, object op, string formula1, string formula2)
        {
            Type = (int)type; Operator = op == null ? 0 : Convert.ToInt32(op); Formula1 = formula1; Formula2 = formula2;
        }
        public int Type { get; }
        public int Operator { get; }
        public string Formula1 { get; }
        public string Formula2 { get; }
        /// <summary>
        /// These have no range, so formats set on them never reach the NPOI rule, unlike Excel;
        /// Delete below does nothing.
        /// </summary>
        public Font Font { get; } = new Font(null);
        public Interior Interior { get; } = new Interior(null);
        public Borders Borders => new Borders(null);
        public bool StopIfTrue { get; set; }
        public void Delete() { }
    }

    /// <summary>The conditional formats of a range: kept with the sheet, written to NPOI's conditional formatting.</summary>
    public class FormatConditions : IEnumerable
    {
        private readonly Range _range;
        private static readonly Dictionary<Worksheet, List<FormatCondition>> Store = new Dictionary<Worksheet, List<FormatCondition>>();
        internal FormatConditions(Range range) { _range = range; }

        private List<FormatCondition> List
        {
            get { if (!Store.TryGetValue(_range.Sheet, out var l)) Store[_range.Sheet] = l = new List<FormatCondition>(); return l; }
        }

        public int Count => List.Count;
        public FormatCondition this[object index] => List[Convert.ToInt32(index) - 1];

        public FormatCondition Add(XlFormatConditionType Type, object Operator = null, object Formula1 = null, object Formula2 = null)
        {
            var fc = new FormatCondition(Type, Operator, Convert.ToString(Formula1), Convert.ToString(Formula2));
            List.Add(fc);
            var cf = _range.Sheet.Sheet.SheetConditionalFormatting;
            var region = new[] { new NPOI.SS.Util.CellRangeAddress(_range.R1, _range.R2, _range.C1, _range.C2) };
            try
            {
                string f1 = (fc.Formula1 ?? "").TrimStart('=');
                var rule = Type == XlFormatConditionType.xlExpression
                    ? cf.CreateConditionalFormattingRule(f1)
                    : cf.CreateConditionalFormattingRule((ComparisonOperator)Math.Max(0, fc.Operator), f1, string.IsNullOrEmpty(fc.Formula2) ? null : fc.Formula2.TrimStart('='));
                cf.AddConditionalFormatting(region, rule);
            }
            catch (Exception) { }
            return fc;
        }

        public void Delete() => List.Clear();
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }
}
