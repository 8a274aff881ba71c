/*
 * Provides in-place cell editing and converts cell values between item data and text.
 * BeginEditCell checks the edit permissions, maps a resource-view bar to its task and raises
 * BeforeEdit. It then places a TextBox, or a ComboBox when the column has a value list, over the
 * cell. Enter, leaving the editor or choosing a list entry runs CommitEdit, and Escape runs
 * CancelEdit. CommitEdit raises UpdatingItem and closes the editor; if the text changed, it sets
 * an undo point and writes through SetItemValue while item layout is suspended. GetItemProperty
 * and GetDisplayText turn a user property or an item field into cell text, and SetItemValue parses
 * text back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Cell values of the data grid: reading them from items, showing them and writing edited
    /// text back.
    /// </summary>
    public partial class GanttDataGrid
    {
        /// <summary>
        /// The open editor. IsEditing reports whether it is non-null. CloseEditor clears it before
        /// removing the control, so a Leave raised during removal no longer matches it.
        /// </summary>
        private Control m_EditControl;
        /// <summary>
        /// Set by BeginEditCell and never cleared by CloseEditor, so it still holds the column
        /// after the edit has ended.
        /// </summary>
        private GanttDataColumn m_EditDataColumn;
        private GanttItem m_EditItem;
        /// <summary>
        /// True while CommitEdit runs. Removing the focused editor can raise Leave, and this flag
        /// stops that event from starting a second commit.
        /// </summary>
        private bool m_Committing;

        #region editing

        [Browsable(false)]
        public bool IsEditing
        {
            get { return m_EditControl != null; }
        }

        /// <summary>
        /// The text box or drop-down of the running edit, or null.
        /// </summary>
        [Browsable(false)]
        public Control EditControl
        {
            get { return m_EditControl; }
        }

        /// <summary>
        /// The column of the running (or last) edit.
        /// </summary>
        [Browsable(false)]
        public GanttDataColumn EditDataColumn
        {
            get { return m_EditDataColumn; }
        }

        /// <summary>
        /// The item of the running (or last) edit.
        /// </summary>
        [Browsable(false)]
        public GanttItem EditItem
        {
            get { return m_EditItem; }
        }

        /// <summary>
        /// Opens an editor on a cell (a drop-down when the column has a value list).
        /// </summary>
        public bool BeginEditCell(int row, GanttDataColumn column)
        {
            // An edit needs both the grid and the chart control to allow editing, and the column
            // must not be read-only.
            if (m_GanttControl == null || column == null || !m_AllowEdit || !m_GanttControl.AllowEdit || column.ReadOnly) return false;
            if (!IsEditableKey(column.Key)) return false;
            GanttItem item = m_GanttControl.ItemByRowIndex(row);
            if (item == null) return false;
            // Resource header rows are not editable. A bar that is not in Tasks is looked up by
            // key and replaced by the task it shows.
            TaskItem bar = item as TaskItem;
            if (bar != null && bar.IsResourceHeaderItem) return false;
            if (bar != null && !m_GanttControl.Tasks.Contains(bar))
            {
                // A bar of the resource view edits its task.
                item = m_GanttControl.Tasks.FindItemByKey(bar.Key);
                if (item == null) return false;
            }
            // A running edit on another cell is committed before BeforeEdit is raised, so only one
            // editor exists at a time.
            CommitEdit();
            if (BeforeEdit != null)
            {
                GanttItemCancelEventArgs e = new GanttItemCancelEventArgs(item);
                BeforeEdit(this, e);
                if (e.Cancel) return false;
            }
            // CellBounds is empty when the column is not among the visible columns. A cell under
            // the header scrolls its row into view, and the bounds are recomputed because RowTop
            // depends on the scroll offset.
            Rectangle cell = CellBounds(row, column);
            if (cell.IsEmpty) return false;
            if (cell.Top < HeaderHeight) m_GanttControl.EnsureRowindexVisible(row);
            cell = CellBounds(row, column);

            // CommitEdit reads the item and column from these fields, not from the editor.
            m_EditItem = item;
            m_EditDataColumn = column;
            string text = GetDisplayText(item, column);
            Control editor;
            if (column.ValueList.Count > 0)
            {
                ComboBox combo = new ComboBox();
                combo.DropDownStyle = ComboBoxStyle.DropDown;
                foreach (ValueListItem vl in column.ValueList) combo.Items.Add(vl);
                combo.Text = text;
                // SelectionChangeCommitted fires while the ComboBox is still handling the choice.
                // BeginInvoke defers CommitEdit, which disposes the combo, until that handling has
                // finished.
                combo.SelectionChangeCommitted += (s, e) => BeginInvoke(new MethodInvoker(CommitEdit));
                editor = combo;
            }
            else
            {
                TextBox box = new TextBox();
                box.BorderStyle = BorderStyle.FixedSingle;
                box.Text = text;
                box.SelectAll();
                editor = box;
            }
            editor.Font = Font;
            // The editor is at least as tall as its preferred size, so it is fully visible even in
            // a low row.
            editor.Bounds = new Rectangle(cell.X, cell.Y, cell.Width, Math.Max(cell.Height, editor.PreferredSize.Height));
            editor.KeyDown += Editor_KeyDown;
            editor.Leave += Editor_Leave;
            // The editor is stored before it gets focus, because Editor_Leave only commits for the
            // stored control.
            m_EditControl = editor;
            Controls.Add(editor);
            editor.Focus();
            if (IsEditingChanged != null) IsEditingChanged(this, EventArgs.Empty);
            return true;
        }

        private void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                // The key is suppressed so the editor never receives it. CloseEditor unhooks
                // Leave, so the Focus call that follows does not commit again.
                e.Handled = true;
                e.SuppressKeyPress = true;
                CommitEdit();
                Focus();
            }
            else if (e.KeyCode == Keys.Escape)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                CancelEdit();
                Focus();
            }
        }

        private void Editor_Leave(object sender, EventArgs e)
        {
            // A Leave from an editor that is no longer the current one is ignored.
            if (ReferenceEquals(sender, m_EditControl)) CommitEdit();
        }

        /// <summary>
        /// Writes the edited text to the item (one undo step) and closes the editor. A handler of
        /// UpdatingItem may cancel; then nothing is written.
        /// </summary>
        public void CommitEdit()
        {
            if (m_EditControl == null || m_Committing) return;
            m_Committing = true;
            try
            {
                GanttItem item = m_EditItem;
                GanttDataColumn column = m_EditDataColumn;
                // The text is read here, before CloseEditor disposes the control.
                string text = m_EditControl.Text;
                object listValue = null;
                ComboBox combo = m_EditControl as ComboBox;
                // A list value is used only while the combo text still equals the selected entry's
                // text. If the user typed something else after choosing, the typed text is parsed
                // instead.
                if (combo != null && combo.SelectedItem is ValueListItem && ((ValueListItem)combo.SelectedItem).Text == text)
                {
                    listValue = ((ValueListItem)combo.SelectedItem).Value;
                }
                bool cancel = false;
                if (UpdatingItem != null)
                {
                    GanttItemCancelEventArgs e = new GanttItemCancelEventArgs(item);
                    UpdatingItem(this, e);
                    cancel = e.Cancel;
                }
                // The editor closes on every path, including a cancel from UpdatingItem, before
                // anything is written.
                CloseEditor();
                if (cancel || item == null || m_GanttControl == null) return;
                // Unchanged text writes nothing and sets no undo point. For example, a cell
                // showing "50%" that is committed as "50%" returns here.
                if (text == GetDisplayText(item, column)) return;
                // The undo point comes before the write, so one Undo reverts both the value and
                // the items moved by AutoMoveItemsUpdate.
                m_GanttControl.HistorySetUndoPoint();
                bool written;
                m_GanttControl.SuspendItemLayout();
                try
                {
                    written = SetItemValue(item, column, text, listValue);
                    if (written) m_GanttControl.AutoMoveItemsUpdate();
                }
                finally
                {
                    // Layout resumes in finally, so an exception from a setter still ends the
                    // suspension.
                    m_GanttControl.ResumeItemLayout();
                }
                if (!written)
                {
                    // Text that SetItemValue rejects is shown in the message.
                    Helpers.ErrMsgBox(string.Format(Properties.Resources.Message_InvalidValue, text));
                    return;
                }
                // In the Resources view, the bars are rebuilt so they show the changed task.
                if (m_GanttControl.ViewMode == Gantt.ViewModes.Resources) m_GanttControl.CreateResourceBars();
                m_GanttControl.Invalidate();
                if (ItemUpdated != null) ItemUpdated(this, new GanttItemEventArgs(item));
                m_GanttControl.RaiseItemsChanged();
                Invalidate();
            }
            finally
            {
                // Reset in finally, so an exception during a commit does not block every later
                // commit.
                m_Committing = false;
            }
        }

        /// <summary>
        /// Closes the editor without writing anything.
        /// </summary>
        public void CancelEdit()
        {
            // Unlike CommitEdit, cancelling raises no UpdatingItem.
            if (m_EditControl == null) return;
            CloseEditor();
        }

        private void CloseEditor()
        {
            Control editor = m_EditControl;
            if (editor == null) return;
            // The field is cleared and the handlers are unhooked before Controls.Remove, because
            // removing the focused editor can move focus and raise Leave.
            m_EditControl = null;
            editor.Leave -= Editor_Leave;
            editor.KeyDown -= Editor_KeyDown;
            Controls.Remove(editor);
            editor.Dispose();
            if (IsEditingChanged != null) IsEditingChanged(this, EventArgs.Empty);
            Invalidate();
        }

        #endregion

        #region values

        private static bool IsEditableKey(string key)
        {
            // Key, Icons and RowIndex are never editable, whatever the column's ReadOnly setting.
            return key != "Key" && key != "Icons" && key != "RowIndex";
        }

        /// <summary>
        /// The value shown in a column for an item: a user property of that name when the item
        /// has one, else the item field named by the key (null when there is none).
        /// </summary>
        public object GetItemProperty(GanttItem item, string key)
        {
            if (item == null || key == null) return null;
            // A user property wins over an item field of the same name.
            if (item.HasProperty(key)) return item.GetProperty(key);
            TaskItem t = item as TaskItem;
            ResourceItem r = item as ResourceItem;
            switch (key)
            {
                case "Text": return item.Text;
                case "Description": return item.Description;
                case "Key": return item.Key;
                case "RowIndex": return item.RowIndex;
                case "StartDate":
                case "StartTime":
                    // MaxValue as a start and MinValue as an end count as unset, so the value is
                    // null and the cell shows empty.
                    return item.StartDate == DateTime.MaxValue ? (object)null : item.StartDate;
                case "EndDate":
                case "EndTime":
                    return item.EndDate == DateTime.MinValue ? (object)null : item.EndDate;
                case "Duration": return item.Duration;
                // Task-only fields return null for other item types, so those cells show empty.
                case "PercentDone": return t == null ? (object)null : t.PercentDone;
                case "Milestone": return t == null ? (object)null : t.IsMilestone;
                case "TaskType": return t == null ? (object)null : t.TaskType;
                case "DurationType": return t == null ? (object)null : t.DurationType;
                case "Status": return t == null ? (object)null : t.Status;
                case "Priority": return t == null ? (object)null : t.Priority;
                case "ASAP": return t == null ? (object)null : t.ASAP;
                case "Resources":
                    if (t == null) return null;
                    // Relations without a resource are skipped. A task without resources gives an
                    // empty string.
                    System.Collections.Generic.List<string> names = new System.Collections.Generic.List<string>();
                    foreach (ResourceRelation rel in t.Resources)
                    {
                        if (rel.Resource != null) names.Add(rel.Resource.Text);
                    }
                    return string.Join(", ", names.ToArray());
                case "Role": return r == null ? null : r.Role;
                case "CostPerHour": return r == null ? (object)null : r.CostPerHour;
                default: return null;
            }
        }

        /// <summary>
        /// The text shown in a cell.
        /// </summary>
        public string GetDisplayText(GanttItem item, GanttDataColumn column)
        {
            object value = GetItemProperty(item, column.Key);
            if (value == null) return "";
            // The per-key formatting below applies only to fields. A user property with such a key
            // goes to the value list and format lookup.
            bool property = item.HasProperty(column.Key);
            if (!property)
            {
                TaskItem t = item as TaskItem;
                switch (column.Key)
                {
                    case "StartDate":
                    case "EndDate":
                        DateTime d = (DateTime)value;
                        // At Day granularity, a task from midnight of day 3 to midnight of day 5
                        // shows day 4 as its end. SetItemValue adds the day back.
                        if (column.Key == "EndDate" && (m_GanttControl == null || m_GanttControl.Granularity == Granularities.Day) && d.TimeOfDay == TimeSpan.Zero && item.EndDate > item.StartDate)
                        {
                            // A whole-day end at midnight is shown as the last day covered.
                            d = d.AddDays(-1);
                        }
                        // Without a column format, dates use the short date pattern "d" and times
                        // use the short time pattern "t", in the current culture.
                        return d.ToString(string.IsNullOrEmpty(column.Format) ? "d" : column.Format, CultureInfo.CurrentCulture);
                    case "StartTime":
                    case "EndTime":
                        return ((DateTime)value).ToString(string.IsNullOrEmpty(column.Format) ? "t" : column.Format, CultureInfo.CurrentCulture);
                    case "Duration":
                        // A milestone shows no duration.
                        if (t != null && t.IsMilestone) return "";
                        return t == null ? Helpers.TimeSpan2String((TimeSpan)value) : t.DurationForDisplay;
                    case "PercentDone":
                        // PercentDone is stored as a fraction, so 0.5 shows as "50%".
                        return ((double)value * 100).ToString("0", CultureInfo.CurrentCulture) + "%";
                    case "Milestone":
                    case "ASAP":
                        // True shows as "x" and false as an empty cell. SetItemValue reads "x"
                        // back as true.
                        return (bool)value ? "x" : "";
                    case "CostPerHour":
                        return ((double)value).ToString(string.IsNullOrEmpty(column.Format) ? "N2" : column.Format, CultureInfo.CurrentCulture);
                }
            }
            // A non-null list value equal to the value supplies the list text.
            foreach (ValueListItem vl in column.ValueList)
            {
                if (Equals(vl.Value, value) && !ReferenceEquals(vl.Value, null)) return vl.Text;
            }
            // Otherwise the column format is used when the value supports it, else plain culture
            // conversion.
            IFormattable f = value as IFormattable;
            if (f != null && !string.IsNullOrEmpty(column.Format)) return f.ToString(column.Format, CultureInfo.CurrentCulture);
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Writes a text typed into a cell to the item; false when the text is not valid for the
        /// column. A user property column (any key of no item field) stores the text (or the
        /// chosen list value) as the property; a field's column writes the field, even where the
        /// item mirrors it in a property of that name.
        /// </summary>
        public bool SetItemValue(GanttItem item, GanttDataColumn column, string text, object listValue)
        {
            string key = column.Key;
            // Null text is treated as empty.
            text = text ?? "";
            if (!IsKnownField(key))
            {
                // Any key that is not a known field is stored as a user property, with a chosen
                // list value preferred over the text.
                item.SetProperty(key, listValue ?? text);
                return true;
            }
            TaskItem t = item as TaskItem;
            ResourceItem r = item as ResourceItem;
            CultureInfo c = CultureInfo.CurrentCulture;
            switch (key)
            {
                case "Text":
                    item.Text = text;
                    return true;
                case "Description":
                    item.Description = text;
                    return true;
                case "StartDate":
                case "EndDate":
                    {
                        DateTime d;
                        // Date edits require a set start. Only the typed date is used; the time of
                        // day already stored is kept.
                        if (!DateTime.TryParse(text, c, DateTimeStyles.AllowWhiteSpaces, out d) || item.StartDate == DateTime.MaxValue) return false;
                        if (key == "StartDate")
                        {
                            SetTypedStart(item, d.Date + item.StartDate.TimeOfDay);
                        }
                        else
                        {
                            DateTime end = d.Date + item.EndDate.TimeOfDay;
                            // The shown end of a whole-day task is its last day.
                            if (item.Granularity == Granularities.Day && item.EndDate.TimeOfDay == TimeSpan.Zero) end = d.Date.AddDays(1);
                            // An end equal to the start is accepted; an end before it is rejected
                            // and nothing is written.
                            if (end < item.StartDate) return false;
                            item.EndDate = end;
                        }
                        return true;
                    }
                case "StartTime":
                case "EndTime":
                    {
                        DateTime d;
                        // The time is parsed without a date, and only its TimeOfDay is combined
                        // with the item's existing date.
                        if (!DateTime.TryParse(text, c, DateTimeStyles.NoCurrentDateDefault | DateTimeStyles.AllowWhiteSpaces, out d)) return false;
                        if (key == "StartTime") SetTypedStart(item, item.StartDate.Date + d.TimeOfDay);
                        else
                        {
                            DateTime end = item.EndDate.Date + d.TimeOfDay;
                            if (end < item.StartDate) return false;
                            item.EndDate = end;
                        }
                        return true;
                    }
                case "Duration":
                    {
                        if (t == null) return false;
                        TimeSpan duration;
                        TaskItem.DurationTypes type = t.DurationType;
                        // The text is parsed with the task's duration type as the starting type.
                        if (!Helpers.TryParseDuration(text, out duration, ref type, false)) return false;
                        t.Duration = duration;
                        return true;
                    }
                case "PercentDone":
                    {
                        if (t == null) return false;
                        double p;
                        // The percent sign is stripped, so "50%" or "50" becomes 0.5.
                        if (!double.TryParse(text.Replace("%", "").Trim(), NumberStyles.Float, c, out p)) return false;
                        t.PercentDone = p / 100.0;
                        return true;
                    }
                case "Milestone":
                case "ASAP":
                    {
                        if (t == null) return false;
                        // Empty text, "0" and "false" in any case give false. Any other text, such
                        // as "x", gives true.
                        bool b = text.Trim().Length > 0 && text.Trim() != "0" && !string.Equals(text.Trim(), bool.FalseString, StringComparison.OrdinalIgnoreCase);
                        if (key == "Milestone") t.IsMilestone = b;
                        else t.ASAP = b;
                        return true;
                    }
                case "TaskType":
                    {
                        if (t == null) return false;
                        TaskItem.TaskTypes type;
                        // A chosen list value wins. Otherwise, spaces are removed and the name is
                        // parsed case-insensitively, so a name typed with spaces between words
                        // matches.
                        if (listValue is TaskItem.TaskTypes) t.TaskType = (TaskItem.TaskTypes)listValue;
                        else if (Enum.TryParse(text.Replace(" ", ""), true, out type)) t.TaskType = type;
                        else return false;
                        return true;
                    }
                case "Role":
                    if (r == null) return false;
                    r.Role = text;
                    return true;
                case "CostPerHour":
                    {
                        double cost;
                        // Thousands separators of the current culture are accepted. With an en-US
                        // culture, "1,234.50" becomes 1234.5.
                        if (r == null || !double.TryParse(text, NumberStyles.Float | NumberStyles.AllowThousands, c, out cost)) return false;
                        r.CostPerHour = cost;
                        return true;
                    }
            }
            return false;
        }

        /// <summary>
        /// A start typed moves a task with its duration (the end follows). An ASAP task, which
        /// the scheduling puts at the earliest start its constraints allow, keeps it as its
        /// "not earlier than" start rule.
        /// </summary>
        private static void SetTypedStart(GanttItem item, DateTime start)
        {
            TaskItem t = item as TaskItem;
            if (t == null)
            {
                item.StartDate = start;
                return;
            }
            // The start is set between BeginEdit and EndEdit(true). EarliestStartDate copies
            // StartDate only after EndEdit, so it gets the value the task holds once the edit has
            // ended.
            t.BeginEdit();
            t.StartDate = start;
            t.EndEdit(true);
            if (t.ASAP) t.EarliestStartDate = t.StartDate;
        }

        /// <summary>
        /// These keys must match the cases of SetItemValue. A key missing here is stored as a user
        /// property instead of being written to its field.
        /// </summary>
        private static bool IsKnownField(string key)
        {
            switch (key)
            {
                case "Text":
                case "Description":
                case "StartDate":
                case "EndDate":
                case "StartTime":
                case "EndTime":
                case "Duration":
                case "PercentDone":
                case "Milestone":
                case "ASAP":
                case "TaskType":
                case "Role":
                case "CostPerHour":
                    return true;
                default:
                    return false;
            }
        }

        #endregion
    }
}
