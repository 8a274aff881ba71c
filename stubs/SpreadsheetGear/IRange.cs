// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System.Collections;
using System.Data;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    /// <summary>One or more rectangles of cells on a worksheet. Rows and columns are 0-based.</summary>
    public interface IRange : IEnumerable, IPrintable
    {
        // Addressing (Range.Core.cs)
        IRange this[int row, int column] { get; }
        IRange this[int row1, int column1, int row2, int column2] { get; }
        IRange this[string address] { get; }
        IRange this[int index] { get; }
        IRange Cells { get; }
        IRange Range { get; }
        IRange Rows { get; }
        IRange Columns { get; }
        IRange EntireRow { get; }
        IRange EntireColumn { get; }
        IRange MergeArea { get; }
        IRange EntireMergeArea { get; }
        IRange CurrentRegion { get; }
        IAreas Areas { get; }
        int Row { get; }
        int Column { get; }
        int RowCount { get; }
        int ColumnCount { get; }
        long CellCount { get; }
        int Count { get; }
        int AreaCount { get; }
        bool IsEntireRows { get; }
        bool IsEntireColumns { get; }
        bool MergeCells { get; set; }
        string Address { get; }
        string Name { get; }
        IWorksheet Worksheet { get; }
        IWorkbookSet WorkbookSet { get; }
        string GetAddress(bool rowAbsolute = true, bool columnAbsolute = true, ReferenceStyle referenceStyle = ReferenceStyle.A1, bool external = false, IRange relativeTo = null);
        IRange Offset(int rowOffset, int columnOffset);
        IRange Resize(int rowCount, int columnCount);
        IRange Intersect(IRange range);
        IRange Union(IRange range);
        IRange Subtract(IRange range);
        IRange End(Direction direction);
        IRange SpecialCells(SpecialCellType type);
        void Select();
        void Activate();

        // Contents (Range.Values.cs)
        object Value { get; set; }
        object Value2 { get; set; }
        string Formula { get; set; }
        string FormulaR1C1 { get; set; }
        string FormulaLocal { get; set; }
        string FormulaArray { get; set; }
        string Text { get; }
        ValueType ValueType { get; }
        bool HasFormula { get; }
        bool HasFormulaDefined { get; }
        string NumberFormat { get; set; }
        NumberFormatType NumberFormatType { get; }
        void Clear();
        void ClearContents();
        void ClearFormats();
        void ClearComments();
        void Calculate();
        bool GoalSeek(double goal, IRange changingCell);
        void FillDown();
        void FillRight();
        bool Replace(string what, string replacement, LookAt lookAt, SearchOrder searchOrder, bool matchCase);
        IRange Find(object what, IRange after = null, FindLookIn lookIn = FindLookIn.Formulas, LookAt lookAt = LookAt.Part, SearchOrder searchOrder = SearchOrder.ByRows, SearchDirection searchDirection = SearchDirection.Next, bool matchCase = false);
        IRange FindNext(IRange after);
        IRange FindPrevious(IRange after);
        void CopyFromDataTable(DataTable dataTable, Data.SetDataFlags flags);
        DataTable GetDataTable(Data.GetDataFlags flags);

        // Structure (Range.Structure.cs)
        void Insert();
        void Insert(InsertShiftDirection shift);
        void Delete();
        void Delete(DeleteShiftDirection shift);
        void Copy(IRange destination);
        void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation = PasteOperation.None, bool skipBlanks = false, bool transpose = false);
        void Cut(IRange destination);
        void Merge();
        void Merge(bool across);
        void UnMerge();
        void Sort(SortOrientation orientation, bool matchCase, params SortKey[] keys);
        void Group();
        void Ungroup();
        void ClearOutline();
        int OutlineLevel { get; set; }
        bool ShowDetail { get; set; }
        void AutoFilter();

        // Size (Range.Structure.cs)
        double RowHeight { get; set; }
        double ColumnWidth { get; set; }
        double Height { get; }
        double Width { get; }
        double Top { get; }
        double Left { get; }
        bool Hidden { get; set; }
        void AutoFit();

        // Format (Range.Format.cs)
        IFont Font { get; }
        IInterior Interior { get; }
        IBorders Borders { get; }
        HAlign HorizontalAlignment { get; set; }
        VAlign VerticalAlignment { get; set; }
        bool WrapText { get; set; }
        bool ShrinkToFit { get; set; }
        int Orientation { get; set; }
        int IndentLevel { get; set; }
        ReadingOrder ReadingOrder { get; set; }
        bool Locked { get; set; }
        /// <summary>False when the worksheet is protected and a cell of the range is locked.</summary>
        bool AllowEdit { get; }
        bool FormulaHidden { get; set; }
        bool AddIndent { get; set; }
        bool NumberFormatDefined { get; }
        bool HorizontalAlignmentDefined { get; }
        bool VerticalAlignmentDefined { get; }
        bool WrapTextDefined { get; }
        bool ShrinkToFitDefined { get; }
        bool OrientationDefined { get; }
        bool LockedDefined { get; }
        bool FormulaHiddenDefined { get; }
        bool MergeCellsDefined { get; }
        bool ColumnWidthDefined { get; }
        bool RowHeightDefined { get; }
        PageBreak PageBreak { get; set; }

        // Extras (Range.Extras.cs)
        IComment Comment { get; }
        IComment AddComment(string text);
        IValidation Validation { get; }
        bool HasValidation { get; }
        IFormatConditions FormatConditions { get; }
        IHyperlinks Hyperlinks { get; }
    }

    /// <summary>The rectangles of a range.</summary>
    public interface IAreas : IEnumerable
    {
        int Count { get; }
        IRange this[int index] { get; }
    }
}
