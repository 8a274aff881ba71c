// Stand-in for GemBox.Document (outside code not served on NuGet): tables, rows and cells of
// the document model.
using System.Collections.Generic;
using System.Linq;

namespace GemBox.Document.Tables
{
    public enum TableRowHeightRule { AtLeast, Exactly, Auto, Exact = Exactly }
    public enum TableWidthUnit { Auto, Point, Percentage }

    /// <summary>Height of a table row.</summary>
    public class TableRowHeight
    {
        public TableRowHeight(double value, TableRowHeightRule rule) { Value = value; HeightRule = rule; }
        public double Value { get; }
        public TableRowHeightRule HeightRule { get; }
    }

    /// <summary>Preferred width of a table or cell.</summary>
    public class TableWidth
    {
        public TableWidth(double value, TableWidthUnit unit) { Value = value; Unit = unit; }
        public double Value { get; }
        public TableWidthUnit Unit { get; }
    }

    /// <summary>A column of a table.</summary>
    public class TableColumn
    {
        internal TableColumn(double width) { PreferredWidth = width; }
        public double PreferredWidth { get; set; }
    }

    /// <summary>The columns of a table.</summary>
    public class TableColumnCollection : IEnumerable<TableColumn>
    {
        private readonly List<TableColumn> _items = new List<TableColumn>();
        /// <summary>
        /// A new collection is built on each read of Table.Columns, so a PreferredWidth set on a
        /// column is lost. Unlike GemBox.Document, which keeps columns with the table, this counts
        /// cells rather than spans.
        /// </summary>
        internal TableColumnCollection(Table t)
        {
            int count = t.Rows.Count == 0 ? 0 : t.Rows.Max(r => r.Cells.Count);
            for (int i = 0; i < count; i++) _items.Add(new TableColumn(0));
        }
        public int Count => _items.Count;
        public TableColumn this[int index] => _items[index];
        public IEnumerator<TableColumn> GetEnumerator() => _items.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public class TableRowCollection : ElementCollection<TableRow> { internal TableRowCollection(Element owner) : base(owner) { } }
    public class TableCellCollection : ElementCollection<TableCell> { internal TableCellCollection(Element owner) : base(owner) { } }

    /// <summary>Format of a table.</summary>
    public class TableFormat
    {
        public Borders Borders { get; internal set; } = new Borders();
        public HorizontalAlignment Alignment { get; set; } = HorizontalAlignment.Left;
        public TableWidth PreferredWidth { get; set; }
        public double LeftIndent { get; set; }
        internal TableFormat Clone() => new TableFormat { Borders = Borders.Clone(), Alignment = Alignment, PreferredWidth = PreferredWidth, LeftIndent = LeftIndent };
    }

    /// <summary>Format of a row.</summary>
    public class TableRowFormat
    {
        public TableRowHeight Height { get; set; }
        public bool RepeatOnEachPage { get; set; }
        public bool AllowBreakAcrossPages { get; set; } = true;
        public bool Hidden { get; set; }
        internal TableRowFormat Clone() => (TableRowFormat)MemberwiseClone();
    }

    /// <summary>Format of a cell.</summary>
    public class TableCellFormat
    {
        public Borders Borders { get; internal set; } = new Borders();
        public TableWidth PreferredWidth { get; set; }
        public Color BackgroundColor { get; set; } = Color.Empty;
        public VerticalAlignment VerticalAlignment { get; set; } = VerticalAlignment.Top;
        internal TableCellFormat Clone() => new TableCellFormat { Borders = Borders.Clone(), PreferredWidth = PreferredWidth, BackgroundColor = BackgroundColor, VerticalAlignment = VerticalAlignment };
    }

    /// <summary>A table: its rows.</summary>
    public class Table : Block
    {
        public Table(DocumentModel document) : base(document) { Rows = new TableRowCollection(this); }
        public Table(DocumentModel document, params TableRow[] rows) : this(document) { Rows.AddRange(rows); }
        /// <summary>A table of rowCount x columnCount empty cells.</summary>
        public Table(DocumentModel document, int rowCount, int columnCount) : this(document)
        {
            for (int r = 0; r < rowCount; r++)
            {
                var row = new TableRow(document);
                for (int c = 0; c < columnCount; c++) row.Cells.Add(new TableCell(document, new Paragraph(document)));
                Rows.Add(row);
            }
        }

        public override ElementType ElementType => ElementType.Table;
        public TableRowCollection Rows { get; }
        public new Table Clone(bool cloneChildren) => (Table)CloneCore(cloneChildren);
        public TableFormat TableFormat { get; set; } = new TableFormat();
        /// <summary>The columns: as many as the widest row has cells.</summary>
        public TableColumnCollection Columns => new TableColumnCollection(this);
        internal override IEnumerable<Element> Children => Rows;

        protected override Element CloneCore(bool cloneChildren)
        {
            var t = new Table(Document) { TableFormat = TableFormat.Clone() };
            if (cloneChildren) foreach (var r in Rows) t.Rows.Add(r.Clone(true));
            return t;
        }
    }

    /// <summary>A table row: its cells.</summary>
    public class TableRow : Element
    {
        public TableRow(DocumentModel document) : base(document) { Cells = new TableCellCollection(this); }
        public TableRow(DocumentModel document, params TableCell[] cells) : this(document) { Cells.AddRange(cells); }

        public override ElementType ElementType => ElementType.TableRow;
        public TableCellCollection Cells { get; }
        public new TableRow Clone(bool cloneChildren) => (TableRow)CloneCore(cloneChildren);
        public TableRowFormat RowFormat { get; set; } = new TableRowFormat();
        public Table ParentTable => Parent as Table;
        internal override IEnumerable<Element> Children => Cells;
        internal override string TextContent => string.Join("\t", Cells.Select(c => c.TextContent.TrimEnd('\n'))) + "\n";

        protected override Element CloneCore(bool cloneChildren)
        {
            var r = new TableRow(Document) { RowFormat = RowFormat.Clone() };
            if (cloneChildren) foreach (var c in Cells) r.Cells.Add(c.Clone(true));
            return r;
        }
    }

    /// <summary>A table cell: its blocks.</summary>
    public class TableCell : Element
    {
        public TableCell(DocumentModel document) : base(document) { Blocks = new BlockCollection(this); }
        public TableCell(DocumentModel document, params Block[] blocks) : this(document) { Blocks.AddRange(blocks); }
        public TableCell(DocumentModel document, string text) : this(document) { Blocks.Add(new Paragraph(document, text)); }

        public override ElementType ElementType => ElementType.TableCell;
        public BlockCollection Blocks { get; }
        public TableCellFormat CellFormat { get; set; } = new TableCellFormat();
        public new TableCell Clone(bool cloneChildren) => (TableCell)CloneCore(cloneChildren);
        public int ColumnSpan { get; set; } = 1;
        public int RowSpan { get; set; } = 1;
        public TableRow ParentRow => Parent as TableRow;
        internal override IEnumerable<Element> Children => Blocks;

        protected override Element CloneCore(bool cloneChildren)
        {
            var c = new TableCell(Document) { CellFormat = CellFormat.Clone(), ColumnSpan = ColumnSpan, RowSpan = RowSpan };
            if (cloneChildren) foreach (var b in Blocks) c.Blocks.Add((Block)b.Clone(true));
            return c;
        }
    }
}
