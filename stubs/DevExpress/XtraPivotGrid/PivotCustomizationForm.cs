// Stand-in for the DevExpress pivot grid's field list (DevExpress WinForms): a plain window listing the fields
// with their area, order, visibility and summary, and (when filtering is allowed there) the values of the
// chosen field to keep or leave out. Each change is applied to the pivot grid at once.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data.PivotGrid;

namespace DevExpress.XtraPivotGrid
{
    internal sealed class PivotCustomizationForm : Form
    {
        private readonly PivotGridControl _grid;
        private readonly PivotEngine _engine;
        private readonly DataGridView _fields = new DataGridView();
        private readonly CheckedListBox _values = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly List<PivotGridField> _shown = new List<PivotGridField>();
        private List<object> _valueItems = new List<object>();
        private bool _filling;

        public PivotCustomizationForm(PivotGridControl grid, PivotEngine engine)
        {
            _grid = grid;
            _engine = engine;
            Text = "Field list";
            ShowInTaskbar = false;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            Size = new Size(620, 420);
            StartPosition = FormStartPosition.CenterParent;

            _fields.Dock = DockStyle.Fill;
            _fields.AllowUserToAddRows = false;
            _fields.AllowUserToDeleteRows = false;
            _fields.RowHeadersVisible = false;
            _fields.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            _fields.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            _fields.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Field", ReadOnly = true, FillWeight = 200 });
            var area = new DataGridViewComboBoxColumn { HeaderText = "Area", FlatStyle = FlatStyle.Flat };
            area.Items.AddRange(Enum.GetNames(typeof(PivotArea)).Cast<object>().ToArray());
            _fields.Columns.Add(area);
            _fields.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Order", ValueType = typeof(int), FillWeight = 50 });
            _fields.Columns.Add(new DataGridViewCheckBoxColumn { HeaderText = "Visible", FillWeight = 50, ReadOnly = grid.OptionsCustomization.AllowHideFields == AllowHideFieldsType.Never });
            var summary = new DataGridViewComboBoxColumn { HeaderText = "Summary", FlatStyle = FlatStyle.Flat };
            summary.Items.AddRange(Enum.GetNames(typeof(PivotSummaryType)).Cast<object>().ToArray());
            _fields.Columns.Add(summary);
            _fields.CurrentCellDirtyStateChanged += (s, e) => { if (_fields.IsCurrentCellDirty) _fields.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            _fields.CellValueChanged += Fields_CellValueChanged;
            _fields.SelectionChanged += (s, e) => FillValues();
            _fields.DataError += (s, e) => e.ThrowException = false;

            if (grid.OptionsCustomization.AllowFilterInCustomizationForm)
            {
                var split = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal, SplitterDistance = 220 };
                split.Panel1.Controls.Add(_fields);
                split.Panel2.Controls.Add(_values);
                split.Panel2.Controls.Add(new Label { Text = "Values shown", Dock = DockStyle.Top });
                Controls.Add(split);
                _values.ItemCheck += Values_ItemCheck;
            }
            else Controls.Add(_fields);
            FillFields();
        }

        private void FillFields()
        {
            _filling = true;
            _fields.Rows.Clear();
            _shown.Clear();
            foreach (var field in _grid.Fields.Where(f => f.Options.ShowInCustomizationForm))
            {
                _shown.Add(field);
                _fields.Rows.Add(field.Caption, field.Area.ToString(), field.AreaIndex, field.Visible, field.SummaryType.ToString());
            }
            _filling = false;
            FillValues();
        }

        private void Fields_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (_filling || e.RowIndex < 0 || e.RowIndex >= _shown.Count) return;
            var field = _shown[e.RowIndex];
            var value = _fields.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            switch (e.ColumnIndex)
            {
                case 1: PivotArea area; if (Enum.TryParse(Convert.ToString(value), out area)) field.Area = area; break;
                case 2: int index; if (int.TryParse(Convert.ToString(value), out index)) field.AreaIndex = index; break;
                case 3: field.Visible = Convert.ToBoolean(value); break;
                case 4: PivotSummaryType summary; if (Enum.TryParse(Convert.ToString(value), out summary)) field.SummaryType = summary; break;
            }
            _grid.RefreshData();
        }

        private PivotGridField SelectedField
        {
            get
            {
                var row = _fields.CurrentRow;
                return row == null || row.Index >= _shown.Count ? null : _shown[row.Index];
            }
        }

        private void FillValues()
        {
            if (!_grid.OptionsCustomization.AllowFilterInCustomizationForm) return;
            _filling = true;
            _values.Items.Clear();
            var field = SelectedField;
            _valueItems = field == null ? new List<object>() : _engine.DistinctValues(field);
            foreach (var value in _valueItems)
            {
                var shown = field.FilterValues.Passes(value);
                _values.Items.Add(value == null ? "(blank)" : Convert.ToString(value), shown);
            }
            _filling = false;
        }

        /// <summary>Turns the checked values into an Excluded filter listing the unchecked ones.</summary>
        private void Values_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            var field = SelectedField;
            if (_filling || field == null) return;
            var excluded = new List<string>();
            for (int i = 0; i < _valueItems.Count; i++)
            {
                bool check = i == e.Index ? e.NewValue == CheckState.Checked : _values.GetItemChecked(i);
                if (!check) excluded.Add(PivotGridFieldFilterValues.Key(_valueItems[i]));
            }
            field.FilterValues.Clear();
            field.FilterValues.FilterType = PivotFilterType.Excluded;
            foreach (var key in excluded) field.FilterValues.Add(key);
            _grid.RefreshData();
        }
    }
}
