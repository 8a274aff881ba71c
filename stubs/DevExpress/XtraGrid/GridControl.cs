// Stand-in for DevExpress.XtraGrid (DevExpress WinForms): a data grid (GridControl) showing its data source
// through a view (GridView) that decides which columns show, in which order, sorted, formatted and filtered.
// A plain DataGridView underneath; layouts saved as XML; export to Excel through NPOI; plain print preview.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        public string Name { get; set; } = "";

        /// <summary>
        /// Both do nothing in this stub, while DevExpress views hold back updates between them.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    /// <summary>The column filters in force; Clear removes them all.</summary>
    public class ViewFilter
    {
        private readonly GridView _view;

        internal ViewFilter(GridView view) { _view = view; }

        public void Clear()
        {
            foreach (var column in _view.Columns) column.ClearFilter();
        }
    }

    public class GridView : BaseView
    {
        private GridControl _gridControl;
        private GridColumnsForm _customizationForm;

        public GridView()
        {
            Columns = new GridColumnCollection(this);
            ActiveFilter = new ViewFilter(this);
        }

        public GridColumnCollection Columns { get; }
        public ViewFilter ActiveFilter { get; }

        public GridControl GridControl
        {
            get { return _gridControl; }
            set { _gridControl = value; }
        }

        /// <summary>The data source of the grid control.</summary>
        public object DataSource { get { return _gridControl?.DataSource; } }

        /// <summary>The open column list, or Nothing.</summary>
        public Form CustomizationForm { get { return _customizationForm; } }

        public void ShowCustomization()
        {
            if (_customizationForm == null || _customizationForm.IsDisposed) _customizationForm = new GridColumnsForm(this);
            var owner = _gridControl?.FindForm();
            if (owner != null && _customizationForm.Owner == null) _customizationForm.Owner = owner;
            _customizationForm.Show();
        }

        public void DestroyCustomization()
        {
            if (_customizationForm == null) return;
            _customizationForm.Close();
            _customizationForm.Dispose();
            _customizationForm = null;
        }

        /// <summary>Reads the data source again (its rows or row filter changed).</summary>
        public void RefreshData() { _gridControl?.Rebind(); }

        internal void ColumnsChanged() { _gridControl?.Rebind(); }

        /// <summary>Fills the columns from the data source's fields when the view has none.</summary>
        internal void PopulateColumns(object source)
        {
            if (Columns.Count > 0) return;
            var view = GridControl.ViewOf(source);
            IEnumerable<string> names = null;
            if (view != null) names = view.Table.Columns.Cast<DataColumn>().Select(c => c.ColumnName);
            else
            {
                var typed = GridControl.ListOf(source) as ITypedList;
                if (typed != null) names = typed.GetItemProperties(null).Cast<PropertyDescriptor>().Select(p => p.Name);
            }
            if (names == null) return;
            int index = 0;
            foreach (var name in names.ToList())
            {
                var column = Columns.AddField(name);
                column.VisibleIndex = index++;
            }
        }

        /// <summary>
        /// The options argument is ignored here, whereas DevExpress uses it to choose which
        /// settings are stored; the XML written is this stub's own format and not the DevExpress
        /// layout format.
        /// </summary>
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options)
        {
            var root = new XElement("GridViewLayout");
            foreach (var column in Columns)
                root.Add(new XElement("Column",
                    new XAttribute("FieldName", column.FieldName ?? ""),
                    new XAttribute("Name", column.Name ?? ""),
                    new XAttribute("Caption", column.Caption ?? ""),
                    new XAttribute("VisibleIndex", column.VisibleIndex),
                    new XAttribute("Width", column.Width),
                    new XAttribute("SortIndex", column.SortIndex),
                    new XAttribute("SortOrder", column.SortOrder),
                    new XAttribute("Filter", column.FilterText),
                    new XAttribute("FormatType", column.DisplayFormat.FormatType),
                    new XAttribute("FormatString", column.DisplayFormat.FormatString ?? ""),
                    new XAttribute("ShowInCustomizationForm", column.OptionsColumn.ShowInCustomizationForm)));
            using (var writer = XmlWriter.Create(stream, new XmlWriterSettings { CloseOutput = false, Indent = true }))
                new XDocument(root).Save(writer);
        }

        /// <summary>Replaces the columns by those of a saved layout.</summary>
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options)
        {
            // Only the stub's own GridViewLayout XML is accepted, and anything else throws
            // InvalidDataException; the options are ignored; every existing column is dropped and
            // rebuilt from the file.
            XDocument document;
            using (var reader = XmlReader.Create(stream, new XmlReaderSettings { CloseInput = false }))
                document = XDocument.Load(reader);
            if (document.Root == null || document.Root.Name != "GridViewLayout") throw new InvalidDataException("Not a grid layout.");
            Columns.Clear();
            foreach (var element in document.Root.Elements("Column"))
            {
                var column = Columns.AddField((string)element.Attribute("FieldName"));
                column.Name = (string)element.Attribute("Name") ?? "";
                column.Caption = (string)element.Attribute("Caption") ?? "";
                column.VisibleIndex = (int?)element.Attribute("VisibleIndex") ?? -1;
                column.Width = (int?)element.Attribute("Width") ?? 0;
                column.SortIndex = (int?)element.Attribute("SortIndex") ?? -1;
                ColumnSortOrder order;
                column.SortOrder = Enum.TryParse((string)element.Attribute("SortOrder"), out order) ? order : ColumnSortOrder.None;
                column.FilterText = (string)element.Attribute("Filter") ?? "";
                FormatType format;
                column.DisplayFormat.FormatType = Enum.TryParse((string)element.Attribute("FormatType"), out format) ? format : FormatType.None;
                column.DisplayFormat.FormatString = (string)element.Attribute("FormatString") ?? "";
                column.OptionsColumn.ShowInCustomizationForm = (bool?)element.Attribute("ShowInCustomizationForm") ?? true;
            }
            ColumnsChanged();
        }

        internal IEnumerable<GridColumn> ShownColumns { get { return Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex); } }
    }

    /// <summary>The column list of a grid view: visibility, order and filter of each column.</summary>
    internal sealed class GridColumnsForm : Form
    {
        private readonly GridView _view;
        private readonly DataGridView _list = new DataGridView();
        private readonly List<GridColumn> _shown = new List<GridColumn>();
        private bool _filling;

        public GridColumnsForm(GridView view)
        {
            _view = view;
            Text = "Columns";
            ShowInTaskbar = false;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            Size = new Size(480, 380);
            StartPosition = FormStartPosition.CenterParent;
            _list.Dock = DockStyle.Fill;
            _list.AllowUserToAddRows = false;
            _list.AllowUserToDeleteRows = false;
            _list.RowHeadersVisible = false;
            _list.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            _list.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Column", ReadOnly = true, FillWeight = 200 });
            _list.Columns.Add(new DataGridViewCheckBoxColumn { HeaderText = "Visible", FillWeight = 50 });
            _list.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Order", ValueType = typeof(int), FillWeight = 50 });
            _list.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Filter (contains)", FillWeight = 120 });
            _list.CurrentCellDirtyStateChanged += (s, e) => { if (_list.IsCurrentCellDirty && _list.CurrentCell is DataGridViewCheckBoxCell) _list.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            _list.CellValueChanged += List_CellValueChanged;
            _list.DataError += (s, e) => e.ThrowException = false;
            Controls.Add(_list);
            _filling = true;
            foreach (var column in view.Columns.Where(c => c.OptionsColumn.ShowInCustomizationForm))
            {
                _shown.Add(column);
                _list.Rows.Add(column.Caption, column.Visible, column.VisibleIndex, column.FilterText);
            }
            _filling = false;
        }

        private void List_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (_filling || e.RowIndex < 0 || e.RowIndex >= _shown.Count) return;
            var column = _shown[e.RowIndex];
            var value = _list.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            switch (e.ColumnIndex)
            {
                case 1: column.Visible = Convert.ToBoolean(value); break;
                case 2: int index; if (int.TryParse(Convert.ToString(value), out index)) column.VisibleIndex = index; break;
                case 3: column.FilterText = Convert.ToString(value); break;
            }
        }
    }
}

namespace DevExpress.XtraGrid
{
    public class ViewCollection : Collection<BaseView>
    {
        public void AddRange(BaseView[] views)
        {
            foreach (var view in views) Add(view);
        }
    }

    public class GridControl : UserControl, ISupportInitialize
    {
        private readonly DataGridView _grid = new DataGridView();
        private object _dataSource;
        private GridView _mainView;
        private bool _binding;

        public GridControl()
        {
            _grid.Dock = DockStyle.Fill;
            // Cells cannot be edited here, while a DevExpress grid view is editable by default.
            _grid.ReadOnly = true;
            _grid.AllowUserToAddRows = false;
            _grid.AllowUserToDeleteRows = false;
            _grid.AutoGenerateColumns = false;
            _grid.RowHeadersVisible = false;
            _grid.BackgroundColor = SystemColors.Window;
            _grid.Sorted += Grid_Sorted;
            Controls.Add(_grid);
        }

        public ViewCollection ViewCollection { get; } = new ViewCollection();

        public GridView MainView
        {
            get { return _mainView; }
            set { _mainView = value; if (value != null) value.GridControl = this; Rebind(); }
        }

        public object DataSource
        {
            get { return _dataSource; }
            set
            {
                _dataSource = value;
                if (value != null) _mainView?.PopulateColumns(value);
                Rebind();
            }
        }

        /// <summary>
        /// BeginInit does nothing here, so setting MainView or DataSource during initialization
        /// re-binds at once; EndInit only binds once more.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { Rebind(); }

        public override void Refresh()
        {
            Rebind();
            base.Refresh();
        }

        /// <summary>
        /// The export options are ignored in this stub, and both methods write only the shown
        /// columns and rows as built by ShownTable.
        /// </summary>
        public void ExportToXls(string filePath, XlsExportOptionsEx options) { TableExporter.Export(ShownTable(), filePath, true); }

        public void ExportToXlsx(string filePath, XlsxExportOptionsEx options) { TableExporter.Export(ShownTable(), filePath, false); }

        /// <summary>
        /// A plain preview window of the shown table stands in for the ribbon print preview.
        /// </summary>
        public void ShowRibbonPrintPreview() { TablePreview.Show(ShownTable(), FindForm()); }

        internal static IList ListOf(object source)
        {
            var listSource = source as IListSource;
            if (source is DataTable) return ((DataTable)source).DefaultView;
            if (listSource != null) return listSource.GetList();
            return source as IList;
        }

        internal static DataView ViewOf(object source) { return ListOf(source) as DataView; }

        /// <summary>Binds the shown columns to a view of the source sorted and filtered as the columns say.</summary>
        internal void Rebind()
        {
            if (_binding) return;
            _binding = true;
            try
            {
                _grid.DataSource = null;
                _grid.Columns.Clear();
                if (_dataSource == null || _mainView == null) return;
                foreach (var column in _mainView.ShownColumns)
                {
                    var shown = new DataGridViewTextBoxColumn
                    {
                        DataPropertyName = column.FieldName,
                        HeaderText = column.Caption,
                        Name = column.FieldName,
                        SortMode = DataGridViewColumnSortMode.Automatic,
                    };
                    if (column.Width > 0) shown.Width = column.Width;
                    shown.DefaultCellStyle.Format = FormatOf(column.DisplayFormat);
                    if (column.AppearanceCell.Options.UseBackColor && !column.AppearanceCell.BackColor.IsEmpty) shown.DefaultCellStyle.BackColor = column.AppearanceCell.BackColor;
                    var alignment = column.AppearanceCell.TextOptions.HAlignment;
                    if (alignment == HorzAlignment.Far) shown.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                    else if (alignment == HorzAlignment.Center) shown.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    _grid.Columns.Add(shown);
                }
                _grid.DataSource = ShownList();
            }
            finally { _binding = false; }
        }

        private object ShownList()
        {
            var view = ViewOf(_dataSource);
            // Sorting and the column filters take effect only when the source yields a DataView,
            // as a DataTable does; any other list is shown unsorted and unfiltered, while
            // DevExpress sorts and filters any bound list.
            if (view == null) return ListOf(_dataSource);
            var filters = new List<string>();
            if (!string.IsNullOrEmpty(view.RowFilter)) filters.Add("(" + view.RowFilter + ")");
            // A filter or sort on a field that is not a column of the underlying table is skipped
            // rather than reported.
            foreach (var column in _mainView.Columns.Where(c => c.FilterText.Length > 0 && view.Table.Columns.Contains(c.FieldName)))
                filters.Add(string.Format("CONVERT([{0}], 'System.String') LIKE '%{1}%'", column.FieldName.Replace("]", "\\]"), EscapeLike(column.FilterText)));
            var sort = string.Join(", ", _mainView.Columns.Where(c => c.SortIndex >= 0 && c.SortOrder != ColumnSortOrder.None && view.Table.Columns.Contains(c.FieldName))
                .OrderBy(c => c.SortIndex).Select(c => "[" + c.FieldName + "]" + (c.SortOrder == ColumnSortOrder.Descending ? " DESC" : " ASC")));
            return new DataView(view.Table, string.Join(" AND ", filters), sort, view.RowStateFilter);
        }

        private static string EscapeLike(string text)
        {
            var escaped = new System.Text.StringBuilder();
            foreach (char c in text)
            {
                if (c == '*' || c == '%' || c == '[' || c == ']') escaped.Append('[').Append(c).Append(']');
                else if (c == '\'') escaped.Append("''");
                else escaped.Append(c);
            }
            return escaped.ToString();
        }

        private static string FormatOf(FormatInfo format)
        {
            if (format.FormatType == FormatType.None || string.IsNullOrEmpty(format.FormatString)) return "";
            var text = format.FormatString;
            int start = text.IndexOf("{0:", StringComparison.Ordinal);
            if (start >= 0 && text.EndsWith("}")) return text.Substring(start + 3, text.Length - start - 4);
            return text;
        }

        /// <summary>After the user sorts on a header, that column becomes the only sort key.</summary>
        private void Grid_Sorted(object sender, EventArgs e)
        {
            if (_mainView == null || _grid.SortedColumn == null) return;
            _binding = true;
            try
            {
                foreach (var column in _mainView.Columns) column.SortIndex = -1;
                var sorted = _mainView.Columns[_grid.SortedColumn.DataPropertyName];
                if (sorted != null)
                {
                    sorted.SortIndex = 0;
                    sorted.SortOrder = _grid.SortOrder == System.Windows.Forms.SortOrder.Descending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
                }
            }
            finally { _binding = false; }
        }

        /// <summary>The shown columns' captions, then the shown rows (values kept for the export).</summary>
        private TableData ShownTable()
        {
            var table = new TableData { FrozenRows = 1 };
            var columns = _mainView == null ? new List<GridColumn>() : _mainView.ShownColumns.ToList();
            table.Rows.Add(columns.Select(c => new TableCell { Text = c.Caption, Header = true }).ToList());
            var list = ShownList() as IList;
            if (list == null) return table;
            foreach (var item in list)
            {
                var row = new List<TableCell>();
                foreach (var column in columns)
                {
                    object value = null;
                    var rowView = item as DataRowView;
                    if (rowView != null && rowView.Row.Table.Columns.Contains(column.FieldName)) value = rowView[column.FieldName];
                    if (value == DBNull.Value) value = null;
                    row.Add(new TableCell
                    {
                        Value = value,
                        Text = column.DisplayFormat.GetDisplayText(value),
                        Alignment = column.AppearanceCell.TextOptions.HAlignment,
                        BackColor = column.AppearanceCell.Options.UseBackColor ? column.AppearanceCell.BackColor : Color.Empty,
                    });
                }
                table.Rows.Add(row);
            }
            return table;
        }
    }
}
