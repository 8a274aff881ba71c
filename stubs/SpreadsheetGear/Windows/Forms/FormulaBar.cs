// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// The formula bar: the address of the active cell of a WorkbookView and its formula, which can be edited here.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SpreadsheetGear.Windows.Forms
{
    public class FormulaBar : Control
    {
        readonly Label address = new Label { Dock = DockStyle.Left, Width = 80, TextAlign = ContentAlignment.MiddleLeft, BorderStyle = BorderStyle.FixedSingle };
        readonly TextBox formula = new TextBox { Dock = DockStyle.Fill, BorderStyle = BorderStyle.FixedSingle };
        WorkbookView view;

        public FormulaBar()
        {
            Height = 22;
            Controls.Add(formula);
            Controls.Add(address);
            formula.KeyDown += (s, e) =>
            {
                if (view == null) return;
                if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; view.EnterFromBar(formula.Text); view.Focus(); }
                else if (e.KeyCode == Keys.Escape) { e.SuppressKeyPress = true; ShowCell(); view.Focus(); }
            };
        }

        /// <summary>The view whose active cell this bar shows (set through WorkbookView.FormulaBar).</summary>
        public WorkbookView WorkbookView => view;

        internal void Attach(WorkbookView workbookView)
        {
            view = workbookView;
            ShowCell();
        }

        internal void ShowCell()
        {
            var cell = view?.ActiveCell;
            if (formula.Focused) return;
            address.Text = cell == null ? "" : cell.GetAddress(false, false, ReferenceStyle.A1, false, null);
            formula.Text = cell == null ? "" : cell.Formula;
        }
    }
}
