// Stand-in for DevExpress.XtraPivotGrid.PivotGridControl (DevExpress WinForms): a pivot table over a data source.
// The sums are computed by PivotEngine and shown in a plain read-only DataGridView; double-clicking a value
// opens or closes its group, double-clicking a sum raises CellDoubleClick (drill-down to its records). Layouts
// are saved as XML; export goes to Excel through NPOI; printing shows a plain preview.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraPivotGrid
{
    public class PivotGridOptionsCustomization
    {
        public Customization.CustomizationFormStyle CustomizationFormStyle { get; set; } = Customization.CustomizationFormStyle.Simple;
        public bool AllowFilterInCustomizationForm { get; set; }
        public bool AllowSortInCustomizationForm { get; set; }
        public AllowHideFieldsType AllowHideFields { get; set; } = AllowHideFieldsType.WhenCustomizationFormVisible;
    }

    /// <summary>The grid-wide filter; this pivot grid holds no prefilter criteria, so it only keeps its switch.</summary>
    public class PivotGridPrefilter
    {
        public bool Enabled { get; set; }
    }

    /// <summary>The records behind a pivot cell, as a table the data grid can show.</summary>
    public class PivotDrillDownDataSource : IListSource
    {
        private readonly DataTable _table;

        internal PivotDrillDownDataSource(IList<DataRow> records)
        {
            if (records.Count == 0) { _table = new DataTable(); return; }
            _table = records[0].Table.Clone();
            foreach (var row in records) _table.ImportRow(row);
        }

        public int RowCount { get { return _table.Rows.Count; } }

        public bool ContainsListCollection { get { return false; } }

        public IList GetList() { return _table.DefaultView; }
    }

    public class PivotCellEventArgs : EventArgs
    {
        private readonly PivotCellInfo _info;

        internal PivotCellEventArgs(PivotCellInfo info) { _info = info; }

        public object Value { get { return _info.Value; } }
        public PivotGridField DataField { get { return _info.DataField; } }

        /// <summary>The records summed up in the cell.</summary>
        public PivotDrillDownDataSource CreateDrillDownDataSource() { return new PivotDrillDownDataSource(_info.Records); }
    }

    public delegate void PivotCellEventHandler(object sender, PivotCellEventArgs e);

    public class PivotGridControl : UserControl, ISupportInitialize
    {
        private readonly DataGridView _view = new DataGridView();
        private readonly PivotEngine _engine;
        private readonly HashSet<string> _toggledGroups = new HashSet<string>();
        private bool _collapseAll;
        private object _dataSource;
        private bool _rebuildPending;
        private PivotCustomizationForm _customizationForm;

        public PivotGridControl()
        {
            _engine = new PivotEngine(this);
            Fields = new PivotGridFieldCollection(this);
            _view.Dock = DockStyle.Fill;
            _view.ReadOnly = true;
            _view.AllowUserToAddRows = false;
            _view.AllowUserToDeleteRows = false;
            _view.AllowUserToResizeRows = false;
            _view.ColumnHeadersVisible = false;
            _view.RowHeadersVisible = false;
            _view.SelectionMode = DataGridViewSelectionMode.CellSelect;
            _view.BackgroundColor = SystemColors.Window;
            _view.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
            _view.CellDoubleClick += View_CellDoubleClick;
            Controls.Add(_view);
        }

        public PivotGridFieldCollection Fields { get; }
        public PivotGridOptionsCustomization OptionsCustomization { get; } = new PivotGridOptionsCustomization();
        public PivotGridPrefilter Prefilter { get; } = new PivotGridPrefilter();

        /// <summary>A DataView (its row filter applies), a DataTable or a list source.</summary>
        public object DataSource
        {
            get { return _dataSource; }
            set { _dataSource = value; DataChanged(); }
        }

        /// <summary>The open field list, or Nothing.</summary>
        public Form CustomizationForm { get { return _customizationForm; } }

        /// <summary>Raised when a sum is double-clicked.</summary>
        public event PivotCellEventHandler CellDoubleClick;

        /// <summary>
        /// BeginInit does nothing here, unlike the library, where it holds back the pivot grid's
        /// updates until EndInit. Here only EndInit acts, by asking for a rebuild.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { DataChanged(); }

        /// <summary>The shown fields of an area, in their order.</summary>
        public List<PivotGridField> GetFieldsByArea(PivotArea area)
        {
            return Fields.Where(f => f.Visible && f.Area == area).OrderBy(f => f.AreaIndex).ToList();
        }

        /// <summary>Recomputes the sums from the data source (after its rows or filter changed).</summary>
        public void RefreshData() { Rebuild(); }

        public override void Refresh()
        {
            Rebuild();
            base.Refresh();
        }

        public void CollapseAll()
        {
            _collapseAll = true;
            _toggledGroups.Clear();
            DataChanged();
        }

        public void ExpandAll()
        {
            _collapseAll = false;
            _toggledGroups.Clear();
            DataChanged();
        }

        internal bool IsCollapsed(string key) { return _collapseAll ^ _toggledGroups.Contains(key); }

        /// <summary>
        /// Both Excel exports ignore their options argument, unlike the library, which applies the
        /// export options it is given. Here the built table is always written as it is.
        /// </summary>
        public void ExportToXls(string filePath, XlsExportOptionsEx options) { TableExporter.Export(_engine.Build(), filePath, true); }

        public void ExportToXlsx(string filePath, XlsxExportOptionsEx options) { TableExporter.Export(_engine.Build(), filePath, false); }

        public void ShowRibbonPrintPreview() { TablePreview.Show(_engine.Build(), FindForm()); }

        /// <summary>Shows the field list, where fields are moved between areas, hidden, shown and filtered.</summary>
        public void FieldsCustomization()
        {
            if (_customizationForm == null || _customizationForm.IsDisposed)
                _customizationForm = new PivotCustomizationForm(this, _engine);
            var owner = FindForm();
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

        /// <summary>
        /// The options argument is ignored here and in RestoreLayoutFromStream, so every saved
        /// setting is always written and read back. The library instead uses the layout options to
        /// choose what is stored and restored.
        /// </summary>
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options)
        {
            PivotLayout.Save(this, _collapseAll, _toggledGroups, stream);
        }

        /// <summary>Replaces the fields (and the open/closed groups) by those of a saved layout.</summary>
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options)
        {
            bool collapseAll;
            var toggled = PivotLayout.Restore(this, stream, out collapseAll);
            _collapseAll = collapseAll;
            _toggledGroups.Clear();
            _toggledGroups.UnionWith(toggled);
            DataChanged();
        }

        // ---- display --------------------------------------------------------------------------------------

        internal void DataChanged()
        {
            if (_rebuildPending || !IsHandleCreated) return;
            _rebuildPending = true;
            BeginInvoke((MethodInvoker)Rebuild);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Rebuild();
        }

        private void Rebuild()
        {
            _rebuildPending = false;
            var table = _engine.Build();
            _view.SuspendLayout();
            _view.Rows.Clear();
            _view.ColumnCount = Math.Max(1, table.ColumnCount);
            foreach (DataGridViewColumn column in _view.Columns) column.SortMode = DataGridViewColumnSortMode.NotSortable;
            var bold = new Font(Font, FontStyle.Bold);
            for (int r = 0; r < table.Rows.Count; r++)
            {
                int index = _view.Rows.Add();
                var row = _view.Rows[index];
                int c = 0;
                foreach (var cell in table.Rows[r])
                {
                    for (int k = 0; k < cell.ColumnSpan && c + k < _view.ColumnCount; k++)
                    {
                        var target = row.Cells[c + k];
                        if (cell.Header) target.Style.BackColor = SystemColors.Control;
                        if (!cell.BackColor.IsEmpty) target.Style.BackColor = cell.BackColor;
                        if (k > 0) continue;
                        target.Value = cell.Text;
                        target.Tag = cell.Tag;
                        if (cell.Header || cell.Bold) target.Style.Font = bold;
                        target.Style.Alignment = cell.Alignment == HorzAlignment.Far ? DataGridViewContentAlignment.MiddleRight
                            : cell.Alignment == HorzAlignment.Center ? DataGridViewContentAlignment.MiddleCenter : DataGridViewContentAlignment.MiddleLeft;
                        var group = cell.Tag as PivotGroupHeader;
                        if (group != null && group.HasChildren) target.Value = (IsCollapsed(group.Key) ? "+ " : "- ") + cell.Text;
                    }
                    c += cell.ColumnSpan;
                }
                if (r < table.FrozenRows) row.Frozen = true;
            }
            _view.ResumeLayout();
            _view.ClearSelection();
        }

        private void View_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var tag = _view.Rows[e.RowIndex].Cells[e.ColumnIndex].Tag;
            var group = tag as PivotGroupHeader;
            if (group != null && group.HasChildren)
            {
                if (!_toggledGroups.Remove(group.Key)) _toggledGroups.Add(group.Key);
                Rebuild();
                return;
            }
            var info = tag as PivotCellInfo;
            if (info != null) CellDoubleClick?.Invoke(this, new PivotCellEventArgs(info));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) DestroyCustomization();
            base.Dispose(disposing);
        }
    }
}
