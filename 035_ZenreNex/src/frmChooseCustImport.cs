/*
 * Lets the user pick another Excel workbook, tick which of its worksheets to use, and choose
 * whether zones are created automatically after import. Choosing a file opens it read-only in the
 * running Excel with prompts suppressed, lists its sheet names unchecked, then closes it unsaved.
 * The path box, sheet list and checkbox are public fields.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.IO;
using System.Windows.Forms;

namespace ZenreNex
{
	public partial class frmChooseCustImport : Form
	{
		public frmChooseCustImport()
		{
			InitializeComponent();
			clbSHEETS.DisplayMember = "Text";
			clbSHEETS.ValueMember = "Value";

			cbAUTOZONES.Checked = Global.settings.AutoCreateZonesAfterImport;
		}

		private void btnCHOOSEWORKBOOK_Click(object sender, EventArgs e)
		{
			OpenFileDialog dlg = new OpenFileDialog();
			dlg.DefaultExt = "*.xlsx";
			dlg.Filter = "Excel files (*.xls*)|*.xl*";
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				FileInfo fi = new FileInfo(dlg.FileName);
				// Excel cannot hold two open workbooks with the same name, so the comparison uses
				// the file name only, without the folder.
				if (fi.Name == Global.goExcelActiveWorkbook.Name)
				{
					Global.MessageCritical(Properties.Resources.ErrorImportSameNameWorkbook);
					return;
				}

				tbWORKBOOKNAME.Text = dlg.FileName;

				//start excel quietly

				ExcelFeatures.ScreenUpdatingStatusSave(false);
				// The current prompt settings are saved here so the finally block restores them
				// whether opening succeeds or fails.
				bool app_bDisplayAlerts = ZenreNex.Globals.ThisAddIn.Application.DisplayAlerts;
				bool app_bAskToUpdateLinks = ZenreNex.Globals.ThisAddIn.Application.AskToUpdateLinks;
				Workbook wb = null;
				try
				{
				ZenreNex.Globals.ThisAddIn.Application.DisplayAlerts = false;
				ZenreNex.Globals.ThisAddIn.Application.AskToUpdateLinks = false;

				//workbook
				wb = ZenreNex.Globals.ThisAddIn.Application.Workbooks.Open(dlg.FileName, Type.Missing, true, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
				clbSHEETS.Items.Clear();
				// Excel worksheet indexes start at 1.
				for (int nSheet = 1; nSheet <= wb.Worksheets.Count; nSheet++)
				{
					ListBoxItem item = new ListBoxItem() { Text = wb.Worksheets[nSheet].Name };
					item.Value = item.Text;
					clbSHEETS.Items.Add(item, false);
				}
				wb.Close(false, Type.Missing, Type.Missing);
				}
				catch (Exception ex)
				{
					// Closing can itself throw, so that error is swallowed and the original
					// message is shown instead.
					if (wb != null) { try { wb.Close(false, Type.Missing, Type.Missing); } catch { } }
					Global.MessageCritical(ex.Message);
				}
				finally
				{
				//restore quietly
				ZenreNex.Globals.ThisAddIn.Application.DisplayAlerts = app_bDisplayAlerts;
				ZenreNex.Globals.ThisAddIn.Application.AskToUpdateLinks = app_bAskToUpdateLinks;
				ExcelFeatures.ScreenUpdatingStatusSave(true);
				}
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Only OK stores the checkbox; Cancel leaves the setting unchanged.
			Global.settings.AutoCreateZonesAfterImport = cbAUTOZONES.Checked;
			this.Close();
		}

		private void btnCANCEL_Click(object sender, EventArgs e)
		{
			this.Close();
		}
	}
}
