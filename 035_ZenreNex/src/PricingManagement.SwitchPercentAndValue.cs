/*
 * Toggles the customer input block of a pricing mapping sheet between percentage entry and value
 * entry, and separately builds data source names from a level. SwitchPercentAndValue reads the
 * mapping's input range, its mode and its current P/V flag from Global parameters indexed by
 * mapping. It unprotects the sheet and rewrites the input cells together with a shadow block 5000
 * rows below them, so the input holds constants while the shadow holds formulas built from them.
 * It then sets neighbouring helper columns and number formats, flips the stored flag, refreshes
 * the PRICING buttons and protects the sheet again. GetDataSourceName does not touch the sheet and
 * only builds a string from its arguments.
 */
using System;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;

using Ixdaza;
using Microsoft.Office.Interop.Excel;
using ZenreNex;
using System.Reflection;
using Newtonsoft.Json;
using DevExpress.XtraEditors;
using System.Windows.Forms;
using SpreadsheetGear;
using Microsoft.Office.Core;

using DevExpress.Utils;
using DevExpress.XtraEditors.Popup;
using DevExpress.XtraSplashScreen;
using DevExpress.Data.Linq;
using System.Security.Cryptography;
using Color = System.Drawing.Color;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.DXErrorProvider;
using System.Data.Common;

namespace ZenreNex {
	public static partial class PricingManagement {
		/// <summary>
		/// Logger named after the declaring type; the two catch blocks below write to it and do not
		/// rethrow.
		/// </summary>
		private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

		#region Constants
		/// <summary>
		/// Three-section Excel format: positive, negative, and an empty zero section, so 0 shows as
		/// a blank cell and 0.25 shows as "25%".
		/// </summary>
		static readonly string PercentFormat = "###%;-###%;";

		#endregion

		#region Public Functions

		/// <summary>
		/// Switches the customer input range of a mapping sheet between percentages and values.
		/// </summary>
		public static ReturnValue SwitchPercentAndValue(Excel.Worksheet sh) {
			// Nothing below sets ResultOK to false, so callers always receive success, even when a
			// switch was logged as an error.
			var ret = new ReturnValue { ResultOK = true };
			var strMapping = sh.Name;
			int mappingIndex = -1;
			// The mapping number comes from the sheet name; 0 or less keeps mappingIndex at -1,
			// otherwise it becomes zero-based, so 3 gives index 2.
			int mappingNum = Convert.ToInt32(clStringEx.Extract(strMapping, 1, "MAPPING#"));
			if (mappingNum > 0) {
				mappingIndex = mappingNum - 1;
			}

			Excel.Range rangeCur = null;
			Excel.Range rangeAll = null;
			Excel.Range rangeTmp = null;


			var qdvc2CustomerInputRange = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerInputRange, defaultValue: "", index: mappingIndex);
			var dataCellRange = sh.get_Range(qdvc2CustomerInputRange);

			var (firstColumn, firstRow, lastColumn, lastRow) = ExcelFeatures.GetCornersOfRange(dataCellRange);

			string colPosValueNumberFormat = "";
			// TargetOrigins is enumerated as key/value pairs; when no entry has a format,
			// FirstOrDefault yields a default pair whose Value is null, which the check below
			// handles.
			var targetOrigin = Global.TargetOrigins.FirstOrDefault(xx => !string.IsNullOrEmpty(xx.Value.ColPosValueNumberFormat)).Value;
			if (targetOrigin != null) {
				colPosValueNumberFormat = targetOrigin.ColPosValueNumberFormat;
			}
			// A missing or blank format falls back to Excel's "General".
			if (string.IsNullOrWhiteSpace(colPosValueNumberFormat)) {
				colPosValueNumberFormat = "General";
			}

			var qdvc2CustomerModeValue = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerMode, defaultValue: "", index: mappingIndex);
			var qdvc2CustomerPvValue = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVC2CustomerPV, defaultValue: "", index: mappingIndex);
			// The sheet stays unprotected until the end of the method, so every write below
			// depends on this call.
			Global.goExcelCommonFeatures.ProtectSheet(sh, false);

			// In this mode the value side is scaled by the MOQ row six rows above the input block.
			if (qdvc2CustomerModeValue == "QDV2CUSTOMER") {
				//si percentage, remettre le # d'origine sinon valeur actuelle
				int W = 2;
				rangeAll = ExcelFeatures.GetRange(sh, dataCellRange.Row, W, ExcelFeatures.LastRow(dataCellRange), W);
				var rowTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rangeAll);
				// Offset from each input cell to its shadow cell, which holds the absolute value
				// matching the input.
				var nbRowTotalSuppForm = 5000;
				rangeCur = ExcelFeatures.GetRange(sh, firstColumn, firstRow, lastColumn, lastRow);
				((object[,])rangeCur.Value2).ToString(); //WE NEED TO SERIOUSLY OVERLOAD READINGS IN ORDER TO NOT STRIP COMMAS !!
				// COM returns these arrays 1-based, so offsets are computed as i - firstColumn + 1
				// and j - firstRow + 1.
				object[,] curRangeFormula = (object[,])rangeCur.FormulaR1C1;
				object[,] formulaAllSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).FormulaR1C1;
				object[,] curAllSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).Value2;
				//20191154 WE NEED THE MOQ FOR LESS THAN 1 COLUMNS
				object[,] curMOQSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn, firstRow - 6, lastColumn, firstRow - 6).Value2;


				try {
					for (int j = firstRow; j <= lastRow; j++) {
						for (int i = firstColumn; i <= lastColumn; i++) {
							// "P" means the block currently holds percentages, so constants are
							// replaced by the shadow's absolute values.
							if (qdvc2CustomerPvValue == "P") {
								//on remet le # d'origine
								if (!rowTotal.Contains(i)) {
									// Only constants are converted; cells that hold formulas keep
									// them.
									if (!curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)].ToString().StartsWith("=")) {
										curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = Convert.ToDouble(curAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)]);
									}
									else {
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = "";
									}
									formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = string.Format("=R{0}C{1}", i, j);
								}
							}
							else {
								//on passe en valeur actuelle 
								if (!rowTotal.Contains(i)) {
									if (!curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)].ToString().StartsWith("=")) {
										// A zero MOQ would divide by zero, so the ratio is set to
										// 0 instead. Example: shadow 250 with MOQ 1000 gives 0.25,
										// shown as 25%.
										if (Convert.ToDouble(curMOQSuppciRange[(i - firstColumn + 1), 1]) != 0) {
											curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = Convert.ToDouble(curAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)]) / (double)curMOQSuppciRange[(i - firstColumn + 1), 1];
										}
										else {
											curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = 0;
										}
									}
									else {
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = "";
									}
									// The shadow cell becomes the input cell times its MOQ cell in
									// row firstRow - 6, so it keeps tracking the absolute value.
									formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = string.Format("=R{0}C{1}*R{2}C{3}", i, j, i, firstRow - 6);
								}
							}
						}
					}
					// Both arrays are written back only if the loop finished; an exception skips
					// these writes, leaving the earlier formulas and formats in place.
					ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).FormulaR1C1 = formulaAllSuppciRange;
					rangeCur.FormulaR1C1 = curRangeFormula;
					if (qdvc2CustomerPvValue == "P") {
						rangeCur.NumberFormat = colPosValueNumberFormat;
						ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).NumberFormat = colPosValueNumberFormat;
					}
					else {
						rangeCur.NumberFormat = PercentFormat;
						ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).NumberFormat = "General";
					}
				}
				catch (Exception ex) {
					log.Error("Error when switching from Percentage to Value or inverse", ex);
				}

				// Helper column two to the left of the data range takes the same format as the new
				// input state.
				rangeTmp = ExcelFeatures.GetRange(sh, firstColumn, dataCellRange.Column - 2, lastColumn, dataCellRange.Column - 2);
				if (qdvc2CustomerPvValue == "P") {
					rangeTmp.NumberFormat = colPosValueNumberFormat;
				}
				else {
					rangeTmp.NumberFormat = PercentFormat;
				}

				rangeTmp = ExcelFeatures.GetRange(sh, firstColumn, dataCellRange.Column - 3, lastColumn, dataCellRange.Column - 3);
				curRangeFormula = (object[,])rangeTmp.FormulaR1C1;
				// Helper column three to the left either mirrors its right neighbour or multiplies
				// it by the cell three columns to its left; rows listed in rowTotal keep their
				// formulas.
				for (int i = firstColumn; i <= lastColumn; i++) {
					if (!rowTotal.Contains(i)) {
						if (qdvc2CustomerPvValue == "P") {
							curRangeFormula[i - firstColumn + 1, 1] = "=RC[1]";
						}
						else {
							curRangeFormula[i - firstColumn + 1, 1] = "=RC[1]*RC[-3]";
						}
					}
				}
				rangeTmp.FormulaR1C1 = curRangeFormula;
				rangeTmp.NumberFormat = colPosValueNumberFormat;

			}

			// Reverse mode: the MOQ comes from the column three left of the block, one value per
			// j, and a check column sits just left of the block.
			if (qdvc2CustomerModeValue == "CUSTOMER2QDV") {

				int W = 2;
				rangeAll = ExcelFeatures.GetRange(sh, dataCellRange.Row, W, ExcelFeatures.LastRow(dataCellRange), W);
				var rowTotal = Global.goExcelCommonFeatures.GetRowsWithTotal(rangeAll);

				var nbRowTotalSuppForm = 5000;
				rangeCur = ExcelFeatures.GetRange(sh, firstColumn, firstRow, lastColumn, lastRow);
				((object[,])rangeCur.Value2).ToString(); //WE NEED TO SERIOUSLY OVERLOAD READINGS IN ORDER TO NOT STRIP COMMAS !!
				object[,] curRangeFormula = (object[,])rangeCur.FormulaR1C1;
				object[,] formulaAllSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).FormulaR1C1;
				object[,] curAllSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm).Value2;
				object[,] curMOQSuppciRange = (object[,])ExcelFeatures.GetRange(sh, firstColumn - 3, firstRow, firstColumn - 3, lastRow).Value2;
				object[,] initializeRow = (object[,])ExcelFeatures.GetRange(sh, firstColumn - 1, firstRow, firstColumn - 1, lastRow).FormulaR1C1;

				try {
					for (int j = firstRow; j <= lastRow; j++) {
						for (int i = firstColumn; i <= lastColumn; i++) {
							if (qdvc2CustomerPvValue == "P") {
								//on passe en percentage
								//on remplace percentage par #
								if (!rowTotal.Contains(i)) {
									// Constants take the shadow value unchanged, and the shadow
									// then points back at that input cell.
									if (!curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)].ToString().StartsWith("=")) {
										curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = curAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)];
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = string.Format("=R{0}C{1}", i, j);
									}
									else {
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = "";
									}
								}
							}
							else {
								//on repasse en valeur
								//on cree le ratio
								if (!rowTotal.Contains(i)) {
									if (!curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)].ToString().StartsWith("=")) {
										// When the MOQ is zero the input cell is left as it was,
										// but the shadow still receives its product formula below.
										if (Convert.ToDouble(curMOQSuppciRange[1, (j - firstRow + 1)]) != 0) {
											// An empty shadow cell becomes 0 rather than being
											// divided.
											if (curAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] != null) {
												curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = (double)curAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] / (double)curMOQSuppciRange[1, (j - firstRow + 1)];
											}
											else {
												curRangeFormula[(i - firstColumn + 1), (j - firstRow + 1)] = 0;
											}
										}
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = string.Format("=R{0}C{1}*R{2}C{3}", i, j, firstColumn - 3, j);

									}
									else {
										formulaAllSuppciRange[(i - firstColumn + 1), (j - firstRow + 1)] = "";
									}
								}

							}
						}
						// The check formula is written for the state after the switch. Going to
						// percentages, the entries summed over rows whose column-2 cell is 0 must
						// total exactly 1. Going to values, that sum, rounded to two decimals,
						// must equal the MOQ cell.
						if (qdvc2CustomerPvValue == "V") {
							initializeRow[1, (j - firstRow + 1)] = string.Format("=IF(SUMIF(R{0}C2:R{1}C2,0,R{2}C{3}:R{4}C{5})=1,\"OK\",\"NON OK\")", firstColumn, lastColumn, firstColumn, j, lastColumn, j);
						}
						else {
							initializeRow[1, (j - firstRow + 1)] = string.Format("=IF(ROUND(SUMIF(R{0}C2:R{1}C2,0,R{2}C{3}:R{4}C{5}),2)=ROUND(R{6}C{7},2),\"OK\",\"NON OK\")", firstColumn, lastColumn, firstColumn, j, lastColumn, j, firstColumn - 3, j);
						}
					}
				}
				catch (Exception ex) {
					log.Error("Error when switching from Percentage to Value or inverse", ex);
				}

				// Written outside the try block, so any check formulas produced before an
				// exception are still stored.
				ExcelFeatures.GetRange(sh, firstColumn - 1, firstRow, firstColumn - 1, lastRow).FormulaR1C1 = initializeRow;

				if (qdvc2CustomerPvValue == "P") {
					rangeCur.FormulaR1C1 = curRangeFormula;
					rangeCur.NumberFormat = colPosValueNumberFormat;
					rangeAll = ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm);
					rangeAll.FormulaR1C1 = formulaAllSuppciRange;
					rangeAll.NumberFormat = colPosValueNumberFormat;
				}
				else {
					rangeCur.FormulaR1C1 = curRangeFormula;
					rangeCur.NumberFormat = PercentFormat;
					rangeAll = ExcelFeatures.GetRange(sh, firstColumn, firstRow + nbRowTotalSuppForm, lastColumn, lastRow + nbRowTotalSuppForm);
					rangeAll.FormulaR1C1 = formulaAllSuppciRange;
					rangeAll.NumberFormat = "General";
				}

			}
			// Any flag other than "P" becomes "P", and the flag flips even when the mode matched
			// neither branch.
			if (qdvc2CustomerPvValue == "P") {
				Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPV, "V", mappingIndex);
				Globals.ThisAddIn.RearrangeButtons("PRICING");
			}
			else {
				Global.ParameterSet(Global.QDVXLS_ParamQDVC2CustomerPV, "P", mappingIndex);
				Globals.ThisAddIn.RearrangeButtons("PRICING");
			}

			Global.goExcelCommonFeatures.ProtectSheet(sh, true);

			// Releases the COM wrappers held in these variables. Ranges fetched inline above are
			// not held here.
			if (rangeTmp != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rangeTmp);
			if (rangeAll != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rangeAll);
			if (rangeCur != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rangeCur);
			if (dataCellRange != null) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dataCellRange);

			return ret;
		}


		#endregion
		#region Private Functions

		/// <summary>
		/// Builds a source name from four inputs. Level 0 ignores total and option and gives
		/// Common0 or Column0, depending only on whether pos is 1.
		/// </summary>
		internal static string GetDataSourceName(int level, bool total, int pos, bool option) {
			string yo = "";
			if (level == 0) {
				if (pos == 1) {
					yo = "QDVSourceCommon0";
				}
				else {
					yo = "QDVSourceColumn0";
				}
			}
			else {
				// Totals always use a fixed suffix of 1, whatever the level.
				if (total) {
					if (pos == 1) {
						yo = "QDVSourceCommon1";
					}
					else {
						if (option)
							yo = "QDVSourceOption1";

						else
							yo = "QDVSourceColumn1";
					}
				}
				else {
					if (pos == 1) {
						yo = "QDVSourceCommon";
					}
					else {
						if (option)
							yo = "QDVSourceOption";
						else
							yo = "QDVSourceColumn";
					}
					// Non-total names append the level. Example: level 3, pos 2, option true gives
					// "QDVSourceOption3", and a negative level such as -1 gives
					// "QDVSourceColumn-1".
					yo += level.ToString();
				}
			}
			return yo;
		}

		#endregion
	}

}
