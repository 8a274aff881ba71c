// Stand-in for the PrintProperties library (it opens the printer driver's own properties
// sheet): there is no printer driver dialog here, so a plain dialog edits what that sheet
// edits in PrinterSettings: orientation, paper size and copies.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace PrintProperties1
{
    /// <summary>Opens the properties of a printer for its settings.</summary>
    public class PrintProperties
    {
        /// <summary>Shows the properties dialog; True (and settings changed) when the user confirms.</summary>
        public bool OpenPrinterPropertiesDialog(PrinterSettings printerSettings, IntPtr handle)
        {
            if (printerSettings == null) return false;
            using (var dlg = new Form())
            {
                dlg.Text = "Printer properties - " + printerSettings.PrinterName;
                dlg.FormBorderStyle = FormBorderStyle.FixedDialog;
                dlg.MinimizeBox = dlg.MaximizeBox = false;
                dlg.StartPosition = FormStartPosition.CenterParent;
                dlg.ClientSize = new Size(320, 170);

                var portrait = new RadioButton { Text = "Portrait", Location = new Point(12, 12), AutoSize = true, Checked = !printerSettings.DefaultPageSettings.Landscape };
                var landscape = new RadioButton { Text = "Landscape", Location = new Point(120, 12), AutoSize = true, Checked = printerSettings.DefaultPageSettings.Landscape };
                var paperLabel = new Label { Text = "Paper", Location = new Point(12, 46), AutoSize = true };
                var papers = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(80, 42), Width = 228 };
                var copiesLabel = new Label { Text = "Copies", Location = new Point(12, 80), AutoSize = true };
                var copies = new NumericUpDown { Location = new Point(80, 76), Width = 60, Minimum = 1, Maximum = Math.Max((short)1, printerSettings.MaximumCopies), Value = Math.Max((short)1, printerSettings.Copies) };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(152, 130), Width = 75 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(233, 130), Width = 75 };

                PaperSize current = printerSettings.DefaultPageSettings.PaperSize;
                try
                {
                    foreach (PaperSize ps in printerSettings.PaperSizes)
                    {
                        papers.Items.Add(ps);
                        if (current != null && ps.Kind == current.Kind && ps.PaperName == current.PaperName) papers.SelectedItem = ps;
                    }
                }
                catch (Exception) { }
                if (papers.Items.Count == 0 && current != null) { papers.Items.Add(current); papers.SelectedItem = current; }
                papers.DisplayMember = "PaperName";

                dlg.Controls.AddRange(new Control[] { portrait, landscape, paperLabel, papers, copiesLabel, copies, ok, cancel });
                dlg.AcceptButton = ok;
                dlg.CancelButton = cancel;

                IWin32Window owner = handle != IntPtr.Zero ? Control.FromHandle(handle) : null;
                if ((owner != null ? dlg.ShowDialog(owner) : dlg.ShowDialog()) != DialogResult.OK) return false;

                printerSettings.DefaultPageSettings.Landscape = landscape.Checked;
                if (papers.SelectedItem is PaperSize chosen) printerSettings.DefaultPageSettings.PaperSize = chosen;
                printerSettings.Copies = (short)copies.Value;
                return true;
            }
        }
    }
}
