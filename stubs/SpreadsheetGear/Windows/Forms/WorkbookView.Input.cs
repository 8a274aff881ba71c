// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// The WorkbookView control: mouse, keyboard and in-cell editing (a TextBox over the active cell).
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SpreadsheetGear.Commands;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Windows.Forms
{
    public partial class WorkbookView
    {
        TextBox editor;
        bool committing;
        bool editing;                     // the editor is open (also while the view is not on screen)
        (int Row, int Col)? anchor;       // where a mouse drag or shift-selection started
        bool dragging;

        void CreateEditor()
        {
            editor = new TextBox { Visible = false, BorderStyle = BorderStyle.FixedSingle, Multiline = true, AcceptsReturn = false, AcceptsTab = false };
            editor.KeyDown += EditorKeyDown;
            Controls.Add(editor);
        }

        [System.ComponentModel.Browsable(false)]
        public bool IsEditing => editing;

        /// <summary>Starts editing the active cell with the given text (the cell's formula when Nothing).</summary>
        internal bool BeginEdit(string text)
        {
            var cell = ActiveCell;
            if (cell == null || IsEditing) return false;
            if (ActiveWorksheet.ProtectContents && cell.Locked)
            {
                OnShowError(new ShowErrorEventArgs("The cell or chart you are trying to change is protected and therefore read-only."));
                return false;
            }
            var e = new CellBeginEditEventArgs();
            OnCellBeginEdit(e);
            if (e.Cancel) return false;
            RangeToLocation(cell.MergeArea.Row, cell.MergeArea.Column, out int x, out int y);
            RangeToLocation(cell.MergeArea, out int x2, out int y2, SpreadsheetGear.Controls.RangeLocationFlags.LowerRight);
            editor.SetBounds(x, y, Math.Max(40, x2 - x), Math.Max(18, y2 - y));
            var f = ((Internal.Range)cell).FirstFormat;
            editor.Font = GridPainter.FontFor(f, Scale);
            editor.Text = text ?? cell.Formula;
            editor.Visible = editing = true;
            editor.Focus();
            editor.SelectionStart = editor.Text.Length;
            return true;
        }

        /// <summary>Commits the edit: CellEndEdit may change or refuse the entry; the entry runs as a command.</summary>
        public bool EndEdit()
        {
            if (!IsEditing || committing) return false;
            committing = true;
            try
            {
                var cell = ActiveCell;
                var e = new CellEndEditEventArgs(cell, RangeSelection, editor.Text);
                OnCellEndEdit(e);
                if (e.Cancel) { editor.Text = e.Entry; editor.SelectionStart = editor.Text.Length; return false; }
                editor.Visible = editing = false;
                Focus();
                var target = cell.MergeArea.Cells[0, 0];
                if (ActiveCommandManager != null && ActiveCommandManager.Execute(new CommandRange.Entry(target, e.Entry)))
                    OnRangeChanged(new RangeChangedEventArgs(target));
                formulaBar?.ShowCell();
                Invalidate();
                return true;
            }
            finally { committing = false; }
        }

        /// <summary>Drops the edit; CellCancelEdit may refuse that.</summary>
        public bool CancelEdit()
        {
            if (!IsEditing) return false;
            var e = new CellCancelEditEventArgs(editor.Text);
            OnCellCancelEdit(e);
            if (e.Cancel) { editor.Text = e.Entry; return false; }
            editor.Visible = editing = false;
            Focus();
            formulaBar?.ShowCell();
            return true;
        }

        void EndEditIfEditing() { if (IsEditing) EndEdit(); }

        /// <summary>Enters text into the active cell from outside the grid (the formula bar).</summary>
        internal void EnterFromBar(string text)
        {
            if (!BeginEdit(text)) return;
            editor.Text = text;
            EndEdit();
        }

        void EditorKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Enter when !e.Alt:
                    e.SuppressKeyPress = true;
                    if (EndEdit()) MoveActive(e.Shift ? -1 : 1, 0, false);
                    break;
                case Keys.Enter when e.Alt:
                    e.SuppressKeyPress = true;
                    int at = editor.SelectionStart;
                    editor.Text = editor.Text.Insert(at, "\n");
                    editor.SelectionStart = at + 1;
                    break;
                case Keys.Tab:
                    e.SuppressKeyPress = true;
                    if (EndEdit()) MoveActive(0, e.Shift ? -1 : 1, false);
                    break;
                case Keys.Escape:
                    e.SuppressKeyPress = true;
                    CancelEdit();
                    break;
            }
        }

        // ---- keyboard ----

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Tab: case Keys.Enter: case Keys.Home: case Keys.End: case Keys.PageUp: case Keys.PageDown:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || IsEditing || ActiveWorksheet == null) return;
            int page = Math.Max(1, VisibleRows().Count - FrozenRows - 1);
            bool handled = true;
            switch (e.KeyCode)
            {
                case Keys.Up: MoveActive(-1, 0, e.Shift, e.Control); break;
                case Keys.Down: MoveActive(1, 0, e.Shift, e.Control); break;
                case Keys.Left: MoveActive(0, -1, e.Shift, e.Control); break;
                case Keys.Right: MoveActive(0, 1, e.Shift, e.Control); break;
                case Keys.PageUp: MoveActive(-page, 0, e.Shift); break;
                case Keys.PageDown: MoveActive(page, 0, e.Shift); break;
                case Keys.Enter: MoveActive(e.Shift ? -1 : 1, 0, false); break;
                case Keys.Tab: MoveActive(0, e.Shift ? -1 : 1, false); break;
                case Keys.Home:
                    if (e.Control) SelectCell(FrozenRows > 0 ? FrozenRows : 0, FrozenColumns, false);
                    else SelectCell(ActiveCell.Row, 0, e.Shift);
                    break;
                case Keys.F2: BeginEdit(null); break;
                case Keys.Delete:
                    if (AllowEditCommands && RangeSelection != null && CanChange(RangeSelection) && ActiveCommandManager.Execute(ActiveCommandManager.CreateCommandClearContents(RangeSelection)))
                        OnRangeChanged(new RangeChangedEventArgs(RangeSelection));
                    break;
                case Keys.C when e.Control && AllowEditCommands: Copy(); break;
                case Keys.X when e.Control && AllowEditCommands: if (CanChange(RangeSelection)) Cut(); break;
                case Keys.V when e.Control && AllowEditCommands: if (CanChange(RangeSelection)) Paste(); break;
                case Keys.Z when e.Control && AllowEditCommands: if (ActiveCommandManager.Undo()) OnRangeChanged(new RangeChangedEventArgs(RangeSelection)); break;
                case Keys.Y when e.Control && AllowEditCommands: if (ActiveCommandManager.Redo()) OnRangeChanged(new RangeChangedEventArgs(RangeSelection)); break;
                case Keys.A when e.Control: SetSelection(ActiveWorksheet.Cells, ActiveCell); break;
                default: handled = false; break;
            }
            if (handled) { e.Handled = true; e.SuppressKeyPress = true; }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || IsEditing || ActiveCell == null) return;
            if (char.IsControl(e.KeyChar)) return;
            if (BeginEdit(e.KeyChar.ToString())) e.Handled = true;
        }

        bool CanChange(IRange range)
        {
            if (range == null) return false;
            if (ActiveWorksheet.ProtectContents && range.Locked)
            {
                OnShowError(new ShowErrorEventArgs("The cell or chart you are trying to change is protected and therefore read-only."));
                return false;
            }
            return true;
        }

        /// <summary>Moves the active cell (or, with extend, the far corner of the selection).</summary>
        void MoveActive(int dRow, int dCol, bool extend, bool toEdge = false)
        {
            var cell = ActiveCell;
            if (cell == null) return;
            var shown = Shown;
            int row, col;
            if (extend && anchor.HasValue && RangeSelection != null)
            {
                var sel = RangeSelection;
                int farRow = sel.Row == anchor.Value.Row ? sel.Row + sel.RowCount - 1 : sel.Row;
                int farCol = sel.Column == anchor.Value.Col ? sel.Column + sel.ColumnCount - 1 : sel.Column;
                row = farRow + dRow; col = farCol + dCol;
            }
            else { row = cell.Row + dRow; col = cell.Column + dCol; }
            if (toEdge)
            {
                var dir = dRow < 0 ? Direction.Up : dRow > 0 ? Direction.Down : dCol < 0 ? Direction.ToLeft : Direction.ToRight;
                var end = ActiveWorksheet.Cells[cell.Row, cell.Column].End(dir);
                row = end.Row; col = end.Column;
            }
            // Skip hidden rows and columns in the direction of travel.
            var ws = (Internal.Worksheet)ActiveWorksheet;
            while (dRow != 0 && row > 0 && row < shown.Row2 && ws.RowHidden(row)) row += Math.Sign(dRow);
            while (dCol != 0 && col > 0 && col < shown.Col2 && ws.ColumnHidden(col)) col += Math.Sign(dCol);
            row = Math.Max(0, Math.Min(shown.Row2, row));
            col = Math.Max(0, Math.Min(shown.Col2, col));
            SelectCell(row, col, extend);
        }

        void SelectCell(int row, int col, bool extend)
        {
            var ws = ActiveWorksheet;
            if (extend)
            {
                var a = anchor ?? (ActiveCell.Row, ActiveCell.Column);
                anchor = a;
                var sel = ws.Cells[Math.Min(a.Row, row), Math.Min(a.Col, col), Math.Max(a.Row, row), Math.Max(a.Col, col)];
                if (SetSelection(sel, ws.Cells[a.Row, a.Col])) EnsureVisible(row, col);
                return;
            }
            anchor = (row, col);
            var target = ws.Cells[row, col].MergeArea;
            SetSelection(target, ws.Cells[row, col]);
        }

        // ---- mouse ----

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!Focused) Focus();
            EndEditIfEditing();
            if (ActiveWorksheet == null) return;
            if (TabAt(e.Location) is ISheet tab) { ActivateTab(tab); return; }
            var shape = ShapeAt(e.Location);
            if (shape != null && e.Button == MouseButtons.Left) { ClickShape(shape); return; }
            if (shapeSelection != null) SelectShape(null);
            var g = GridBounds;
            var ws = ActiveWorksheet;
            var (row, col) = CellAt(e.X, e.Y, false);
            if (e.Button == MouseButtons.Right && RangeSelection != null && row >= 0 && col >= 0 &&
                RangeSelection.Intersect(ws.Cells[row, col]) != null) return;   // keep the selection for the context menu
            if (e.X < g.Left && e.Y < g.Top) { SetSelection(ws.Cells, ws.Cells[TopRow, LeftColumn]); return; }
            if (e.X < g.Left && row >= 0)
            {
                int from = (ModifierKeys & Keys.Shift) != 0 && anchor.HasValue ? anchor.Value.Row : row;
                if (from == row) anchor = (row, LeftColumn);
                SetSelection(ws.Cells[Math.Min(from, row), 0, Math.Max(from, row), Ref.MaxColumn].EntireRow, ws.Cells[from, LeftColumn]);
                dragging = true; dragKind = 1;
                return;
            }
            if (e.Y < g.Top && col >= 0)
            {
                int from = (ModifierKeys & Keys.Shift) != 0 && anchor.HasValue ? anchor.Value.Col : col;
                if (from == col) anchor = (TopRow, col);
                SetSelection(ws.Cells[0, Math.Min(from, col), Ref.MaxRow, Math.Max(from, col)].EntireColumn, ws.Cells[TopRow, from]);
                dragging = true; dragKind = 2;
                return;
            }
            if (row < 0 || col < 0) return;
            SelectCell(row, col, (ModifierKeys & Keys.Shift) != 0);
            dragging = e.Button == MouseButtons.Left; dragKind = 0;
        }

        int dragKind;

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!dragging || e.Button != MouseButtons.Left || !anchor.HasValue) return;
            var (row, col) = CellAt(e.X, e.Y, false);
            if (row < 0 || col < 0) return;
            var ws = ActiveWorksheet;
            var a = anchor.Value;
            IRange sel;
            if (dragKind == 1) sel = ws.Cells[Math.Min(a.Row, row), 0, Math.Max(a.Row, row), Ref.MaxColumn].EntireRow;
            else if (dragKind == 2) sel = ws.Cells[0, Math.Min(a.Col, col), Ref.MaxRow, Math.Max(a.Col, col)].EntireColumn;
            else sel = ws.Cells[Math.Min(a.Row, row), Math.Min(a.Col, col), Math.Max(a.Row, row), Math.Max(a.Col, col)];
            if (RangeSelection == null || sel.Address != RangeSelection.Address) SetSelection(sel, ActiveCell);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            dragging = false;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            var g = GridBounds;
            if (g.Contains(e.Location) && ShapeAt(e.Location) == null) BeginEdit(null);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (ActiveWorksheet == null) return;
            ScrollTo(TopRow - Math.Sign(e.Delta) * 3, null);
        }

        // ---- shapes and tabs ----

        Shape ShapeAt(Point p)
        {
            var ws = ActiveWorksheet as Internal.Worksheet;
            var list = ws?.ShapeItems;
            if (list == null) return null;
            foreach (var s in list.Items.AsEnumerable().Reverse())
            {
                if (!s.Visible) continue;
                var a = PointsToPixels(s.Left, s.Top); var b = PointsToPixels(s.Left + s.Width, s.Top + s.Height);
                var rect = RectangleF.FromLTRB(a.X, a.Y, b.X, b.Y);
                if (s.IsLine) rect.Inflate(3, 3);
                if (rect.Contains(p) && GridBounds.Contains(p)) return s;
            }
            return null;
        }

        void ClickShape(Shape shape)
        {
            if (shape.Type == Shapes.ShapeType.FormControl)
            {
                var cf = shape.ControlFormat;
                switch (shape.FormControlType)
                {
                    case Shapes.FormControlType.CheckBox: cf.Value = cf.Value == 1 ? 0 : 1; break;
                    case Shapes.FormControlType.OptionButton: cf.Value = 1; break;
                    case Shapes.FormControlType.DropDown:
                    case Shapes.FormControlType.ListBox:
                        var items = ((ControlFormat)cf).Items;
                        // In this stub a click on a drop-down or list box only steps its value to
                        // the next item and wraps (with 3 items, value 3 gives 3 % 3 + 1 = 1, and
                        // 0 gives 1), whereas SpreadsheetGear lets the user pick an item from the
                        // control's list.
                        if (items.Count > 0) cf.Value = cf.Value % items.Count + 1;
                        break;
                }
                Invalidate();
                OnShapeAction(new ShapeActionEventArgs(shape, ShapeActionType.Click, ControlOf(shape)));
                return;
            }
            SelectShape(shape);
            OnShapeAction(new ShapeActionEventArgs(shape, ShapeActionType.Click, null));
        }

        /// <summary>The Windows Forms control standing for a form control shape, with its caption and state.</summary>
        static Control ControlOf(Shape shape)
        {
            string text = shape.TextFrame.Characters.Text;
            switch (shape.FormControlType)
            {
                case Shapes.FormControlType.CheckBox: return new CheckBox { Text = text, Checked = shape.ControlFormat.Value == 1, Name = shape.Name };
                case Shapes.FormControlType.OptionButton: return new RadioButton { Text = text, Checked = shape.ControlFormat.Value == 1, Name = shape.Name };
                case Shapes.FormControlType.DropDown:
                case Shapes.FormControlType.ListBox:
                    var list = new ListBox { Name = shape.Name };
                    foreach (var item in ((ControlFormat)shape.ControlFormat).Items) list.Items.Add(item);
                    if (shape.ControlFormat.Value > 0 && shape.ControlFormat.Value <= list.Items.Count) list.SelectedIndex = shape.ControlFormat.Value - 1;
                    return list;
                case Shapes.FormControlType.Label: return new Label { Text = text, Name = shape.Name };
                default: return new Button { Text = text, Name = shape.Name };
            }
        }

        /// <summary>Sheet points (from the top-left of the sheet) to pixels of the control.</summary>
        internal PointF PointsToPixels(double x, double y)
        {
            var ws = (Internal.Worksheet)ActiveWorksheet;
            var info = ws.WindowInfo;
            double frozenY = info.RowToPoints(FrozenRows), frozenX = info.ColumnToPoints(FrozenColumns);
            double scrollY = y >= frozenY ? info.RowToPoints(TopRow) - frozenY : 0;
            double scrollX = x >= frozenX ? info.ColumnToPoints(LeftColumn) - frozenX : 0;
            var g = GridBounds;
            return new PointF((float)(g.Left + (x - scrollX) * Scale), (float)(g.Top + (y - scrollY) * Scale));
        }

        void ActivateTab(ISheet sheet)
        {
            if (sheet == ActiveSheet) return;
            EndEditIfEditing();
            sheet.Select();
            shapeSelection = null;
            UpdateScrollBars();
            Invalidate();
            OnActiveTabChanged(new ActiveTabChangedEventArgs(sheet));
            OnRangeSelectionChanged(new RangeSelectionChangedEventArgs(RangeSelection));
        }
    }
}
