/*
 * Holds the settings of the data grid's columns and keeps column and collection linked. Each
 * property setter of a column calls Changed, which, only while the column sits in a
 * GanttDataColumnCollection, raises that collection's Changed event; changes to the ValueList
 * contents raise nothing. The collection sets the owner link on insert, replacement and
 * deserialization and clears it on removal and clearing, so edits to a removed column stay silent.
 * Lookups by key scan the list and return the first match, and two static factories build the
 * default task and resource column sets.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A column of the gantt data grid: the item value it shows (by key: a field such as
    /// "Text" or "StartDate", or the name of a user property), caption, width, alignment and
    /// an optional list of values offered when editing.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class GanttDataColumn
    {
        /// <summary>
        /// Never null: both the constructors and the Key setter turn null into an empty string.
        /// </summary>
        private string m_Key = "";
        private string m_Caption = "";
        /// <summary>
        /// The setter clamps widths to at least 8, but the constructors store the given width
        /// unchanged.
        /// </summary>
        private int m_Width = 100;
        private bool m_Visible = true;
        private bool m_ReadOnly;
        private StringAlignment m_TextAlignment = StringAlignment.Near;
        /// <summary>
        /// Zero means no position yet; GanttDataColumnCollection.InsertItem then replaces it with
        /// the column count.
        /// </summary>
        private int m_Position;
        private string m_Format = "";
        /// <summary>
        /// The getter replaces a null list with an empty one, so callers always receive a list they
        /// can fill.
        /// </summary>
        private List<ValueListItem> m_ValueList = new List<ValueListItem>();

        /// <summary>
        /// Not serialized; the collection sets it again in OnColumnsDeserialized, and it stays null
        /// for a column outside any collection.
        /// </summary>
        [NonSerialized]
        internal GanttDataColumnCollection m_Owner;

        public GanttDataColumn()
        {
        }

        /// <summary>
        /// Null key and caption become empty strings; the width is not clamped here.
        /// </summary>
        public GanttDataColumn(string key, string caption, int width)
        {
            m_Key = key ?? "";
            m_Caption = caption ?? "";
            m_Width = width;
        }

        public GanttDataColumn(string key, string caption, int width, bool visible, bool readOnly)
            : this(key, caption, width)
        {
            m_Visible = visible;
            m_ReadOnly = readOnly;
        }

        public string Key
        {
            get { return m_Key; }
            set { m_Key = value ?? ""; Changed(); }
        }

        public string Caption
        {
            get { return m_Caption; }
            set { m_Caption = value ?? ""; Changed(); }
        }

        public int Width
        {
            get { return m_Width; }
            // Example: setting 5 stores 8, while setting 120 stores 120; Changed follows in both
            // cases.
            set { m_Width = Math.Max(8, value); Changed(); }
        }

        public bool Visible
        {
            get { return m_Visible; }
            set { m_Visible = value; Changed(); }
        }

        public bool ReadOnly
        {
            get { return m_ReadOnly; }
            set { m_ReadOnly = value; Changed(); }
        }

        /// <summary>
        /// Horizontal alignment of the cell text.
        /// </summary>
        public StringAlignment TextAlignment
        {
            get { return m_TextAlignment; }
            set { m_TextAlignment = value; Changed(); }
        }

        /// <summary>
        /// Display order of the column (lower first; equal positions keep the list order).
        /// </summary>
        public int Position
        {
            get { return m_Position; }
            set { m_Position = value; Changed(); }
        }

        /// <summary>
        /// Format string for dates and numbers (empty: the grid's default).
        /// </summary>
        public string Format
        {
            get { return m_Format; }
            set { m_Format = value ?? ""; Changed(); }
        }

        /// <summary>
        /// Values offered in a drop-down when the cell is edited (empty: free text).
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<ValueListItem> ValueList
        {
            get
            {
                if (m_ValueList == null) m_ValueList = new List<ValueListItem>();
                return m_ValueList;
            }
        }

        /// <summary>
        /// Writes the position without calling Changed, so an insert raises only the collection's
        /// single Changed.
        /// </summary>
        internal void SetPositionDirect(int position)
        {
            m_Position = position;
        }

        /// <summary>
        /// A column not in a collection has no owner, so its changes notify nobody.
        /// </summary>
        private void Changed()
        {
            if (m_Owner != null) m_Owner.RaiseChanged();
        }

        public override string ToString()
        {
            // Falls back to the key when the caption is empty.
            return string.IsNullOrEmpty(m_Caption) ? m_Key : m_Caption;
        }
    }

    /// <summary>
    /// The columns of the gantt data grid, found by key.
    /// </summary>
    [Serializable]
    public class GanttDataColumnCollection : Collection<GanttDataColumn>
    {
        /// <summary>
        /// Not serialized, so handlers must subscribe again after the collection is loaded.
        /// </summary>
        [field: NonSerialized]
        public event EventHandler Changed;

        /// <summary>
        /// The column with the given key, or null.
        /// </summary>
        public GanttDataColumn this[string key]
        {
            // Linear scan returning the first column whose key matches; a null key matches none,
            // because column keys are never null.
            get
            {
                foreach (GanttDataColumn c in this)
                {
                    if (c.Key == key) return c;
                }
                return null;
            }
        }

        public bool ContainsKey(string key)
        {
            return this[key] != null;
        }

        public int IndexOfKey(string key)
        {
            for (int i = 0; i < Count; i++)
            {
                if (this[i].Key == key) return i;
            }
            return -1;
        }

        public GanttDataColumn Add(string key, string caption, int width)
        {
            GanttDataColumn c = new GanttDataColumn(key, caption, width);
            Add(c);
            return c;
        }

        /// <summary>
        /// Returns false when no column has the key; only the first matching column is removed.
        /// </summary>
        public bool Remove(string key)
        {
            GanttDataColumn c = this[key];
            return c != null && Remove(c);
        }

        protected override void InsertItem(int index, GanttDataColumn item)
        {
            if (item == null) throw new ArgumentNullException("item");
            base.InsertItem(index, item);
            // The owner is set after the base insert, so the position assignment below already
            // raises nothing through Changed.
            item.m_Owner = this;
            // Count already includes the new column: inserting into an empty collection gives
            // Position 1, the third column added gives 3.
            if (item.Position == 0) item.SetPositionDirect(Count);
            RaiseChanged();
        }

        protected override void SetItem(int index, GanttDataColumn item)
        {
            if (item == null) throw new ArgumentNullException("item");
            // A replacing column keeps whatever Position it carries; only insertion assigns one.
            base.SetItem(index, item);
            item.m_Owner = this;
            RaiseChanged();
        }

        protected override void RemoveItem(int index)
        {
            // The link is cleared before removal, so later edits to the removed column raise
            // nothing.
            this[index].m_Owner = null;
            base.RemoveItem(index);
            RaiseChanged();
        }

        protected override void ClearItems()
        {
            // Unlinks every column first, then raises a single Changed for the whole clear.
            foreach (GanttDataColumn c in this) c.m_Owner = null;
            base.ClearItems();
            RaiseChanged();
        }

        internal void RaiseChanged()
        {
            EventHandler handler = Changed;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        [System.Runtime.Serialization.OnDeserialized]
        private void OnColumnsDeserialized(System.Runtime.Serialization.StreamingContext context)
        {
            // The owner field is not serialized, so every column is linked again here once loading
            // completes.
            foreach (GanttDataColumn c in this) c.m_Owner = this;
        }

        /// <summary>
        /// Standard task columns: name, start and end (date and time), duration, percent done,
        /// key, task type and milestone; the time, key, type and milestone columns start hidden.
        /// </summary>
        public static GanttDataColumnCollection CreateDefaultTaskColumns()
        {
            // Each column is added with Position 0, so the ten columns receive positions 1 to 10
            // in the order added.
            GanttDataColumnCollection c = new GanttDataColumnCollection();
            c.Add(new GanttDataColumn("Text", Properties.Resources.ColumnTask, 180));
            c.Add(new GanttDataColumn("StartDate", Properties.Resources.LabelStartDate, 80));
            // Hidden but editable; the Key column below is both hidden and read-only.
            c.Add(new GanttDataColumn("StartTime", Properties.Resources.ColumnStartTime, 50, false, false));
            c.Add(new GanttDataColumn("EndDate", Properties.Resources.LabelEndDate, 80));
            c.Add(new GanttDataColumn("EndTime", Properties.Resources.ColumnEndTime, 50, false, false));
            c.Add(new GanttDataColumn("Duration", Properties.Resources.LabelDuration, 70));
            c.Add(new GanttDataColumn("PercentDone", Properties.Resources.LabelPercentDone, 50));
            c.Add(new GanttDataColumn("Key", Properties.Resources.ColumnKey, 100, false, true));
            c.Add(new GanttDataColumn("TaskType", Properties.Resources.LabelTaskType, 90, false, false));
            c.Add(new GanttDataColumn("Milestone", Properties.Resources.LabelMilestone, 60, false, false));
            // Looked up after adding; setting alignment calls Changed, which reaches no handler on
            // this fresh collection.
            c["Duration"].TextAlignment = StringAlignment.Far;
            c["PercentDone"].TextAlignment = StringAlignment.Far;
            return c;
        }

        /// <summary>
        /// Standard resource columns: name, role, cost per hour, start, end and key.
        /// </summary>
        public static GanttDataColumnCollection CreateDefaultResourceColumns()
        {
            // The six columns receive positions 1 to 6 in the order added.
            GanttDataColumnCollection c = new GanttDataColumnCollection();
            c.Add(new GanttDataColumn("Text", Properties.Resources.ColumnResource, 180));
            c.Add(new GanttDataColumn("Role", Properties.Resources.LabelRole, 90));
            c.Add(new GanttDataColumn("CostPerHour", Properties.Resources.LabelCostPerHour, 70));
            // Start and end are shown but read-only in the resource grid.
            c.Add(new GanttDataColumn("StartDate", Properties.Resources.LabelStartDate, 80, true, true));
            c.Add(new GanttDataColumn("EndDate", Properties.Resources.LabelEndDate, 80, true, true));
            c.Add(new GanttDataColumn("Key", Properties.Resources.ColumnKey, 100, false, true));
            // Right-aligns the numeric cost column, as the task set does for duration and percent.
            c["CostPerHour"].TextAlignment = StringAlignment.Far;
            return c;
        }
    }
}
