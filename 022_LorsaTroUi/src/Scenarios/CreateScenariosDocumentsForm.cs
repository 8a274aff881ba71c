/*
 * A dialog that lets the user tick scenarios and report files, choose an output folder and
 * optionally a target field, and then hands a ScenariosGenerator.ScenariosToProcess to the
 * supplied generator for Excel or PDF output. The constructor fills both lists and the combo box,
 * then restores the last saved choices through LoadSettings and LoadTheSettings. SaveSettings and
 * LoadTheSettings turn the on-screen state into a ScenariosSettings object and back, using
 * sub-item 2 of each row as the key: a scenario ID or a report path. The form returns its result
 * only through documentsGenerator.ObjectToProcess. The constructor and Close leave it null, while
 * Create Excel and Create PDF set it before disposing the form.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Resources;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;
using System.Collections;
using static QDAPI.clScenarios;



namespace LorsaTro.Ui.Scenarios
{
	internal class CreateScenariosDocumentsForm : Form
	{






		/// <summary>
		/// Target-field mnemonic to display text, as passed in. The keys become
		/// ScenarioTargetFieldComboBoxItem mnemonics in the combo box.
		/// </summary>
		Dictionary<string, string> _targetFieldsForScenarios;
		/// <summary>
		/// Scenarios keyed by scenario ID. The key is shown in the hidden third column of
		/// listViewScenarios.
		/// </summary>
		Dictionary<string, ScenarioInfo> _scenariosInfo;






		/// <summary>
		/// Column that currently sorts each list. Its header text carries a "&gt; " or "&lt; "
		/// prefix that the ColumnClick handlers strip and re-add.
		/// </summary>
		ColumnHeader m_SortingColumnScenarios;
		ColumnHeader m_SortingColumnReports;

		ScenariosGenerator documentsGenerator;
		/// <summary>
		/// Combo index of the "WBS_Quantity" entry. It stays 0 when no such key exists, and is used
		/// whenever the target field resets to its default.
		/// </summary>
		int wbsQuantityPosition;

		/// <summary>
		/// Set by the Close button after it has saved, so the FormClosing handler does not save a
		/// second time.
		/// </summary>
		bool doNotSave;

		/// <summary>
		/// Report type stored in settings as typeOfQDVReport and copied into the object to process.
		/// The public Set/Get methods change and read it.
		/// </summary>
		int _typeOfReport;
		/// <summary>
		/// Cleared before ReportTypeSelector is shown and read after it returns. A
		/// CancelTypeOfReport call in between aborts the Excel export.
		/// </summary>
		bool _MustCanceltypeOfReport;
		/// <summary>
		/// When true, the add-report dialog uses the FilterFiles2 filter and ignores the last added
		/// type.
		/// </summary>
		bool _notAnUltimateVersion;

		private System.ComponentModel.IContainer components;
		private Panel panel1;
		private Button buttonCreateExcel;
		private Button buttonCreatePDF;
		private Button buttonClose;
		private Button buttonBrowse;
		private ComboBox comboBoxTargetField;
		private CheckBox checkBoxTargetField;
		private Label label4;
		private Label label3;
		private TextBox textBoxOutputFolder;
		private Panel panel2;
		private Panel panel7;
		private Button buttonDeselectAll;
		private Button buttonSelectAll;
		private Panel panel3;
		private Label label1;
		private Panel panel4;
		private Panel panel6;
		private Button buttonRemoveReport;
		private Button buttonAddReport;
		private Panel panel5;
		private Label label2;
		private ListView listViewScenarios;
		private Button buttonRemoveAllReports;
		private ListView listViewReports;
		private Button buttonSaveSettings;
		private Button buttonLoadSettings;


		/// <summary>
		/// The order of steps matters here: lists and combo box are filled first, because
		/// LoadTheSettings matches the saved IDs, paths and mnemonic against their items.
		/// </summary>
		public CreateScenariosDocumentsForm(Dictionary<string, ScenarioInfo> scenariosInfo, Dictionary<string, string> targetFieldsForScenarios, ScenariosGenerator documentsGenerator, bool notAnUltimateVersion)
		{

			InitializeComponent();

			_scenariosInfo = scenariosInfo;
			_targetFieldsForScenarios = targetFieldsForScenarios;
			this.documentsGenerator = documentsGenerator;
			_notAnUltimateVersion = notAnUltimateVersion;


			listViewScenarios.View = View.Details;
			listViewScenarios.LabelEdit = false;
			listViewScenarios.AllowColumnReorder = false;
			listViewScenarios.CheckBoxes = false;
			listViewScenarios.FullRowSelect = true;
			listViewScenarios.GridLines = false;
			listViewScenarios.HideSelection = false;

			listViewScenarios.Sorting = SortOrder.None;
			// Columns are added with the header hidden and CheckBoxes off. Headers are made
			// clickable and checkboxes turned on only after the columns exist.
			listViewScenarios.HeaderStyle = ColumnHeaderStyle.None;

			listViewScenarios.Columns.Add("Parent name", 190);
			listViewScenarios.Columns.Add("Scenario name", 190);
			// Zero width hides the ID column. Its text is still read by index 2 in SaveSettings,
			// LoadTheSettings and GetObjectToProcess.
			listViewScenarios.Columns.Add("Scenario ID", 0);

			listViewScenarios.HeaderStyle = ColumnHeaderStyle.Clickable;

			listViewScenarios.CheckBoxes = true;

			bool firstDone = false;


			// First pass: only the first current-quantities entry is taken, because of the break.
			// It goes to the top of the list in red. Its ID is upper-cased and trimmed so it
			// matches the "[CURRENT_QUANTITIES]" test in GetObjectToProcess.
			foreach (KeyValuePair<string, ScenarioInfo> kvp in _scenariosInfo)
			{
				if (kvp.Value.ParentName == QDAPI.My.Resources.Resources.CurrentQuantitiesScenarios + "\0")
				{
					ListViewItem item = new ListViewItem();
					item.Text = kvp.Value.ParentName;
					item.SubItems.Add(kvp.Value.Name);
					item.SubItems.Add(kvp.Key.ToUpper().Trim());

					item.ForeColor = System.Drawing.Color.Red;
					item.UseItemStyleForSubItems = true;

					listViewScenarios.Items.Add(item);
					break;
				}
			}


			// Second pass adds every other scenario in dictionary order. Sorting is None, so this
			// order stays until a header is clicked. Only the first of these rows is selected.
			foreach (KeyValuePair<string, ScenarioInfo> kvp in _scenariosInfo)
			{
				if (kvp.Value.ParentName != QDAPI.My.Resources.Resources.CurrentQuantitiesScenarios + "\0")
				{
					ListViewItem item = new ListViewItem();
					item.Text = kvp.Value.ParentName;
					item.SubItems.Add(kvp.Value.Name);
					item.SubItems.Add(kvp.Key);

					listViewScenarios.Items.Add(item);

					if (!firstDone)
					{
						item.Selected = true;
						firstDone = true;
					}
				}
			}







			listViewReports.View = View.Details;
			listViewReports.LabelEdit = false;
			listViewReports.AllowColumnReorder = false;
			listViewReports.CheckBoxes = false;
			listViewReports.FullRowSelect = true;
			listViewReports.GridLines = false;
			listViewReports.HideSelection = false;

			// Until a header click installs a ListViewComparer, the report rows are sorted
			// ascending by their item text, the file name.
			listViewReports.Sorting = SortOrder.Ascending;
			listViewReports.HeaderStyle = ColumnHeaderStyle.None;

			listViewReports.Columns.Add("Report name", 200);
			listViewReports.Columns.Add("Type", 70);
			listViewReports.Columns.Add("Full path", 750);

			listViewReports.HeaderStyle = ColumnHeaderStyle.Clickable;

			listViewReports.CheckBoxes = true;



			comboBoxTargetField.Items.Clear();

			int i = 0;

			// i counts every entry, so wbsQuantityPosition is the combo index of "WBS_Quantity".
			// With keys A, WBS_Quantity, C it becomes 1.
			foreach (KeyValuePair<string, string> target in targetFieldsForScenarios)
			{
				comboBoxTargetField.Items.Add(new ScenarioTargetFieldComboBoxItem(target.Value, target.Key));
				if (target.Key == "WBS_Quantity")
				{
					wbsQuantityPosition = i;
				}
				i += 1;
			}


			if (comboBoxTargetField.Items.Count > 0)
			{
				comboBoxTargetField.SelectedIndex = wbsQuantityPosition;
			}

			// With fewer than two fields there is nothing to choose, so the checkbox and its label
			// are disabled.
			if (comboBoxTargetField.Items.Count < 2)
			{
				checkBoxTargetField.Enabled = false;
				label4.Enabled = false;
			}

			// Default report type. A saved settings object can overwrite it.
			_typeOfReport = 0;

			ScenariosGenerator.ScenariosSettings settings = LoadSettings();
			LoadTheSettings(settings, false);

			// Starts with no result, so a form closed without Create Excel or Create PDF leaves
			// nothing for the generator to process.
			this.documentsGenerator.ObjectToProcess = null;

		}

		private void buttonDeselectAll_Click(System.Object sender, System.EventArgs e)
		{
			foreach (ListViewItem item in listViewScenarios.Items)
			{
				item.Checked = false;
			}
		}


		/// <summary>
		/// Replaces the current state with the given settings; it does not merge them. A null
		/// settings object changes nothing. Any exception stops the load part-way, leaving what was
		/// already applied. A warning is shown only when showMessage is true, as on an explicit
		/// load; the load in the constructor fails silently.
		/// </summary>
		private void LoadTheSettings(ScenariosGenerator.ScenariosSettings settings, bool showMessage)
		{
			if (settings != null)
			{
				try
				{


					listViewReports.Items.Clear();
					foreach (ListViewItem item in listViewScenarios.Items)
					{
						item.Checked = false;
					}


					textBoxOutputFolder.Text = null;
					comboBoxTargetField.SelectedIndex = wbsQuantityPosition;


					foreach (ListViewItem item in listViewScenarios.Items)
					{
						// IDs are compared trimmed and upper-cased, the same form SaveSettings
						// writes, so case differences between the file and the list do not matter.
						if (settings.SelectedScenarios.Contains(item.SubItems[2].Text.Trim().ToUpper()))
						{
							item.Checked = true;
						}
					}



					foreach (string reportPath in settings.Reports)
					{
						ListViewItem item = new ListViewItem();
						item.Text = Path.GetFileName(reportPath);

						// A report with any other extension gets an empty type sub-item, so its
						// path still lands in column 2 and is saved back with the others.
						if (Path.GetExtension(reportPath).ToUpper() == ".MRT")
						{
							item.SubItems.Add("Stimulsoft");
						}
						else if (Path.GetExtension(reportPath).ToUpper() == ".XLSX")
						{
							item.SubItems.Add(Properties.Resources.BIExcel);
						}
						else if (Path.GetExtension(reportPath).ToUpper() == ".XLSM")
						{
							item.SubItems.Add(Properties.Resources.BIExcelWithMacros);
						}
						else if (Path.GetExtension(reportPath).ToUpper() == ".PFL")
						{
							item.SubItems.Add("QDV");
						}
						else
						{
							item.SubItems.Add("");
						}


						item.SubItems.Add(reportPath);

						// Selected reports are matched by exact path string, without case folding.
						if (settings.SelectedReports.Contains(reportPath))
						{
							item.Checked = true;
						}

						listViewReports.Items.Add(item);
					}



					textBoxOutputFolder.Text = settings.targetFolder.Trim();

					// Unchecking raises CheckedChanged if the box was checked, which resets the
					// combo to the WBS_Quantity entry. The loop below re-checks it only when the
					// saved mnemonic exists in the combo.
					checkBoxTargetField.Checked = false;
					comboBoxTargetField.Enabled = false;

					if (settings.targetField != null)
					{
						for (int i = 0; i < comboBoxTargetField.Items.Count; i++)
						{
							if (((ScenarioTargetFieldComboBoxItem)comboBoxTargetField.Items[i]).Mnemonic == settings.targetField)
							{
								checkBoxTargetField.Checked = true;
								comboBoxTargetField.Enabled = true;
								comboBoxTargetField.SelectedIndex = i;
								break;
							}
						}
					}

					// The last added type drives the default filter in buttonAddReport_Click.
					lastTypeOfReportAdded = settings.lastTypeAdded;
					_typeOfReport = settings.typeOfQDVReport;

				}
				catch (Exception ex)
				{
					if (showMessage)
					{
						MessageBox.Show(Properties.Resources.CannotReadSettingsFromFile + "\r\n\r\n" + ex.Message, Properties.Resources.CannotReadSettings, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
				}
			}
		}


		/// <summary>
		/// Each click on a new column sorts it ascending. Clicking the same column again flips the
		/// order, read from the "&gt; " or "&lt; " prefix of its header. Example: Type → "&gt;
		/// Type", then "&lt; Type", then "&gt; Type". The old column's prefix is always removed
		/// with Substring(2) before the new one is marked.
		/// </summary>
		private void listViewReports_ColumnClick(System.Object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			ColumnHeader new_sorting_column = listViewReports.Columns[e.Column];

			SortOrder sort_order;

			if (m_SortingColumnReports == null)
			{
				sort_order = SortOrder.Ascending;
			}
			else
			{
				if (new_sorting_column.Equals(m_SortingColumnReports))
				{
					if (m_SortingColumnReports.Text.StartsWith("> "))
					{
						sort_order = SortOrder.Descending;
					}
					else
					{
						sort_order = SortOrder.Ascending;
					}
				}
				else
				{
					sort_order = SortOrder.Ascending;
				}

				m_SortingColumnReports.Text = m_SortingColumnReports.Text.Substring(2);
			}

			m_SortingColumnReports = new_sorting_column;

			if (sort_order == SortOrder.Ascending)
			{
				m_SortingColumnReports.Text = "> " + m_SortingColumnReports.Text;
			}
			else
			{
				m_SortingColumnReports.Text = "< " + m_SortingColumnReports.Text;
			}

			listViewReports.ListViewItemSorter = new ListViewComparer(e.Column, sort_order);
			listViewReports.Sort();
		}

		/// <summary>
		/// Same toggle logic as listViewReports_ColumnClick, applied to the scenario list and its
		/// own sorting column.
		/// </summary>
		private void listViewScenarios_ColumnClick(System.Object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			ColumnHeader new_sorting_column = listViewScenarios.Columns[e.Column];

			SortOrder sort_order;

			if (m_SortingColumnScenarios == null)
			{
				sort_order = SortOrder.Ascending;
			}
			else
			{
				if (new_sorting_column.Equals(m_SortingColumnScenarios))
				{
					if (m_SortingColumnScenarios.Text.StartsWith("> "))
					{
						sort_order = SortOrder.Descending;
					}
					else
					{
						sort_order = SortOrder.Ascending;
					}
				}
				else
				{
					sort_order = SortOrder.Ascending;
				}

				m_SortingColumnScenarios.Text = m_SortingColumnScenarios.Text.Substring(2);
			}

			m_SortingColumnScenarios = new_sorting_column;

			if (sort_order == SortOrder.Ascending)
			{
				m_SortingColumnScenarios.Text = "> " + m_SortingColumnScenarios.Text;
			}
			else
			{
				m_SortingColumnScenarios.Text = "< " + m_SortingColumnScenarios.Text;
			}


			listViewScenarios.ListViewItemSorter = new ListViewComparer(e.Column, sort_order);
			listViewScenarios.Sort();
		}

		/// <summary>
		/// Compares two rows on one column. A row without that sub-item counts as an empty string.
		/// When both values parse as numbers they compare numerically, so "10" sorts after "9".
		/// Otherwise, when both parse as dates they compare as dates. Otherwise they compare as
		/// strings. Descending order swaps the operands.
		/// </summary>
		private class ListViewComparer : System.Collections.IComparer
		{
			private int m_ColumnNumber;
			private SortOrder m_SortOrder;

			public ListViewComparer(int column_number, SortOrder sort_order)
			{
				m_ColumnNumber = column_number;
				m_SortOrder = sort_order;
			}

			public int Compare(object x, object y)
			{
				ListViewItem item_x = (ListViewItem)x;
				ListViewItem item_y = (ListViewItem)y;

				string string_x;
				if (item_x.SubItems.Count <= m_ColumnNumber)
				{
					string_x = "";
				}
				else
				{
					string_x = item_x.SubItems[m_ColumnNumber].Text;
				}

				string string_y;
				if (item_y.SubItems.Count <= m_ColumnNumber)
				{
					string_y = "";
				}
				else
				{
					string_y = item_y.SubItems[m_ColumnNumber].Text;
				}

				if (m_SortOrder == SortOrder.Ascending)
				{
					// The non-short-circuit & evaluates both parses. Only the pair result matters.
					if (IsNumeric(string_x) & IsNumeric(string_y))
					{
						return Convert.ToDouble(string_x).CompareTo(Convert.ToDouble(string_y));
					}
					else if (IsDate(string_x) & IsDate(string_y))
					{
						return DateTime.Parse(string_x).CompareTo(DateTime.Parse(string_y));
					}
					else
					{
						return string.Compare(string_x, string_y);
					}
				}
				else
				{
					if (IsNumeric(string_x) & IsNumeric(string_y))
					{
						return Convert.ToDouble(string_y).CompareTo(Convert.ToDouble(string_x));
					}
					else if (IsDate(string_x) & IsDate(string_y))
					{
						return DateTime.Parse(string_y).CompareTo(DateTime.Parse(string_x));
					}
					else
					{
						return string.Compare(string_y, string_x);
					}
				}
			}
		}

		/// <summary>
		/// Uses double.TryParse with the current culture, so decimal separators follow the user's
		/// locale.
		/// </summary>
		static bool IsNumeric(string a)
		{
			double value = 0;
			return double.TryParse(a, out value);
		}

		/// <summary>
		/// Uses DateTime.TryParse with the current culture. The initial value is overwritten by
		/// TryParse.
		/// </summary>
		static bool IsDate(string a)
		{
			DateTime value = DateTime.Now;
			return DateTime.TryParse(a, out value);
		}

		/// <summary>
		/// Type of the last report added, one of "PFL", "MRT", "XLSX" or "XLSM". It picks the
		/// filter index preselected in the add dialog.
		/// </summary>
		string lastTypeOfReportAdded = "PFL";

		private void buttonAddReport_Click(System.Object sender, System.EventArgs e)
		{
			using (OpenFileDialog dlg = new OpenFileDialog())
			{

				if (_notAnUltimateVersion == true)
				{
					dlg.Filter = Properties.Resources.FilterFiles2;
					dlg.FilterIndex = 1;
				}
				else
				{
					dlg.Filter = Properties.Resources.FilterFiles;

					// FilterIndex is 1-based and assumes the FilterFiles resource lists PFL, MRT,
					// XLSX and XLSM in that order. Any other stored value falls back to 1.
					switch (lastTypeOfReportAdded)
					{
						case "PFL":
							dlg.FilterIndex = 1;
							break;
						case "MRT":
							dlg.FilterIndex = 2;
							break;
						case "XLSX":
							dlg.FilterIndex = 3;
							break;
						case "XLSM":
							dlg.FilterIndex = 4;
							break;
						default:
							dlg.FilterIndex = 1;
							break;
					}
				}


				if (dlg.ShowDialog() == DialogResult.OK)
				{
					string path = dlg.FileName;

					// Duplicate check compares full paths trimmed and case-insensitively against
					// column 2 of the existing rows.
					foreach (ListViewItem existingItem in listViewReports.Items)
					{
						if (existingItem.SubItems.Count > 2 && existingItem.SubItems[2].Text.ToUpper().Trim() == path.ToUpper().Trim())
						{
							MessageBox.Show(Properties.Resources.ReportExistsInTheList, Properties.Resources.ReportalreadyExists, MessageBoxButtons.OK, MessageBoxIcon.Warning);
							return;
						}
					}

					ListViewItem item = new ListViewItem();
					item.Text = Path.GetFileName(path);

					if (Path.GetExtension(path).ToUpper() == ".MRT")
					{
						item.SubItems.Add("Stimulsoft");
						lastTypeOfReportAdded = "MRT";
					}
					else if (Path.GetExtension(path).ToUpper() == ".XLSX")
					{
						item.SubItems.Add(Properties.Resources.BIExcel);
						lastTypeOfReportAdded = "XLSX";
					}
					else if (Path.GetExtension(path).ToUpper() == ".XLSM")
					{
						item.SubItems.Add(Properties.Resources.BIExcelWithMacros);
						lastTypeOfReportAdded = "XLSM";
					}
					else if (Path.GetExtension(path).ToUpper() == ".PFL")
					{
						item.SubItems.Add("QDV");
						lastTypeOfReportAdded = "PFL";
					}
					else
					{
						// An unsupported extension adds nothing and leaves lastTypeOfReportAdded
						// unchanged.
						return;
					}

					item.SubItems.Add(path);

					listViewReports.Items.Add(item);
				}
			}

		}

		private void buttonRemoveReport_Click(System.Object sender, System.EventArgs e)
		{
			// Selected items are copied first, because removing rows while enumerating
			// SelectedItems would change the collection being enumerated.
			List<ListViewItem> itemsToRemove = new List<ListViewItem>();

			foreach (ListViewItem item in listViewReports.SelectedItems)
			{
				itemsToRemove.Add(item);
			}

			foreach (ListViewItem item in itemsToRemove)
			{
				listViewReports.Items.Remove(item);
			}
		}

		private void buttonRemoveAllReports_Click(System.Object sender, System.EventArgs e)
		{
			if (MessageBox.Show(Properties.Resources.RemoveAllFromList, Properties.Resources.RemoveAllReports, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				listViewReports.Items.Clear();
			}
		}


		/// <summary>
		/// Collects every report path with its checked state, the checked scenario IDs, the folder,
		/// the target field and the report type, then passes them to the generator. The target
		/// field is null when the checkbox is unticked. Errors are shown only when an explicit file
		/// path was given, so the automatic saves on close and create fail silently.
		/// </summary>
		void SaveSettings(string filePath = null)
		{
			ScenariosGenerator.ScenariosSettings settings = new ScenariosGenerator.ScenariosSettings();

			try
			{
				settings.Reports = new List<string>();
				settings.SelectedReports = new List<string>();

				foreach (ListViewItem item in listViewReports.Items)
				{
					string path = item.SubItems[2].Text.Trim();

					settings.Reports.Add(path);

					if (item.Checked)
					{
						settings.SelectedReports.Add(path);
					}
				}


				settings.SelectedScenarios = new List<string>();

				foreach (ListViewItem item in listViewScenarios.Items)
				{
					string id = item.SubItems[2].Text.Trim();

					if (item.Checked)
					{
						// Stored upper-cased to match how LoadTheSettings compares IDs.
						settings.SelectedScenarios.Add(id.Trim().ToUpper());
					}
				}


				settings.targetFolder = textBoxOutputFolder.Text.Trim();
				settings.targetField = checkBoxTargetField.Checked ? ((ScenarioTargetFieldComboBoxItem)comboBoxTargetField.SelectedItem).Mnemonic : null;
				settings.lastTypeAdded = lastTypeOfReportAdded;

				settings.typeOfQDVReport = _typeOfReport;

				documentsGenerator.SaveSettings(settings, filePath);
			}
			catch (Exception ex)
			{
				if (filePath != null)
				{
					MessageBox.Show(Properties.Resources.CannotSaveSettingsTofile + "\r\n\r\n" + ex.Message, Properties.Resources.CannotSaveSettings, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			}

		}

		/// <summary>
		/// Thin wrapper. A null fromFile is passed unchanged to the generator.
		/// </summary>
		ScenariosGenerator.ScenariosSettings LoadSettings(string fromFile = null)
		{
			return documentsGenerator.LoadSettings(fromFile);
		}


		/// <summary>
		/// Saves, clears any result and disposes the form. doNotSave keeps the FormClosing handler
		/// from saving again.
		/// </summary>
		void buttonClose_Click(System.Object sender, System.EventArgs e)
		{
			SaveSettings();

			doNotSave = true;
			documentsGenerator.ObjectToProcess = null;

			Dispose();
		}

		private void buttonLoadSettings_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dlg = new OpenFileDialog())
			{
				dlg.Filter = Properties.Resources.QDVScenariosFilter;
				dlg.FilterIndex = 1;

				if (dlg.ShowDialog() == DialogResult.OK)
				{
					string path = dlg.FileName;

					ScenariosGenerator.ScenariosSettings settings = LoadSettings(path);

					// showMessage is true here, so a file that cannot be applied produces a
					// warning.
					LoadTheSettings(settings, true);

				}
			}
		}

		private void buttonSaveSettings_Click(object sender, EventArgs e)
		{
			SaveFileDialog dlg = new SaveFileDialog();

			dlg.Filter = Properties.Resources.QDVScenariosFilter;
			dlg.FilterIndex = 1;

			if (dlg.ShowDialog() == DialogResult.OK)
			{
				string path = dlg.FileName;

				SaveSettings(path);
			}
		}

		private void buttonBrowse_Click(System.Object sender, System.EventArgs e)
		{
			FolderBrowserDialog dlg = new FolderBrowserDialog();

			// Any exception from presetting the path is ignored, and the dialog opens at its
			// default location.
			if (!string.IsNullOrEmpty(textBoxOutputFolder.Text))
			{
				try
				{
					dlg.SelectedPath = textBoxOutputFolder.Text;
				}
				catch
				{
				}
			}

			if (dlg.ShowDialog() == DialogResult.OK)
			{
				string path = dlg.SelectedPath;
				textBoxOutputFolder.Text = path.Trim();
			}
		}

		private void checkBoxTargetField_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			if (checkBoxTargetField.Checked)
			{
				comboBoxTargetField.Enabled = true;
			}
			else
			{
				// Unticking restores the default WBS_Quantity entry before disabling the combo.
				comboBoxTargetField.SelectedIndex = wbsQuantityPosition;
				comboBoxTargetField.Enabled = false;
			}
		}

		private void buttonSelectAll_Click(System.Object sender, System.EventArgs e)
		{
			foreach (ListViewItem item in listViewScenarios.Items)
			{
				item.Checked = true;
			}
		}

		/// <summary>
		/// Saves only when the user closes the window and the Close button has not already saved.
		/// </summary>
		private void frmScenariosWindow_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			if (e.CloseReason == CloseReason.UserClosing && !doNotSave)
			{
				SaveSettings();
			}
		}

		public void SetTypeOfReport(int typeOfReport)
		{
			_typeOfReport = typeOfReport;
		}

		public int GetTypeOfReport()
		{
			return _typeOfReport;
		}

		public void CancelTypeOfReport()
		{
			_MustCanceltypeOfReport = true;
		}

		/// <summary>
		/// Settings are saved before validation, so the choices persist even if the export is
		/// abandoned. If any checked report is a .PFL file, ReportTypeSelector runs modally with
		/// this form as argument before the result is built.
		/// </summary>
		private void buttonCreateExcel_Click(System.Object sender, System.EventArgs e)
		{
			SaveSettings();

			if (!isThereSomeReports())
			{
				return;
			}

			if (!isThereSomeScenarios())
			{
				return;
			}

			bool doneThereIsQDVReport = false;

			foreach (ListViewItem item in listViewReports.Items)
			{
				string path = item.SubItems[2].Text.Trim();

				if (item.Checked)
				{
					if (Path.GetExtension(path).ToUpper().Trim() == ".PFL")
					{
						doneThereIsQDVReport = true;
						break;
					}
				}
			}

			if (doneThereIsQDVReport)
			{
				ReportTypeSelector _selector = new ReportTypeSelector(this);

				// Reset before the dialog so an earlier cancellation does not carry over.
				_MustCanceltypeOfReport = false;
				_selector.ShowDialog();

				if (_MustCanceltypeOfReport)
				{
					return;
				}

			}

			ScenariosGenerator.ScenariosToProcess objectToProcess = GetObjectToProcess("XLSX");
			documentsGenerator.ObjectToProcess = objectToProcess;

			// Disposing after setting ObjectToProcess hands the result to the generator.
			Dispose();
		}

		/// <summary>
		/// Same flow as Create Excel. Here, checked .XLSX or .XLSM reports trigger a Yes/No
		/// confirmation, and any answer other than Yes aborts. The "\r\n" fills a placeholder in
		/// the message resource.
		/// </summary>
		private void buttonCreatePDF_Click(System.Object sender, System.EventArgs e)
		{
			SaveSettings();

			if (!isThereSomeReports())
			{
				return;
			}

			if (!isThereSomeScenarios())
			{
				return;
			}

			bool doneThereIsXLSX = false;

			foreach (ListViewItem item in listViewReports.Items)
			{
				string path = item.SubItems[2].Text.Trim();

				if (item.Checked)
				{
					if (Path.GetExtension(path).ToUpper().Trim() == ".XLSX" || Path.GetExtension(path).ToUpper().Trim() == ".XLSM")
					{
						doneThereIsXLSX = true;
						break;
					}
				}
			}

			if (doneThereIsXLSX)
			{
				if (MessageBox.Show(string.Format(Properties.Resources.XLSXsAsPDFs, "\r\n"), Properties.Resources.ContinueWithXLSXs, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				{
					return;
				}
			}

			ScenariosGenerator.ScenariosToProcess objectToProcess = GetObjectToProcess("PDF");
			documentsGenerator.ObjectToProcess = objectToProcess;

			Dispose();
		}



		/// <summary>
		/// Shows a warning and returns false when no report is checked.
		/// </summary>
		bool isThereSomeReports()
		{
			if (listViewReports.CheckedItems.Count == 0)
			{
				MessageBox.Show(Properties.Resources.SelectOneReport, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Shows a warning and returns false when no scenario is checked.
		/// </summary>
		bool isThereSomeScenarios()
		{
			if (listViewScenarios.CheckedItems.Count == 0)
			{
				MessageBox.Show(Properties.Resources.SelectOneScenario, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Builds the export request from checked rows only. Report paths keep list order. The
		/// current-quantities scenario is moved to the front. Example: checked scA,
		/// [CURRENT_QUANTITIES], scB gives [CURRENT_QUANTITIES], scA, scB. An unticked target-field
		/// box yields "WBS_Quantity" here, where SaveSettings stores null.
		/// </summary>
		ScenariosGenerator.ScenariosToProcess GetObjectToProcess(string formatToExportTo)
		{
			ScenariosGenerator.ScenariosToProcess objectToProcess = new ScenariosGenerator.ScenariosToProcess();

			objectToProcess.Reports = new List<string>();

			foreach (ListViewItem item in listViewReports.Items)
			{
				if (item.Checked)
				{
					string reportPath = item.SubItems[2].Text.Trim();
					objectToProcess.Reports.Add(reportPath);
				}
			}

			objectToProcess.Scenarios = new List<string>();

			bool currentQuantitiesDone = false;

			foreach (ListViewItem item in listViewScenarios.Items)
			{
				if (item.Checked)
				{
					string id = item.SubItems[2].Text;

					if (id.ToUpper() == "[CURRENT_QUANTITIES]")
					{
						currentQuantitiesDone = true;
					}
					else
					{
						objectToProcess.Scenarios.Add(id);
					}
				}
			}

			if (currentQuantitiesDone)
			{
				objectToProcess.Scenarios.Insert(0, "[CURRENT_QUANTITIES]");
			}

			objectToProcess.targetFolder = textBoxOutputFolder.Text.Trim();
			objectToProcess.targetField = checkBoxTargetField.Checked ? ((ScenarioTargetFieldComboBoxItem)comboBoxTargetField.SelectedItem).Mnemonic : "WBS_Quantity";
			objectToProcess.outputFormat = formatToExportTo;

			objectToProcess.typeOfQDVReport = _typeOfReport;

			return objectToProcess;
		}

		/// <summary>
		/// Disposes the designer component container, then the form.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Creates the controls, applies their localized layout and text from the form's resources,
		/// and wires every button, checkbox, header and FormClosing handler used above.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CreateScenariosDocumentsForm));
			this.panel1 = new Panel();
			this.buttonSaveSettings = new Button();
			this.buttonLoadSettings = new Button();
			this.buttonCreateExcel = new Button();
			this.buttonCreatePDF = new Button();
			this.buttonClose = new Button();
			this.buttonBrowse = new Button();
			this.comboBoxTargetField = new ComboBox();
			this.checkBoxTargetField = new CheckBox();
			this.label4 = new Label();
			this.label3 = new Label();
			this.textBoxOutputFolder = new TextBox();
			this.panel2 = new Panel();
			this.listViewScenarios = new ListView();
			this.panel7 = new Panel();
			this.buttonDeselectAll = new Button();
			this.buttonSelectAll = new Button();
			this.panel3 = new Panel();
			this.label1 = new Label();
			this.panel4 = new Panel();
			this.listViewReports = new ListView();
			this.panel6 = new Panel();
			this.buttonRemoveAllReports = new Button();
			this.buttonRemoveReport = new Button();
			this.buttonAddReport = new Button();
			this.panel5 = new Panel();
			this.label2 = new Label();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panel7.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel4.SuspendLayout();
			this.panel6.SuspendLayout();
			this.panel5.SuspendLayout();
			this.SuspendLayout();

			this.panel1.BorderStyle = BorderStyle.FixedSingle;
			this.panel1.Controls.Add(this.buttonSaveSettings);
			this.panel1.Controls.Add(this.buttonLoadSettings);
			this.panel1.Controls.Add(this.buttonCreateExcel);
			this.panel1.Controls.Add(this.buttonCreatePDF);
			this.panel1.Controls.Add(this.buttonClose);
			this.panel1.Controls.Add(this.buttonBrowse);
			this.panel1.Controls.Add(this.comboBoxTargetField);
			this.panel1.Controls.Add(this.checkBoxTargetField);
			this.panel1.Controls.Add(this.label4);
			this.panel1.Controls.Add(this.label3);
			this.panel1.Controls.Add(this.textBoxOutputFolder);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";

			resources.ApplyResources(this.buttonSaveSettings, "buttonSaveSettings");
			this.buttonSaveSettings.Name = "buttonSaveSettings";
			this.buttonSaveSettings.UseVisualStyleBackColor = true;
			this.buttonSaveSettings.Click += new EventHandler(this.buttonSaveSettings_Click);

			resources.ApplyResources(this.buttonLoadSettings, "buttonLoadSettings");
			this.buttonLoadSettings.Name = "buttonLoadSettings";
			this.buttonLoadSettings.UseVisualStyleBackColor = true;
			this.buttonLoadSettings.Click += new EventHandler(this.buttonLoadSettings_Click);

			resources.ApplyResources(this.buttonCreateExcel, "buttonCreateExcel");
			this.buttonCreateExcel.Name = "buttonCreateExcel";
			this.buttonCreateExcel.UseVisualStyleBackColor = true;
			this.buttonCreateExcel.Click += new EventHandler(this.buttonCreateExcel_Click);

			resources.ApplyResources(this.buttonCreatePDF, "buttonCreatePDF");
			this.buttonCreatePDF.Name = "buttonCreatePDF";
			this.buttonCreatePDF.UseVisualStyleBackColor = true;
			this.buttonCreatePDF.Click += new EventHandler(this.buttonCreatePDF_Click);

			resources.ApplyResources(this.buttonClose, "buttonClose");
			this.buttonClose.Name = "buttonClose";
			this.buttonClose.UseVisualStyleBackColor = true;
			this.buttonClose.Click += new EventHandler(this.buttonClose_Click);

			resources.ApplyResources(this.buttonBrowse, "buttonBrowse");
			this.buttonBrowse.Name = "buttonBrowse";
			this.buttonBrowse.UseVisualStyleBackColor = true;
			this.buttonBrowse.Click += new EventHandler(this.buttonBrowse_Click);

			this.comboBoxTargetField.DropDownStyle = ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxTargetField, "comboBoxTargetField");
			this.comboBoxTargetField.FormattingEnabled = true;
			this.comboBoxTargetField.Name = "comboBoxTargetField";

			resources.ApplyResources(this.checkBoxTargetField, "checkBoxTargetField");
			this.checkBoxTargetField.Name = "checkBoxTargetField";
			this.checkBoxTargetField.UseVisualStyleBackColor = true;
			this.checkBoxTargetField.CheckedChanged += new EventHandler(this.checkBoxTargetField_CheckedChanged);

			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";

			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";

			resources.ApplyResources(this.textBoxOutputFolder, "textBoxOutputFolder");
			this.textBoxOutputFolder.Name = "textBoxOutputFolder";

			this.panel2.BorderStyle = BorderStyle.FixedSingle;
			this.panel2.Controls.Add(this.listViewScenarios);
			this.panel2.Controls.Add(this.panel7);
			this.panel2.Controls.Add(this.panel3);
			resources.ApplyResources(this.panel2, "panel2");
			this.panel2.Name = "panel2";

			resources.ApplyResources(this.listViewScenarios, "listViewScenarios");
			this.listViewScenarios.HideSelection = false;
			this.listViewScenarios.Name = "listViewScenarios";
			this.listViewScenarios.UseCompatibleStateImageBehavior = false;
			this.listViewScenarios.ColumnClick += new ColumnClickEventHandler(this.listViewScenarios_ColumnClick);

			this.panel7.Controls.Add(this.buttonDeselectAll);
			this.panel7.Controls.Add(this.buttonSelectAll);
			resources.ApplyResources(this.panel7, "panel7");
			this.panel7.Name = "panel7";

			resources.ApplyResources(this.buttonDeselectAll, "buttonDeselectAll");
			this.buttonDeselectAll.Name = "buttonDeselectAll";
			this.buttonDeselectAll.UseVisualStyleBackColor = true;
			this.buttonDeselectAll.Click += new EventHandler(this.buttonDeselectAll_Click);

			resources.ApplyResources(this.buttonSelectAll, "buttonSelectAll");
			this.buttonSelectAll.Name = "buttonSelectAll";
			this.buttonSelectAll.UseVisualStyleBackColor = true;
			this.buttonSelectAll.Click += new EventHandler(this.buttonSelectAll_Click);

			this.panel3.Controls.Add(this.label1);
			resources.ApplyResources(this.panel3, "panel3");
			this.panel3.Name = "panel3";

			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";

			this.panel4.BorderStyle = BorderStyle.FixedSingle;
			this.panel4.Controls.Add(this.listViewReports);
			this.panel4.Controls.Add(this.panel6);
			this.panel4.Controls.Add(this.panel5);
			resources.ApplyResources(this.panel4, "panel4");
			this.panel4.Name = "panel4";

			resources.ApplyResources(this.listViewReports, "listViewReports");
			this.listViewReports.HideSelection = false;
			this.listViewReports.Name = "listViewReports";
			this.listViewReports.UseCompatibleStateImageBehavior = false;
			this.listViewReports.ColumnClick += new ColumnClickEventHandler(this.listViewReports_ColumnClick);

			this.panel6.Controls.Add(this.buttonRemoveAllReports);
			this.panel6.Controls.Add(this.buttonRemoveReport);
			this.panel6.Controls.Add(this.buttonAddReport);
			resources.ApplyResources(this.panel6, "panel6");
			this.panel6.Name = "panel6";

			resources.ApplyResources(this.buttonRemoveAllReports, "buttonRemoveAllReports");
			this.buttonRemoveAllReports.Name = "buttonRemoveAllReports";
			this.buttonRemoveAllReports.UseVisualStyleBackColor = true;
			this.buttonRemoveAllReports.Click += new EventHandler(this.buttonRemoveAllReports_Click);

			resources.ApplyResources(this.buttonRemoveReport, "buttonRemoveReport");
			this.buttonRemoveReport.Name = "buttonRemoveReport";
			this.buttonRemoveReport.UseVisualStyleBackColor = true;
			this.buttonRemoveReport.Click += new EventHandler(this.buttonRemoveReport_Click);

			resources.ApplyResources(this.buttonAddReport, "buttonAddReport");
			this.buttonAddReport.Name = "buttonAddReport";
			this.buttonAddReport.UseVisualStyleBackColor = true;
			this.buttonAddReport.Click += new EventHandler(this.buttonAddReport_Click);

			this.panel5.Controls.Add(this.label2);
			resources.ApplyResources(this.panel5, "panel5");
			this.panel5.Name = "panel5";

			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";

			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.panel4);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.panel1);
			this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			this.Name = "frmScenariosWindow";
			this.StartPosition = FormStartPosition.CenterParent;
			this.FormClosing += new FormClosingEventHandler(this.frmScenariosWindow_FormClosing);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.panel2.ResumeLayout(false);
			this.panel7.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.panel4.ResumeLayout(false);
			this.panel6.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
