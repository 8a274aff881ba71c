// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Charts of chart shapes: the series they show (values and names as reference text); the view draws them as lines.
using System.Collections;
using System.Collections.Generic;

namespace SpreadsheetGear.Charts
{
    public interface IChartFormat
    {
        Shapes.IFillFormat Fill { get; }
        Shapes.ILineFormat Line { get; }
    }

    /// <summary>
    /// This stub's ChartType has only three members, while the SpreadsheetGear enum also names
    /// other chart kinds, such as column and pie charts.
    /// </summary>
    public enum ChartType { Line, StockOpen, StockHiLoClose }
    public enum AxisGroup { Primary, Secondary }
    public enum AxisType { Category, Value }
    /// <summary>
    /// Only Right and Bottom exist in this stub; the library's LegendPosition also has other
    /// places, such as Top and Left.
    /// </summary>
    public enum LegendPosition { Right, Bottom }

    public interface ISeries
    {
        string Name { get; set; }
        string Values { get; set; }
        string XValues { get; set; }
        IChartFormat Format { get; }
        ChartType ChartType { get; set; }
        AxisGroup AxisGroup { get; set; }
        bool Smooth { get; set; }
        bool HasLeaderLines { get; set; }
    }

    /// <summary>The text of a chart or axis title.</summary>
    public interface IChartTitle
    {
        string Text { get; set; }
    }

    public interface ILegend
    {
        LegendPosition Position { get; set; }
        IFont Font { get; }
        IChartFormat Format { get; }
    }

    public interface IAxis
    {
        bool HasTitle { get; set; }
        IChartTitle AxisTitle { get; }
    }

    public interface ISeriesCollection : IEnumerable
    {
        int Count { get; }
        ISeries this[int index] { get; }
        ISeries Add();
    }

    public interface IChart
    {
        ISeriesCollection SeriesCollection { get; }
        bool HasTitle { get; set; }
        IChartTitle ChartTitle { get; }
        ILegend Legend { get; }
        IAxis Axes(AxisType type, AxisGroup group);
    }
}

namespace SpreadsheetGear.Internal
{
    using SpreadsheetGear.Charts;

    internal sealed class ChartFormat : IChartFormat
    {
        public Shapes.IFillFormat Fill { get; } = new FillFormat();
        public Shapes.ILineFormat Line { get; } = new LineFormat();
    }

    internal sealed class Series : ISeries
    {
        public string Name { get; set; } = "";
        public string Values { get; set; } = "";
        public string XValues { get; set; } = "";
        public IChartFormat Format { get; } = new ChartFormat();
        public ChartType ChartType { get; set; }
        public AxisGroup AxisGroup { get; set; }
        public bool Smooth { get; set; }
        public bool HasLeaderLines { get; set; }
    }

    internal sealed class ChartTitle : IChartTitle
    {
        public string Text { get; set; } = "";
    }

    internal sealed class Legend : ILegend
    {
        public LegendPosition Position { get; set; }
        public IFont Font { get; } = new ConditionFont { Name = "Calibri", Size = 10, Color = Colors.Black };
        public IChartFormat Format { get; } = new ChartFormat();
    }

    internal sealed class Axis : IAxis
    {
        public bool HasTitle { get; set; }
        public IChartTitle AxisTitle { get; } = new ChartTitle();
    }

    internal sealed class SeriesList : ISeriesCollection
    {
        internal readonly List<Series> Items = new List<Series>();
        public int Count => Items.Count;
        public ISeries this[int index] => Items[index];
        public ISeries Add() { var s = new Series(); Items.Add(s); return s; }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    internal sealed class Chart : IChart
    {
        readonly Dictionary<(AxisType, AxisGroup), Axis> axes = new Dictionary<(AxisType, AxisGroup), Axis>();
        public ISeriesCollection SeriesCollection { get; } = new SeriesList();
        public bool HasTitle { get; set; }
        public IChartTitle ChartTitle { get; } = new ChartTitle();
        public ILegend Legend { get; } = new Legend();

        /// <summary>One axis per kind and group, kept with the chart.</summary>
        public IAxis Axes(AxisType type, AxisGroup group)
        {
            if (!axes.TryGetValue((type, group), out var axis)) axes[(type, group)] = axis = new Axis();
            return axis;
        }
    }
}
