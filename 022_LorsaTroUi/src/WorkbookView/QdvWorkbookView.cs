using System;
using SpreadsheetGear;
using SpreadsheetGear.Windows.Forms;

namespace LorsaTro.Ui.WorkbookView
{
    /// <summary>
    /// What an edit ended with: the text typed and the cell it was typed in.
    /// </summary>
    public class QdvWorkbookViewEventArgs : EventArgs
    {
        public QdvWorkbookViewEventArgs(IRange range, string entry)
        {
            Range = range;
            Entry = entry ?? "";
        }

        /// <summary>The text typed in the cell.</summary>
        public string Entry { get; }

        /// <summary>The cell that was edited.</summary>
        public IRange Range { get; }
    }

    /// <summary>
    /// The workbook view of the pop-up windows: with the behaviour OwnEdit, an edit does not go into the
    /// cell; the text typed is handed to OwnEndEdit / MyEndEdit, and the cell keeps what it holds (its formula).
    /// </summary>
    public class QdvWorkbookView : SpreadsheetGear.Windows.Forms.WorkbookView
    {
        /// <summary>How the view handles what the user types.</summary>
        public class ViewBehavior
        {
            /// <summary>True: the view hands the text typed to its handlers instead of entering it in the cell.</summary>
            public bool OwnEdit = false;
        }

        /// <summary>The arguments of MyEndEdit.</summary>
        public class QdvWbkViewEventArgs : QdvWorkbookViewEventArgs
        {
            public QdvWbkViewEventArgs(IRange range, string entry) : base(range, entry)
            {
            }
        }

        public delegate void QdvWorkbookViewEventHandler<T>(QdvWorkbookView sender, T e) where T : QdvWorkbookViewEventArgs;

        public delegate void MyEndEditEventHandler(QdvWorkbookView sender, QdvWbkViewEventArgs e);

        /// <summary>Raised, with OwnEdit, when the user ends an edit; the cell is left as it was.</summary>
        public event QdvWorkbookViewEventHandler<QdvWorkbookViewEventArgs> OwnEndEdit;

        /// <summary>Raised with OwnEndEdit (the same edit).</summary>
        public event MyEndEditEventHandler MyEndEdit;

        private ViewBehavior _behavior = new ViewBehavior();

        public void SetBehavior(ViewBehavior behavior)
        {
            _behavior = behavior ?? new ViewBehavior();
        }

        public ViewBehavior GetBehavior()
        {
            return _behavior;
        }

        protected override void OnCellEndEdit(CellEndEditEventArgs e)
        {
            base.OnCellEndEdit(e);
            if (e.Cancel || !_behavior.OwnEdit)
            {
                return;
            }
            // The edit is dropped (the cell keeps its content, the selection does not move) and its text goes to the handlers.
            string entry = e.Entry;
            IRange cell = e.ActiveCell;
            e.Cancel = true;
            CancelEdit();
            var args = new QdvWbkViewEventArgs(cell, entry);
            OwnEndEdit?.Invoke(this, args);
            MyEndEdit?.Invoke(this, args);
        }

        /// <summary>
        /// The edges of a cell (the active cell when none is given), merged area included, in pixels of this control.
        /// </summary>
        public void GetCoordinatesOfActivecell(ref int left, ref int right, ref int top, ref int bottom, IRange cell = null)
        {
            if (cell == null)
            {
                cell = ActiveCell;
            }
            if (cell == null)
            {
                return;
            }
            IRange area = cell.MergeArea;
            RangeToLocation(area.Row, area.Column, out int x1, out int y1);
            RangeToLocation(area, out int x2, out int y2, SpreadsheetGear.Controls.RangeLocationFlags.LowerRight);
            left = x1;
            top = y1;
            right = x2;
            bottom = y2;
        }
    }
}
