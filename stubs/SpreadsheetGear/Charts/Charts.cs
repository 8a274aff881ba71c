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

    public interface ISeries
    {
        string Name { get; set; }
        string Values { get; set; }
        string XValues { get; set; }
        IChartFormat Format { get; }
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
        public ISeriesCollection SeriesCollection { get; } = new SeriesList();
    }
}
