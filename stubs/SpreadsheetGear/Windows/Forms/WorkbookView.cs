// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// The WorkbookView control: a plain WinForms control showing the active worksheet of a workbook as a grid.
// This part: the workbook shown, selection, locks, commands, events and geometry (rows/columns to pixels).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SpreadsheetGear.Commands;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Windows.Forms
{
    public partial class WorkbookView : Control
    {
        IWorkbook workbook;
        IWorkbookSet workbookSet;
        CommandManager commandManager, ownCommandManager;
        readonly VScrollBar vScroll = new VScrollBar();
        readonly HScrollBar hScroll = new HScrollBar();
        readonly Timer refresh = new Timer { Interval = 200 };
        int shownVersion = -1;
        int updateDepth;

        public WorkbookView() : this(null) { }

        public WorkbookView(IWorkbook workbook)
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = System.Drawing.Color.White;
            vScroll.Dock = DockStyle.Right;
            hScroll.Dock = DockStyle.Bottom;
            vScroll.Scroll += (s, e) => ScrollTo(vScroll.Value, null);
            hScroll.Scroll += (s, e) => ScrollTo(null, hScroll.Value);
            Controls.Add(vScroll);
            Controls.Add(hScroll);
            refresh.Tick += (s, e) => RefreshIfChanged();
            refresh.Start();
            CreateEditor();
            ActiveWorkbook = workbook ?? Factory.GetWorkbook();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { refresh.Stop(); refresh.Dispose(); if (workbook is Internal.Workbook wb) wb.SelectionChanged -= WorkbookSelectionChanged; }
            base.Dispose(disposing);
        }

        // ---- what is shown ----

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IWorkbook ActiveWorkbook
        {
            get
            {
                // Once the shown workbook is closed, the view shows the active workbook of its set
                // (a workbook opened in the set afterwards).
                if (workbookSet is WorkbookSet set && (workbook == null || (workbook is Internal.Workbook shown && !set.List.Contains(shown))))
                {
                    var active = set.ActiveWorkbook;
                    if (active != workbook) Show(active);
                }
                return workbook;
            }
            set
            {
                Show(value);
                if (value != null) workbookSet = value.WorkbookSet;
            }
        }

        void Show(IWorkbook value)
        {
            if (workbook is Internal.Workbook old) old.SelectionChanged -= WorkbookSelectionChanged;
            workbook = value;
            if (workbook is Internal.Workbook wb) wb.SelectionChanged += WorkbookSelectionChanged;
            commandManager = null;
            ownCommandManager = null;
            shapeSelection = null;
            UpdateScrollBars();
            Invalidate();
        }

        /// <summary>The set of the shown workbook; setting a set shows its active workbook. The set stays the view's set while it has no workbook.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IWorkbookSet ActiveWorkbookSet
        {
            get => workbookSet ?? workbook?.WorkbookSet;
            set
            {
                workbookSet = value;
                Show(value?.ActiveWorkbook);
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IWorksheet ActiveWorksheet
        {
            get => ActiveWorkbook?.ActiveWorksheet;
            set => ActiveSheet = value;
        }

        /// <summary>The shown sheet; setting one shows it (and its workbook, when it belongs to another).</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ISheet ActiveSheet
        {
            get => ActiveWorkbook?.ActiveSheet;
            set
            {
                if (value == null || value == ActiveSheet) return;
                EndEditIfEditing();
                if (value.Workbook != ActiveWorkbook) ActiveWorkbook = value.Workbook;
                value.Select();
                shapeSelection = null;
                UpdateScrollBars();
                Invalidate();
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IWorksheetWindowInfo ActiveWorksheetWindowInfo => ActiveWorksheet?.WindowInfo;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IWorkbookWindowInfo ActiveWorkbookWindowInfo => ActiveWorkbook?.WindowInfo;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IRange RangeSelection
        {
            get => ActiveWorksheetWindowInfo?.RangeSelection;
            // Set by code: not the user's selection, so RangeSelectionChanging is not raised.
            set
            {
                var info = ActiveWorksheetWindowInfo;
                if (value == null || info == null) return;
                info.SetSelection(value, value[0, 0], 0);
                EnsureVisible(value.Row, value.Column);
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IRange ActiveCell => ActiveWorksheetWindowInfo?.ActiveCell;

        /// <summary>Runs the view's edits, pastes and deletes; a new one per workbook set unless one is given.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CommandManager ActiveCommandManager
        {
            get => commandManager ?? (ActiveWorkbookSet as Internal.WorkbookSet)?.CommandManager ?? ownCommandManager ?? (ownCommandManager = ActiveWorkbookSet == null ? null : new CommandManager(ActiveWorkbookSet, false));
            set => commandManager = value;
        }

        /// <summary>A reference such as "A1:K40" (or several, one per sheet) to which the view limits what it shows.</summary>
        [DefaultValue("")]
        public string DisplayReference { get => displayReference; set { displayReference = value ?? ""; UpdateScrollBars(); Invalidate(); } }
        string displayReference = "";

        /// <summary>The designer's saved state: the base64 text of an .xlsx file holding the workbook to show
        /// ("" = a new empty workbook). Reading it gives the shown workbook in the same form.</summary>
        [Browsable(false)]
        public string WorkbookSetState
        {
            get => ActiveWorkbook == null ? "" : Convert.ToBase64String(ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook));
            set
            {
                var set = Factory.GetWorkbookSet();
                ActiveWorkbook = string.IsNullOrWhiteSpace(value) ? set.Workbooks.Add() : set.Workbooks.OpenFromMemory(Convert.FromBase64String(value));
            }
        }

        [DefaultValue(true)] public bool BackgroundCalculation { get; set; } = true;
        /// <summary>Draws the selection as an outline only.</summary>
        [DefaultValue(false)] public bool HollowSelection { get; set; }

        /// <summary>The index of the sheet whose tab is active.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int ActiveTabIndex
        {
            get => ActiveSheet?.Index ?? -1;
            set { if (ActiveWorkbook != null && value >= 0 && value < ActiveWorkbook.Sheets.Count) ActivateTab(ActiveWorkbook.Sheets[value]); }
        }
        [DefaultValue(true)] public bool AllowEditCommands { get; set; } = true;
        [DefaultValue(true)] public bool AllowWorkbookExplorer { get; set; } = true;
        [DefaultValue(true)] public bool AllowWorkbookDesigner { get; set; } = true;
        [DefaultValue(true)] public bool AllowShapeExplorer { get; set; } = true;
        [DefaultValue(true)] public bool AllowRangeExplorer { get; set; } = true;
        [DefaultValue(true)] public bool AllowChartExplorer { get; set; } = true;

        /// <summary>The color of the area beyond the last row/column of the display reference.</summary>
        public System.Drawing.Color ExtraColor { get; set; } = System.Drawing.Color.White;

        FormulaBar formulaBar;
        [DefaultValue(null)]
        public FormulaBar FormulaBar
        {
            get => formulaBar;
            set { formulaBar?.Attach(null); formulaBar = value; formulaBar?.Attach(this); }
        }

        // ---- locks and updates ----

        public void GetLock() => ActiveWorkbookSet?.GetLock();
        public void ReleaseLock() => ActiveWorkbookSet?.ReleaseLock();
        public void BeginUpdate() => updateDepth++;
        public void EndUpdate() { if (updateDepth > 0) updateDepth--; if (updateDepth == 0) { UpdateScrollBars(); Invalidate(); } }

        void RefreshIfChanged()
        {
            var wb = ActiveWorkbook as Internal.Workbook;
            if (wb == null || updateDepth > 0 || wb.Set.UpdateDepth > 0) return;
            int version = wb.Version + (ActiveWorksheet?.Index ?? 0) * 7919;
            if (version == shownVersion) return;
            shownVersion = version;
            UpdateScrollBars();
            formulaBar?.ShowCell();
            Invalidate();
        }

        // ---- events ----

        public event RangeSelectionChangedEventHandler RangeSelectionChanged;
        public event RangeSelectionChangingEventHandler RangeSelectionChanging;
        public event RangeChangedEventHandler RangeChanged;
        public event CellBeginEditEventHandler CellBeginEdit;
        public event CellCancelEditEventHandler CellCancelEdit;
        public event CellEndEditEventHandler CellEndEdit;
        public event ShowErrorEventHandler ShowError;
        public event ShapeActionEventHandler ShapeAction;
        public event ShapeSelectionChangedEventHandler ShapeSelectionChanged;
        public event ActiveTabChangedEventHandler ActiveTabChanged;
        public event ScrollPositionChangedEventHandler ScrollPositionChanged;

        protected virtual void OnRangeSelectionChanged(RangeSelectionChangedEventArgs e) => RangeSelectionChanged?.Invoke(this, e);
        protected virtual void OnRangeSelectionChanging(RangeSelectionChangingEventArgs e) => RangeSelectionChanging?.Invoke(this, e);
        protected virtual void OnRangeChanged(RangeChangedEventArgs e) => RangeChanged?.Invoke(this, e);
        protected virtual void OnCellBeginEdit(CellBeginEditEventArgs e) => CellBeginEdit?.Invoke(this, e);
        protected virtual void OnCellCancelEdit(CellCancelEditEventArgs e) => CellCancelEdit?.Invoke(this, e);
        protected virtual void OnCellEndEdit(CellEndEditEventArgs e) => CellEndEdit?.Invoke(this, e);
        protected virtual void OnShapeAction(ShapeActionEventArgs e) => ShapeAction?.Invoke(this, e);
        protected virtual void OnShapeSelectionChanged(ShapeSelectionChangedEventArgs e) => ShapeSelectionChanged?.Invoke(this, e);
        protected virtual void OnActiveTabChanged(ActiveTabChangedEventArgs e) => ActiveTabChanged?.Invoke(this, e);
        protected virtual void OnScrollPositionChanged(ScrollPositionChangedEventArgs e) => ScrollPositionChanged?.Invoke(this, e);

        /// <summary>Raises ShowError; when no handler takes it, the message is shown in a box.</summary>
        protected virtual void OnShowError(ShowErrorEventArgs e)
        {
            ShowError?.Invoke(this, e);
            if (!e.Handled) MessageBox.Show(this, e.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        bool raisingSelection;

        /// <summary>Any change of the shown sheet's selection (by the view or by code) raises RangeSelectionChanged once;
        /// a handler that selects again does not raise it a second time.</summary>
        void WorkbookSelectionChanged(object sender, EventArgs e)
        {
            if (sender != ActiveWorksheet) return;
            formulaBar?.ShowCell();
            Invalidate();
            if (raisingSelection) return;
            raisingSelection = true;
            try { OnRangeSelectionChanged(new RangeSelectionChangedEventArgs(RangeSelection)); }
            finally { raisingSelection = false; }
        }

        // ---- selection ----

        /// <summary>Selects a range with an active cell, as a person does: RangeSelectionChanging may refuse it.</summary>
        internal bool SetSelection(IRange selection, IRange activeCell)
        {
            var info = ActiveWorksheetWindowInfo;
            if (info == null) return false;
            var changing = new RangeSelectionChangingEventArgs(selection, activeCell);
            OnRangeSelectionChanging(changing);
            if (changing.Cancel) return false;
            info.SetSelection(selection, activeCell, 0);
            EnsureVisible(activeCell.Row, activeCell.Column);
            return true;
        }

        Shapes.IShapeRange shapeSelection;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Shapes.IShapeRange ShapeSelection => shapeSelection;

        internal void SelectShape(Shapes.IShape shape)
        {
            var next = shape == null ? null : new ShapeRange(shape);
            if (shapeSelection == null && next == null) return;
            shapeSelection = next;
            Invalidate();
            OnShapeSelectionChanged(new ShapeSelectionChangedEventArgs(next));
        }

        // ---- commands of the view ----

        public void Copy() { if (RangeSelection != null) ActiveCommandManager?.Execute(ActiveCommandManager.CreateCommandCopy(RangeSelection)); }
        public void Cut() { if (RangeSelection != null) ActiveCommandManager?.Execute(new CommandRange.Cut(RangeSelection)); }

        public void Paste()
        {
            if (RangeSelection == null || ActiveCommandManager == null) return;
            if (ActiveCommandManager.Execute(ActiveCommandManager.CreateCommandPaste(RangeSelection)))
                OnRangeChanged(new RangeChangedEventArgs(RangeSelection));
        }

        public void PasteSpecial(PasteType pasteType, PasteOperation pasteOperation = PasteOperation.None, bool skipBlanks = false, bool transpose = false)
        {
            if (RangeSelection == null || ActiveCommandManager == null) return;
            if (ActiveCommandManager.Execute(ActiveCommandManager.CreateCommandPasteSpecial(RangeSelection, pasteType, pasteOperation, skipBlanks, transpose)))
                OnRangeChanged(new RangeChangedEventArgs(RangeSelection));
        }

        /// <summary>Prints the active sheet after the print dialog.</summary>
        public void Print() => Print(Printing.PrintWhat.ActiveSheet, true);

        public void Print(bool showDialog) => Print(Printing.PrintWhat.ActiveSheet, showDialog);

        public void Print(Printing.PrintWhat printWhat, bool showDialog = true)
        {
            using (var doc = new Drawing.Printing.WorkbookPrintDocument(ActiveSheet, printWhat))
            {
                if (showDialog)
                    using (var dialog = new PrintDialog { Document = doc, UseEXDialog = true })
                        if (dialog.ShowDialog(this) != DialogResult.OK) return;
                doc.Print();
            }
        }

        public void PrintPreview(Printing.PrintWhat printWhat = Printing.PrintWhat.ActiveSheet)
        {
            using (var doc = new Drawing.Printing.WorkbookPrintDocument(ActiveSheet, printWhat))
            using (var dialog = new PrintPreviewDialog { Document = doc })
                dialog.ShowDialog(this);
        }

        // ---- geometry: rows and columns on screen ----

        const int RowHeaderWidth = 40, ColumnHeaderHeight = 20, TabHeight = 20;

        internal float Scale => (ActiveWorksheetWindowInfo?.Zoom ?? 100) / 100f * 4f / 3f;   // pixels per point
        int HeaderWidth => ActiveWorksheetWindowInfo?.DisplayHeadings == false ? 0 : RowHeaderWidth;
        int HeaderHeight => ActiveWorksheetWindowInfo?.DisplayHeadings == false ? 0 : ColumnHeaderHeight;
        bool ShowTabs => ActiveWorkbookWindowInfo?.DisplayWorkbookTabs ?? true;

        /// <summary>The part of the control that shows cells.</summary>
        internal Rectangle GridBounds
        {
            get
            {
                int right = ClientSize.Width - (vScroll.Visible ? vScroll.Width : 0);
                int bottom = ClientSize.Height - (hScroll.Visible || ShowTabs ? Math.Max(hScroll.Height, TabHeight) : 0);
                return Rectangle.FromLTRB(HeaderWidth, HeaderHeight, Math.Max(HeaderWidth, right), Math.Max(HeaderHeight, bottom));
            }
        }

        /// <summary>The last row and column the view shows (the display reference, else the whole sheet).</summary>
        internal Area Shown
        {
            get
            {
                if (displayReference.Length > 0 && ActiveWorksheet is Internal.Worksheet ws)
                {
                    foreach (var part in Ref.SplitUnion(displayReference))
                    {
                        string sheet = Ref.SplitSheet(part, out string rest);
                        if (sheet != null && !string.Equals(sheet, ws.Name, StringComparison.OrdinalIgnoreCase)) continue;
                        if (Ref.TryParseArea(rest, out var a)) return new Area(0, 0, a.Row2, a.Col2);
                    }
                }
                return new Area(0, 0, Ref.MaxRow, Ref.MaxColumn);
            }
        }

        internal double RowPixels(int row) => ActiveWorksheet is Internal.Worksheet ws && row <= Shown.Row2 ? ws.RowHeightShown(row) * Scale : 0;
        internal double ColumnPixels(int col) => ActiveWorksheet is Internal.Worksheet ws && col <= Shown.Col2 ? ws.ColumnWidthInPoints(col) * Scale : 0;

        int FrozenRows => ActiveWorksheetWindowInfo?.SplitRows ?? 0;
        int FrozenColumns => ActiveWorksheetWindowInfo?.SplitColumns ?? 0;
        internal int TopRow => Math.Max(FrozenRows, ActiveWorksheetWindowInfo?.ScrollRow ?? 0);
        internal int LeftColumn => Math.Max(FrozenColumns, ActiveWorksheetWindowInfo?.ScrollColumn ?? 0);

        /// <summary>The rows on screen: the frozen ones, then those from the scroll position.</summary>
        internal List<Line> VisibleRows()
        {
            var g = GridBounds;
            var list = GridPainter.Lines(0, FrozenRows - 1, RowPixels, g.Top, g.Bottom);
            float start = list.Count > 0 ? list[list.Count - 1].End : g.Top;
            list.AddRange(GridPainter.Lines(TopRow, Shown.Row2, RowPixels, start, g.Bottom));
            return list;
        }

        internal List<Line> VisibleColumns()
        {
            var g = GridBounds;
            var list = GridPainter.Lines(0, FrozenColumns - 1, ColumnPixels, g.Left, g.Right);
            float start = list.Count > 0 ? list[list.Count - 1].End : g.Left;
            list.AddRange(GridPainter.Lines(LeftColumn, Shown.Col2, ColumnPixels, start, g.Right));
            return list;
        }

        /// <summary>Pixel position of the top-left (or, with LowerRight, bottom-right) corner of a cell.
        /// Row or column -1 is the line of the headings (the start of the row headings or of the column headings).</summary>
        public void RangeToLocation(int row, int column, out int x, out int y, SpreadsheetGear.Controls.RangeLocationFlags flags = SpreadsheetGear.Controls.RangeLocationFlags.None)
        {
            bool lower = (flags & SpreadsheetGear.Controls.RangeLocationFlags.LowerRight) != 0;
            bool unscrolled = (flags & SpreadsheetGear.Controls.RangeLocationFlags.InvariantPosition) != 0;
            if (lower) { row++; column++; }
            var g = GridBounds;
            x = column < 0 ? g.Left - HeaderWidth : (int)Math.Round(Offset(column, FrozenColumns, unscrolled ? FrozenColumns : LeftColumn, ColumnPixels) + g.Left);
            y = row < 0 ? g.Top - HeaderHeight : (int)Math.Round(Offset(row, FrozenRows, unscrolled ? FrozenRows : TopRow, RowPixels) + g.Top);
        }

        public void RangeToLocation(IRange range, out int x, out int y, SpreadsheetGear.Controls.RangeLocationFlags flags = SpreadsheetGear.Controls.RangeLocationFlags.None)
        {
            bool lower = (flags & SpreadsheetGear.Controls.RangeLocationFlags.LowerRight) != 0;
            RangeToLocation(lower ? range.Row + range.RowCount - 1 : range.Row, lower ? range.Column + range.ColumnCount - 1 : range.Column, out x, out y, flags);
        }

        /// <summary>Pixels from the grid edge to the start of line index (frozen lines first, then from the scroll position).</summary>
        static double Offset(int index, int frozen, int first, Func<int, double> size)
        {
            double p = 0;
            for (int i = 0; i < Math.Min(index, frozen); i++) p += size(i);
            if (index < frozen) return p;
            if (index >= first) { for (int i = first; i < index; i++) p += size(i); }
            else { for (int i = index; i < first; i++) p -= size(i); }
            return p;
        }

        /// <summary>The cell under a point of the control (Nothing outside the cells).</summary>
        public IRange LocationToRange(Point location)
        {
            if (!(ActiveWorksheet is Internal.Worksheet ws)) return null;
            var (row, col) = CellAt(location.X, location.Y, true);
            if (row < 0 || col < 0) return null;
            return ws.Cells[row, col];
        }

        public IRange LocationToRange(int x, int y) => LocationToRange(new Point(x, y));

        /// <summary>Row and column under a point; -1 where the point is outside the cells (or on a header, when strict).</summary>
        internal (int Row, int Col) CellAt(int x, int y, bool strict)
        {
            var g = GridBounds;
            int row = -1, col = -1;
            var rows = VisibleRows(); var cols = VisibleColumns();
            foreach (var r in rows) if (y >= r.Pos && y < r.End) { row = r.Index; break; }
            foreach (var c in cols) if (x >= c.Pos && x < c.End) { col = c.Index; break; }
            if (!strict)
            {
                if (row < 0 && y >= g.Bottom && rows.Count > 0) row = rows[rows.Count - 1].Index;
                if (row < 0 && y < g.Top && rows.Count > 0) row = rows[0].Index;
                if (col < 0 && x >= g.Right && cols.Count > 0) col = cols[cols.Count - 1].Index;
                if (col < 0 && x < g.Left && cols.Count > 0) col = cols[0].Index;
            }
            return (row, col);
        }

        /// <summary>Scrolls so that the cell is on screen.</summary>
        internal void EnsureVisible(int row, int col)
        {
            var info = ActiveWorksheetWindowInfo;
            if (info == null) return;
            bool moved = false;
            if (row >= FrozenRows)
            {
                if (row < TopRow) { info.ScrollRow = row; moved = true; }
                else
                {
                    var rows = VisibleRows();
                    var g = GridBounds;
                    while (!rows.Any(r => r.Index == row && r.End <= g.Bottom) && TopRow < row)
                    {
                        info.ScrollRow = TopRow + 1; moved = true; rows = VisibleRows();
                    }
                }
            }
            if (col >= FrozenColumns)
            {
                if (col < LeftColumn) { info.ScrollColumn = col; moved = true; }
                else
                {
                    var cols = VisibleColumns();
                    var g = GridBounds;
                    while (!cols.Any(c => c.Index == col && c.End <= g.Right) && LeftColumn < col)
                    {
                        info.ScrollColumn = LeftColumn + 1; moved = true; cols = VisibleColumns();
                    }
                }
            }
            if (moved) { UpdateScrollBars(); OnScrollPositionChanged(new ScrollPositionChangedEventArgs()); }
            Invalidate();
        }

        void ScrollTo(int? row, int? col)
        {
            var info = ActiveWorksheetWindowInfo;
            if (info == null) return;
            if (row.HasValue) info.ScrollRow = Math.Max(FrozenRows, Math.Min(Shown.Row2, row.Value));
            if (col.HasValue) info.ScrollColumn = Math.Max(FrozenColumns, Math.Min(Shown.Col2, col.Value));
            EndEditIfEditing();
            UpdateScrollBars();
            Invalidate();
            OnScrollPositionChanged(new ScrollPositionChangedEventArgs());
        }

        void UpdateScrollBars()
        {
            // Off screen (an unshown window) the bars wait: mono's scroll bar then waits forever for the X server to scroll it.
            if (!Visible) return;
            var ws = ActiveWorksheet as Internal.Worksheet;
            if (ws == null) return;
            var info = ActiveWorksheetWindowInfo;
            vScroll.Visible = info.DisplayVerticalScrollBar;
            hScroll.Visible = info.DisplayHorizontalScrollBar;
            var shown = Shown;
            int usedRows = Math.Min(shown.Row2, Math.Max(ws.Sheet.LastRowNum, TopRow) + 50);
            int usedCols = Math.Min(shown.Col2, Math.Max(ws.LastUsedColumn(), LeftColumn) + 10);
            vScroll.Minimum = FrozenRows; vScroll.Maximum = Math.Max(FrozenRows, usedRows); vScroll.LargeChange = 10; vScroll.SmallChange = 1;
            vScroll.Value = Math.Max(vScroll.Minimum, Math.Min(vScroll.Maximum, TopRow));
            hScroll.Minimum = FrozenColumns; hScroll.Maximum = Math.Max(FrozenColumns, usedCols); hScroll.LargeChange = 3; hScroll.SmallChange = 1;
            hScroll.Value = Math.Max(hScroll.Minimum, Math.Min(hScroll.Maximum, LeftColumn));
            // The horizontal bar shares its line with the sheet tabs.
            hScroll.Dock = DockStyle.None;
            int tabsWidth = ShowTabs ? Math.Max(0, ClientSize.Width / 2) : 0;
            hScroll.SetBounds(tabsWidth, ClientSize.Height - hScroll.Height, Math.Max(0, ClientSize.Width - tabsWidth - (vScroll.Visible ? vScroll.Width : 0)), hScroll.Height);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            UpdateScrollBars();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            UpdateScrollBars();
        }
    }
}
