// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Cell comments, data validation, conditional formats, hyperlinks and the outline settings of a worksheet.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IComment
    {
        string Text();
        void Text(string text);
        string Author { get; set; }
        Shapes.IShape Shape { get; }
        void Delete();
    }

    public interface IValidation
    {
        ValidationType Type { get; }
        ValidationAlertStyle AlertStyle { get; }
        ValidationOperator Operator { get; }
        string Formula1 { get; }
        string Formula2 { get; }
        bool ShowError { get; set; }
        bool ShowInput { get; set; }
        bool IgnoreBlank { get; set; }
        bool InCellDropdown { get; set; }
        bool Value { get; }
        void Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2);
        void Modify(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2);
        void Delete();
    }

    public interface IFormatCondition
    {
        FormatConditionType Type { get; }
        FormatConditionOperator Operator { get; }
        string Formula2 { get; }
        IFont Font { get; }
        IInterior Interior { get; }
        string Formula1 { get; }
        void Delete();
    }

    public interface IFormatConditions : IEnumerable
    {
        int Count { get; }
        IFormatCondition this[int index] { get; }
        IFormatCondition Add(FormatConditionType type, FormatConditionOperator conditionOperator, string formula1, string formula2);
        void Delete();
    }

    public enum FormatConditionType { CellValue, Expression }

    public enum FormatConditionOperator { None, Between, NotBetween, Equal, NotEqual, Greater, Less, GreaterEqual, LessEqual }

    public interface IHyperlink
    {
        string Address { get; set; }
        string SubAddress { get; set; }
        string ScreenTip { get; set; }
        string TextToDisplay { get; set; }
        string EmailSubject { get; set; }
        IRange Range { get; }
        void Delete();
    }

    public interface IHyperlinks : IEnumerable
    {
        int Count { get; }
        IHyperlink this[int index] { get; }
        IHyperlink Add(IRange anchor, string address, string subAddress, string screenTip, string textToDisplay);
    }

    public interface IOutline
    {
        SummaryRow SummaryRow { get; set; }
        SummaryColumn SummaryColumn { get; set; }
        void ShowLevels(int rowLevels, int columnLevels);
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Range
    {
        public IComment Comment
        {
            get
            {
                var cell = CellAccess.GetCell(Ws, A.Row1, A.Col1);
                return cell?.CellComment == null ? null : new Comment(this, cell);
            }
        }

        public IComment AddComment(string text)
        {
            var cell = CellAccess.GetOrCreate(Ws, A.Row1, A.Col1);
            Comments.Add(Ws.Sheet, cell, text ?? "", null);
            return new Comment(this, cell);
        }

        public IValidation Validation => new Validation(this);

        public bool HasValidation => Validation.Type != ValidationType.InputOnly || FindValidation() != null;

        internal IDataValidation FindValidation()
        {
            foreach (var v in Ws.Sheet.GetDataValidations())
                foreach (var region in v.Regions.CellRangeAddresses)
                    if (region.IsInRange(A.Row1, A.Col1)) return v;
            return null;
        }

        public IFormatConditions FormatConditions => new FormatConditions(this);
        public IHyperlinks Hyperlinks => new Hyperlinks(Ws, this);

        /// <summary>A manual page break above the first row (or left of the first column for whole columns).</summary>
        public PageBreak PageBreak
        {
            get
            {
                bool columns = IsEntireColumns && !IsEntireRows;
                int at = columns ? A.Col1 - 1 : A.Row1 - 1;
                if (at < 0) return PageBreak.None;
                return (columns ? Ws.Sheet.IsColumnBroken(at) : Ws.Sheet.IsRowBroken(at)) ? PageBreak.Manual : PageBreak.None;
            }
            set
            {
                bool columns = IsEntireColumns && !IsEntireRows;
                int at = columns ? A.Col1 - 1 : A.Row1 - 1;
                if (at < 0) return;
                if (value == PageBreak.None) { if (columns) Ws.Sheet.RemoveColumnBreak(at); else Ws.Sheet.RemoveRowBreak(at); }
                else { if (columns) Ws.Sheet.SetColumnBreak(at); else Ws.Sheet.SetRowBreak(at); }
            }
        }
    }

    internal static class Comments
    {
        public static void Add(NPOI.SS.UserModel.ISheet sheet, ICell cell, string text, string author)
        {
            if (cell.CellComment != null) cell.RemoveCellComment();
            var drawing = sheet.DrawingPatriarch ?? sheet.CreateDrawingPatriarch();
            var helper = sheet.Workbook.GetCreationHelper();
            var anchor = helper.CreateClientAnchor();
            anchor.Col1 = cell.ColumnIndex + 1; anchor.Col2 = cell.ColumnIndex + 3;
            anchor.Row1 = cell.RowIndex; anchor.Row2 = cell.RowIndex + 3;
            var comment = drawing.CreateCellComment(anchor);
            comment.String = helper.CreateRichTextString(text);
            if (author != null) comment.Author = author;
            cell.CellComment = comment;
        }
    }

    internal sealed class Comment : IComment
    {
        readonly Range range;
        readonly ICell cell;
        public Comment(Range range, ICell cell) { this.range = range; this.cell = cell; }
        public string Text() => cell.CellComment?.String?.String ?? "";
        public void Text(string text) => Comments.Add(range.Ws.Sheet, cell, text ?? "", cell.CellComment?.Author);
        public string Author { get => cell.CellComment?.Author; set { if (cell.CellComment != null) cell.CellComment.Author = value; } }
        public Shapes.IShape Shape => new CommentShape(this, range);
        public void Delete() { if (cell.CellComment != null) cell.RemoveCellComment(); }
        public override string ToString() => Text();
    }

    /// <summary>Data validation through NPOI's data validations (list, numbers, dates, text length, custom).</summary>
    internal sealed class Validation : IValidation
    {
        readonly Range range;
        public Validation(Range range) { this.range = range; }
        IDataValidation Item => range.FindValidation();

        public ValidationType Type
        {
            get
            {
                var v = Item;
                if (v == null) return ValidationType.InputOnly;
                switch (v.ValidationConstraint.GetValidationType())
                {
                    case NPOI.SS.UserModel.ValidationType.INTEGER: return ValidationType.WholeNumber;
                    case NPOI.SS.UserModel.ValidationType.DECIMAL: return ValidationType.Decimal;
                    case NPOI.SS.UserModel.ValidationType.LIST: return ValidationType.List;
                    case NPOI.SS.UserModel.ValidationType.DATE: return ValidationType.Date;
                    case NPOI.SS.UserModel.ValidationType.TIME: return ValidationType.Time;
                    case NPOI.SS.UserModel.ValidationType.TEXT_LENGTH: return ValidationType.TextLength;
                    case NPOI.SS.UserModel.ValidationType.FORMULA: return ValidationType.Custom;
                    default: return ValidationType.InputOnly;
                }
            }
        }

        public ValidationAlertStyle AlertStyle
        {
            get
            {
                var v = Item;
                if (v == null) return ValidationAlertStyle.Stop;
                return v.ErrorStyle == ERRORSTYLE.INFO ? ValidationAlertStyle.Information : v.ErrorStyle == ERRORSTYLE.WARNING ? ValidationAlertStyle.Warning : ValidationAlertStyle.Stop;
            }
        }

        public ValidationOperator Operator => Item == null ? ValidationOperator.None : (ValidationOperator)(Item.ValidationConstraint.Operator + 1);

        public string Formula1
        {
            get
            {
                var c = Item?.ValidationConstraint;
                if (c == null) return "";
                if (c.ExplicitListValues != null) return string.Join(",", c.ExplicitListValues);
                return c.Formula1 == null ? "" : "=" + c.Formula1;
            }
        }

        public string Formula2 => Item?.ValidationConstraint.Formula2 == null ? "" : "=" + Item.ValidationConstraint.Formula2;

        public bool ShowError { get => Item?.ShowErrorBox ?? true; set { var v = Item; if (v != null) v.ShowErrorBox = value; } }
        public bool ShowInput { get => Item?.ShowPromptBox ?? true; set { var v = Item; if (v != null) v.ShowPromptBox = value; } }
        public bool IgnoreBlank { get => Item?.EmptyCellAllowed ?? true; set { var v = Item; if (v != null) v.EmptyCellAllowed = value; } }
        public bool InCellDropdown { get => !(Item?.SuppressDropDownArrow ?? false); set { var v = Item; if (v != null) v.SuppressDropDownArrow = !value; } }

        /// <summary>True when the value of the top-left cell passes the validation.</summary>
        public bool Value
        {
            get
            {
                // Only the top-left cell is tested, and only a List validation is really checked:
                // against its explicit items, or else against the texts of the cells its formula
                // names, compared trimmed and case-insensitively. Every other type passes once the
                // cell is non-blank. SpreadsheetGear's Value, like Excel's, applies the validation
                // criteria to the data.
                var type = Type;
                if (type == ValidationType.InputOnly) return true;
                object value = CellAccess.GetValue(range.Ws, range.Row, range.Column);
                if (value == null) return IgnoreBlank;
                if (type == ValidationType.List)
                {
                    string text = CellAccess.GetText(range.Ws, range.Row, range.Column);
                    var c = Item.ValidationConstraint;
                    IEnumerable<string> items = c.ExplicitListValues;
                    if (items == null)
                    {
                        var list = RangeResolver.Resolve(range.Book, range.Ws, c.Formula1 ?? "", false) as Range;
                        items = list == null ? new string[0] : list.Positions().Select(p => CellAccess.GetText(list.Ws, p.Row, p.Col));
                    }
                    return items.Any(i => string.Equals(i.Trim(), text, StringComparison.OrdinalIgnoreCase));
                }
                return true;
            }
        }

        public void Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2)
        {
            Delete();
            var helper = range.Ws.Sheet.GetDataValidationHelper();
            int op = Math.Max(0, (int)validationOperator - 1);
            string f1 = (formula1 ?? "").TrimStart('='), f2 = string.IsNullOrEmpty(formula2) ? null : formula2.TrimStart('=');
            IDataValidationConstraint constraint;
            switch (type)
            {
                case ValidationType.List:
                    bool isReference = formula1 != null && formula1.StartsWith("=");
                    constraint = isReference ? helper.CreateFormulaListConstraint(f1)
                        : helper.CreateExplicitListConstraint(f1.Split(new[] { ',', ';' }).Select(x => x.Trim()).ToArray());
                    break;
                case ValidationType.WholeNumber: constraint = helper.CreateintConstraint(op, f1, f2); break;
                case ValidationType.Decimal: constraint = helper.CreateDecimalConstraint(op, f1, f2); break;
                case ValidationType.TextLength: constraint = helper.CreateTextLengthConstraint(op, f1, f2); break;
                case ValidationType.Date: constraint = helper.CreateDateConstraint(op, f1, f2, null); break;
                case ValidationType.Time: constraint = helper.CreateTimeConstraint(op, f1, f2); break;
                case ValidationType.Custom: constraint = helper.CreateCustomConstraint(f1); break;
                default: return;
            }
            var regions = new CellRangeAddressList();
            foreach (var a in range.AreaList) regions.AddCellRangeAddress(a.Row1, a.Col1, a.Row2, a.Col2);
            var validation = helper.CreateValidation(constraint, regions);
            validation.ErrorStyle = alertStyle == ValidationAlertStyle.Information ? ERRORSTYLE.INFO : alertStyle == ValidationAlertStyle.Warning ? ERRORSTYLE.WARNING : ERRORSTYLE.STOP;
            validation.ShowErrorBox = true;
            range.Ws.Sheet.AddValidationData(validation);
        }

        public void Modify(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2) =>
            Add(type, alertStyle, validationOperator, formula1, formula2);

        /// <summary>Removes the validations that touch the range.</summary>
        public void Delete()
        {
            var sheet = range.Ws.Sheet;
            foreach (var v in sheet.GetDataValidations().ToList())
            {
                // A validation that overlaps any area of the range is removed whole, but only on
                // XSSF sheets. On any other kind of sheet nothing is removed, so Add and Modify
                // there leave the earlier validation in place. SpreadsheetGear's Delete clears the
                // range's validation whatever the file type.
                bool touches = v.Regions.CellRangeAddresses.Any(r => range.AreaList.Any(a => r.FirstRow <= a.Row2 && r.LastRow >= a.Row1 && r.FirstColumn <= a.Col2 && r.LastColumn >= a.Col1));
                if (!touches) continue;
                if (sheet is NPOI.XSSF.UserModel.XSSFSheet xs) xs.RemoveDataValidation(v);
            }
        }
    }

    /// <summary>Conditional formats of a range, kept with the worksheet (shown by the view, not written to files).</summary>
    internal sealed class FormatConditions : IFormatConditions
    {
        readonly Range range;
        public FormatConditions(Range range) { this.range = range; }
        /// <summary>
        /// Conditions are held only in the worksheet's in-memory list, not saved with the workbook
        /// as SpreadsheetGear saves them. One that overlaps the range at all counts here, and
        /// Delete removes it whole.
        /// </summary>
        List<FormatCondition> Mine => range.Ws.Conditions.Where(c => c.Range.Intersect(range) != null).ToList();
        public int Count => Mine.Count;
        public IFormatCondition this[int index] => Mine[index];

        public IFormatCondition Add(FormatConditionType type, FormatConditionOperator conditionOperator, string formula1, string formula2)
        {
            var c = new FormatCondition(range, type, conditionOperator, formula1, formula2);
            range.Ws.Conditions.Add(c);
            return c;
        }

        public void Delete() { foreach (var c in Mine) range.Ws.Conditions.Remove(c); }
        public IEnumerator GetEnumerator() => Mine.GetEnumerator();
    }

    internal sealed class FormatCondition : IFormatCondition
    {
        internal readonly Range Range;
        public FormatConditionType Type { get; }
        public FormatConditionOperator Operator { get; }
        public string Formula2 { get; }
        internal readonly ConditionFont FontFormat = new ConditionFont();
        internal readonly ConditionInterior InteriorFormat = new ConditionInterior();

        public FormatCondition(Range range, FormatConditionType type, FormatConditionOperator op, string formula1, string formula2)
        {
            Range = range; Type = type; Operator = op; Formula1 = formula1; Formula2 = formula2;
        }

        public IFont Font => FontFormat;
        public IInterior Interior => InteriorFormat;
        public string Formula1 { get; }
        public void Delete() => Range.Ws.Conditions.Remove(this);

        /// <summary>True when the condition holds for the cell at (row, col).</summary>
        internal bool Holds(int row, int col)
        {
            if (Type == FormatConditionType.Expression)
            {
                string f = FormulaText.Shift((Formula1 ?? "").TrimStart('='), row - Range.Row, col - Range.Column);
                var v = CellAccess.EvaluateFormulaText(Range.Book, Range.Ws, f);
                return v is bool b ? b : v is double d && d != 0;
            }
            var value = CellAccess.GetValue(Range.Ws, row, col);
            object one = CellAccess.EvaluateFormulaText(Range.Book, Range.Ws, (Formula1 ?? "").TrimStart('='));
            object two = string.IsNullOrEmpty(Formula2) ? null : CellAccess.EvaluateFormulaText(Range.Book, Range.Ws, Formula2.TrimStart('='));
            int cmp(object a, object b) => a is double x && b is double y ? x.CompareTo(y) : string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.OrdinalIgnoreCase);
            switch (Operator)
            {
                case FormatConditionOperator.Between: return cmp(value, one) >= 0 && cmp(value, two) <= 0;
                case FormatConditionOperator.NotBetween: return cmp(value, one) < 0 || cmp(value, two) > 0;
                case FormatConditionOperator.Equal: return cmp(value, one) == 0;
                case FormatConditionOperator.NotEqual: return cmp(value, one) != 0;
                case FormatConditionOperator.Greater: return cmp(value, one) > 0;
                case FormatConditionOperator.Less: return cmp(value, one) < 0;
                case FormatConditionOperator.GreaterEqual: return cmp(value, one) >= 0;
                case FormatConditionOperator.LessEqual: return cmp(value, one) <= 0;
                default: return false;
            }
        }
    }

    internal sealed class ConditionFont : IFont
    {
        public string Name { get; set; }
        public double Size { get; set; }
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Strikethrough { get; set; }
        public bool Superscript { get; set; }
        public bool Subscript { get; set; }
        public UnderlineStyle Underline { get; set; }
        public Color Color { get; set; }
        public int ColorIndex { get => Palette.IndexOf(Color); set => Color = Palette.ColorAt(value); }
        public bool OutlineFont { get; set; }
        public bool Shadow { get; set; }
        public int ThemeColor { get; set; }
        public bool NameDefined => Name != null;
        public bool SizeDefined => Size > 0;
        public bool BoldDefined => true;
        public bool ItalicDefined => true;
        public bool StrikethroughDefined => true;
        public bool UnderlineDefined => true;
        public bool ColorDefined => !Color.IsEmpty;
        public bool SuperscriptDefined => true;
        public bool SubscriptDefined => true;
    }

    internal sealed class ConditionInterior : IInterior
    {
        public Color Color { get; set; }
        public int ColorIndex { get => Palette.IndexOf(Color); set => Color = Palette.ColorAt(value); }
        public Pattern Pattern { get; set; } = Pattern.Solid;
        public Color PatternColor { get; set; }
        public int PatternColorIndex { get => Palette.IndexOf(PatternColor); set => PatternColor = Palette.ColorAt(value); }
        public bool ColorDefined => !Color.IsEmpty;
        public bool PatternDefined => true;
        public bool PatternColorDefined => !PatternColor.IsEmpty;
    }

    /// <summary>Hyperlinks kept as NPOI hyperlinks of the cells.</summary>
    internal sealed class Hyperlinks : IHyperlinks
    {
        readonly Worksheet ws;
        readonly Range within;
        public Hyperlinks(Worksheet ws, Range within = null) { this.ws = ws; this.within = within; }

        List<ICell> Cells
        {
            get
            {
                var list = new List<ICell>();
                foreach (IRow row in ws.Sheet)
                    foreach (var cell in row.Cells)
                        if (cell.Hyperlink != null && (within == null || within.AreaList.Any(a => a.Contains(cell.RowIndex, cell.ColumnIndex)))) list.Add(cell);
                return list;
            }
        }

        public int Count => Cells.Count;
        public IHyperlink this[int index] => new Hyperlink(ws, Cells[index]);

        public IHyperlink Add(IRange anchor, string address, string subAddress, string screenTip, string textToDisplay)
        {
            var range = (Range)anchor;
            var cell = CellAccess.GetOrCreate(range.Ws, range.Row, range.Column);
            var helper = ws.Owner.Book.GetCreationHelper();
            string target = address ?? "";
            HyperlinkType type = target.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase) ? HyperlinkType.Email
                : target.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? HyperlinkType.File
                : target.Length == 0 ? HyperlinkType.Document : HyperlinkType.Url;
            var link = helper.CreateHyperlink(type);
            link.Address = target.Length == 0 ? subAddress ?? "" : target;
            if (!string.IsNullOrEmpty(textToDisplay)) { link.Label = textToDisplay; if (cell.CellType == CellType.Blank) cell.SetCellValue(textToDisplay); }
            cell.Hyperlink = link;
            var h = new Hyperlink(ws, cell) { ScreenTip = screenTip };
            ws.Owner.Changed();
            return h;
        }

        public IEnumerator GetEnumerator() => Cells.Select(c => (IHyperlink)new Hyperlink(ws, c)).ToList().GetEnumerator();
    }

    internal sealed class Hyperlink : IHyperlink
    {
        readonly Worksheet ws;
        readonly ICell cell;
        public Hyperlink(Worksheet ws, ICell cell) { this.ws = ws; this.cell = cell; }

        public string Address
        {
            get { var a = cell.Hyperlink?.Address ?? ""; int i = a.IndexOf('?'); return cell.Hyperlink?.Type == HyperlinkType.Email && i >= 0 ? a.Substring(0, i) : a; }
            set { if (cell.Hyperlink != null) cell.Hyperlink.Address = value; }
        }

        /// <summary>
        /// SubAddress and ScreenTip live only on this wrapper object and are not stored with the
        /// cell's link, so a Hyperlink fetched again through Hyperlinks gives "" and null.
        /// SpreadsheetGear keeps both on the hyperlink itself. Add writes the sub-address into the
        /// link's address only when no address is given.
        /// </summary>
        public string SubAddress { get; set; } = "";
        public string ScreenTip { get; set; }
        public string TextToDisplay { get => cell.Hyperlink?.Label; set { if (cell.Hyperlink != null) cell.Hyperlink.Label = value; } }

        /// <summary>For mail links the subject travels in the address ("mailto:x?subject=...").</summary>
        public string EmailSubject
        {
            get
            {
                var a = cell.Hyperlink?.Address ?? "";
                int i = a.IndexOf("?subject=", StringComparison.OrdinalIgnoreCase);
                return i < 0 ? "" : Uri.UnescapeDataString(a.Substring(i + 9));
            }
            set
            {
                if (cell.Hyperlink == null || cell.Hyperlink.Type != HyperlinkType.Email) return;
                string a = Address;
                cell.Hyperlink.Address = string.IsNullOrEmpty(value) ? a : a + "?subject=" + Uri.EscapeDataString(value);
            }
        }

        public IRange Range => new Range(ws, new Area(cell.RowIndex, cell.ColumnIndex, cell.RowIndex, cell.ColumnIndex));
        public void Delete() => cell.RemoveHyperlink();
    }

    internal sealed class Outline : IOutline
    {
        readonly Worksheet ws;
        public Outline(Worksheet ws) { this.ws = ws; }
        public SummaryRow SummaryRow { get => ws.Sheet.RowSumsBelow ? SummaryRow.Below : SummaryRow.Above; set => ws.Sheet.RowSumsBelow = value == SummaryRow.Below; }
        public SummaryColumn SummaryColumn { get => ws.Sheet.RowSumsRight ? SummaryColumn.Right : SummaryColumn.Left; set => ws.Sheet.RowSumsRight = value == SummaryColumn.Right; }

        /// <summary>Hides the rows (and columns) grouped deeper than the given levels; 0 leaves that axis as it is.</summary>
        public void ShowLevels(int rowLevels, int columnLevels)
        {
            if (rowLevels > 0)
                foreach (IRow row in ws.Sheet) if (row.OutlineLevel > 0) row.ZeroHeight = row.OutlineLevel >= rowLevels;
            if (columnLevels > 0)
                for (int c = 0; c <= ws.LastUsedColumn(); c++)
                {
                    int level = ws.Sheet.GetColumnOutlineLevel(c);
                    if (level > 0) ws.Sheet.SetColumnHidden(c, level >= columnLevels);
                }
        }
    }
}
