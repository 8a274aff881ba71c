// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Event arguments and handlers of the WorkbookView control.
using System;
using System.ComponentModel;

namespace SpreadsheetGear.Windows.Forms
{
    public class RangeSelectionChangedEventArgs : EventArgs
    {
        public RangeSelectionChangedEventArgs(IRange rangeSelection) { RangeSelection = rangeSelection; }
        public IRange RangeSelection { get; }
    }

    public class RangeSelectionChangingEventArgs : CancelEventArgs
    {
        public RangeSelectionChangingEventArgs(IRange rangeSelection, IRange activeCell) { RangeSelection = rangeSelection; ActiveCell = activeCell; }
        public IRange RangeSelection { get; }
        public IRange ActiveCell { get; }
    }

    public class RangeChangedEventArgs : EventArgs
    {
        public RangeChangedEventArgs(IRange range) { Range = range; }
        public IRange Range { get; }
    }

    public class CellBeginEditEventArgs : CancelEventArgs { }

    public class CellCancelEditEventArgs : CancelEventArgs
    {
        public CellCancelEditEventArgs(string entry) { Entry = entry; }
        /// <summary>The text being dropped; a handler that cancels the cancel may change it.</summary>
        public string Entry { get; set; }
    }

    public class CellEndEditEventArgs : CancelEventArgs
    {
        public CellEndEditEventArgs(IRange activeCell, IRange rangeSelection, string entry) { ActiveCell = activeCell; RangeSelection = rangeSelection; Entry = entry; }
        public IRange ActiveCell { get; }
        /// <summary>The selection while the cell was edited.</summary>
        public IRange RangeSelection { get; }
        /// <summary>The text that will be entered; a handler may change it.</summary>
        public string Entry { get; set; }
    }

    public class ShowErrorEventArgs : EventArgs
    {
        public ShowErrorEventArgs(string message) { Message = message; }
        public string Message { get; }
        /// <summary>Set by a handler that showed the message itself.</summary>
        public bool Handled { get; set; }
    }

    public enum ShapeActionType { Click, TextChanged }

    public class ShapeActionEventArgs : CancelEventArgs
    {
        public ShapeActionEventArgs(Shapes.IShape shape, ShapeActionType shapeActionType, System.Windows.Forms.Control control)
        {
            Shape = shape; ShapeActionType = shapeActionType; Control = control;
        }
        public Shapes.IShape Shape { get; }
        /// <summary>The Windows Forms control that stands for a form control (a Button for a button, ...).</summary>
        public System.Windows.Forms.Control Control { get; }
        public ShapeActionType ShapeActionType { get; }
    }

    public class ShapeSelectionChangedEventArgs : EventArgs
    {
        public ShapeSelectionChangedEventArgs(Shapes.IShapeRange shapeSelection) { ShapeSelection = shapeSelection; }
        public Shapes.IShapeRange ShapeSelection { get; }
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(ISheet activeSheet) { ActiveSheet = activeSheet; }
        public ISheet ActiveSheet { get; }
        /// <summary>The index of the sheet whose tab is now active.</summary>
        public int TabIndex => ActiveSheet?.Index ?? -1;
    }

    public class ScrollPositionChangedEventArgs : EventArgs { }

    public delegate void RangeSelectionChangedEventHandler(object sender, RangeSelectionChangedEventArgs e);
    public delegate void RangeSelectionChangingEventHandler(object sender, RangeSelectionChangingEventArgs e);
    public delegate void RangeChangedEventHandler(object sender, RangeChangedEventArgs e);
    public delegate void CellBeginEditEventHandler(object sender, CellBeginEditEventArgs e);
    public delegate void CellCancelEditEventHandler(object sender, CellCancelEditEventArgs e);
    public delegate void CellEndEditEventHandler(object sender, CellEndEditEventArgs e);
    public delegate void ShowErrorEventHandler(object sender, ShowErrorEventArgs e);
    public delegate void ShapeActionEventHandler(object sender, ShapeActionEventArgs e);
    public delegate void ShapeSelectionChangedEventHandler(object sender, ShapeSelectionChangedEventArgs e);
    public delegate void ActiveTabChangedEventHandler(object sender, ActiveTabChangedEventArgs e);
    public delegate void ScrollPositionChangedEventHandler(object sender, ScrollPositionChangedEventArgs e);
}

namespace SpreadsheetGear.Controls
{
    /// <summary>How RangeToLocation measures: the top-left (default) or lower-right corner of the cell;
    /// InvariantPosition measures as if the sheet were not scrolled.</summary>
    [Flags]
    public enum RangeLocationFlags { None = 0, TopLeft = 0, LowerRight = 1, UseExactLocation = 2, PointAsReturned = 4, GridRelative = 8, ColumnHeadings = 16, Overlap = 32, InvariantPosition = 64 }
}

namespace SpreadsheetGear.Shapes
{
    /// <summary>Some shapes of a worksheet, such as the shapes selected in a view.</summary>
    public interface IShapeRange : System.Collections.IEnumerable
    {
        int Count { get; }
        IShape this[int index] { get; }
        void Delete();
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed class ShapeRange : Shapes.IShapeRange
    {
        readonly System.Collections.Generic.List<Shapes.IShape> items;
        public ShapeRange(params Shapes.IShape[] shapes) { items = new System.Collections.Generic.List<Shapes.IShape>(shapes); }
        public int Count => items.Count;
        public Shapes.IShape this[int index] => items[index];
        public System.Collections.IEnumerator GetEnumerator() => items.GetEnumerator();
        public void Delete() { foreach (var s in items.ToArray()) s.Delete(); items.Clear(); }
    }
}
