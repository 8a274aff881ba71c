// Stand-in for the DevExpress pivot grid's computing (DevExpress WinForms): groups the data source's records by
// the row and column fields, sums up the data fields (Sum, Count, Min, Max, Average) for every row and column
// group, their totals and the grand totals, and lays the result out as a table of cells.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using DevExpress.Data.PivotGrid;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraPivotGrid
{
    /// <summary>The records under one cell of the pivot (those of its row and of its column).</summary>
    internal sealed class PivotCellInfo
    {
        public IList<DataRow> Records;
        public PivotGridField DataField;
        public object Value;
    }

    /// <summary>A value cell of a row or column field; double-clicking it opens or closes its group.</summary>
    internal sealed class PivotGroupHeader
    {
        public string Key;
        public bool HasChildren;
    }

    internal sealed class PivotGroup
    {
        public object Value;
        public string Key;
        public int Level;
        public List<DataRow> Records = new List<DataRow>();
        public List<PivotGroup> Children = new List<PivotGroup>();
    }

    /// <summary>A row or column of the result: a group's records (or a total's, or the grand total's).</summary>
    internal sealed class PivotLine
    {
        public PivotGroup Group;
        public int Level;
        public bool IsTotal;
        public bool IsGrandTotal;
        public HashSet<DataRow> RecordSet;
        public string Text;
        public List<PivotGroup> Path = new List<PivotGroup>();
    }

    internal sealed class PivotEngine
    {
        private const string KeySeparator = "\u001F";
        private readonly PivotGridControl _grid;
        private readonly Dictionary<string, DataColumn> _columnsByName = new Dictionary<string, DataColumn>(StringComparer.OrdinalIgnoreCase);

        public PivotEngine(PivotGridControl grid) { _grid = grid; }

        // ---- records ---------------------------------------------------------------------------------------

        /// <summary>The data source's records: a DataView's (its row filter applies), a table's, a list's.</summary>
        public List<DataRow> SourceRecords()
        {
            var records = new List<DataRow>();
            _columnsByName.Clear();
            IEnumerable list = _grid.DataSource as IEnumerable;
            var source = _grid.DataSource as IListSource;
            if (_grid.DataSource is DataTable) list = ((DataTable)_grid.DataSource).DefaultView;
            else if (source != null && !(_grid.DataSource is IEnumerable)) list = source.GetList();
            if (list == null) return records;
            foreach (var item in list)
            {
                var row = item is DataRowView ? ((DataRowView)item).Row : item as DataRow;
                // Items that are neither a DataRow nor a DataRowView are skipped here, unlike the
                // library, which also binds to lists of plain objects through their properties.
                if (row == null) continue;
                if (_columnsByName.Count == 0) foreach (DataColumn column in row.Table.Columns) _columnsByName[column.ColumnName] = column;
                records.Add(row);
            }
            return records;
        }

        public object ValueOf(DataRow row, PivotGridField field)
        {
            DataColumn column;
            if (!_columnsByName.TryGetValue(field.FieldName ?? "", out column)) return null;
            var value = row[column];
            return value == DBNull.Value ? null : value;
        }

        /// <summary>Records passing the filters of the shown fields.</summary>
        public List<DataRow> FilteredRecords()
        {
            var filters = _grid.Fields.Where(f => f.Visible && !f.FilterValues.IsEmpty || f.Visible && f.FilterValues.FilterType == PivotFilterType.Included).ToList();
            var records = SourceRecords();
            if (filters.Count == 0) return records;
            return records.Where(r => filters.All(f => f.FilterValues.Passes(ValueOf(r, f)))).ToList();
        }

        /// <summary>The distinct values of a field in the whole source, sorted.</summary>
        public List<object> DistinctValues(PivotGridField field)
        {
            var seen = new Dictionary<string, object>();
            foreach (var row in SourceRecords())
            {
                var value = ValueOf(row, field);
                var key = PivotGridFieldFilterValues.Key(value);
                if (!seen.ContainsKey(key)) seen.Add(key, value);
            }
            var values = seen.Values.ToList();
            values.Sort(CompareValues);
            return values;
        }

        // ---- groups --------------------------------------------------------------------------------------

        private List<PivotGroup> Group(IEnumerable<DataRow> records, IList<PivotGridField> fields, int level, string parentKey)
        {
            var groups = new List<PivotGroup>();
            if (level >= fields.Count) return groups;
            var byKey = new Dictionary<string, PivotGroup>();
            foreach (var row in records)
            {
                var value = ValueOf(row, fields[level]);
                var key = PivotGridFieldFilterValues.Key(value);
                PivotGroup group;
                if (!byKey.TryGetValue(key, out group))
                {
                    group = new PivotGroup { Value = value, Level = level, Key = parentKey + KeySeparator + key };
                    byKey.Add(key, group);
                    groups.Add(group);
                }
                group.Records.Add(row);
            }
            // Groups are always sorted ascending by value, and no sort setting of the field is
            // read. The library can order a field's groups descending or by a summary.
            groups.Sort((a, b) => CompareValues(a.Value, b.Value));
            foreach (var group in groups) group.Children = Group(group.Records, fields, level + 1, group.Key);
            return groups;
        }

        internal static int CompareValues(object a, object b)
        {
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (TableExporter.IsNumber(a) && TableExporter.IsNumber(b)) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
            if (a.GetType() == b.GetType() && a is IComparable) return ((IComparable)a).CompareTo(b);
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
        }

        /// <summary>Flattens the groups into lines: an open group lists its children then its total line.</summary>
        private void Lines(List<PivotGroup> groups, List<PivotLine> lines, List<PivotGroup> path, string prefix)
        {
            foreach (var group in groups)
            {
                var groupPath = new List<PivotGroup>(path) { group };
                bool open = group.Children.Count > 0 && !_grid.IsCollapsed(prefix + group.Key);
                if (open)
                {
                    Lines(group.Children, lines, groupPath, prefix);
                    lines.Add(new PivotLine { Group = group, Level = group.Level, IsTotal = true, Path = groupPath, RecordSet = new HashSet<DataRow>(group.Records) });
                }
                else
                    lines.Add(new PivotLine { Group = group, Level = group.Level, Path = groupPath, RecordSet = new HashSet<DataRow>(group.Records) });
            }
        }

        // ---- summaries ----------------------------------------------------------------------------------------

        /// <summary>The field's summary over the records; Nothing (an empty cell) when there are no records.</summary>
        public object Summarize(ICollection<DataRow> records, PivotGridField field)
        {
            if (records.Count == 0) return null;
            int count = 0;
            double sum = 0;
            double? min = null, max = null;
            IComparable minOther = null, maxOther = null;
            foreach (var row in records)
            {
                var value = ValueOf(row, field);
                if (value == null) continue;
                count++;
                double number;
                if (TableExporter.IsNumber(value) || (value is string && double.TryParse((string)value, NumberStyles.Any, CultureInfo.CurrentCulture, out number)))
                {
                    number = Convert.ToDouble(value, CultureInfo.CurrentCulture);
                    sum += number;
                    min = min == null ? number : Math.Min(min.Value, number);
                    max = max == null ? number : Math.Max(max.Value, number);
                }
                else if (value is IComparable)
                {
                    var comparable = (IComparable)value;
                    if (minOther == null || CompareValues(comparable, minOther) < 0) minOther = comparable;
                    if (maxOther == null || CompareValues(comparable, maxOther) > 0) maxOther = comparable;
                }
            }
            switch (field.SummaryType)
            {
                case PivotSummaryType.Count: return count;
                case PivotSummaryType.Min: return min.HasValue ? (object)min.Value : minOther;
                case PivotSummaryType.Max: return max.HasValue ? (object)max.Value : maxOther;
                case PivotSummaryType.Average: return min.HasValue ? (object)(sum / NumericCount(records, field)) : null;
                // Any summary type other than Count, Min, Max and Average gives the plain sum
                // here. The library computes each summary type its own way.
                default: return count == 0 ? null : (object)sum;
            }
        }

        private int NumericCount(IEnumerable<DataRow> records, PivotGridField field)
        {
            int count = 0;
            double number;
            foreach (var row in records)
            {
                var value = ValueOf(row, field);
                if (value != null && (TableExporter.IsNumber(value) || (value is string && double.TryParse((string)value, NumberStyles.Any, CultureInfo.CurrentCulture, out number)))) count++;
            }
            return Math.Max(1, count);
        }

        // ---- the result table ---------------------------------------------------------------------------------

        /// <summary>
        /// Lays the pivot out: the filter fields' captions and a blank row (when there are filter fields); a row
        /// with the data caption and the column fields' captions; one row per column field level (the column
        /// values, the row fields' captions on the last); with several data fields a row of data captions; then
        /// one row per row line and the grand total row, whose first cell spans the row-header columns.
        /// </summary>
        public TableData Build()
        {
            var table = new TableData();
            var rowFields = _grid.GetFieldsByArea(PivotArea.RowArea);
            var columnFields = _grid.GetFieldsByArea(PivotArea.ColumnArea);
            var dataFields = _grid.GetFieldsByArea(PivotArea.DataArea);
            var filterFields = _grid.GetFieldsByArea(PivotArea.FilterArea);
            var records = FilteredRecords();
            int rowHeaderColumns = Math.Max(1, rowFields.Count);
            int dataPerColumn = Math.Max(1, dataFields.Count);

            var rowLines = new List<PivotLine>();
            Lines(Group(records, rowFields, 0, ""), rowLines, new List<PivotGroup>(), "R");
            rowLines = rowLines.Where(line => dataFields.All(f => f.SummaryFilter.Passes(Summarize(line.RecordSet, f)))).ToList();
            rowLines.Add(new PivotLine { IsGrandTotal = true, RecordSet = new HashSet<DataRow>(records) });

            var columnGroups = Group(records, columnFields, 0, "");
            var columnLines = new List<PivotLine>();
            Lines(columnGroups, columnLines, new List<PivotGroup>(), "C");
            columnLines.Add(new PivotLine { IsGrandTotal = true, RecordSet = new HashSet<DataRow>(records) });

            if (filterFields.Count > 0)
            {
                table.Rows.Add(filterFields.Select(f => new TableCell { Text = f.Caption, Header = true }).ToList());
                table.Rows.Add(new List<TableCell> { new TableCell() });
            }

            // Field header row: the data caption over the row headers, then the column fields' captions.
            var fieldRow = new List<TableCell> { new TableCell { Text = dataFields.Count == 1 ? dataFields[0].Caption : "", Header = true, ColumnSpan = rowHeaderColumns } };
            fieldRow.AddRange(columnFields.Select(f => new TableCell { Text = f.Caption, Header = true }));
            table.Rows.Add(fieldRow);

            // Column value rows: one per column field level (one row when there is no column field).
            int levels = Math.Max(1, columnFields.Count);
            for (int level = 0; level < levels; level++)
            {
                var row = new List<TableCell>();
                if (level == levels - 1)
                    for (int i = 0; i < rowHeaderColumns; i++) row.Add(new TableCell { Text = i < rowFields.Count ? rowFields[i].Caption : "", Header = true });
                else
                    row.Add(new TableCell { Header = true, ColumnSpan = rowHeaderColumns });
                foreach (var line in columnLines)
                    row.Add(ColumnHeaderCell(line, level, columnFields, dataPerColumn));
                table.Rows.Add(row);
            }
            if (dataFields.Count > 1)
            {
                var captions = new List<TableCell> { new TableCell { Header = true, ColumnSpan = rowHeaderColumns } };
                foreach (var line in columnLines)
                    captions.AddRange(dataFields.Select(f => new TableCell { Text = f.Caption, Header = true }));
                table.Rows.Add(captions);
            }
            table.FrozenRows = table.Rows.Count;

            foreach (var line in rowLines)
            {
                var row = RowHeaderCells(line, rowFields, rowHeaderColumns);
                foreach (var columnLine in columnLines)
                {
                    var cellRecords = line.RecordSet.Count <= columnLine.RecordSet.Count
                        ? line.RecordSet.Where(columnLine.RecordSet.Contains).ToList()
                        : columnLine.RecordSet.Where(line.RecordSet.Contains).ToList();
                    if (dataFields.Count == 0) { row.Add(new TableCell()); continue; }
                    foreach (var field in dataFields)
                    {
                        var value = Summarize(cellRecords, field);
                        bool total = line.IsTotal || columnLine.IsTotal;
                        bool grand = line.IsGrandTotal || columnLine.IsGrandTotal;
                        var appearance = grand ? field.Appearance.CellGrandTotal : total ? field.Appearance.CellTotal : field.Appearance.Cell;
                        row.Add(new TableCell
                        {
                            Value = value,
                            Text = field.SummaryType == PivotSummaryType.Count ? Convert.ToString(value) : field.CellFormat.GetDisplayText(value),
                            Bold = total || grand,
                            BackColor = appearance.Options.UseBackColor ? appearance.BackColor : System.Drawing.Color.Empty,
                            Alignment = appearance.Options.UseTextOptions && appearance.TextOptions.HAlignment != HorzAlignment.Default ? appearance.TextOptions.HAlignment : HorzAlignment.Far,
                            Tag = new PivotCellInfo { Records = cellRecords, DataField = field, Value = value },
                        });
                    }
                }
                table.Rows.Add(row);
            }
            return table;
        }

        private TableCell ColumnHeaderCell(PivotLine line, int level, IList<PivotGridField> columnFields, int dataPerColumn)
        {
            if (line.IsGrandTotal)
                return new TableCell { Text = level == 0 ? "Grand Total" : "", Header = true, ColumnSpan = dataPerColumn };
            if (columnFields.Count == 0) return new TableCell { Header = true, ColumnSpan = dataPerColumn };
            if (level < line.Path.Count)
            {
                var group = line.Path[level];
                bool lastOfPath = level == line.Path.Count - 1;
                string text = lastOfPath && line.IsTotal ? ValueText(columnFields[level], group.Value) + " Total" : ValueText(columnFields[level], group.Value);
                return new TableCell
                {
                    Text = text, Header = true, ColumnSpan = dataPerColumn,
                    Tag = lastOfPath ? new PivotGroupHeader { Key = "C" + group.Key, HasChildren = group.Children.Count > 0 } : null,
                };
            }
            return new TableCell { Header = true, ColumnSpan = dataPerColumn };
        }

        private List<TableCell> RowHeaderCells(PivotLine line, IList<PivotGridField> rowFields, int rowHeaderColumns)
        {
            var cells = new List<TableCell>();
            if (line.IsGrandTotal)
            {
                cells.Add(new TableCell { Text = "Grand Total", Header = true, ColumnSpan = rowHeaderColumns });
                return cells;
            }
            for (int level = 0; level < line.Path.Count; level++)
            {
                var group = line.Path[level];
                var field = rowFields[level];
                bool last = level == line.Path.Count - 1;
                var appearance = field.Appearance.Value;
                var cell = new TableCell
                {
                    Text = last && line.IsTotal ? ValueText(field, group.Value) + " Total" : ValueText(field, group.Value),
                    Header = true,
                    Alignment = appearance.Options.UseTextOptions ? appearance.TextOptions.HAlignment : HorzAlignment.Default,
                    Tag = last ? new PivotGroupHeader { Key = "R" + group.Key, HasChildren = group.Children.Count > 0 } : null,
                };
                if (last) cell.ColumnSpan = rowHeaderColumns - level;
                cells.Add(cell);
            }
            return cells;
        }

        /// <summary>
        /// The field is not used, so group values are shown with Convert.ToString. The library
        /// applies the field's value format when it shows them.
        /// </summary>
        private static string ValueText(PivotGridField field, object value)
        {
            return value == null ? "" : Convert.ToString(value);
        }
    }
}
