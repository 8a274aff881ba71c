using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using SpreadsheetGear;
using MinutesField = QDAPI.ColumnDefiner;

namespace LorsaTro.Ui.Solver
{
	/// <summary>Formulaire de recherche de valeur cible sur les quantités : il apparaît au-dessus de la cellule active, présente les champs de calcul des quantités de la ligne (les calculs s'effectuent dans un classeur caché) et ajuste un champ choisi, tel que "Coefficient proportionnel", pour atteindre la valeur saisie</summary>
	partial class SolverForQuantitiesForm : Form
	{
		//Dictionnaire des champs de minute, par ColumnId
		private Dictionary<string, MinutesField> minutesFields;

		/// <summary>Propriété contenant "true" si le load a été effectué, afin d'ignorer les events déclenchés avant, dont le RangeSelectionChanged</summary>
		private bool formLoaded = false;

		/// <summary>Propriété témoignant que la sélection a changé depuis la dernière saisie dans la cellule cible</summary>
		private bool rangeChangedMeanwhile = false;

		/// <summary>Propriété contenant la valeur saisie en valeur cible, passée à SolveAndClose</summary>
		private string theStringValueEntered;

		/// <summary>Propriété contenant le champ à ajuster pour parvenir à la valeur cible demandée</summary>
		private string fieldToAdjustAtGoalSeek;

		/// <summary>Propriété preservant la colonne éditée / cliquée / sélectionnée</summary>
		private string currentColumnID;

		///<summary>ColumnId Du champ à corriger </summary>
		public string FieldSelectedForCompensation { get; private set; } = "";

		/// <summary>Propriété retournant la liste des champs possibles à modifier pour parvenir à la valeur cible dans l'une des colonnes</summary>
		private List<string> fieldsAllowedForAdjustment = new List<string>();

		/// <summary>Propriété retournant le n° de ligne modifiable </summary>
		private int rowToEdit = -1;

		/// <summary>Propriété retournant la formule de la cellule cible, à remettre après la saisie</summary>
		private string formulaOfActiveCell = "";

		///<summary>Propriété contenant "true" si la ligne provient d'une base</summary>
		private bool rowComesFromBase;

		///<summary>Propriété exposant la position top de la targetvalue / activecell dans le WBV</summary>
		public int ActiveCellTop { get; private set; }

		///<summary>Propriété retournant le ColumnId du champ (de calcul) modifié / modifiableà modifier, et la valeur cible pour un champ pouvant accepter l'édition</summary> 
		public Dictionary<string, double> ReturnedFields { get; } = new Dictionary<string, double>();

		/// <summary>Propriété indiquant que l'utilisateur a quitté le form en annulant l'opération (ce qui ne modifie rien)</summary>
		public bool Cancelled { get; private set; }

		///<summary>Propriété permettant la saisie de chiffres à partir du pavé numérique quand le séparateur décimal est la virgule (le point du pavé numérique est alors remplacé par une virgule)</summary>
		private bool KeysDecimal;
		/// <summary>Constructeur spécifique recevant les paramètres de layout pour savoir quoi estimer en terme de possibilités d'édition, ou de recalcul possible (avec les champs autorisés à être remodifiés, à partir de la valeur cible, qui elle aussi peut être changée)</summary>
		public SolverForQuantitiesForm(Dictionary<string, MinutesField> ColsMinutes, Dictionary<string, object> FieldsEditableExisingInLayout, Dictionary<string, object> FieldsAdjustableExisingInLayout, string currentColumnID, string fieldToAdjust, double qEval, double qEvalWBS, double qWBS, double quantityOfParent, bool rowBelongsToASet,bool rowComesFromBase)
		{
			//Initialize the form
			InitializeComponent();

			//Set the text for the title of the form
			label1.Text = QDAPI.My.Resources.Resources.Solver;

			//Set the setting before anything else
			minutesFields = ColsMinutes;

			//Current column
			this.currentColumnID = currentColumnID;

			//Row comes from a base project
			this.rowComesFromBase = rowComesFromBase;

			//Reload the workbook in a new workbook set with the current culture
			System.Globalization.CultureInfo tmpCul = new System.Globalization.CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.Name);
			workbookView1.ActiveWorkbookSet.BackgroundCalculation = false;
			// The workbook is saved to memory and reopened in a new workbook set built from the
			// thread culture. This way formulas and number parsing follow the user's culture, not
			// the one stored in the designer state.
			byte[] tmpWB = workbookView1.ActiveWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook);
			workbookView1.ActiveWorkbookSet.Workbooks.Close();
			workbookView1.ActiveWorkbookSet = Factory.GetWorkbookSet(tmpCul);
			workbookView1.ActiveWorkbookSet.BackgroundCalculation = false;
			workbookView1.ActiveWorkbookSet.ReferenceStyle = ReferenceStyle.A1;
			// Background calculation is off in the new set too. Values read back after GoalSeek
			// then come from a finished recalculation.
			IWorkbook tmpWBk = workbookView1.ActiveWorkbookSet.Workbooks.OpenFromMemory(tmpWB);
			workbookView1.ActiveWorkbook = tmpWBk;
			IWorksheet tmpWSh = workbookView1.ActiveWorkbook.Worksheets[0];

			//Set the view behavior
			var behavior = new QdvWorkbookView.ViewBehavior();
			behavior.OwnEdit = true;
			workbookView1.SetBehavior(behavior);

			//Loop to read the layout and initializing the sheets
			string roundingMode = null;
			string roundingFormula = null;
			string roundQuantityValue = null;
			string roundQuantityForQEvalValue = null;
			int rowQEval = 0, rowQEval_WBS = 0;

			// Row 0 is skipped, and labels are read from column B while values go to column E. The
			// bound is RowCount, not an end index, so a used range that does not start at row 0
			// leaves its last rows unscanned.
			for (int RowIndex = 1; RowIndex < tmpWSh.UsedRange.RowCount; RowIndex++)
			{
				if (tmpWSh.Cells[RowIndex, 1].Text.Trim() == "QEval")
				{
					rowQEval = RowIndex;
					tmpWSh.Cells[RowIndex, 4].Value = qEval;
				}
				else if(tmpWSh.Cells[RowIndex, 1].Text.Trim() == "QEval_WBS")
				{
					rowQEval_WBS = RowIndex;
					tmpWSh.Cells[RowIndex, 4].Value = qEvalWBS;
				}
				else if (tmpWSh.Cells[RowIndex, 1].Text.Trim() == "QWBS")
				{
					tmpWSh.Cells[RowIndex, 4].Value = qWBS;
				}
				else if (tmpWSh.Cells[RowIndex, 1].Text.Trim() == "QUANTITY_OF_PARENT")
				{
					if (rowBelongsToASet)
					{
						tmpWSh.Cells[RowIndex, 4].Value = quantityOfParent;
					}
					else
					{
						//Not in a set: parent quantity is 1
						tmpWSh.Cells[RowIndex, 4].Value = 1;
					}
				}
			}

			//Outside a set, QEval takes the value of QEval_WBS
			if (!rowBelongsToASet)
			{
				// Outside a set QEval follows QEval_WBS instead of the value written above. A1
				// references are 1-based, so sheet row index 12 becomes "=E13". If neither label
				// exists, both indexes stay 0 and row 0 gets "=E1".
				tmpWSh.Cells[rowQEval, 4].Formula = "=E" + (rowQEval_WBS + 1);
			}

			//Process the first part of our sheets
			foreach (KeyValuePair<string, object> fieldAdju in FieldsAdjustableExisingInLayout)
			{
				for (int RowIndex = 1; RowIndex < tmpWSh.UsedRange.RowCount; RowIndex++)
				{
					//Get the key found and we manage the situation accoridingly
					var tmpKey = fieldAdju.Key;

					//The quantity per unit is ignored
					if (fieldAdju.Key == "QuantityPerUnit")
					{
						// QuantityPerUnit is skipped for every row, so this inner loop does
						// nothing for that key.
						continue;
					}
					else if(fieldAdju.Key == "EVALUATED_QUANTITY")
					{
						// The evaluated quantity is computed on the sheet from its quantity
						// formula, so its value is written into the FORMULA_FOR_QUANTITY row.
						tmpKey = "FORMULA_FOR_QUANTITY";
					}

					if (tmpWSh.Cells[RowIndex, 1].Text.Trim() == tmpKey)
					{
						if (tmpKey == "ROUND_QUANTITY" || tmpKey == "ROUND_QUANTITYFORQEVAL")
						{
							roundingMode = (string)fieldAdju.Value;
							if (tmpKey == "ROUND_QUANTITY")
							{
								roundQuantityValue = roundingMode;

							}
							else
							{
								roundQuantityForQEvalValue = roundingMode;
							}

							tmpWSh.Cells[RowIndex, 0].Value = "X";
							if (roundingMode.StartsWith("Ceiling"))
							{
								int NbreDec = Convert.ToInt32(roundingMode.Replace("Ceiling", "").Trim());
								tmpWSh.Cells[RowIndex, 4].Value = NbreDec;
								// Cell E8 of the calculation sheet holds the rounding formula. Its
								// ROUNDDOWN is rewritten to ROUNDUP for "Ceiling" or ROUND for
								// "Round", and "Floor" keeps ROUNDDOWN. The text after the mode is
								// the number of decimals, e.g. "Round 2" gives 2. Any text that is
								// not an integer makes Convert.ToInt32 throw.
								roundingFormula = tmpWSh.Cells[7, 4].Formula;
								roundingFormula = roundingFormula.Replace("ROUNDDOWN(", "ROUNDUP(");
								tmpWSh.Cells[7, 4].Formula = roundingFormula;
								break;
							}
							if (roundingMode.StartsWith("Round"))
							{
								int NbreDec = Convert.ToInt32(roundingMode.Replace("Round", "").Trim());
								tmpWSh.Cells[RowIndex, 4].Value = NbreDec;
								roundingFormula = tmpWSh.Cells[7, 4].Formula;
								roundingFormula = roundingFormula.Replace("ROUNDDOWN(", "ROUND(");
								tmpWSh.Cells[7, 4].Formula = roundingFormula;
								break;
							}
							if (roundingMode.StartsWith("Floor"))
							{
								int NbreDec = Convert.ToInt32(roundingMode.Replace("Floor", "").Trim());
								tmpWSh.Cells[RowIndex, 4].Value = NbreDec;
							}
							break;
						}
						else
						{
							// Every non-rounding value is expected to be a boxed double. An int or
							// any other type throws on this unboxing.
							double tmpVal = (double)fieldAdju.Value;
							if (tmpKey == "QUANTITY_NUMBER")
							{
								//Don't set the value for QtyNumber when it is fed by other fields
								if (FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_1") ||
									FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_2") ||
									FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_3") ||
									FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_4"))
								{
									// A QUANTITY_NUMBER fed by the FEED_QUANTITY_NUMBER fields
									// keeps the sheet value and is not overwritten. The same rule
									// removes it from the adjustable fields below.
									continue;
								}
							}
							else if (tmpKey == "FORMULA_FOR_QUANTITY")
							{
								//Divide by the quantity number
								if (FieldsAdjustableExisingInLayout.ContainsKey("QUANTITY_NUMBER"))
								{
									// The sheet multiplies the formula result by the quantity
									// number, so the stored total is divided back. For example,
									// 120 with a quantity number of 4 writes 30. A quantity number
									// of 0 gives Infinity or NaN.
									tmpVal = tmpVal / (double)FieldsAdjustableExisingInLayout["QUANTITY_NUMBER"];
								}
							}

							tmpWSh.Cells[RowIndex, 4].Value = tmpVal;
							tmpWSh.Cells[RowIndex, 4].Interior.ColorIndex = 6;

							//Mark rows with X
							if (tmpKey == "QUANTITY_PERCENTAGE" || tmpKey == "QUANTITY_FACTOR")
							{
								tmpWSh.Cells[RowIndex, 0].Value = "X";
							}
							break;
						}
					}
				}
			}

			//Loop to adds the adjustable fields
			foreach (KeyValuePair<string, object> fieldMod in FieldsAdjustableExisingInLayout)
			{
				//Skip the fields that cannot be adjusted
				if (fieldMod.Key == "ROUND_QUANTITY" ||
					fieldMod.Key == "ROUND_QUANTITYFORQEVAL" ||
					(this.rowComesFromBase && fieldMod.Key == "THROUGHPUT_PACE") ||
					(fieldMod.Key == "QUANTITY_NUMBER" &&
					(FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_1") ||
					FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_2") ||
					FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_3") ||
					FieldsAdjustableExisingInLayout.ContainsKey("FEED_QUANTITY_NUMBER_4"))) ||
					fieldMod.Key == "QuantityPerUnit")
				{
					continue;
				}

				//Record in "adjustable" any found key of the collection
				fieldsAllowedForAdjustment.Add(fieldMod.Key.ToUpper().Trim());
			}

			// With nothing adjustable the constructor leaves Cancelled set, before any layout is
			// done. The caller is expected to check Cancelled instead of showing the form.
			if (fieldsAllowedForAdjustment.Count == 0)
			{
				//Aucun champ ajustable
				Cancelled = true;
				return;
			}

			//Make a dictionary for fields in WSh
			Dictionary<string, int> Rows = new Dictionary<string, int>();
			for (int RowIndex = 1; RowIndex < tmpWSh.UsedRange.RowCount; RowIndex++)
			{
				string rowLabel = tmpWSh.Cells[RowIndex, 1].Text.Trim();
				if (!string.IsNullOrEmpty(rowLabel))
				{
					// Labels are stored in upper case. A duplicate label on the sheet makes Add
					// throw.
					Rows.Add(rowLabel.ToUpper().Trim(), RowIndex);
				}
			}

			//Make a dictionary of ordered minutesfields
			Dictionary<int, MinutesField> minutesFieldAsPosition = new Dictionary<int, MinutesField>();
			List<int> listOfPos = new List<int>();
			foreach (KeyValuePair<string, MinutesField> minutesFieldKW in minutesFields)
			{
				//Tenir compte du fait que le champ doit être dans la grid
				if (FieldsEditableExisingInLayout.ContainsKey(minutesFieldKW.Key) || FieldsAdjustableExisingInLayout.ContainsKey(minutesFieldKW.Key))
				{
					// Only positions from 1 to 999 are shown, sorted in ascending order. Two
					// fields at the same position make Add throw.
					if (minutesFieldKW.Value.PositionOfField > 0 && minutesFieldKW.Value.PositionOfField < 1000)
					{
						minutesFieldAsPosition.Add(minutesFieldKW.Value.PositionOfField, minutesFieldKW.Value);
						listOfPos.Add(minutesFieldKW.Value.PositionOfField);
					}
				}
			}

			listOfPos.Sort();

			//Set the result sheet
			var tmpGoal = workbookView1.ActiveWorkbook.Worksheets[1];
			// Result sheet layout: column A holds the ColumnId used as a key and is hidden, column
			// B the caption, column C the value. Column C links back to column E of Sheet0, e.g.
			// "=Sheet0!E6" for sheet row index 5.
			int RNo = 0;
			double LinesOccupied = 0;
			int firstEditableRow = -1;
			int rowEditTmp = -1;
			foreach (int pos in listOfPos)
			{
				MinutesField tmpFieldMin = minutesFieldAsPosition[pos];

				tmpGoal.Cells[RNo, 0].Value = tmpFieldMin.ColumnId.ToUpper().Trim();
				tmpGoal.Cells[RNo, 1].Value = tmpFieldMin.ShownFieldNameLCur("", true, false);
				tmpGoal.Cells[RNo, 2].NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobalByReplacing(tmpFieldMin.NumberFormat);

				if (Rows.ContainsKey(tmpFieldMin.ColumnId.ToUpper().Trim()))
				{
					if (tmpFieldMin.ColumnId.ToUpper().Trim() == "ROUND_QUANTITY")
					{
						tmpGoal.Cells[RNo, 2].Value = roundQuantityValue;
					}
					else if (tmpFieldMin.ColumnId.ToUpper().Trim() == "ROUND_QUANTITYFORQEVAL")
					{
						tmpGoal.Cells[RNo, 2].Value = roundQuantityForQEvalValue;
					}
					else
					{
						int rowOriInTmpWSh = Rows[tmpFieldMin.ColumnId.ToUpper().Trim()];
						tmpGoal.Cells[RNo, 2].Formula = "=Sheet0!E" + (rowOriInTmpWSh + 1);
					}

					//Look for fieldsAllowedForAdjustment to place a green rect to hint it's the adjustble field
					if (fieldsAllowedForAdjustment.Contains(tmpFieldMin.ColumnId.ToUpper().Trim()))
					{
						//Check this to show the first editable field
						tmpGoal.Cells[RNo, 2].Interior.Color = Colors.LightGreen;

						if (firstEditableRow == -1)
						{
							firstEditableRow = RNo;
						}

						if (tmpFieldMin.ColumnId.ToUpper().Trim() == fieldToAdjust.ToUpper().Trim())
						{
							rowEditTmp = RNo;

							//Signaler la ligne à changer
							tmpGoal.Cells[RNo, 1].Interior.Color = Colors.GreenYellow;
							fieldToAdjustAtGoalSeek = tmpFieldMin.ColumnId.ToUpper().Trim();
						}
					}

					//Look for fieldsEditablesExisting to place a red rect to hint it's the editable field
					if (FieldsEditableExisingInLayout.ContainsKey(tmpFieldMin.ColumnId.Trim()) && tmpFieldMin.ColumnId.Trim() == currentColumnID.Trim())
					{
						// The formula is kept so it can be written back after the user types over
						// the target cell. The entry replaces the link only until SolveAndClose or
						// a selection change restores it.
						formulaOfActiveCell = tmpGoal.Cells[RNo, 2].Formula;
						tmpGoal.Cells[RNo, 2].Interior.Color = Colors.Red;
						tmpGoal.Cells[RNo, 2].Font.Color = Colors.White;
						tmpGoal.Cells[RNo, 2].Font.Bold = true;
						rowToEdit = RNo;
					}
				}

				// Row heights are in points. They are later converted to pixels with the DPI
				// divided by 72, e.g. 15 pt at 96 DPI gives 20 px.
				LinesOccupied += tmpGoal.Cells[RNo, 0].EntireRow.Height;

				RNo++;
			}

			if (rowToEdit == -1) //No editable target cell
			{
				Cancelled = true;
				return;
			}

			//Check fieldsAllowedForAdjustments to verify that a meaningful calc can be done
			if (firstEditableRow == -1)
			{
				//Impossible de signaler le champ édité / modifiable
				Cancelled = true;
				return;
			}

			//Par défaut, le premier champ ajustable
			if (rowEditTmp == -1)
			{
				// When the requested field is absent or not adjustable, the first adjustable field
				// in position order is used.
				rowEditTmp = firstEditableRow;
				tmpGoal.Cells[rowEditTmp, 1].Interior.Color = Colors.GreenYellow;
				fieldToAdjustAtGoalSeek = tmpGoal.Cells[rowEditTmp, 0].Text.ToUpper().Trim();
			}

			//Resize
			var g = workbookView1.CreateGraphics();
			var factorAndDecimalV = (float)g.DpiY / 72.0f;
			var factorAndDecimalH = (float)g.DpiX / 72.0f;

			//Masquer la première colonne
			tmpGoal.Cells[0, 0].EntireColumn.Hidden = true;

			//Largeurs des colonnes
			tmpGoal.Cells[0, 1].ColumnWidth = 30;
			// The value column takes the width of the grid column being edited. This throws if
			// currentColumnID is not a key of ColsMinutes.
			tmpGoal.Cells[0, 2].ColumnWidth = (double)ColsMinutes[currentColumnID].Width;

			//Entêtes invisibles
			tmpGoal.WindowInfo.DisplayHeadings = false;

			//Masquer les "consituants" non utiles de l'onglet et du classeur
			tmpGoal.Workbook.WindowInfo.DisplayVerticalScrollBar = false;
			tmpGoal.Workbook.WindowInfo.DisplayHorizontalScrollBar = false;
			tmpGoal.Workbook.WindowInfo.DisplayWorkbookTabs = false;

			//Positionner la feuille en résultat
			workbookView1.ActiveWorksheet = tmpGoal;

			var height = LinesOccupied * factorAndDecimalV;
			var width = (tmpGoal.Cells[0, 1].EntireColumn.Width + tmpGoal.Cells[0, 2].EntireColumn.Width) * factorAndDecimalH;


			//Set the view for our usage
			workbookView1.Dock = DockStyle.None;
			workbookView1.Top = panel1.Height + 1;
			workbookView1.Left = 0;


			//Set the size of the target view
			workbookView1.Height = (int)height + 2 + 2;
			workbookView1.Width = (int)width + 2 + 2;

			//Seule la cellule cible est déverrouillée
			tmpGoal.Cells.Locked = true;
			// Sheet protection enforces the lock, so only the target cell accepts input. Selection
			// stays allowed, which is what lets a click pick the field to adjust.
			tmpGoal.Cells[rowToEdit, 2].Locked = false;


			//Set the cell to be edited by the user (TargetValue)
			workbookView1.RangeSelection = tmpGoal.Cells[rowToEdit, 2];

			//Caché le RangeExplorer
			workbookView1.AllowChartExplorer = false;
			workbookView1.AllowRangeExplorer = false;
			workbookView1.AllowShapeExplorer = false;
			workbookView1.AllowWorkbookDesigner = false;
			workbookView1.AllowWorkbookExplorer = false;
			//No edit commands
			workbookView1.AllowEditCommands = false;

			//Displayed range
			workbookView1.DisplayReference = "Sheet1!B1:C" + tmpGoal.UsedRange.RowCount;

			//Protect the result sheet
			tmpGoal.Protect("", true, true, true, false, false, false, false, false, false, false, false, false, false, false, false);

			FormBorderStyle = FormBorderStyle.None;
			this.Height = workbookView1.Height + 2 + panel1.Height + 2;

			//Width of the window
			this.Width = workbookView1.Width + 2;

			label1.BorderStyle = BorderStyle.FixedSingle;

			//Try to retun the active cell top
			_ = workbookView1.PointToScreen(workbookView1.Location).X;
			_ = workbookView1.PointToScreen(workbookView1.Location).Y;
			int selLeft = 0;
			int selTop = 0;
			int selRight = 0;
			int selBottom = 0;
			// The bottom of the active cell, in control coordinates, is exposed so the caller can
			// place the pop-up with the target cell over the grid cell.
			workbookView1.GetCoordinatesOfActivecell(ref selLeft, ref selTop, ref selRight, ref selBottom, null);

			//Return this top for the caller
			ActiveCellTop = selBottom;
		}

		/// <summary>Handler de l'event OnLoad de l'objet Windows.Forms.Control, qui indique que le form est chargé</summary>
		protected override void OnLoad(EventArgs e)
		{
			//On execute d'abord l'OnLoad la classe parente
			base.OnLoad(e);

			//Indiquer que le load de l'objet a été effectué
			formLoaded = true;
		}

		private void workbookView1_RangeSelectionChanged(object sender, SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs e)
		{
			//Ignore while loading
			if (!formLoaded)
			{
				return;
			}

			//For the endEdit
			rangeChangedMeanwhile = true;

			// Any edit in progress is dropped and the original link is restored, so a half-typed
			// value never stays in the sheet.
			workbookView1.CancelEdit();

			//Remettre la formule d'origine
			workbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Formula = formulaOfActiveCell;

			//La nouvelle champ modifiable est entré->
			int tmpRow = workbookView1.RangeSelection.Row;

			if (fieldsAllowedForAdjustment.Contains(workbookView1.ActiveWorksheet.Cells[tmpRow, 0].Text.ToUpper().Trim()))
			{
				//On efface les marques existantes des deux premières colonnes
				workbookView1.ActiveWorksheet.Unprotect("");
				// The colour is copied from row 201, which is assumed unformatted, to erase
				// earlier marks. The sheet is unprotected first because formatting a protected
				// sheet is blocked.
				workbookView1.ActiveWorksheet.Range[0, 0, workbookView1.ActiveWorksheet.UsedRange.RowCount - 1, 1].Interior.Color = workbookView1.ActiveWorksheet.Range[200, 0].Interior.Color;

				//Marquer la ligne d'un signe apparent
				workbookView1.ActiveWorksheet.Cells[tmpRow, 1].Interior.Color = Colors.GreenYellow;

				//Définir le champ à modifier
				fieldToAdjustAtGoalSeek = workbookView1.ActiveWorksheet.Cells[tmpRow, 0].Text.ToUpper().Trim();

				//Protéger de nouveau
				workbookView1.ActiveWorksheet.Protect("", true, true, true, false, false, false, false, false, false, false, false, false, false, false, false);
			}


			//Resélectionner la target avec la bonne formule
			workbookView1.RangeSelection = workbookView1.ActiveWorksheet.Cells[rowToEdit, 2];
		}

		private void workbookView1_KeyDown(object sender, KeyEventArgs e)
		{
			//Escape pressed
			if (e.KeyCode == Keys.Escape)
			{
				Cancelled = true;
				// Escape disposes the form directly. Cancelled is set first so the caller discards
				// any result.
				Dispose();
			}
		}


		///<summary>Procédure qui recherche la valeur du champ à ajuster pour atteindre la valeur cible saisie, puis ferme le formulaire</summary>
		private void SolveAndClose()
		{
			//Refus de traitement en cas de changement des ranges for edition
			if (rangeChangedMeanwhile)
			{
				return;
			}

			//Alert of any invalid input
			string enteredValue = theStringValueEntered;
			double valueToSeek = 0;
			bool gotError = false;
			try
			{
				valueToSeek = System.Convert.ToDouble(enteredValue);
			}
			catch (Exception)
			{
				gotError = true;
			}

			//Remettre la formule d'origine
			workbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Formula = formulaOfActiveCell;

			if (gotError)
			{
				System.Windows.Forms.MessageBox.Show(string.Format(QDAPI.My.Resources.Resources.InputInvalid, enteredValue), QDAPI.My.Resources.Resources.WrongValue, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			//Get the value from the saisie
			double toReachValue = valueToSeek;

			//Find the cell found to test
			IRange toReachRange = null;

			int RowIndex = -1;
			string RealNameForFieldToAdjust = fieldToAdjustAtGoalSeek;
			if (RealNameForFieldToAdjust == "EVALUATED_QUANTITY")
			{
				RealNameForFieldToAdjust = "FORMULA_FOR_QUANTITY";
			}

			//Loop
			for (int RowIndexBis = 1; RowIndexBis < workbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; RowIndexBis++)
			{
				if (workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 1].Text.ToUpper().Trim() == RealNameForFieldToAdjust)
				{
					// toReachRange is the cell GoalSeek changes, the field to adjust. valueRange
					// is the cell whose value must reach the target. The names are the other way
					// round.
					toReachRange = workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 4];
					RowIndex = RowIndexBis;
					break;
				}
			}

			//Field to adjust not found in the calculation sheet
			if (toReachRange == null || RowIndex == -1)
			{
				Cancelled = true;
				Close();
				return;
			}

			//Find the modifiable range
			IRange valueRange = null;
			for (int RowIndexBis = 1; RowIndexBis < workbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; RowIndexBis++)
			{
				if (workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 1].Text.ToUpper().Trim() == currentColumnID.ToUpper().Trim())
				{
					valueRange = workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 4];
					break;
				}
			}

			//Special BY-PASS for THROUGHPUT_PACE to be ableto modify LOCAL_THROUGPUT to adjust THROUGHPUT_PACE
			bool localThroughputAlert = false;

			// Cell E6 holds the throughput formula. Adjusting LOCAL_THROUGHPUT points it at that
			// name. Adjusting THROUGHPUT_PACE first forces the local throughput to 1 so the pace
			// alone drives the result, and that 1 is returned to the caller too. The cast assumes
			// the cell holds a number.
			switch (RealNameForFieldToAdjust)
			{
				case "LOCAL_THROUGHPUT":
					{
						//Retrieve throughput formula
						workbookView1.ActiveWorkbook.Worksheets[0].Cells[5, 4].Formula = "=LOCAL_THROUGHPUT";
						break;
					}

				case "THROUGHPUT_PACE":
					{

						//Disable local throughput
						for (int RowIndexBis = 1; RowIndexBis < workbookView1.ActiveWorkbook.Worksheets[0].UsedRange.RowCount; RowIndexBis++)
						{
							if (workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 1].Text.ToUpper().Trim() == "LOCAL_THROUGHPUT".ToUpper().Trim())
							{
								if (((double)workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 4].Value) == 1)
								{
									break;
								}
								else
								{
									workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndexBis, 4].Value = 1;
									localThroughputAlert = true;
									break;
								}

							}
						}
						break;
					}
			}

			//Call GoalSeek on the current column's cell, changing the cell to adjust
			var succeed = valueRange.GoalSeek(toReachValue, toReachRange);

			//Fonction s'étant terminée
			if (!succeed)
			{
				//show "The solver cannot resolve with the input provided"
				System.Windows.Forms.MessageBox.Show(string.Format(QDAPI.My.Resources.Resources.SolverCannotResolve, enteredValue, "\r\n"), QDAPI.My.Resources.Resources.SolverCannotReach, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				Cancelled = true;
			}
			else
			{
				//Everything went fine
				double tmpResolved = (double)workbookView1.ActiveWorkbook.Worksheets[0].Cells[RowIndex, 4].Value;
				ReturnedFields.Add(fieldToAdjustAtGoalSeek, tmpResolved);

				//Also return the local throughput when it was reset
				if (localThroughputAlert)
				{
					ReturnedFields.Add("LOCAL_THROUGHPUT", 1);
				}

				FieldSelectedForCompensation = fieldToAdjustAtGoalSeek;
				Cancelled = false;
			}

			Close();
		}

		#region Getting editString
		private void workbookView1_OwnEndEdit(QdvWorkbookView sender, QdvWorkbookViewEventArgs e)
		{
			//Preserve the edited string if test is ok
			if (workbookView1.RangeSelection.Address == workbookView1.ActiveWorksheet.Cells[rowToEdit, 2].Address)
			{
				// Only a commit in the target cell triggers solving. Edits finished elsewhere are
				// ignored.
				theStringValueEntered = e.Entry.Trim();
				rangeChangedMeanwhile = false;

				//Need of invoke at this step.
				this.BeginInvoke(new Action(() =>
				{
					SolveAndClose();
				}));
			}
		}
		#endregion


		#region Evenement gérant les touches spéciales T.num France
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// On the numeric keypad, the decimal key is turned into a comma when the decimal
			// separator is a comma. The flag carries this choice to the KeyUp and KeyPress events
			// of the same keystroke.
			if (e.KeyCode == Keys.Decimal && QDAPI.Common.DecimalSeparator == ',')
			{
				KeyEventArgs k = new KeyEventArgs(Keys.Oemcomma);
				KeysDecimal = true;
				base.OnKeyDown(k);
				return;
			}
			KeysDecimal = false;
			base.OnKeyDown(e);
		}
		protected override void OnKeyUp(KeyEventArgs e)
		{
			// The non-short-circuit & on bools gives the same result as &&.
			if (e.KeyCode == Keys.Decimal & KeysDecimal)
			{
				KeyEventArgs k = new KeyEventArgs(Keys.Oemcomma);
				base.OnKeyUp(k);
				return;
			}
			base.OnKeyUp(e);
		}
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			if (e.KeyChar == '.' & KeysDecimal)
			{
				e.KeyChar = ',';
			}
			base.OnKeyPress(e);
		}
		#endregion
	}
}
