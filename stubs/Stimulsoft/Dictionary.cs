// Stand-in for Stimulsoft.Report.Dictionary (Stimulsoft reporting engine): a report's dictionary, i.e. its
// databases (an Excel file given by PathData), its data sources with their columns, and its variables.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Stimulsoft.Report.Dictionary
{
    public enum StiVariableInitBy { Value, Expression }

    /// <summary>A named value of the report (a flag, a parameter...).</summary>
    public class StiVariable
    {
        public string Name { get; set; } = "";
        public string Alias { get; set; } = "";
        public string Description { get; set; } = "";
        public string Category { get; set; } = "";
        public bool ReadOnly { get; set; }
        public StiVariableInitBy InitBy { get; set; } = StiVariableInitBy.Value;
        public string Value { get; set; } = "";
    }

    /// <summary>A connection the report reads its data from.</summary>
    public abstract class StiDatabase
    {
        public string Name { get; set; } = "";
        public string Alias { get; set; } = "";

        /// <summary>Reads the database's tables (one per sheet, for an Excel database).</summary>
        internal abstract DataSet ReadData();
    }

    /// <summary>An Excel workbook (.xlsx or .xls) whose sheets are the tables; the first row holds the column names.</summary>
    public class StiExcelDatabase : StiDatabase
    {
        public StiExcelDatabase() { }

        public StiExcelDatabase(string name, string pathData)
        {
            Name = name;
            Alias = name;
            PathData = pathData;
        }

        public string PathData { get; set; } = "";
        public bool FirstRowIsHeader { get; set; } = true;

        internal override DataSet ReadData() { return ExcelReader.Read(PathData, FirstRowIsHeader, Name); }
    }

    public class StiDataColumn
    {
        public StiDataColumn() { }

        public StiDataColumn(string name, Type type)
        {
            Name = name;
            Alias = name;
            Type = type;
        }

        public string Name { get; set; } = "";
        public string Alias { get; set; } = "";
        public Type Type { get; set; } = typeof(string);
    }

    /// <summary>A table of the report's data: NameInSource names its origin ("Database.Table" or a registered table).</summary>
    public class StiDataSource
    {
        public string Name { get; set; } = "";
        public string Alias { get; set; } = "";
        public string NameInSource { get; set; } = "";
        public StiDataColumnsCollection Columns { get; } = new StiDataColumnsCollection();
    }

    public class StiNamedCollection<T> : IEnumerable<T> where T : class
    {
        private readonly List<T> _items = new List<T>();
        private readonly Func<T, string> _nameOf;

        internal StiNamedCollection(Func<T, string> nameOf) { _nameOf = nameOf; }

        public int Count { get { return _items.Count; } }

        public T this[int index] { get { return _items[index]; } }

        /// <summary>The item with this name, or Nothing.</summary>
        public T this[string name]
        {
            get { return _items.FirstOrDefault(i => string.Equals(_nameOf(i), name, StringComparison.OrdinalIgnoreCase)); }
        }

        public void Add(T item) { _items.Add(item); }

        public void Remove(T item) { _items.Remove(item); }

        public void Clear() { _items.Clear(); }

        public bool Contains(string name) { return this[name] != null; }

        public IEnumerator<T> GetEnumerator() { return _items.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class StiDatabaseCollection : StiNamedCollection<StiDatabase>
    {
        public StiDatabaseCollection() : base(d => d.Name) { }
    }

    public class StiDataSourcesCollection : StiNamedCollection<StiDataSource>
    {
        public StiDataSourcesCollection() : base(d => d.Name) { }
    }

    public class StiDataColumnsCollection : StiNamedCollection<StiDataColumn>
    {
        public StiDataColumnsCollection() : base(c => c.Name) { }
    }

    public class StiVariablesCollection : StiNamedCollection<StiVariable>
    {
        public StiVariablesCollection() : base(v => v.Name) { }
    }

    public class StiDictionary
    {
        private readonly StiReport _report;

        internal StiDictionary(StiReport report) { _report = report; }

        public StiDatabaseCollection Databases { get; } = new StiDatabaseCollection();
        public StiDataSourcesCollection DataSources { get; } = new StiDataSourcesCollection();
        public StiVariablesCollection Variables { get; } = new StiVariablesCollection();

        /// <summary>Makes the data sources match the registered data: a data source (with its columns) per table.</summary>
        public void Synchronize()
        {
            foreach (var data in _report.RegisteredData)
            {
                foreach (DataTable table in data.Tables)
                {
                    var source = DataSources[table.TableName];
                    if (source == null)
                    {
                        source = new StiDataSource { Name = table.TableName, Alias = table.TableName, NameInSource = data.DataSetName + "." + table.TableName };
                        DataSources.Add(source);
                    }
                    foreach (DataColumn column in table.Columns)
                        if (!source.Columns.Contains(column.ColumnName)) source.Columns.Add(new StiDataColumn(column.ColumnName, column.DataType));
                }
            }
        }
    }
}
