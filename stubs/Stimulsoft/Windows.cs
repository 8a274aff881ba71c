// Stand-in for the Stimulsoft reporting engine's viewer and designer windows: plain windows. The viewer lists
// the report's tables (one tab each) and variables; the designer lists the dictionary, lets the variables'
// values be edited and saves the template.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Stimulsoft.Report.Dictionary;

namespace Stimulsoft.Report
{
    /// <summary>
    /// Unlike the engine's viewer, which shows the report's rendered pages, this window renders
    /// nothing. It shows each table behind the data sources as a read-only grid, with the row count
    /// in the tab title, plus a Variables tab. Any errors from reading databases go in a red label
    /// across the top.
    /// </summary>
    internal sealed class StiPreviewForm : Form
    {
        public StiPreviewForm(StiReport report)
        {
            Text = "Report preview - " + (string.IsNullOrEmpty(report.ReportName) ? "(unnamed)" : report.ReportName);
            Size = new Size(900, 600);
            StartPosition = FormStartPosition.CenterScreen;
            var tabs = new TabControl { Dock = DockStyle.Fill };
            var problems = new List<string>();
            foreach (var table in report.CollectTables(problems))
            {
                var page = new TabPage(table.TableName + " (" + table.Rows.Count + ")");
                page.Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = table, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false });
                tabs.TabPages.Add(page);
            }
            var variables = new TabPage("Variables");
            var list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            list.Columns.Add("Name", 220);
            list.Columns.Add("Value", 200);
            list.Columns.Add("Description", 400);
            foreach (var variable in report.Dictionary.Variables)
                list.Items.Add(new ListViewItem(new[] { variable.Name, variable.Value, variable.Description }));
            variables.Controls.Add(list);
            tabs.TabPages.Add(variables);
            Controls.Add(tabs);
            if (problems.Count > 0)
                Controls.Add(new Label { Dock = DockStyle.Top, AutoSize = false, Height = 40, ForeColor = Color.DarkRed, Text = string.Join(Environment.NewLine, problems) });
        }
    }

    /// <summary>
    /// Unlike the engine's designer, which edits the full report layout, this window only lists
    /// databases, data sources and variables. Only the values of variables that are not ReadOnly
    /// can be changed, and it can save the template and open the preview.
    /// </summary>
    internal sealed class StiDesignerForm : Form
    {
        private readonly StiReport _report;
        private readonly TreeView _tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private readonly TextBox _value = new TextBox { Dock = DockStyle.Fill };
        private StiVariable _selected;

        public StiDesignerForm(StiReport report)
        {
            _report = report;
            Text = "Report designer - " + (string.IsNullOrEmpty(report.ReportFile) ? "(new report)" : report.ReportFile);
            Size = new Size(700, 560);
            StartPosition = FormStartPosition.CenterScreen;

            var bottom = new Panel { Dock = DockStyle.Bottom, Height = 70 };
            var valueRow = new Panel { Dock = DockStyle.Top, Height = 28, Padding = new Padding(4) };
            valueRow.Controls.Add(_value);
            valueRow.Controls.Add(new Label { Text = "Variable value:", Dock = DockStyle.Left, Width = 110, TextAlign = ContentAlignment.MiddleLeft });
            var save = new Button { Text = "Save", Width = 90, Location = new Point(8, 36) };
            var saveAs = new Button { Text = "Save as...", Width = 90, Location = new Point(104, 36) };
            var preview = new Button { Text = "Preview", Width = 90, Location = new Point(200, 36) };
            var close = new Button { Text = "Close", Width = 90, Location = new Point(296, 36), DialogResult = DialogResult.Cancel };
            save.Click += (s, e) => SaveTemplate(false);
            saveAs.Click += (s, e) => SaveTemplate(true);
            preview.Click += (s, e) => _report.Show();
            bottom.Controls.AddRange(new Control[] { valueRow, save, saveAs, preview, close });
            CancelButton = close;
            Controls.Add(_tree);
            Controls.Add(bottom);

            _value.Enabled = false;
            _value.TextChanged += (s, e) => { if (_selected != null && !_selected.ReadOnly) _selected.Value = _value.Text; };
            _tree.AfterSelect += (s, e) =>
            {
                _selected = e.Node.Tag as StiVariable;
                _value.Enabled = _selected != null && !_selected.ReadOnly;
                _value.Text = _selected == null ? "" : _selected.Value;
            };
            FillTree();
        }

        private void FillTree()
        {
            _tree.Nodes.Clear();
            var databases = _tree.Nodes.Add("Databases");
            foreach (var database in _report.Dictionary.Databases)
            {
                var excel = database as StiExcelDatabase;
                databases.Nodes.Add(database.Name + (excel != null ? " (Excel: " + excel.PathData + ")" : ""));
            }
            var sources = _tree.Nodes.Add("Data sources");
            foreach (var source in _report.Dictionary.DataSources)
            {
                var node = sources.Nodes.Add(source.Name + (string.IsNullOrEmpty(source.NameInSource) ? "" : " [" + source.NameInSource + "]"));
                foreach (var column in source.Columns) node.Nodes.Add(column.Name + " : " + (column.Type ?? typeof(string)).Name);
            }
            var variables = _tree.Nodes.Add("Variables");
            foreach (var variable in _report.Dictionary.Variables)
                variables.Nodes.Add(new TreeNode(variable.Name + " = " + variable.Value) { Tag = variable, ToolTipText = variable.Description });
            _tree.ExpandAll();
        }

        private void SaveTemplate(bool choosePath)
        {
            string path = _report.ReportFile;
            if (choosePath || string.IsNullOrEmpty(path))
            {
                using (var dialog = new SaveFileDialog { Filter = "Report templates (*.mrt)|*.mrt|All files (*.*)|*.*", FileName = path })
                {
                    if (dialog.ShowDialog(this) != DialogResult.OK) return;
                    path = dialog.FileName;
                }
            }
            _report.Save(path);
            Text = "Report designer - " + path;
            FillTree();
        }
    }
}

namespace Stimulsoft.Report.Design
{
    /// <summary>The designer's cross-tab style editor; the program creates one only to keep the designer assembly loaded.</summary>
    public class StiCrossTabStyleEditor : System.ComponentModel.Component
    {
    }
}
