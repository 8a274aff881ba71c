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
        /// <summary>The formula of the cell ("=..."), or its constant as text.</summary>
        string Formula { get; }
        /// <summary>Appends the value as text (numbers as the culture writes them) to the builder.</summary>
        void GetText(System.Text.StringBuilder text);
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
        /// <summary>False for NaN and infinities, which no cell can hold.</summary>
        bool IsValidNumber(double number);
    }
}

namespace SpreadsheetGear.Internal
{
    using SpreadsheetGear.Advanced.Cells;

    internal sealed class CellValue : IValue
    {
        readonly object value;
        readonly string formula;
        public CellValue(object value, string formula) { this.value = value; this.formula = formula; }
        public string Formula => formula;
        public void GetText(System.Text.StringBuilder text) => text.Append(value is SpreadsheetGear.ValueError e ? CellAccess.ErrorText(e) : value is bool b ? (b ? "TRUE" : "FALSE") : ToString());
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
                var cell = CellAccess.GetCell(this, row, column);
                var v = CellAccess.GetValue(Owner, cell);
                // an empty text set through SetText is a value (an empty cell is none)
                if (v == null && cell != null && cell.CellType == NPOI.SS.UserModel.CellType.String) v = "";
                return v == null ? null : new CellValue(v, CellAccess.GetFormula(cell, Owner));
            }
        }

        void IValues.SetNumber(int row, int column, double number) => CellAccess.SetValue(this, row, column, number);

        void IValues.SetText(int row, int column, string text)
        {
            if (text == null) { CellAccess.SetValue(this, row, column, null); return; }
            CellAccess.GetOrCreate(this, row, column).SetCellValue(text);
            Owner.Changed();
        }

        void IValues.SetLogical(int row, int column, bool logical) => CellAccess.SetValue(this, row, column, logical);
        void IValues.SetError(int row, int column, SpreadsheetGear.ValueError error) => CellAccess.SetValue(this, row, column, error);

        void IValues.SetFormula(int row, int column, string formula)
        {
            if (string.IsNullOrEmpty(formula)) { CellAccess.SetValue(this, row, column, null); return; }
            CellAccess.SetFormula(Owner, CellAccess.GetOrCreate(this, row, column), formula.StartsWith("=") ? formula.Substring(1) : formula);
            Owner.Changed();
        }

        void IValues.Clear(int row, int column) => CellAccess.SetValue(this, row, column, null);
        bool IValues.IsValidNumber(double number) => !double.IsNaN(number) && !double.IsInfinity(number);
    }
}
