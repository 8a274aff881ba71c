// Stand-in for DevExpress.XtraTreeList.Nodes (DevExpress WinForms): the nodes of a tree list, each holding one
// value per column, its child nodes, its image and its expanded state.
using System;
using System.Collections;
using System.Collections.Generic;
using DevExpress.XtraTreeList.Columns;

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode
    {
        private object[] _values = new object[0];
        private int _imageIndex = -1;
        private bool _expanded;

        internal TreeListNode(TreeList treeList, TreeListNode parentNode, object nodeData)
        {
            TreeList = treeList;
            ParentNode = parentNode;
            Nodes = new TreeListNodes(treeList, this);
            var values = nodeData as IEnumerable;
            if (values != null && !(nodeData is string))
            {
                var list = new List<object>();
                foreach (var value in values) list.Add(value);
                _values = list.ToArray();
            }
            else if (nodeData != null) _values = new[] { nodeData };
        }

        public TreeList TreeList { get; }
        public TreeListNode ParentNode { get; internal set; }
        public TreeListNodes Nodes { get; }

        /// <summary>0 for a root node, 1 for its children, and so on.</summary>
        public int Level { get { return ParentNode == null ? 0 : ParentNode.Level + 1; } }

        public bool HasChildren { get { return Nodes.Count > 0; } }

        /// <summary>Index of the node's picture in the tree list's SelectImageList, -1 for none.</summary>
        public int ImageIndex
        {
            get { return _imageIndex; }
            set { _imageIndex = value; TreeList?.NodesChanged(); }
        }

        public bool Expanded
        {
            get { return _expanded; }
            set { _expanded = value; TreeList?.NodesChanged(); }
        }

        /// <summary>A selected node is the tree list's focused node (one node is selected at a time).</summary>
        public bool Selected
        {
            get { return TreeList != null && TreeList.FocusedNode == this; }
            set
            {
                if (TreeList == null) return;
                if (value) TreeList.FocusedNode = this;
                else if (TreeList.FocusedNode == this) TreeList.FocusedNode = null;
            }
        }

        /// <summary>The value of a cell: the column is given by its index, its field name or itself.</summary>
        public object this[object columnId]
        {
            get { return GetValue(columnId); }
            set { SetValue(columnId, value); }
        }

        public object GetValue(object columnId)
        {
            int index = ColumnIndex(columnId);
            return index >= 0 && index < _values.Length ? _values[index] : null;
        }

        public void SetValue(object columnId, object value)
        {
            int index = ColumnIndex(columnId);
            if (index < 0) throw new ArgumentException("No such column: " + columnId);
            if (index >= _values.Length) Array.Resize(ref _values, index + 1);
            _values[index] = value;
            TreeList?.CellValueWritten(this, index);
        }

        /// <summary>Expands the node and every node below it.</summary>
        public void ExpandAll()
        {
            _expanded = true;
            foreach (TreeListNode child in Nodes) child.ExpandAll();
            TreeList?.NodesChanged();
        }

        private int ColumnIndex(object columnId)
        {
            var column = columnId as TreeListColumn;
            if (column != null) return column.AbsoluteIndex;
            var fieldName = columnId as string;
            if (fieldName != null)
            {
                var found = TreeList?.Columns[fieldName];
                return found == null ? -1 : found.AbsoluteIndex;
            }
            return Convert.ToInt32(columnId);
        }
    }

    public class TreeListNodes : IEnumerable<TreeListNode>
    {
        private readonly List<TreeListNode> _nodes = new List<TreeListNode>();

        internal TreeListNodes(TreeList treeList, TreeListNode parentNode)
        {
            TreeList = treeList;
            ParentNode = parentNode;
        }

        public TreeList TreeList { get; }
        public TreeListNode ParentNode { get; }

        public int Count { get { return _nodes.Count; } }

        public TreeListNode this[int index] { get { return _nodes[index]; } }

        /// <summary>Adds a node whose cells take the given values (an array: one value per column, in column order).</summary>
        public TreeListNode Add(object nodeData)
        {
            var node = new TreeListNode(TreeList, ParentNode, nodeData);
            _nodes.Add(node);
            TreeList?.NodesChanged();
            return node;
        }

        public void Remove(TreeListNode node)
        {
            if (!_nodes.Remove(node)) return;
            var focused = TreeList?.FocusedNode;
            if (focused != null && (focused == node || IsBelow(focused, node))) TreeList.FocusedNode = null;
            TreeList?.NodesChanged();
        }

        private static bool IsBelow(TreeListNode node, TreeListNode ancestor)
        {
            for (var parent = node.ParentNode; parent != null; parent = parent.ParentNode) if (parent == ancestor) return true;
            return false;
        }

        public void Clear()
        {
            _nodes.Clear();
            TreeList?.NodesCleared(this);
        }

        public IEnumerator<TreeListNode> GetEnumerator() { return _nodes.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
