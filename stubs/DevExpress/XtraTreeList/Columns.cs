// Stand-in for DevExpress.XtraTreeList.Columns (DevExpress WinForms): the columns of a tree list, with their
// caption, field name, place, width, editor and edit options.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraTreeList.Columns
{
    /// <summary>What the user may do with a column; AllowEdit and ReadOnly decide whether its cells toggle.</summary>
    public class TreeListOptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        /// <summary>A column whose cells take no focus is not edited either.</summary>
        public bool AllowFocus { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowMoveToCustomizationForm { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool FixedWidth { get; set; }
    }

    public class TreeListColumn : Component
    {
        private string _caption = "";
        private int _visibleIndex = int.MinValue;
        private int _width;
        private RepositoryItem _columnEdit;

        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();

        public TreeList TreeList { get; internal set; }

        /// <summary>Position in the tree list's Columns: the index of the column's cell in each node.</summary>
        public int AbsoluteIndex { get { return TreeList == null ? -1 : TreeList.Columns.IndexOf(this); } }

        /// <summary>The header text; the field name while no caption is given.</summary>
        public string Caption
        {
            get { return string.IsNullOrEmpty(_caption) ? FieldName : _caption; }
            set { _caption = value ?? ""; Changed(); }
        }

        /// <summary>Place among the shown columns, -1 when hidden. A column not placed yet shows in its Columns order.</summary>
        public int VisibleIndex
        {
            get
            {
                if (_visibleIndex != int.MinValue) return _visibleIndex;
                return AbsoluteIndex;
            }
            set { _visibleIndex = value; Changed(); }
        }

        public bool Visible
        {
            get { return VisibleIndex >= 0; }
            set
            {
                if (value == Visible) return;
                VisibleIndex = value ? (TreeList == null ? 0 : TreeList.Columns.Count(c => c != this && c.Visible)) : -1;
            }
        }

        /// <summary>Width in pixels; 0 lets the tree list fit the column to its contents.</summary>
        public int Width
        {
            get { return _width; }
            set { _width = Math.Max(0, value); Changed(); }
        }

        /// <summary>The editor that shows and edits the column's cells (a check box editor shows check boxes).</summary>
        public RepositoryItem ColumnEdit
        {
            get { return _columnEdit; }
            set { _columnEdit = value; Changed(); }
        }

        private void Changed()
        {
            TreeList?.LayoutChanged();
        }
    }

    public class TreeListColumnCollection : IEnumerable<TreeListColumn>
    {
        private readonly List<TreeListColumn> _columns = new List<TreeListColumn>();
        private readonly TreeList _treeList;

        internal TreeListColumnCollection(TreeList treeList) { _treeList = treeList; }

        public int Count { get { return _columns.Count; } }

        public TreeListColumn this[int index] { get { return _columns[index]; } }

        /// <summary>The column with this field name, or Nothing.</summary>
        public TreeListColumn this[string fieldName]
        {
            get { return _columns.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        }

        public TreeListColumn Add(TreeListColumn column)
        {
            column.TreeList = _treeList;
            _columns.Add(column);
            _treeList.LayoutChanged();
            return column;
        }

        public void AddRange(TreeListColumn[] columns)
        {
            foreach (var column in columns) Add(column);
        }

        public int IndexOf(TreeListColumn column) { return _columns.IndexOf(column); }

        public IEnumerator<TreeListColumn> GetEnumerator() { return _columns.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
