// Stand-in for DevExpress.XtraGrid.Columns (DevExpress WinForms): the columns of a grid view, with caption,
// field, place, sort, display format, cell appearance and a "contains" filter.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data;
using DevExpress.Utils;

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool ShowInCustomizationForm { get; set; } = true;
    }

    public class GridColumn : Component
    {
        private string _caption = "";
        private int _visibleIndex = -1;
        private int _sortIndex = -1;
        private ColumnSortOrder _sortOrder = ColumnSortOrder.None;
        private string _filterText = "";

        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public int Width { get; set; }

        internal GridColumnCollection Collection { get; set; }

        public string Caption
        {
            get { return string.IsNullOrEmpty(_caption) ? FieldName : _caption; }
            set { _caption = value ?? ""; Changed(); }
        }

        /// <summary>Place among the shown columns, -1 when hidden.</summary>
        public int VisibleIndex
        {
            get { return _visibleIndex; }
            set { _visibleIndex = value; Changed(); }
        }

        public bool Visible
        {
            get { return _visibleIndex >= 0; }
            set
            {
                if (value == Visible) return;
                VisibleIndex = value ? (Collection == null ? 0 : Collection.Count(c => c != this && c.Visible)) : -1;
            }
        }

        /// <summary>Rank of the column among the sort keys, -1 when it does not sort.</summary>
        public int SortIndex
        {
            get { return _sortIndex; }
            set { _sortIndex = value; if (value >= 0 && _sortOrder == ColumnSortOrder.None) _sortOrder = ColumnSortOrder.Ascending; Changed(); }
        }

        public ColumnSortOrder SortOrder
        {
            get { return _sortOrder; }
            set { _sortOrder = value; Changed(); }
        }

        /// <summary>Keeps only the rows whose value contains this text (empty: no filter).</summary>
        internal string FilterText
        {
            get { return _filterText; }
            set { _filterText = value ?? ""; Changed(); }
        }

        public void ClearFilter() { FilterText = ""; }

        /// <summary>
        /// Each change re-binds the whole grid at once, even for a hidden column; DevExpress views
        /// can batch changes between BeginUpdate and EndUpdate, and this stub has neither.
        /// </summary>
        private void Changed() { Collection?.View?.ColumnsChanged(); }
    }

    public class GridColumnCollection : IEnumerable<GridColumn>
    {
        private readonly List<GridColumn> _columns = new List<GridColumn>();

        internal GridColumnCollection(Views.Grid.GridView view) { View = view; }

        internal Views.Grid.GridView View { get; }

        public int Count { get { return _columns.Count; } }

        public GridColumn this[int index] { get { return _columns[index]; } }

        /// <summary>The column showing this field, or Nothing.</summary>
        public GridColumn this[string fieldName]
        {
            get { return _columns.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>Adds a (hidden) column for a field of the data source.</summary>
        public GridColumn AddField(string fieldName)
        {
            var column = new GridColumn { FieldName = fieldName, Name = "col" + fieldName };
            Add(column);
            return column;
        }

        internal void Add(GridColumn column)
        {
            column.Collection = this;
            _columns.Add(column);
            View?.ColumnsChanged();
        }

        internal void Clear()
        {
            foreach (var column in _columns) column.Collection = null;
            _columns.Clear();
            View?.ColumnsChanged();
        }

        public IEnumerator<GridColumn> GetEnumerator() { return _columns.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
