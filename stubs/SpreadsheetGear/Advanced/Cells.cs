// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Fast cell access by row and column: a worksheet is also an IValues.
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Advanced.Cells
{
    public enum ValueType { Empty, Number, Text, Logical, Error }

    /// <summary>The value of one cell as it is now.</summary>
    public interface IValue
    {
        ValueType Type { get; }
        double Number { get; }
        string Text { get; }
        bool Logical { get; }
        ValueError Error { get; }
    }

    /// <summary>The cells of a worksheet by row and column; an empty cell gives Nothing.</summary>
    public interface IValues
    {
        IValue this[int row, int column] { get; }
        void SetNumber(int row, int column, double number);
        void SetText(int row, int column, string text);
        void SetLogical(int row, int column, bool logical);
        void SetError(int row, int column, ValueError error);
        void SetFormula(int row, int column, string formula);
        void Clear(int row, int column);
    }
}

namespace SpreadsheetGear.Internal
{
    using SpreadsheetGear.Advanced.Cells;

    internal sealed class CellValue : IValue
    {
        readonly object value;
        public CellValue(object value) { this.value = value; }
        public ValueType Type => value is double ? ValueType.Number : value is string ? ValueType.Text : value is bool ? ValueType.Logical : ValueType.Error;
        public double Number => value is double d ? d : 0;
        public string Text => value as string ?? "";
        public bool Logical => value is bool b && b;
        public ValueError Error => value is SpreadsheetGear.ValueError e ? e : SpreadsheetGear.ValueError.Value;
        public override string ToString() => System.Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture);
    }

    internal sealed partial class Worksheet : IValues
    {
        IValue IValues.this[int row, int column]
        {
            get
            {
                var v = CellAccess.GetValue(this, row, column);
                return v == null ? null : new CellValue(v);
            }
        }

        void IValues.SetNumber(int row, int column, double number) => CellAccess.SetValue(this, row, column, number);

        void IValues.SetText(int row, int column, string text)
        {
            if (string.IsNullOrEmpty(text)) { CellAccess.SetValue(this, row, column, null); return; }
            CellAccess.GetOrCreate(this, row, column).SetCellValue(text);
            Owner.Changed();
        }

        void IValues.SetLogical(int row, int column, bool logical) => CellAccess.SetValue(this, row, column, logical);
        void IValues.SetError(int row, int column, SpreadsheetGear.ValueError error) => CellAccess.SetValue(this, row, column, error);

        void IValues.SetFormula(int row, int column, string formula)
        {
            if (string.IsNullOrEmpty(formula)) { CellAccess.SetValue(this, row, column, null); return; }
            CellAccess.SetFormula(CellAccess.GetOrCreate(this, row, column), formula.StartsWith("=") ? formula.Substring(1) : formula);
            Owner.Changed();
        }

        void IValues.Clear(int row, int column) => CellAccess.SetValue(this, row, column, null);
    }
}
