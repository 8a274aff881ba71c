// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// User functions added to a workbook set; NPOI's formula evaluator calls them as user-defined functions.
using System;
using System.Collections.Generic;
using NPOI.SS.Formula;
using NPOI.SS.Formula.Eval;
using NPOI.SS.Formula.Functions;
using NPOI.SS.Formula.UDF;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.CustomFunctions
{
    public enum Volatility { Invariant, Automatic, Volatile }
    public enum ValueType { Variant, Number, Text, Logical, Error, Empty }

    /// <summary>A function that formulas of the workbook set can call by name.</summary>
    public abstract class Function
    {
        protected Function(string name, Volatility volatility, ValueType returnType)
        {
            Name = name; Volatility = volatility; ReturnType = returnType;
        }

        public string Name { get; }
        public Volatility Volatility { get; }
        public ValueType ReturnType { get; }
        public abstract void Evaluate(IArguments arguments, IValue result);
        public override string ToString() => Name;
    }

    /// <summary>
    /// This stub's IArguments has no members for reading an array or range argument cell by cell,
    /// unlike the library's, which has GetArrayDimensions and GetArrayValue.
    /// </summary>
    public interface IArguments
    {
        int Count { get; }
        IWorkbook CurrentWorkbook { get; }
        IWorksheet CurrentWorksheet { get; }
        int CurrentRow { get; }
        int CurrentColumn { get; }
        ValueType GetValueType(int index);
        string GetText(int index);
        double GetNumber(int index);
        bool GetLogical(int index);
        object GetValue(int index);
    }

    public interface IValue
    {
        double Number { get; set; }
        string Text { get; set; }
        bool Logical { get; set; }
        ValueError Error { get; set; }
        void SetEmpty();
    }
}

namespace SpreadsheetGear.Internal
{
    using SpreadsheetGear.CustomFunctions;

    /// <summary>Finds the functions added to a workbook set for NPOI's formula parser and evaluator.</summary>
    internal sealed class SetFunctions : UDFFinder
    {
        readonly Dictionary<string, FunctionAdapter> functions = new Dictionary<string, FunctionAdapter>(StringComparer.OrdinalIgnoreCase);
        readonly WorkbookSet set;
        public SetFunctions(WorkbookSet set) { this.set = set; }

        public void Add(Function function) => functions[function.Name] = new FunctionAdapter(set, function);

        public override FreeRefFunction FindFunction(string name) =>
            name != null && functions.TryGetValue(name, out var f) ? f : null;
    }

    internal sealed class FunctionAdapter : FreeRefFunction
    {
        readonly WorkbookSet set;
        readonly Function function;
        public FunctionAdapter(WorkbookSet set, Function function) { this.set = set; this.function = function; }

        public ValueEval Evaluate(ValueEval[] args, OperationEvaluationContext ec)
        {
            var arguments = new Arguments(set, args, ec);
            var result = new ResultValue();
            try { function.Evaluate(arguments, result); }
            catch (Exception) { return ErrorEval.VALUE_INVALID; }
            return result.ToEval();
        }
    }

    internal sealed class Arguments : IArguments
    {
        readonly WorkbookSet set;
        readonly ValueEval[] args;
        readonly OperationEvaluationContext ec;
        public Arguments(WorkbookSet set, ValueEval[] args, OperationEvaluationContext ec) { this.set = set; this.args = args; this.ec = ec; }

        public int Count => args.Length;
        public int CurrentRow => ec.RowIndex;
        public int CurrentColumn => ec.ColumnIndex;

        public IWorkbook CurrentWorkbook => CurrentSheet?.Owner;
        public IWorksheet CurrentWorksheet => CurrentSheet;

        Worksheet CurrentSheet
        {
            get
            {
                foreach (var wb in set.List)
                    foreach (var ws in wb.SheetList)
                        if (ReferenceEquals(ec.GetWorkbook(), null) || ec.GetWorkbook().GetSheetName(ec.SheetIndex) == ws.Name) return ws;
                return null;
            }
        }

        public object GetValue(int index)
        {
            if (index < 0 || index >= args.Length) return null;
            ValueEval v;
            try { v = OperandResolver.GetSingleValue(args[index], ec.RowIndex, ec.ColumnIndex); }
            catch (EvaluationException e) { v = e.GetErrorEval(); }
            switch (v)
            {
                case NumberEval n: return n.NumberValue;
                case StringEval s: return s.StringValue;
                case BoolEval b: return b.BooleanValue;
                case ErrorEval err: return Enum.IsDefined(typeof(SpreadsheetGear.ValueError), err.ErrorCode) ? (SpreadsheetGear.ValueError)err.ErrorCode : SpreadsheetGear.ValueError.Value;
                default: return null;
            }
        }

        public SpreadsheetGear.CustomFunctions.ValueType GetValueType(int index)
        {
            var v = GetValue(index);
            return v is double ? SpreadsheetGear.CustomFunctions.ValueType.Number : v is string ? SpreadsheetGear.CustomFunctions.ValueType.Text
                : v is bool ? SpreadsheetGear.CustomFunctions.ValueType.Logical : v == null ? SpreadsheetGear.CustomFunctions.ValueType.Empty : SpreadsheetGear.CustomFunctions.ValueType.Error;
        }

        public string GetText(int index)
        {
            var v = GetValue(index);
            return v is double d ? d.ToString(set.Culture) : v is bool b ? (b ? "TRUE" : "FALSE") : v is SpreadsheetGear.ValueError e ? CellAccess.ErrorText(e) : (v as string ?? "");
        }

        public double GetNumber(int index)
        {
            var v = GetValue(index);
            if (v is double d) return d;
            if (v is bool b) return b ? 1 : 0;
            return v is string s && double.TryParse(s, System.Globalization.NumberStyles.Float, set.Culture, out double n) ? n : 0;
        }

        public bool GetLogical(int index)
        {
            var v = GetValue(index);
            return v is bool b ? b : v is double d ? d != 0 : v is string s && string.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase);
        }
    }

    internal sealed class ResultValue : SpreadsheetGear.CustomFunctions.IValue
    {
        object value;
        public double Number { get => value is double d ? d : 0; set => this.value = value; }
        public string Text { get => value as string ?? ""; set => this.value = value ?? ""; }
        public bool Logical { get => value is bool b && b; set => this.value = value; }
        public SpreadsheetGear.ValueError Error { get => value is SpreadsheetGear.ValueError e ? e : SpreadsheetGear.ValueError.Value; set => this.value = value; }
        public void SetEmpty() => value = null;

        public ValueEval ToEval()
        {
            switch (value)
            {
                case double d: return double.IsNaN(d) || double.IsInfinity(d) ? ErrorEval.NUM_ERROR : (ValueEval)new NumberEval(d);
                case string s: return new StringEval(s);
                case bool b: return BoolEval.ValueOf(b);
                case SpreadsheetGear.ValueError e: return ErrorEval.ValueOf((int)e);
                default: return BlankEval.instance;
            }
        }
    }
}
