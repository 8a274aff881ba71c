// Stand-in for DevExpress.XtraEditors.Repository (DevExpress WinForms): the editor settings ("repository
// items") that a tree list uses to show and edit its cells, here the check box editor.
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace DevExpress.XtraEditors.Controls
{
    /// <summary>UserDefined draws the check glyphs the item is given (an item given none shows no box); the
    /// numbered styles are drawn glyph styles, shown here as the standard box.</summary>
    public enum CheckStyles { Standard, UserDefined, Style14 }
}

namespace DevExpress.XtraEditors
{
    public enum FilterEditorViewMode { Visual, Text, VisualAndText, Table }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Settings of an in-place editor, shared by the cells that use it.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; } = "";
        public bool ReadOnly { get; set; }

        /// <summary>The control that holds the item (the tree list it was added to).</summary>
        public object OwnerEdit { get; internal set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A check box editor. CheckedChanged is raised by the editor (the sender) that toggles a cell.</summary>
    public class RepositoryItemCheckEdit : RepositoryItem
    {
        public Controls.CheckStyles CheckStyle { get; set; } = Controls.CheckStyles.Standard;

        public event EventHandler CheckedChanged;

        /// <summary>A user-defined style without its own glyphs shows no box at all.</summary>
        internal bool ShowsBox { get { return CheckStyle != Controls.CheckStyles.UserDefined; } }

        internal void RaiseCheckedChanged(object editor)
        {
            CheckedChanged?.Invoke(editor, EventArgs.Empty);
        }
    }

    public class RepositoryItemCollection : System.Collections.ObjectModel.Collection<RepositoryItem>
    {
        private readonly object _owner;

        internal RepositoryItemCollection(object owner) { _owner = owner; }

        protected override void InsertItem(int index, RepositoryItem item)
        {
            item.OwnerEdit = _owner;
            base.InsertItem(index, item);
        }

        public void AddRange(IEnumerable<RepositoryItem> items)
        {
            foreach (var item in items) Add(item);
        }
    }
}
