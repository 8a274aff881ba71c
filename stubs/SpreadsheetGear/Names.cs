// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Defined names (kept as NPOI names) and resolving reference text to ranges.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IName
    {
        string Name { get; set; }
        string RefersTo { get; set; }
        string RefersToR1C1 { get; }
        IRange RefersToRange { get; }
        bool Visible { get; set; }
        string Comment { get; set; }
        IWorksheet Worksheet { get; }
        void Delete();
    }

    public interface INames : IEnumerable
    {
        int Count { get; }
        IName this[int index] { get; }
        IName this[string name] { get; }
        IName Add(string name, string refersTo);
        IName Add(string name, string refersTo, ReferenceStyle referenceStyle);
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed class Names : INames
    {
        readonly Workbook wb;
        readonly Worksheet scope;   // null: workbook names (all of them are listed)
        public Names(Workbook wb, Worksheet scope) { this.wb = wb; this.scope = scope; }

        List<NPOI.SS.UserModel.IName> List =>
            wb.Book.GetAllNames().Where(n => !n.IsDeleted && !n.NameName.StartsWith("_xlnm", StringComparison.OrdinalIgnoreCase) &&
                                              (scope == null || n.SheetIndex == scope.Index)).ToList();

        public int Count => List.Count;
        public IName this[int index] => new Name(wb, List[index]);

        public IName this[string name]
        {
            get
            {
                var list = List.Where(n => string.Equals(n.NameName, name, StringComparison.OrdinalIgnoreCase)).ToList();
                var found = scope != null ? list.FirstOrDefault() : (list.FirstOrDefault(n => n.SheetIndex < 0) ?? list.FirstOrDefault());
                return found == null ? null : new Name(wb, found);
            }
        }

        public IName Add(string name, string refersTo) => Add(name, refersTo, ReferenceStyle.A1);

        public IName Add(string name, string refersTo, ReferenceStyle referenceStyle)
        {
            int sheetIndex = scope?.Index ?? -1;
            var n = wb.Book.GetAllNames().FirstOrDefault(x => string.Equals(x.NameName, name, StringComparison.OrdinalIgnoreCase) && x.SheetIndex == sheetIndex);
            if (n == null)
            {
                n = wb.Book.CreateName();
                if (sheetIndex >= 0) n.SheetIndex = sheetIndex;
                n.NameName = name;
            }
            string formula = FormulaText.FromCulture((refersTo ?? "").TrimStart('='), wb.Set.Culture);
            if (referenceStyle == ReferenceStyle.R1C1) formula = FormulaText.FromR1C1(formula, 0, 0);
            // a name added with nothing to refer to holds the empty text until it is given a value
            DefiningMissingNames(wb, () => n.RefersToFormula = formula == "" ? "\"\"" : formula);
            wb.Changed();
            return new Name(wb, n);
        }

        /// <summary>Sets a formula (set); a name it names that is not defined yet is defined first, giving #NAME? until it is given a value.</summary>
        internal static void DefiningMissingNames(Workbook wb, Action set)
        {
            for (var defined = new HashSet<string>(StringComparer.OrdinalIgnoreCase); ;)
            {
                try { set(); return; }
                catch (NPOI.SS.Formula.FormulaParseException e) when (e.Message.Contains("named range '"))
                {
                    string missing = e.Message.Split('\'')[1];
                    if (!defined.Add(missing)) throw;
                    var m = wb.Book.CreateName();
                    m.NameName = missing;
                    m.RefersToFormula = "#NAME?";
                }
            }
        }

        public IEnumerator GetEnumerator() => List.Select(n => (IName)new Name(wb, n)).ToList().GetEnumerator();
    }

    internal sealed class Name : IName
    {
        readonly Workbook wb;
        internal readonly NPOI.SS.UserModel.IName Item;
        public Name(Workbook wb, NPOI.SS.UserModel.IName item) { this.wb = wb; Item = item; }

        string IName.Name { get => Item.NameName; set => Item.NameName = value; }
        /// <summary>
        /// A formula after "="; else a constant as typed: a number, or a text ("Description"). A name a formula names
        /// before it is defined refers to nothing (#NAME?) and reads as empty.
        /// </summary>
        public string RefersTo
        {
            get => Item.RefersToFormula == "#NAME?" ? "" : "=" + Item.RefersToFormula;
            set
            {
                string text = value ?? "";
                bool formula = text.StartsWith("=") || double.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out _);
                Item.RefersToFormula = formula ? text.TrimStart('=') : "\"" + text.Replace("\"", "\"\"") + "\"";
                wb.Changed();
            }
        }
        public string RefersToR1C1 => "=" + FormulaText.ToR1C1(Item.RefersToFormula ?? "", 0, 0);
        public IRange RefersToRange => RangeResolver.Resolve(wb, Worksheet as Worksheet ?? wb.ActiveWorksheet as Worksheet, Item.RefersToFormula ?? "", false);
        /// <summary>
        /// Visible is held only on this wrapper and never written to the NPOI name. The names
        /// collection builds a new wrapper on every lookup, so a value set here is lost at once and
        /// every name reads as visible. In SpreadsheetGear the hidden flag belongs to the defined
        /// name itself and is kept.
        /// </summary>
        public bool Visible { get; set; } = true;
        public string Comment { get => Item.Comment; set => Item.Comment = value; }
        public IWorksheet Worksheet => Item.SheetIndex >= 0 && Item.SheetIndex < wb.Book.NumberOfSheets ? wb.Worksheets[Item.SheetIndex] : null;
        public void Delete() { wb.Book.RemoveName(Item); wb.Changed(); }
        public override string ToString() => Item.NameName;
    }

    internal static class RangeResolver
    {
        public static bool IsName(Workbook wb, Worksheet ws, string text)
        {
            string rest;
            Ref.SplitSheet(text, out rest);
            return !Ref.SplitUnion(rest).All(p => Ref.TryParseArea(p, out _)) && FindName(wb, ws, text.Trim().TrimStart('=')) != null;
        }

        static NPOI.SS.UserModel.IName FindName(Workbook wb, Worksheet ws, string name)
        {
            var all = wb.Book.GetAllNames().Where(n => !n.IsDeleted && string.Equals(n.NameName, name, StringComparison.OrdinalIgnoreCase)).ToList();
            return all.FirstOrDefault(n => ws != null && n.SheetIndex == ws.Index) ?? all.FirstOrDefault(n => n.SheetIndex < 0) ?? all.FirstOrDefault();
        }

        /// <summary>Turns "A1", "Sheet!A1:B2", "A1,C3" or a defined name into a range (null when it names nothing).</summary>
        public static IRange Resolve(Workbook wb, Worksheet ws, string text, bool throwOnError, int depth = 0)
        {
            if (string.IsNullOrWhiteSpace(text) || depth > 10) return null;
            text = text.Trim().TrimStart('=');
            var areas = new List<Area>();
            Worksheet sheet = null;
            foreach (var part in Ref.SplitUnion(text))
            {
                string sheetName = Ref.SplitSheet(part, out string rest);
                var target = sheetName != null ? wb.FindSheet(sheetName) : ws;
                if (target == null) return null;
                if (Ref.TryParseArea(rest, out var area))
                {
                    if (sheet != null && sheet != target) return null;
                    sheet = target; areas.Add(area);
                    continue;
                }
                var name = FindName(wb, target, rest.Trim());
                if (name == null) return null;
                var inner = Resolve(wb, target, name.RefersToFormula, throwOnError, depth + 1) as Range;
                if (inner == null) return null;
                if (sheet != null && sheet != inner.Ws) return null;
                sheet = inner.Ws; areas.AddRange(inner.AreaList);
            }
            return sheet == null || areas.Count == 0 ? null : new Range(sheet, areas.ToArray());
        }
    }
}
