// Stand-in for DevExpress.XtraTreeList.TreeList (DevExpress WinForms): a tree of nodes shown in columns. A plain
// WinForms control: a find box on top and a drawn tree below (indentation, +/- boxes, node images, one cell per
// column; cells of check box columns show and toggle check boxes).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public enum FindMode { Default, Always }

    public enum FilterMode { Default, Smart }

    /// <summary>The find box: shown when AlwaysVisible; with FindMode Always it filters while the user types.</summary>
    public class TreeListOptionsFind
    {
        private readonly TreeList _owner;
        private bool _alwaysVisible;
        private string _findNullPrompt = "";
        private bool _showClearButton = true;
        private bool _showFindButton = true;

        internal TreeListOptionsFind(TreeList owner) { _owner = owner; }

        public FindMode FindMode { get; set; } = FindMode.Default;
        public bool AlwaysVisible { get { return _alwaysVisible; } set { _alwaysVisible = value; _owner.FindPanelChanged(); } }
        public string FindNullPrompt { get { return _findNullPrompt; } set { _findNullPrompt = value ?? ""; _owner.FindPanelChanged(); } }
        public bool ShowClearButton { get { return _showClearButton; } set { _showClearButton = value; _owner.FindPanelChanged(); } }
        public bool ShowFindButton { get { return _showFindButton; } set { _showFindButton = value; _owner.FindPanelChanged(); } }
    }

    /// <summary>How found nodes are shown: with ExpandNodesOnFiltering the branches of matches are open.</summary>
    public class TreeListOptionsFilter
    {
        public FilterEditorViewMode DefaultFilterEditorView { get; set; } = FilterEditorViewMode.Visual;
        public bool ExpandNodesOnFiltering { get; set; }
        public FilterMode FilterMode { get; set; } = FilterMode.Default;
        public bool ShowAllValuesInFilterPopup { get; set; }
    }

    public class GetCustomNodeCellEditEventArgs : EventArgs
    {
        internal GetCustomNodeCellEditEventArgs(TreeListColumn column, TreeListNode node, RepositoryItem item)
        {
            Column = column; Node = node; RepositoryItem = item;
        }
        public TreeListColumn Column { get; }
        public TreeListNode Node { get; }
        public RepositoryItem RepositoryItem { get; set; }
    }

    public class GetCustomNodeCellStyleEventArgs : EventArgs
    {
        internal GetCustomNodeCellStyleEventArgs(TreeListColumn column, TreeListNode node, Utils.AppearanceObject appearance)
        {
            Column = column; Node = node; Appearance = appearance;
        }
        public TreeListColumn Column { get; }
        public TreeListNode Node { get; }
        public Utils.AppearanceObject Appearance { get; }
    }

    public class CustomDrawNodeCheckBoxEventArgs : EventArgs
    {
        internal CustomDrawNodeCheckBoxEventArgs(TreeListNode node, Graphics graphics, Rectangle bounds)
        {
            Node = node; Graphics = graphics; Bounds = bounds;
        }
        public TreeListNode Node { get; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public bool Handled { get; set; }
    }

    public delegate void GetCustomNodeCellEditEventHandler(object sender, GetCustomNodeCellEditEventArgs e);
    public delegate void GetCustomNodeCellStyleEventHandler(object sender, GetCustomNodeCellStyleEventArgs e);
    public delegate void CustomDrawNodeCheckBoxEventHandler(object sender, CustomDrawNodeCheckBoxEventArgs e);

    public partial class TreeList : UserControl, ISupportInitialize
    {
        private readonly Panel _findPanel = new Panel { Dock = DockStyle.Top, Height = 30, Visible = false };
        private readonly Label _findPrompt = new Label { AutoSize = true, ForeColor = SystemColors.GrayText };
        private readonly TextBox _findBox = new TextBox();
        private readonly Button _findButton = new Button { Text = "Find", AutoSize = true };
        private readonly Button _clearButton = new Button { Text = "Clear", AutoSize = true };
        private readonly TreeListView _view;
        private TreeListNode _focusedNode;
        private ImageList _selectImageList;

        public TreeList()
        {
            Columns = new TreeListColumnCollection(this);
            Nodes = new TreeListNodes(this, null);
            RepositoryItems = new RepositoryItemCollection(this);
            OptionsFind = new TreeListOptionsFind(this);
            OptionsFilter = new TreeListOptionsFilter();
            _view = new TreeListView(this) { Dock = DockStyle.Fill };
            _findPanel.Controls.AddRange(new Control[] { _findPrompt, _findBox, _findButton, _clearButton });
            Controls.Add(_view);
            Controls.Add(_findPanel);
            _findBox.TextChanged += (s, e) => { if (OptionsFind.FindMode == FindMode.Always) ApplyFind(); };
            _findBox.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { ApplyFind(); e.Handled = true; } };
            _findButton.Click += (s, e) => ApplyFind();
            _clearButton.Click += (s, e) => _findBox.Text = "";
            _findPanel.Resize += (s, e) => ArrangeFindPanel();
        }

        public TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public RepositoryItemCollection RepositoryItems { get; }
        public TreeListOptionsFind OptionsFind { get; }
        public TreeListOptionsFilter OptionsFilter { get; }

        /// <summary>Unbound use only: the nodes are added by code.</summary>
        public object DataSource { get; set; }

        /// <summary>Pictures of the nodes, picked by each node's ImageIndex.</summary>
        public ImageList SelectImageList
        {
            get { return _selectImageList; }
            set { _selectImageList = value; LayoutChanged(); }
        }

        public TreeListNode FocusedNode
        {
            get { return _focusedNode; }
            set { _focusedNode = value; _view.EnsureVisible(value); _view.Invalidate(); }
        }

        /// <summary>Asks which editor shows and edits a cell (handlers may swap the column's editor).</summary>
        public event GetCustomNodeCellEditEventHandler CustomNodeCellEdit;

        /// <summary>Asks for the font and colours of a cell before it is drawn.</summary>
        public event GetCustomNodeCellStyleEventHandler NodeCellStyle;

        /// <summary>Raised before a node's own check box (not a check box column's cell) is drawn. This tree list
        /// draws no node check boxes, so only the cells of check box columns are shown.</summary>
        public event CustomDrawNodeCheckBoxEventHandler CustomDrawNodeCheckBox;

        public void BeginInit() { }

        public void EndInit() { LayoutChanged(); }

        internal string FindText { get; private set; } = "";

        internal RepositoryItem GetCellEditor(TreeListNode node, TreeListColumn column)
        {
            var args = new GetCustomNodeCellEditEventArgs(column, node, column.ColumnEdit);
            CustomNodeCellEdit?.Invoke(this, args);
            return args.RepositoryItem;
        }

        internal Utils.AppearanceObject GetCellStyle(TreeListNode node, TreeListColumn column)
        {
            var appearance = new Utils.AppearanceObject();
            appearance.Font = Font;
            var args = new GetCustomNodeCellStyleEventArgs(column, node, appearance);
            NodeCellStyle?.Invoke(this, args);
            return appearance;
        }

        internal void LayoutChanged() { _view?.ContentChanged(); }

        internal void NodesChanged() { _view?.ContentChanged(); }

        internal void NodesCleared(TreeListNodes nodes)
        {
            if (_focusedNode != null && IsUnder(_focusedNode, nodes)) _focusedNode = null;
            _view?.ContentChanged();
        }

        private static bool IsUnder(TreeListNode node, TreeListNodes nodes)
        {
            if (nodes.ParentNode == null) return true;
            for (var n = node.ParentNode; n != null; n = n.ParentNode) if (n == nodes.ParentNode) return true;
            return false;
        }

        internal void FindPanelChanged()
        {
            _findPanel.Visible = OptionsFind.AlwaysVisible;
            _findPrompt.Text = OptionsFind.FindNullPrompt;
            _findButton.Visible = OptionsFind.ShowFindButton;
            _clearButton.Visible = OptionsFind.ShowClearButton;
            ArrangeFindPanel();
        }

        private void ArrangeFindPanel()
        {
            int x = 4;
            _findPrompt.Location = new Point(x, 7);
            if (_findPrompt.Text.Length > 0) x += _findPrompt.PreferredWidth + 4;
            int right = _findPanel.ClientSize.Width - 4;
            if (_clearButton.Visible) { right -= _clearButton.Width; _clearButton.Location = new Point(right, 3); right -= 4; }
            if (_findButton.Visible) { right -= _findButton.Width; _findButton.Location = new Point(right, 3); right -= 4; }
            _findBox.SetBounds(x, 4, Math.Max(60, right - x), _findBox.Height);
        }

        private void ApplyFind()
        {
            FindText = _findBox.Text.Trim();
            _view.ContentChanged();
        }

        // ---- cell check boxes ------------------------------------------------------------------------------

        private TreeListNode _watchedNode;
        private int _watchedColumn = -1;
        private bool _watchedWritten;

        internal void CellValueWritten(TreeListNode node, int columnIndex)
        {
            if (node == _watchedNode && columnIndex == _watchedColumn) _watchedWritten = true;
            _view?.ContentChanged();
        }

        internal static bool IsChecked(object value)
        {
            if (value is bool) return (bool)value;
            var text = value as string;
            return text != null && string.Equals(text.Trim(), "true", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>Whether a click on the cell toggles it: a shown check box, in an editable column.</summary>
        internal static bool IsToggleable(TreeListColumn column, RepositoryItemCheckEdit item)
        {
            return item != null && item.ShowsBox && !item.ReadOnly && column.OptionsColumn.AllowEdit && column.OptionsColumn.AllowFocus && !column.OptionsColumn.ReadOnly;
        }

        /// <summary>
        /// Toggles a check box cell as an in-place editor does: the focused node is the clicked one, an editor
        /// takes the opposite of the stored value and raises the item's CheckedChanged (sender: the editor); the
        /// editor's value is then stored, unless a handler wrote the cell itself.
        /// </summary>
        internal void ToggleCheck(TreeListNode node, TreeListColumn column, RepositoryItemCheckEdit item)
        {
            FocusedNode = node;
            bool wasChecked = IsChecked(node.GetValue(column.AbsoluteIndex));
            using (var editor = new CheckEdit())
            {
                editor.Checked = wasChecked;
                editor.Properties = item;
                _watchedNode = node;
                _watchedColumn = column.AbsoluteIndex;
                _watchedWritten = false;
                try
                {
                    editor.Checked = !wasChecked;
                }
                finally
                {
                    _watchedNode = null;
                    _watchedColumn = -1;
                }
                if (!_watchedWritten) node.SetValue(column.AbsoluteIndex, editor.Checked);
            }
        }
    }
}
