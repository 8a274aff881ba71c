// Stand-in for DevExpress.XtraPivotGrid fields (DevExpress WinForms): a field of a pivot grid names a column
// of the data source and says in which area it sits (rows, columns, filter, data), how its values are
// summarised, formatted and filtered.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using DevExpress.Data.PivotGrid;
using DevExpress.Utils;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.Data.PivotGrid
{
    /// <summary>
    /// Only five summary kinds exist in this stub, whereas the DevExpress PivotSummaryType enum
    /// also has others such as StdDev, Var and Custom.
    /// </summary>
    public enum PivotSummaryType { Count, Sum, Min, Max, Average }
}

namespace DevExpress.XtraPivotGrid.Customization
{
    public enum CustomizationFormStyle { Simple, Excel2007 }
}

namespace DevExpress.XtraPivotGrid
{
    public enum PivotArea { RowArea, ColumnArea, FilterArea, DataArea }

    public enum AllowHideFieldsType { Never, Always, WhenCustomizationFormVisible }

    /// <summary>Excluded: the listed values are left out; Included: only the listed values are kept.</summary>
    public enum PivotFilterType { Excluded, Included }

    /// <summary>The values a field filters on (compared by their invariant text).</summary>
    public class PivotGridFieldFilterValues
    {
        private readonly HashSet<string> _values = new HashSet<string>();
        private readonly PivotGridField _field;
        private PivotFilterType _filterType = PivotFilterType.Excluded;

        internal PivotGridFieldFilterValues(PivotGridField field) { _field = field; }

        public PivotFilterType FilterType
        {
            get { return _filterType; }
            set { _filterType = value; _field.Changed(); }
        }

        public void Clear()
        {
            _values.Clear();
            _field.Changed();
        }

        internal IEnumerable<string> Values { get { return _values; } }

        internal void Add(string key) { _values.Add(key); _field.Changed(); }

        internal void Remove(string key) { _values.Remove(key); _field.Changed(); }

        internal bool IsEmpty { get { return _values.Count == 0; } }

        internal bool Passes(object value)
        {
            bool listed = _values.Contains(Key(value));
            return _filterType == PivotFilterType.Excluded ? !listed : listed;
        }

        internal static string Key(object value)
        {
            if (value == null || value == DBNull.Value) return "";
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>A range of a field's summaries outside which rows are hidden (no range: nothing hidden).</summary>
    public class PivotGridFieldSummaryFilter
    {
        private readonly PivotGridField _field;

        internal PivotGridFieldSummaryFilter(PivotGridField field) { _field = field; }

        internal double? StartValue { get; set; }
        internal double? EndValue { get; set; }

        public void Clear()
        {
            StartValue = null;
            EndValue = null;
            _field.Changed();
        }

        internal bool Passes(object summary)
        {
            if (StartValue == null && EndValue == null) return true;
            if (summary == null) return false;
            double value = Convert.ToDouble(summary);
            return (StartValue == null || value >= StartValue) && (EndValue == null || value <= EndValue);
        }
    }

    public class PivotGridFieldOptions
    {
        public bool ShowInCustomizationForm { get; set; } = true;
    }

    /// <summary>Appearance of the field's cells, totals, grand totals and of its values in the headers.</summary>
    public class PivotGridFieldAppearances
    {
        public AppearanceObject Cell { get; } = new AppearanceObject();
        public AppearanceObject CellTotal { get; } = new AppearanceObject();
        public AppearanceObject CellGrandTotal { get; } = new AppearanceObject();
        public AppearanceObject Value { get; } = new AppearanceObject();
    }

    public class PivotGridField : Component
    {
        private string _caption = "";
        private PivotArea _area = PivotArea.FilterArea;
        private int _areaIndex = -1;
        private bool _visible = true;
        private PivotSummaryType _summaryType = PivotSummaryType.Sum;

        public PivotGridField()
        {
            FilterValues = new PivotGridFieldFilterValues(this);
            SummaryFilter = new PivotGridFieldSummaryFilter(this);
        }

        public PivotGridField(string fieldName, PivotArea area) : this()
        {
            FieldName = fieldName;
            _area = area;
        }

        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";

        public string Caption
        {
            get { return string.IsNullOrEmpty(_caption) ? FieldName : _caption; }
            set { _caption = value ?? ""; Changed(); }
        }

        public PivotArea Area
        {
            get { return _area; }
            set
            {
                if (_area == value) return;
                _area = value;
                _areaIndex = -1;
                Changed();
            }
        }

        /// <summary>Place of the field in its area; a field not placed comes after the placed ones.</summary>
        public int AreaIndex
        {
            get
            {
                if (_areaIndex >= 0 || Collection == null) return _areaIndex >= 0 ? _areaIndex : 0;
                return Collection.NextFreeIndex(this);
            }
            // The stub stores the index as given and leaves the other fields of the area alone, so
            // two fields can share an index; in DevExpress, setting AreaIndex moves the field
            // among the fields of its area.
            set { _areaIndex = value; Changed(); }
        }

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; Changed(); }
        }

        public PivotSummaryType SummaryType
        {
            get { return _summaryType; }
            set { _summaryType = value; Changed(); }
        }

        public FormatInfo CellFormat { get; } = new FormatInfo();
        public PivotGridFieldAppearances Appearance { get; } = new PivotGridFieldAppearances();
        public PivotGridFieldOptions Options { get; } = new PivotGridFieldOptions();
        public PivotGridFieldFilterValues FilterValues { get; }
        public PivotGridFieldSummaryFilter SummaryFilter { get; }

        internal PivotGridFieldCollection Collection { get; set; }
        internal bool AreaIndexSet { get { return _areaIndex >= 0; } }

        internal void Changed() { Collection?.Owner?.DataChanged(); }
    }

    public class PivotGridFieldCollection : IEnumerable<PivotGridField>
    {
        private readonly List<PivotGridField> _fields = new List<PivotGridField>();

        internal PivotGridFieldCollection(PivotGridControl owner) { Owner = owner; }

        internal PivotGridControl Owner { get; }

        public int Count { get { return _fields.Count; } }

        public PivotGridField this[int index] { get { return _fields[index]; } }

        /// <summary>The first field over this data column, or Nothing.</summary>
        public PivotGridField this[string fieldName]
        {
            get { return _fields.FirstOrDefault(f => string.Equals(f.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)); }
        }

        public void Add(PivotGridField field)
        {
            field.Collection = this;
            _fields.Add(field);
            Owner.DataChanged();
        }

        public void Remove(PivotGridField field)
        {
            if (_fields.Remove(field)) field.Collection = null;
            Owner.DataChanged();
        }

        public void Clear()
        {
            foreach (var field in _fields) field.Collection = null;
            _fields.Clear();
            Owner.DataChanged();
        }

        /// <summary>The area index a field not placed explicitly takes: after the placed fields of its area.</summary>
        internal int NextFreeIndex(PivotGridField field)
        {
            var sameArea = _fields.Where(f => f.Area == field.Area).ToList();
            int placed = sameArea.Where(f => f.AreaIndexSet).Select(f => f.AreaIndex + 1).DefaultIfEmpty(0).Max();
            return placed + sameArea.Where(f => !f.AreaIndexSet).ToList().IndexOf(field);
        }

        public IEnumerator<PivotGridField> GetEnumerator() { return _fields.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
