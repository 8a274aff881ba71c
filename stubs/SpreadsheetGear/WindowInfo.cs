// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Window settings of worksheets and workbooks: selection, active cell, scroll, split/frozen panes, zoom, display flags.
using System;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IPane
    {
        int ScrollRow { get; set; }
        int ScrollColumn { get; set; }
        void Activate();
    }

    public interface IPanes
    {
        int Count { get; }
        IPane this[int index] { get; }
    }

    public interface IWorksheetWindowInfo
    {
        IRange RangeSelection { get; set; }
        IRange ActiveCell { get; }
        void SetSelection(IRange selection, IRange activeCell, int activeCellIndex = 0);
        IPanes Panes { get; }
        IPane ActivePane { get; }
        int ScrollRow { get; set; }
        int ScrollColumn { get; set; }
        int SplitRows { get; set; }
        int SplitColumns { get; set; }
        bool FreezePanes { get; set; }
        int Zoom { get; set; }
        bool DisplayHeadings { get; set; }
        bool DisplayGridlines { get; set; }
        bool DisplayOutline { get; set; }
        bool DisplayZeros { get; set; }
        bool DisplayWorkbookTabs { get; set; }
        bool DisplayHorizontalScrollBar { get; set; }
        bool DisplayVerticalScrollBar { get; set; }
        double ColumnToPoints(double column);
        double RowToPoints(double row);
        double PointsToColumn(double points);
        double PointsToRow(double points);
    }

    public interface IWorkbookWindowInfo
    {
        bool DisplayWorkbookTabs { get; set; }
        bool DisplayHorizontalScrollBar { get; set; }
        bool DisplayVerticalScrollBar { get; set; }
        ISheet ActiveSheet { get; set; }
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed class Pane : IPane
    {
        readonly WorksheetWindowInfo info;
        readonly int index;
        public Pane(WorksheetWindowInfo info, int index) { this.info = info; this.index = index; }
        public int ScrollRow { get => info.PaneRows[index]; set => info.PaneRows[index] = Math.Max(0, value); }
        public int ScrollColumn { get => info.PaneColumns[index]; set => info.PaneColumns[index] = Math.Max(0, value); }
        public void Activate() => info.ActivePaneIndex = index;
    }

    internal sealed class WorksheetWindowInfo : IWorksheetWindowInfo, IPanes
    {
        readonly Worksheet ws;
        Range selection, activeCell;
        internal readonly int[] PaneRows = new int[4], PaneColumns = new int[4];
        internal int ActivePaneIndex;
        int splitRows, splitColumns;

        public WorksheetWindowInfo(Worksheet ws) { this.ws = ws; }

        /// <summary>The selected cells; setting a range selects it with its top-left cell active.</summary>
        public IRange RangeSelection
        {
            get => selection ?? (selection = new Range(ws, new Area(0, 0, 0, 0)));
            set { if (value is Range range) Select(range, range.Row, range.Column); }
        }
        public IRange ActiveCell => activeCell ?? (activeCell = new Range(ws, new Area(0, 0, 0, 0)));


        internal void Select(Range range, int row, int col)
        {
            selection = range;
            activeCell = new Range(ws, new Area(row, col, row, col));
            ws.Owner.RaiseSelectionChanged(ws);
        }

        /// <summary>
        /// The activeCellIndex argument is ignored in this stub, unlike SpreadsheetGear, where it
        /// picks which area of a multi-area selection holds the active cell; here the active cell
        /// comes only from activeCell, or from the top-left cell of the selection when activeCell
        /// is null.
        /// </summary>
        public void SetSelection(IRange selection, IRange activeCell, int activeCellIndex = 0)
        {
            var sel = (Range)selection;
            var act = (Range)(activeCell ?? selection);
            Select(sel, act.Row, act.Column);
        }

        public IPanes Panes => this;
        public IPane ActivePane => new Pane(this, Math.Min(ActivePaneIndex, ((IPanes)this).Count - 1));
        int IPanes.Count => (splitRows > 0 ? 2 : 1) * (splitColumns > 0 ? 2 : 1);
        IPane IPanes.this[int index] => new Pane(this, Math.Max(0, Math.Min(3, index)));

        /// <summary>The pane that scrolls both ways (bottom-right when split).</summary>
        internal int MainPane => (splitRows > 0 ? 2 : 0) + (splitColumns > 0 ? 1 : 0);

        public int ScrollRow { get => PaneRows[MainPane]; set { PaneRows[MainPane] = Math.Max(0, value); if (splitColumns > 0) PaneRows[MainPane - 1] = PaneRows[MainPane]; } }
        public int ScrollColumn { get => PaneColumns[MainPane]; set { PaneColumns[MainPane] = Math.Max(0, value); if (splitRows > 0) PaneColumns[MainPane - 2] = PaneColumns[MainPane]; } }

        public int SplitRows
        {
            get => splitRows;
            set { splitRows = Math.Max(0, value); if (splitRows > 0 && PaneRows[MainPane] < splitRows) PaneRows[MainPane] = splitRows; Freeze(); }
        }

        public int SplitColumns
        {
            get => splitColumns;
            set { splitColumns = Math.Max(0, value); if (splitColumns > 0 && PaneColumns[MainPane] < splitColumns) PaneColumns[MainPane] = splitColumns; Freeze(); }
        }

        bool freeze;
        public bool FreezePanes { get => freeze; set { freeze = value; Freeze(); } }

        void Freeze()
        {
            if (freeze && (splitRows > 0 || splitColumns > 0)) ws.Sheet.CreateFreezePane(splitColumns, splitRows);
            else if (!freeze) ws.Sheet.CreateFreezePane(0, 0);
        }

        int zoom = 100;
        public int Zoom { get => zoom; set { zoom = Math.Max(10, Math.Min(400, value)); ws.Owner.Version++; } }
        public bool DisplayHeadings { get; set; } = true;
        public bool DisplayGridlines { get => ws.Sheet.DisplayGridlines; set => ws.Sheet.DisplayGridlines = value; }
        public bool DisplayOutline { get; set; } = true;
        public bool DisplayZeros { get => ws.Sheet.DisplayZeros; set => ws.Sheet.DisplayZeros = value; }
        public bool DisplayWorkbookTabs { get => ws.Owner.WindowInfo.DisplayWorkbookTabs; set => ws.Owner.WindowInfo.DisplayWorkbookTabs = value; }
        public bool DisplayHorizontalScrollBar { get => ws.Owner.WindowInfo.DisplayHorizontalScrollBar; set => ws.Owner.WindowInfo.DisplayHorizontalScrollBar = value; }
        public bool DisplayVerticalScrollBar { get => ws.Owner.WindowInfo.DisplayVerticalScrollBar; set => ws.Owner.WindowInfo.DisplayVerticalScrollBar = value; }

        /// <summary>Points from the left edge of column 0 to the left edge of the (fractional) column.</summary>
        public double ColumnToPoints(double column)
        {
            double p = 0; int whole = (int)Math.Floor(column);
            for (int c = 0; c < whole && c <= Ref.MaxColumn; c++) p += ws.ColumnWidthInPoints(c);
            return p + (column - whole) * ws.ColumnWidthInPoints(Math.Min(whole, Ref.MaxColumn));
        }

        public double RowToPoints(double row)
        {
            double p = 0; int whole = (int)Math.Floor(row);
            for (int r = 0; r < whole && r <= Ref.MaxRow; r++) p += ws.RowHeightShown(r);
            return p + (row - whole) * ws.RowHeightShown(Math.Min(whole, Ref.MaxRow));
        }

        public double PointsToColumn(double points)
        {
            int c = 0;
            while (c < Ref.MaxColumn) { double w = ws.ColumnWidthInPoints(c); if (points < w) return c + (w > 0 ? points / w : 0); points -= w; c++; }
            return c;
        }

        public double PointsToRow(double points)
        {
            int r = 0;
            while (r < Ref.MaxRow) { double h = ws.RowHeightShown(r); if (points < h) return r + (h > 0 ? points / h : 0); points -= h; r++; }
            return r;
        }
    }

    internal sealed class WorkbookWindowInfo : IWorkbookWindowInfo
    {
        readonly Workbook wb;
        public WorkbookWindowInfo(Workbook wb) { this.wb = wb; }
        public bool DisplayWorkbookTabs { get; set; } = true;
        public bool DisplayHorizontalScrollBar { get; set; } = true;
        public bool DisplayVerticalScrollBar { get; set; } = true;
        public ISheet ActiveSheet
        {
            get => wb.ActiveSheet;
            set { if (value is Worksheet ws && ws.Owner == wb) wb.SetActive(ws); }
        }
    }
}
