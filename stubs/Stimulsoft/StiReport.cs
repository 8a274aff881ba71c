// Stand-in for Stimulsoft.Report.StiReport (Stimulsoft reporting engine; a renderer, not rebuilt): the report
// object holds its dictionary and the data registered with it, loads and saves its template file (an XML file
// of this stand-in: report name, script language, databases, data sources and their columns, variables), and
// "shows" as a plain preview window listing its data, or opens a plain designer window over its dictionary.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Stimulsoft.Report.Dictionary;

namespace Stimulsoft.Report
{
    public enum StiReportLanguageType { CSharp, VB }

    public partial class StiReport : Component
    {
        private readonly List<DataSet> _registeredData = new List<DataSet>();
        private readonly Dictionary<string, DataSet> _databaseCache = new Dictionary<string, DataSet>(StringComparer.OrdinalIgnoreCase);

        public StiReport()
        {
            Dictionary = new StiDictionary(this);
        }

        public StiReportLanguageType ScriptLanguage { get; set; } = StiReportLanguageType.CSharp;
        public string ReportName { get; set; } = "";
        /// <summary>The template file last loaded or saved.</summary>
        public string ReportFile { get; set; } = "";
        public StiDictionary Dictionary { get; }

        internal IEnumerable<DataSet> RegisteredData { get { return _registeredData; } }

        /// <summary>Registers data (its tables) for the report; Dictionary.Synchronize then describes it.</summary>
        public void RegData(DataSet dataSet)
        {
            if (dataSet != null) _registeredData.Add(dataSet);
        }

        /// <summary>Reads a template file written by Save.</summary>
        public void Load(string path)
        {
            // Only this stub's own XML layout is read, with a root StiReport element and a
            // Dictionary of ExcelDatabase, DataSource and Variable elements. The engine's own .mrt
            // templates are laid out differently, so they fail the root-name check here and throw
            // InvalidDataException, or fail to parse at all when saved as JSON. Of the engine's
            // many kinds of database, only Excel databases are read back.
            var root = XDocument.Load(path).Root;
            if (root == null || root.Name != "StiReport") throw new InvalidDataException("Not a report template: " + path);
            ReportFile = path;
            ReportName = (string)root.Attribute("Name") ?? Path.GetFileNameWithoutExtension(path);
            StiReportLanguageType language;
            if (Enum.TryParse((string)root.Attribute("ScriptLanguage"), out language)) ScriptLanguage = language;
            Dictionary.Databases.Clear();
            Dictionary.DataSources.Clear();
            Dictionary.Variables.Clear();
            ClearCachedData();
            var dictionary = root.Element("Dictionary");
            if (dictionary == null) return;
            foreach (var element in dictionary.Elements("Databases").Elements("ExcelDatabase"))
                Dictionary.Databases.Add(new StiExcelDatabase
                {
                    Name = (string)element.Attribute("Name") ?? "",
                    Alias = (string)element.Attribute("Alias") ?? "",
                    PathData = (string)element.Attribute("PathData") ?? "",
                    FirstRowIsHeader = (bool?)element.Attribute("FirstRowIsHeader") ?? true,
                });
            foreach (var element in dictionary.Elements("DataSources").Elements("DataSource"))
            {
                var source = new StiDataSource
                {
                    Name = (string)element.Attribute("Name") ?? "",
                    Alias = (string)element.Attribute("Alias") ?? "",
                    NameInSource = (string)element.Attribute("NameInSource") ?? "",
                };
                foreach (var column in element.Elements("Column"))
                    source.Columns.Add(new StiDataColumn
                    {
                        Name = (string)column.Attribute("Name") ?? "",
                        Alias = (string)column.Attribute("Alias") ?? "",
                        Type = Type.GetType((string)column.Attribute("Type") ?? "System.String", false) ?? typeof(string),
                    });
                Dictionary.DataSources.Add(source);
            }
            foreach (var element in dictionary.Elements("Variables").Elements("Variable"))
            {
                StiVariableInitBy initBy;
                Dictionary.Variables.Add(new StiVariable
                {
                    Name = (string)element.Attribute("Name") ?? "",
                    Alias = (string)element.Attribute("Alias") ?? "",
                    Description = (string)element.Attribute("Description") ?? "",
                    Category = (string)element.Attribute("Category") ?? "",
                    ReadOnly = (bool?)element.Attribute("ReadOnly") ?? false,
                    InitBy = Enum.TryParse((string)element.Attribute("InitBy"), out initBy) ? initBy : StiVariableInitBy.Value,
                    Value = (string)element.Attribute("Value") ?? "",
                });
            }
        }

        /// <summary>Writes the template file (the dictionary, not the registered data).</summary>
        public void Save(string path)
        {
            // Only Excel databases, data sources with their columns, and variables are written.
            // Any other kind of StiDatabase in the dictionary is silently dropped by OfType,
            // whereas the engine's template saves the whole report, including its pages and
            // components.
            var dictionary = new XElement("Dictionary",
                new XElement("Databases", Dictionary.Databases.OfType<StiExcelDatabase>().Select(d => new XElement("ExcelDatabase",
                    new XAttribute("Name", d.Name ?? ""), new XAttribute("Alias", d.Alias ?? ""),
                    new XAttribute("PathData", d.PathData ?? ""), new XAttribute("FirstRowIsHeader", d.FirstRowIsHeader)))),
                new XElement("DataSources", Dictionary.DataSources.Select(s => new XElement("DataSource",
                    new XAttribute("Name", s.Name ?? ""), new XAttribute("Alias", s.Alias ?? ""), new XAttribute("NameInSource", s.NameInSource ?? ""),
                    s.Columns.Select(c => new XElement("Column", new XAttribute("Name", c.Name ?? ""), new XAttribute("Alias", c.Alias ?? ""),
                        new XAttribute("Type", (c.Type ?? typeof(string)).FullName)))))),
                new XElement("Variables", Dictionary.Variables.Select(v => new XElement("Variable",
                    new XAttribute("Name", v.Name ?? ""), new XAttribute("Alias", v.Alias ?? ""), new XAttribute("Description", v.Description ?? ""),
                    new XAttribute("Category", v.Category ?? ""), new XAttribute("ReadOnly", v.ReadOnly), new XAttribute("InitBy", v.InitBy),
                    new XAttribute("Value", v.Value ?? "")))));
            new XDocument(new XElement("StiReport", new XAttribute("Name", ReportName ?? ""), new XAttribute("ScriptLanguage", ScriptLanguage), dictionary)).Save(path);
            ReportFile = path;
        }

        /// <summary>Shows the report's data (each table of its data sources) and variables in a preview window.</summary>
        public void Show()
        {
            using (var viewer = new StiPreviewForm(this)) viewer.ShowDialog();
        }

        /// <summary>Opens the designer window over the report's dictionary (variables editable, template savable).</summary>
        public void Design()
        {
            using (var designer = new StiDesignerForm(this)) designer.ShowDialog();
        }

        /// <summary>The tables the report shows: those of its data sources, read from their database or the registered data.</summary>
        internal List<DataTable> CollectTables(List<string> problems)
        {
            var tables = new List<DataTable>();
            var used = new HashSet<DataTable>();
            foreach (var source in Dictionary.DataSources)
            {
                var table = FindTable(source, problems);
                if (table != null && used.Add(table)) tables.Add(table);
            }
            foreach (var data in _registeredData)
                foreach (DataTable table in data.Tables)
                    if (used.Add(table)) tables.Add(table);
            if (Dictionary.DataSources.Count == 0)
                foreach (var database in Dictionary.Databases)
                    foreach (DataTable table in DatabaseData(database, problems)?.Tables.Cast<DataTable>() ?? Enumerable.Empty<DataTable>())
                        if (used.Add(table)) tables.Add(table);
            return tables;
        }

        private DataTable FindTable(StiDataSource source, List<string> problems)
        {
            var name = string.IsNullOrEmpty(source.NameInSource) ? source.Name : source.NameInSource;
            int dot = name.IndexOf('.');
            string owner = dot > 0 ? name.Substring(0, dot) : "", tableName = dot > 0 ? name.Substring(dot + 1) : name;
            var database = Dictionary.Databases[owner];
            if (database != null)
            {
                var data = DatabaseData(database, problems);
                return data != null && data.Tables.Contains(tableName) ? data.Tables[tableName] : null;
            }
            foreach (var data in _registeredData)
                if (data.Tables.Contains(tableName)) return data.Tables[tableName];
            return null;
        }

        private DataSet DatabaseData(StiDatabase database, List<string> problems)
        {
            DataSet data;
            if (_databaseCache.TryGetValue(database.Name, out data)) return data;
            try { data = database.ReadData(); }
            catch (Exception ex) { problems.Add(database.Name + ": " + ex.Message); data = null; }
            _databaseCache[database.Name] = data;
            return data;
        }

        /// <summary>Forgets the data read from the databases (read again on the next show).</summary>
        internal void ClearCachedData() { _databaseCache.Clear(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing) ClearCachedData();
            base.Dispose(disposing);
        }
    }
}

namespace Stimulsoft.Report.Dashboard
{
    public static class StiCacheCleaner
    {
        /// <summary>Frees the data the report read from its databases.</summary>
        public static void Clean(StiReport report)
        {
            report?.ClearCachedData();
        }
    }
}

namespace Stimulsoft.Base
{
    /// <summary>The licence key the program hands to the reporting engine (kept as given).</summary>
    public static class StiLicense
    {
        public static string Key { get; set; } = "";
    }
}
