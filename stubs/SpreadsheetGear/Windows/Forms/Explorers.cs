// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Plain explorer dialogs: the shapes (or charts) of the active worksheet, each shown in a property grid.
using System.Linq;
using System.Windows.Forms;

namespace SpreadsheetGear.Windows.Forms
{
    public class ShapeExplorer : Form
    {
        protected readonly IWorkbookSet WorkbookSet;
        readonly ListBox list = new ListBox { Dock = DockStyle.Left, Width = 180 };
        readonly PropertyGrid grid = new PropertyGrid { Dock = DockStyle.Fill };

        public ShapeExplorer(IWorkbookSet workbookSet) : this(workbookSet, "Shape Explorer") { }

        protected ShapeExplorer(IWorkbookSet workbookSet, string title)
        {
            WorkbookSet = workbookSet;
            Text = title;
            Width = 560; Height = 400;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(grid);
            Controls.Add(list);
            list.SelectedIndexChanged += (s, e) => grid.SelectedObject = list.SelectedItem is Item item ? item.Shape : null;
            var sheet = workbookSet?.ActiveWorkbook?.ActiveWorksheet;
            if (sheet != null)
                foreach (Shapes.IShape shape in sheet.Shapes)
                    if (Shows(shape)) list.Items.Add(new Item(shape));
            if (list.Items.Count > 0) list.SelectedIndex = 0;
        }

        protected virtual bool Shows(Shapes.IShape shape) => true;

        sealed class Item
        {
            public readonly Shapes.IShape Shape;
            public Item(Shapes.IShape shape) { Shape = shape; }
            public override string ToString() => Shape.Name;
        }
    }

    public class ChartExplorer : ShapeExplorer
    {
        public ChartExplorer(IWorkbookSet workbookSet) : base(workbookSet, "Chart Explorer") { }
        /// <summary>
        /// In this stub the chart explorer only lists the sheet's chart shapes for a PropertyGrid,
        /// whereas SpreadsheetGear's ChartExplorer is its own dialog for editing a chart's parts.
        /// </summary>
        protected override bool Shows(Shapes.IShape shape) => shape.Type == Shapes.ShapeType.Chart;
    }
}
