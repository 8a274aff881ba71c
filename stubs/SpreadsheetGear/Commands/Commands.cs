// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Undoable commands on ranges and the command manager that runs them and keeps the undo/redo history.
using System;
using System.Collections.Generic;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Commands
{
    public enum CommandUndoSupport { None, No = None, NotAffected, RangeEdited, RangeModified, Yes = RangeModified }

    /// <summary>What a range command saves before it runs, so that Undo can put it back.</summary>
    [Flags]
    public enum CommandRangeUndoFlags { None = 0, Values = 1, Recalc = 2, Comments = 4, Format = 8, ColumnWidth = 16, RowHeight = 32, Formulas = 64 }

    public abstract class Command : IDisposable
    {
        public virtual string DisplayText => GetType().Name;
        public virtual CommandUndoSupport UndoSupport => CommandUndoSupport.RangeModified;
        protected internal abstract bool Execute();
        protected internal virtual bool Undo() => false;
        public virtual void Dispose() { }
    }

    /// <summary>A command on a range; by default it saves the cells of the range before running, for Undo.</summary>
    public abstract class CommandRange : Command
    {
        Snapshot saved;

        protected CommandRange(IRange range) { Range = range; }

        public IRange Range { get; }
        protected virtual CommandRangeUndoFlags UndoFlags => CommandRangeUndoFlags.Values | CommandRangeUndoFlags.Format;

        /// <summary>The part of the sheet the command can change (whole rows/columns for inserts and deletes).</summary>
        internal virtual IRange AffectedRange => Range;

        internal void Save() => saved = Snapshot.Take((Internal.Range)AffectedRange, UndoFlags);

        protected internal override bool Undo()
        {
            if (saved == null) return false;
            saved.Restore();
            return true;
        }

        /// <summary>Inserts cells, rows or columns at the range.</summary>
        public class Insert : CommandRange
        {
            readonly InsertShiftDirection? shift;
            public Insert(IRange range) : base(range) { }
            public Insert(IRange range, InsertShiftDirection shift) : base(range) { this.shift = shift; }
            internal override IRange AffectedRange => Whole(Range, shift == InsertShiftDirection.Right);
            protected internal override bool Execute()
            {
                if (shift.HasValue) Range.Insert(shift.Value); else Range.Insert();
                return true;
            }
        }

        /// <summary>Deletes cells, rows or columns of the range.</summary>
        public class Delete : CommandRange
        {
            readonly DeleteShiftDirection? shift;
            public Delete(IRange range) : base(range) { }
            public Delete(IRange range, DeleteShiftDirection shift) : base(range) { this.shift = shift; }
            internal override IRange AffectedRange => Whole(Range, shift == DeleteShiftDirection.Left);
            protected internal override bool Execute()
            {
                if (shift.HasValue) Range.Delete(shift.Value); else Range.Delete();
                return true;
            }
        }

        public class Copy : CommandRange
        {
            public Copy(IRange range) : base(range) { }
            public override CommandUndoSupport UndoSupport => CommandUndoSupport.NotAffected;
            protected internal override bool Execute() { Internal.Clipboard.Set((Internal.Range)Range); return true; }
        }

        public class Cut : CommandRange
        {
            public Cut(IRange range) : base(range) { }
            public override CommandUndoSupport UndoSupport => CommandUndoSupport.NotAffected;
            protected internal override bool Execute() { Internal.Clipboard.Set((Internal.Range)Range, true); return true; }
        }

        /// <summary>Pastes the range last copied or cut (or the text on the system clipboard).</summary>
        public class Paste : CommandRange
        {
            public Paste(IRange range) : base(range) { }
            internal override IRange AffectedRange => Internal.Clipboard.TargetOf((Internal.Range)Range, false);
            protected internal override bool Execute() => Internal.Clipboard.PasteInto((Internal.Range)Range, PasteType.All, PasteOperation.None, false, false);
        }

        public class PasteSpecial : CommandRange
        {
            readonly PasteType pasteType; readonly PasteOperation pasteOperation; readonly bool skipBlanks, transpose;
            public PasteSpecial(IRange range, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose) : base(range)
            {
                this.pasteType = pasteType; this.pasteOperation = pasteOperation; this.skipBlanks = skipBlanks; this.transpose = transpose;
            }
            internal override IRange AffectedRange => Internal.Clipboard.TargetOf((Internal.Range)Range, transpose);
            protected internal override bool Execute() => Internal.Clipboard.PasteInto((Internal.Range)Range, pasteType, pasteOperation, skipBlanks, transpose);
        }

        public class Clear : CommandRange
        {
            public Clear(IRange range) : base(range) { }
            protected internal override bool Execute() { Range.Clear(); return true; }
        }

        public class ClearContents : CommandRange
        {
            public ClearContents(IRange range) : base(range) { }
            protected internal override bool Execute() { Range.ClearContents(); return true; }
        }

        public class ClearFormats : CommandRange
        {
            public ClearFormats(IRange range) : base(range) { }
            protected internal override bool Execute() { Range.ClearFormats(); return true; }
        }

        /// <summary>Enters text into the cells of the range as typed; shows as "Entry".</summary>
        internal sealed class Entry : CommandRange
        {
            readonly string text;
            public Entry(IRange range, string text) : base(range) { this.text = text; }
            public override string DisplayText => "Entry";
            protected internal override bool Execute()
            {
                var r = (Internal.Range)Range;
                foreach (var (row, col) in r.Positions())
                    CellAccess.SetEntry(r.Ws, row, col, text, r.Book.Set.Culture);
                return true;
            }
        }

        static IRange Whole(IRange range, bool columns) =>
            range.IsEntireRows ? range.Worksheet.Cells : range.IsEntireColumns || columns
                ? range.Worksheet.Cells[range.Row, range.Column, range.Row + range.RowCount - 1, Ref.MaxColumn]
                : range.Worksheet.Cells[range.Row, range.Column, Ref.MaxRow, range.Column + range.ColumnCount - 1];
    }

    /// <summary>Runs commands and keeps the undo and redo lists.</summary>
    public class CommandManager
    {
        readonly LinkedList<Command> undo = new LinkedList<Command>();
        readonly Stack<Command> redo = new Stack<Command>();

        /// <summary>The command manager of the workbook set: the views of the set run their commands through it.</summary>
        public CommandManager(IWorkbookSet workbookSet) : this(workbookSet, true) { }

        /// <summary>A view's own command manager (ofTheSet False) while the program gave its set none.</summary>
        internal CommandManager(IWorkbookSet workbookSet, bool ofTheSet)
        {
            WorkbookSet = workbookSet;
            if (ofTheSet && workbookSet is Internal.WorkbookSet set) set.CommandManager = this;
        }

        public IWorkbookSet WorkbookSet { get; }
        public int UndoLimit { get; set; } = 100;
        public bool CanUndo => undo.Count > 0;
        public bool CanRedo => redo.Count > 0;
        public string UndoDisplayText => undo.Count > 0 ? "Undo " + undo.Last.Value.DisplayText : "";
        public string RedoDisplayText => redo.Count > 0 ? "Redo " + redo.Peek().DisplayText : "";

        public event EventHandler CommandDataChanged;
        protected virtual void OnCommandDataChanged(EventArgs e) => CommandDataChanged?.Invoke(this, e);

        public virtual Command CreateCommandCopy(IRange range) => new CommandRange.Copy(range);

        public virtual Command CreateCommandClearContents(IRange range) => new CommandRange.ClearContents(range);

        public virtual Command CreateCommandPaste(IRange range) => new CommandRange.Paste(range);

        public virtual Command CreateCommandPasteSpecial(IRange range, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose) =>
            new CommandRange.PasteSpecial(range, pasteType, pasteOperation, skipBlanks, transpose);

        /// <summary>Runs a command; an undoable command goes on the undo list and clears the redo list.</summary>
        public virtual bool Execute(Command command)
        {
            if (command == null) return false;
            WorkbookSet?.GetLock();
            try
            {
                (command as CommandRange)?.Save();
                if (!command.Execute()) return false;
            }
            finally { WorkbookSet?.ReleaseLock(); }
            if (command.UndoSupport != CommandUndoSupport.None && command.UndoSupport != CommandUndoSupport.NotAffected)
            {
                undo.AddLast(command);
                while (undo.Count > Math.Max(0, UndoLimit)) { undo.First.Value.Dispose(); undo.RemoveFirst(); }
                foreach (var c in redo) c.Dispose();
                redo.Clear();
            }
            OnCommandDataChanged(EventArgs.Empty);
            return true;
        }

        public virtual bool Undo()
        {
            if (undo.Count == 0) return false;
            var command = undo.Last.Value;
            undo.RemoveLast();
            bool ok;
            WorkbookSet?.GetLock();
            try { ok = command.Undo(); }
            finally { WorkbookSet?.ReleaseLock(); }
            if (ok) redo.Push(command);
            OnCommandDataChanged(EventArgs.Empty);
            return ok;
        }

        public virtual bool Redo()
        {
            if (redo.Count == 0) return false;
            var command = redo.Pop();
            bool ok;
            WorkbookSet?.GetLock();
            try { (command as CommandRange)?.Save(); ok = command.Execute(); }
            finally { WorkbookSet?.ReleaseLock(); }
            if (ok) undo.AddLast(command);
            OnCommandDataChanged(EventArgs.Empty);
            return ok;
        }

        public void ClearCommands()
        {
            foreach (var c in undo) c.Dispose();
            foreach (var c in redo) c.Dispose();
            undo.Clear(); redo.Clear();
            OnCommandDataChanged(EventArgs.Empty);
        }
    }
}

namespace SpreadsheetGear.Internal
{
    using SpreadsheetGear.Commands;

    /// <summary>The cells, row heights and column widths of an area, taken for Undo.</summary>
    internal sealed class Snapshot
    {
        Range range;
        Area area;
        System.Collections.Generic.List<CellSnapshot> cells;
        System.Collections.Generic.List<Area> merged;
        System.Collections.Generic.Dictionary<int, (float, bool)> heights;
        System.Collections.Generic.Dictionary<int, (double, bool)> widths;
        CommandRangeUndoFlags flags;

        public static Snapshot Take(Range range, CommandRangeUndoFlags flags)
        {
            var s = new Snapshot { range = range, flags = flags };
            var a = range.A;
            a.Row2 = Math.Min(a.Row2, Math.Max(a.Row1, range.Ws.Sheet.LastRowNum));
            a.Col2 = Math.Min(a.Col2, Math.Max(a.Col1, range.Ws.LastUsedColumn()));
            s.area = a;
            s.cells = CellCopy.TakeArea(range.Ws, a);
            s.merged = new System.Collections.Generic.List<Area>(range.Ws.MergedAreas());
            s.heights = new System.Collections.Generic.Dictionary<int, (float, bool)>();
            for (int r = a.Row1; r <= a.Row2; r++) { var row = range.Ws.Sheet.GetRow(r); if (row != null) s.heights[r] = (row.HeightInPoints, row.ZeroHeight); }
            s.widths = new System.Collections.Generic.Dictionary<int, (double, bool)>();
            for (int c = a.Col1; c <= a.Col2; c++) s.widths[c] = (range.Ws.Sheet.GetColumnWidth(c), range.Ws.Sheet.IsColumnHidden(c));
            return s;
        }

        public void Restore()
        {
            var ws = range.Ws;
            var whole = new Range(ws, new Area(area.Row1, area.Col1, Math.Max(area.Row2, ws.Sheet.LastRowNum), Math.Max(area.Col2, ws.LastUsedColumn())));
            if (range.A.IsEntireRows || range.A.IsEntireColumns || area.Row2 == Ref.MaxRow || area.Col2 == Ref.MaxColumn) whole.ClearContents();
            new Range(ws, area).UnMerge();
            foreach (var s in cells) CellCopy.Paste(s, ws, ws, s.Row, s.Col, PasteType.All, PasteOperation.None, false);
            foreach (var m in merged) if (m.Row1 >= area.Row1 && m.Row2 <= area.Row2 && m.Col1 >= area.Col1 && m.Col2 <= area.Col2) ws.AddMerged(m);
            foreach (var h in heights) { var row = ws.Sheet.GetRow(h.Key) ?? ws.Sheet.CreateRow(h.Key); row.HeightInPoints = h.Value.Item1; row.ZeroHeight = h.Value.Item2; }
            foreach (var w in widths) { ws.Sheet.SetColumnWidth(w.Key, w.Value.Item1); ws.Sheet.SetColumnHidden(w.Key, w.Value.Item2); }
            ws.Owner.Changed();
        }
    }
}
