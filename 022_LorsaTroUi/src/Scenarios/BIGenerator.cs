/*
 * Builds a data source workbook from an estimate's WBS and merges a data source file into an Excel
 * report. GetDataSourceFromEstimate builds a WBS sheet and field catalogs through the QDV
 * analytics engine, or reuses them for the same head branch. It sorts the requested fields into
 * WBS, minute, global variable and overhead named-range sets, collects the WBS rows under the head
 * branch, and has the engine write a "WBSData" sheet. PostProcessTheDataSource saves that workbook
 * to a temporary .xlsx, fires the On_After_Create_DataSource user event and reopens the file.
 * CreateExcelReportFileFromDataSource reads no instance fields: it appends a data source file to a
 * report, refreshes the report in a hidden Excel instance, copies it to the export path and
 * deletes the queued temporary files.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Excel;
using QDAPI;
using Ixdaza.CommonApi;
using SpreadsheetGear;
using Factory = SpreadsheetGear.Factory;
using FileFormat = SpreadsheetGear.FileFormat;
using System.IO;

namespace LorsaTro.Ui.Scenarios
{
    /// <summary>
    /// Permite crear el datasource que se incorporará al reporte Excel, para la salida gráfica
    /// del presupuesto.
    /// </summary>
    internal partial class BIGenerator
    {
        /// <summary>
        /// Referencia al Estimate cuyos datos se desean capturar en el datasource.
        /// </summary>
        private Estimate _estimate;

        /// <summary>
        /// El motor de análisis QDV asociado al estimate.
        /// </summary>
        private clQDVAnalytics _ClQDVAnalytics;

        /// <summary>
        /// La WBS almacenada por QDV en un formato especifico para la definición del DataSource.
        /// </summary>
        private IWorksheet _wbsInDsFormat;

        /// <summary>
        /// Workbook asociado a _wbsInDsFormat.
        /// </summary>
        private IWorkbook _wbsWorkbookInDSFormat;

        /// <summary>
        /// Head branch identifier used to build _wbsWorkbookInDSFormat.
        /// </summary>
        private string _headBranchIdentifierInDSFormat;

        /// <summary>
        /// Set by reference through PopulateWBS in GetWBSWorkbookInDataSourceFormat, together with
        /// the WBS sheet and workbook.
        /// </summary>
        private int lastColumnInExpanded;

        /// <summary>
        /// Also set by reference through PopulateWBS when the WBS workbook is built.
        /// </summary>
        private bool oneRow;

        /// <summary>
        /// Campos disponibles en las minutas, con su tipo y letra para referencias en Excel.
        /// </summary>
        private Dictionary<string, clQDVAnalytics.ColumnInfo> _AvailableFieldsInMinutes;

        /// <summary>
        /// Campos disponibles en el estimate, tanto en tareas como en minutas.
        /// </summary>
        private Dictionary<string, clQDVAnalytics.ReturnedColumnInfo> _ListOfAvailableFieldsInEstimate;

        /// <summary>
        /// Colección de los rangos nombrados en el overhead con su mnemotécnico y contenido.
        /// </summary>
        private List<clQDVAnalytics.OverheadNamedRange> _NamedRangesInOverhead;

        /// <summary>
        /// Colección de mnemotécnicos de los campos que dependen del cálculo de venta.
        /// </summary>
        private List<string> _SellingPriceDependentVarsAndCols;

        /// <summary>
        /// This bool flag allows me to know if the branch I am passing to the CreateDataSource
        /// is an optional one.
        /// </summary>
        private bool _MainBranchIsAnOption;

        /// <summary>
        /// This is the internal quantity of the branch indicated in the datasource, if any,
        /// whether being optional or not.
        /// </summary>
        private double _InternalQuantityOfTheBranch = 1;

        /// <summary>
        /// List of the mnemonics, in lowercase, of the report-only fields.
        /// </summary>
        private List<string> _ColumnsForWhichAreReportOnly = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="estimate">Estimate which contents will be captured.</param>
        public BIGenerator(Estimate estimate)
        {
            // The estimate is kept so that later steps can check and recompute selling prices and
            // reach its interface form for user events.
            _estimate = estimate;
            // One analytics engine is created per generator and bound to this estimate; every
            // rebuild of the WBS workbook and every field lookup goes through it.
            _ClQDVAnalytics = new clQDVAnalytics(_estimate);
        }

        /// <summary>
        /// Creates and populates the temporary workbook in DataSource format.
        /// </summary>
        private void GetWBSWorkbookInDataSourceFormat(string headBranchIdentifier = "001000000000000000000000")
        {
            // PopulateWBS fills the WBS sheet, its workbook, the two fields above, the branch's
            // internal quantity and the option flag, all by reference. Later calls to
            // CreateDataSource pass these same values back in.
            _ClQDVAnalytics.PopulateWBS(headBranchIdentifier, ref _wbsInDsFormat, ref oneRow,
                ref _wbsWorkbookInDSFormat, ref lastColumnInExpanded, 0, ref _InternalQuantityOfTheBranch,
                ref _MainBranchIsAnOption);
            // Sets the engine's selected worksheet to the sheet just populated, before the engine
            // is asked for the field catalogs below.
            _ClQDVAnalytics.SelectedWorksheet = _wbsInDsFormat;
            // Turns background calculation off for the workbook set that holds the WBS sheet.
            _wbsInDsFormat.WorkbookSet.BackgroundCalculation = false;
            // The minute field catalog is read first because the loop below takes the report-only
            // flags from it.
            _AvailableFieldsInMinutes = _ClQDVAnalytics.GetAvailableFieldsInMinutes();
            IWorkbook auxEstimate = _wbsInDsFormat.Workbook;
            // The catalog keys are a source prefix plus the mnemonic, in lowercase. For example,
            // WBS field "Cost" is looked up as "{wbs}cost".
            _ListOfAvailableFieldsInEstimate = _ClQDVAnalytics.GetAllAvailableFieldsInEstimate(auxEstimate, 0);
            //
            // A partir de las propiedades de la clase calculo y guardo una lista de mnemotécnicos de qué 
            // campos deben marcarse como <ReportOnly>.
            //
            foreach (clQDVAnalytics.ColumnInfo auxColumnInfo in _AvailableFieldsInMinutes.Values)
            {
                // Only fields flagged as report-only are recorded. A non-empty list later forces a
                // report recomputation or an error in GetDataSourceFromEstimate.
                if (auxColumnInfo.ReportOnlyField)
                {
                    // Stored in lowercase, matching the lowercase form used for the catalog keys.
                    _ColumnsForWhichAreReportOnly.Add(auxColumnInfo.ColumnMnemonic.ToLower());
                }
            }

            // The engine's list of minute fields that depend on the selling price calculation is
            // combined with the full catalog to get the selling-price-dependent mnemonics.
            List<string> auxList = _ClQDVAnalytics.GetMinuteFieldsDependingOnCalcSellingProcess();
            // The result is checked with Contains against the same lowercase, prefixed keys as the
            // catalog, for example "{minutes}price".
            _SellingPriceDependentVarsAndCols = clQDVAnalytics.ListToPredictTheUseOfSellingPrices(_ListOfAvailableFieldsInEstimate, auxList);
            // The overhead named ranges are fetched once here and filtered later by sheet name for
            // each request.
            _NamedRangesInOverhead = _ClQDVAnalytics.GetValidNamedRangesInOverhead(0);
        }

        /// <summary>
        /// Genera el workbook correspondiente al datasource solicitado desde el estimate.
        /// </summary>
        public IWorkbook GetDataSourceFromEstimate(List<FieldForQdvFldConfigFile> listOfFields, bool groupsAreCollapsed,
            bool requiresOverheadMinute, bool requiresDatabaseOfEstimate, string fullPathToCallingReport,
            ref List<string> tempFilesToDelete, out string errorMessage,
            string headBranchIdentifier = "001000000000000000000000")
        {
            // Any exception in the steps below is caught at the end, which returns null with the
            // CannotBuildDS message followed by the exception text.
            try
            {
                // The WBS workbook and the field lists are built once per head branch and reused on
                // later calls for the same branch. They are built from the headBranchIdentifier
                // passed in.
                if (_wbsWorkbookInDSFormat == null || _headBranchIdentifierInDSFormat != headBranchIdentifier)
                {
                    // A rebuild refreshes the WBS sheet, the field catalogs, the selling-price
                    // list and the overhead named ranges together, so they always describe the
                    // same branch.
                    GetWBSWorkbookInDataSourceFormat(headBranchIdentifier);
                    // The identifier is stored only after a successful rebuild. If the rebuild
                    // throws, the identifiers no longer match and the next call tries again.
                    _headBranchIdentifierInDSFormat = headBranchIdentifier;
                }

                //
                // Traducimos los campos pedidos para determinar a partir de los disponibles
                // los realmente disponibles en el presupuesto actual.
                //
                Dictionary<string, clQDVAnalytics.ReturnedColumnInfo> wbsColumns =
                    new Dictionary<string, clQDVAnalytics.ReturnedColumnInfo>();
                // First pass: only fields whose source is the WBS. The first requested field
                // missing from the catalog ends the whole call with null and an error naming that
                // field.
                foreach (FieldForQdvFldConfigFile auxFieldForQdvFldConfigFile in listOfFields)
                {
                    // Fields from other sources are skipped here and handled by the loops below,
                    // one source per loop.
                    if (auxFieldForQdvFldConfigFile.SourceOfField == TypeOfFldConfig.WBS)
                    {
                        if (
                            _ListOfAvailableFieldsInEstimate.ContainsKey(("{Wbs}" +
                                                                          auxFieldForQdvFldConfigFile
                                                                              .FieldMnemonicOrSheetName)
                            .ToLower()))
                        {
                            // The catalog entry is fetched with the same lowercase key that was
                            // just checked, so this lookup cannot miss.
                            clQDVAnalytics.ReturnedColumnInfo tempRColumn =
                                _ListOfAvailableFieldsInEstimate[("{Wbs}" +
                                                                  auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName)
                                .ToLower()];
                            // The flag is set only when the prefixed, lowercase mnemonic is in the
                            // selling-price list; otherwise the entry keeps whatever flag it
                            // already had.
                            if (_SellingPriceDependentVarsAndCols.Contains(("{Wbs}" + auxFieldForQdvFldConfigFile
                                                                                .FieldMnemonicOrSheetName)
                                .ToLower()))
                            {
                                tempRColumn.IsSellingPriceDependent = true;
                            }

                            // The mnemonic is replaced with the spelling given in the
                            // configuration, and that spelling is the dictionary key. Two requests
                            // with the same spelling make Add throw, which ends in the
                            // CannotBuildDS error.
                            tempRColumn.Mnemonic = auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            // The eight-level split comes from each requested field's own setting,
                            // not from the catalog.
                            tempRColumn.MustSplitInto8Levels = auxFieldForQdvFldConfigFile.UseEightLevels;
                            wbsColumns.Add(tempRColumn.Mnemonic, tempRColumn);
                        }
                        else
                        {
                            errorMessage = LorsaTro.Ui.Properties.Resources.WBSfielddoesntExist +
                                           " " + auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            return null;
                        }
                    }
                }

                // Second pass, same pattern for minute fields, with the "{Minutes}" prefix and its
                // own error message.
                Dictionary<string, clQDVAnalytics.ReturnedColumnInfo> minutesColumns =
                    new Dictionary<string, clQDVAnalytics.ReturnedColumnInfo>();
                foreach (FieldForQdvFldConfigFile auxFieldForQdvFldConfigFile in listOfFields)
                {
                    // Only minute-sourced fields are handled here; a missing one returns null with
                    // MinutefielddoesntExist and the field name.
                    if (auxFieldForQdvFldConfigFile.SourceOfField == TypeOfFldConfig.Minutes)
                    {
                        if (
                            _ListOfAvailableFieldsInEstimate.ContainsKey(("{Minutes}" +
                                                                          auxFieldForQdvFldConfigFile
                                                                              .FieldMnemonicOrSheetName)
                            .ToLower()))
                        {
                            clQDVAnalytics.ReturnedColumnInfo tempRColumn =
                                _ListOfAvailableFieldsInEstimate[("{Minutes}" +
                                                                  auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName)
                                .ToLower()];
                            if (_SellingPriceDependentVarsAndCols.Contains(("{Minutes}" + auxFieldForQdvFldConfigFile
                                                                                .FieldMnemonicOrSheetName)
                                .ToLower()))
                            {
                                tempRColumn.IsSellingPriceDependent = true;
                            }

                            tempRColumn.Mnemonic = auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            tempRColumn.MustSplitInto8Levels = auxFieldForQdvFldConfigFile.UseEightLevels;
                            // A duplicate mnemonic among minute fields throws here, just as in the
                            // WBS pass.
                            minutesColumns.Add(tempRColumn.Mnemonic, tempRColumn);
                        }
                        else
                        {
                            errorMessage = LorsaTro.Ui.Properties.Resources.MinutefielddoesntExist +
                                           " " + auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            return null;
                        }
                    }
                }

                // Third pass, for global variables, with the "{GlobalVariables}" prefix.
                Dictionary<string, clQDVAnalytics.ReturnedColumnInfo> globalVarsColumns =
                    new Dictionary<string, clQDVAnalytics.ReturnedColumnInfo>();
                foreach (FieldForQdvFldConfigFile auxFieldForQdvFldConfigFile in listOfFields)
                {
                    if (auxFieldForQdvFldConfigFile.SourceOfField == TypeOfFldConfig.GlobalVariables)
                    {
                        if (
                            _ListOfAvailableFieldsInEstimate.ContainsKey(("{GlobalVariables}" +
                                                                          auxFieldForQdvFldConfigFile
                                                                              .FieldMnemonicOrSheetName)
                            .ToLower()))
                        {
                            clQDVAnalytics.ReturnedColumnInfo tempRColumn =
                                _ListOfAvailableFieldsInEstimate[("{GlobalVariables}" +
                                                                  auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName)
                                .ToLower()];
                            if (_SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" +
                                                                            auxFieldForQdvFldConfigFile
                                                                                .FieldMnemonicOrSheetName)
                                .ToLower()))
                            {
                                tempRColumn.IsSellingPriceDependent = true;
                            }

                            tempRColumn.Mnemonic = auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            // Global variables are never split into eight levels, whatever
                            // UseEightLevels says in the request.
                            tempRColumn.MustSplitInto8Levels = false;
                            globalVarsColumns.Add(tempRColumn.Mnemonic, tempRColumn);
                        }
                        else
                        {
                            errorMessage = LorsaTro.Ui.Properties.Resources.GlobalVarDoesntExist +
                                           " " + auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            return null;
                        }
                    }
                }

                // Fourth pass: each named-range request names an overhead sheet, and every cached
                // named range on that sheet is taken.
                List<clQDVAnalytics.OverheadNamedRange> overheadNamedRang =
                    new List<clQDVAnalytics.OverheadNamedRange>();
                foreach (FieldForQdvFldConfigFile auxFieldForQdvFldConfigFile in listOfFields)
                {
                    //
                    // Sólo me sirven aquellos rangos nombrados que, como variables para el excel
                    // en el configurador, se han definido expresamente.
                    //
                    if (auxFieldForQdvFldConfigFile.SourceOfField == TypeOfFldConfig.NamedRangesOverhead)
                    {
                        //
                        // El nombre de la variable indica una hoja en el overhead donde buscar
                        // todos los rangos nombrados de esa hoja.
                        //
                        bool foundSheetInNamedRanges = false;
                        foreach (clQDVAnalytics.OverheadNamedRange auxOverheadNamedRange in _NamedRangesInOverhead)
                        {
                            // Sheet names are compared case-insensitively through ToLower, so a
                            // request for "summary" matches a sheet named "Summary".
                            if (auxOverheadNamedRange.SheetName.ToLower() ==
                                auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName.ToLower())
                            {
                                // Each match is copied field by field into a new object before it
                                // is added, so the list passed on holds its own instances rather
                                // than the cached ones.
                                clQDVAnalytics.OverheadNamedRange auxNamedRange = new clQDVAnalytics.OverheadNamedRange();
                                auxNamedRange.KindOfSheet = auxOverheadNamedRange.KindOfSheet;
                                auxNamedRange.Name = auxOverheadNamedRange.Name;
                                auxNamedRange.RefersToRange = auxOverheadNamedRange.RefersToRange;
                                auxNamedRange.SheetName = auxOverheadNamedRange.SheetName;
                                overheadNamedRang.Add(auxNamedRange);
                                foundSheetInNamedRanges = true;
                            }
                        }

                        // A requested sheet with no named ranges at all ends the call with
                        // NamedRangeNotFound and the sheet name.
                        if (!foundSheetInNamedRanges)
                        {
                            errorMessage = LorsaTro.Ui.Properties.Resources.NamedRangeNotFound +
                                           " " + auxFieldForQdvFldConfigFile.FieldMnemonicOrSheetName;
                            return null;
                        }
                    }
                }

                // With zero or one range there is nothing to sort.
                if (overheadNamedRang.Count > 1)
                {
                    //
                    // Los rangos nombrados se ordenan por el nombre de su hoja en el overhead.
                    //
                    overheadNamedRang = overheadNamedRang.OrderBy(x => x.SheetName).ToList();
                }

                // Report-only fields need the tasks computed for reports. If the estimate may need
                // its selling prices recalculated, the call stops with EstimateContainsReportOnly
                // instead of computing.
                if (_ColumnsForWhichAreReportOnly.Count > 0)
                {
                    // This check runs only when report-only fields exist; estimates without them
                    // go straight on.
                    if (_estimate.GetMightNeedRecalcSellingPrices())
                    {
                        errorMessage = Ui.Properties.Resources.EstimateContainsReportOnly;
                        return null;
                    }
                    else
                    {
                        //
                        // Se recalculan las tareas para los informes.
                        //
                        _estimate.ComputeTasksForReports(false);
                    }
                }

                // presentSelectedOption is true exactly when the estimate reports that it does not
                // need a selling price recalculation.
                bool presentSelectedOption = false;
                if (_estimate.GetMightNeedRecalcSellingPrices())
                {
                    presentSelectedOption = false;
                }
                else
                {
                    presentSelectedOption = true;
                }

                // lto receives the WBS rows of the branch. lfo is passed to CreateDataSource as an
                // empty list.
                List<Estimate.WBSInfoForAnalytics> lto = new List<Estimate.WBSInfoForAnalytics>();
                List<Estimate.WBSInfoForAnalytics> lfo = new List<Estimate.WBSInfoForAnalytics>();
                // Background calculation is turned off again, since the cached workbook set may be
                // reused from an earlier call.
                _wbsInDsFormat.WorkbookSet.BackgroundCalculation = false;
                // SpreadsheetGear cell indexes are zero-based. The scan starts at row index 2 and
                // ends at UsedRange.RowCount - 1.
                for (int i = 2; i <= _wbsInDsFormat.UsedRange.RowCount - 1; i++)
                {
                    //
                    // Sólo sirve la rama indicada por headBranchIdentifier (24 caracteres) y sus hijos.
                    //
                    if (_wbsInDsFormat.Cells[i, 0].Text.Length == 24 &&
                        _wbsInDsFormat.Cells[i, 0].Text == headBranchIdentifier)
                    {
                        // The branch's identifier is reduced to the prefix that SignificantPart
                        // returns. A row belongs to the branch when its 24-character identifier
                        // starts with that prefix.
                        string auxStringSignificant = QDAPI.Common.SignificantPart(_wbsInDsFormat.Cells[i, 0].Text);
                        // The inner scan starts at the head row itself, so the head branch is
                        // always the first entry in lto, and it runs to the end of the used range.
                        for (int j = i, loopTo1 = _wbsInDsFormat.UsedRange.RowCount - 1; j <= loopTo1; j++)
                        {
                            // Rows whose identifier is not exactly 24 characters are skipped,
                            // which also keeps the Substring call within the text's length.
                            if (_wbsInDsFormat.Cells[j, 0].Text.Length == 24 &&
                                _wbsInDsFormat.Cells[j, 0].Text.Substring(0, auxStringSignificant.Length) ==
                                auxStringSignificant)
                            {
                                Estimate.WBSInfoForAnalytics wbsInfo = new Estimate.WBSInfoForAnalytics();
                                wbsInfo.HexID = _wbsInDsFormat.Cells[j, 0].Text;
                                // A row counts as a minute only when column 1 holds the number 1;
                                // text, blanks or any other number mark it as not a minute.
                                if (_wbsInDsFormat.Cells[j, 1].ValueType == SpreadsheetGear.ValueType.Number &&
                                    Convert.ToDouble(_wbsInDsFormat.Cells[j, 1].Value) == 1d)
                                {
                                    wbsInfo.IsAMinute = true;
                                }
                                else
                                {
                                    wbsInfo.IsAMinute = false;
                                }

                                if (_wbsInDsFormat.Cells[j, 4].ValueType == SpreadsheetGear.ValueType.Number)
                                {
                                    // Column 4 gives the option value when it is numeric; anything
                                    // else is treated as 0.
                                    wbsInfo.IsOption = Convert.ToInt32(_wbsInDsFormat.Cells[j, 4].Value);
                                }
                                else
                                {
                                    wbsInfo.IsOption = 0;
                                }

                                // The row index is kept so that later steps can read the row's
                                // other cells from the WBS sheet.
                                wbsInfo.RowInWBSSource = j;
                                lto.Add(wbsInfo);
                            }
                        }

                        // Only the first row whose identifier equals headBranchIdentifier is
                        // expanded; the outer scan stops there.
                        break;
                    }
                }

                // The new workbook uses a workbook set with the invariant culture, so number and
                // date formatting do not depend on the machine's regional settings.
                IWorkbook wbDataSource = Factory.GetWorkbookSet(System.Globalization.CultureInfo.InvariantCulture).Workbooks.Add();
                IWorksheet wsDataSource = wbDataSource.Worksheets[0];
                // The data source sheet is always named "WBSData".
                wsDataSource.Name = "WBSData";
                string valFromProposals = "";
                // These two reference arguments are given defaults here, and this method does not
                // use what CreateDataSource writes back into them.
                DateTime whenWasTheProposalCreated = DateTime.Now;
                // CreateDataSource writes into wsDataSource and returns an error text, which is
                // empty on success.
                string errorMsg = _ClQDVAnalytics.CreateDataSource(ref valFromProposals, ref whenWasTheProposalCreated, _wbsInDsFormat, lto, lfo, wsDataSource, wbsColumns, minutesColumns, globalVarsColumns, groupsAreCollapsed, requiresOverheadMinute, requiresDatabaseOfEstimate, presentSelectedOption, overheadNamedRang, 0, _InternalQuantityOfTheBranch, _MainBranchIsAnOption, null, "");
                if (string.IsNullOrEmpty(errorMsg))
                {
                    // Post-processing may replace wsDataSource with the first sheet of the
                    // workbook reopened after the user event, which is why it is passed by
                    // reference.
                    string errorUpdatingDataSource = PostProcessTheDataSource(ref wsDataSource, fullPathToCallingReport,
                        ref tempFilesToDelete);
                    if (string.IsNullOrEmpty(errorUpdatingDataSource))
                    {
                        errorMessage = "";
                        // The workbook returned is the one behind the sheet that post-processing
                        // handed back, not necessarily the workbook created above.
                        return wsDataSource.Workbook;
                    }
                    else
                    {
                        // The error from post-processing is returned unchanged, without the
                        // CannotBuildDS prefix.
                        errorMessage = errorUpdatingDataSource;
                        return null;
                    }
                }
                else
                {
                    // Engine errors get the CannotBuildDS prefix, then a space, then the engine's
                    // own message.
                    errorMessage = LorsaTro.Ui.Properties.Resources.CannotBuildDS +
                                   " " + errorMsg;
                    return null;
                }
            }
            catch (Exception ex)
            {
                // Exceptions from any step above, including duplicate mnemonics, come here and are
                // reported the same way as engine errors.
                errorMessage = LorsaTro.Ui.Properties.Resources.CannotBuildDS +
                               " " + ex.Message;
                return null;
            }
        }

        /// <summary>
        /// Envía el workbook de DS a fichero para ser llamado desde los eventos, lo que provoca el
        /// cierre del workbook que en ese momento se está usando.
        /// </summary>
        /// <param name="worksheet"> La hoja del workbook siendo tratado. </param>
        /// <returns> Un mensaje de error, o vacío si todo fue bien. </returns>
        private string PostProcessTheDataSource(ref IWorksheet worksheet, string fullPathToCallingReport,
            ref List<string> tempFilesToDelete)
        {
            // GetTempFileName already creates an empty file under the bare name. It is queued for
            // deletion along with the ".xlsx" path written here.
            string tempBase = System.IO.Path.GetTempFileName();
            tempFilesToDelete.Add(tempBase);
            string tempFile = tempBase + ".xlsx";
            // The workbook is saved as OpenXML so the event handler can work on a real .xlsx file.
            worksheet.Workbook.SaveAs(tempFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook);
            // The in-memory workbook is closed before the event fires; the method's result comes
            // from the file on disk, not from this workbook.
            worksheet.Workbook.Close();
            tempFilesToDelete.Add(tempFile);
            // These three properties tell the event handler which report asked for the data
            // source, where the file is and where the request came from.
            _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = fullPathToCallingReport;
            _estimate._InterfaceFrmEstimate.DataSourceFileName = tempFile;
            _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.DsOriginedByExcelTemplate;
            // A true result from FireUserEvent is treated as an event failure, and ErrorInEvent is
            // returned.
            if (_estimate._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource"))
            {
                // On both outcomes the three properties are cleared and the caller is set back to
                // DsMustNotChange, so they hold values only while the event runs.
                _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.DsMustNotChange;
                return Ui.Properties.Resources.ErrorInEvent;
            }
            else
            {
                _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.DsMustNotChange;
                // The temporary file is reopened with an invariant-culture workbook set, so any
                // changes the event made to the file are read back.
                var auxWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(System.Globalization.CultureInfo.InvariantCulture).Workbooks.Open(tempFile);
                var auxWorkSheet = auxWorkbook.Worksheets[0];
                //
                // Se devuelve por referencia la hoja del workbook reabierto tras el evento.
                //
                worksheet = auxWorkSheet;
                // An empty string means success, and the worksheet reference now points to the
                // reopened sheet.
                return "";
            }
        }

        /// <summary>
        /// Combina el datasource con el informe Excel, refresca el resultado en Excel y lo copia
        /// al fichero de exportación.
        /// </summary>
        /// <param name="fullPathToReport"> El informe Excel. </param>
        /// <param name="fullPathToDataSource"> El fichero del datasource. </param>
        /// <param name="exportResultToFile"> El fichero de destino. </param>
        /// <returns> Un mensaje de error, o vacío si todo fue bien. </returns>
        public string CreateExcelReportFileFromDataSource(string fullPathToReport, string fullPathToDataSource,
            string exportResultToFile)
        {
            // Temporary paths are collected in this list and deleted in the finally block whether
            // the method succeeds or fails.
            List<string> tempFilesToDelete = new List<string>();

            try
            {
                var hasReportSheets = false;
                var hasNameProperty = false;
                var hasExternalCodeToExecute = false;
                var hasVstoServerFolderDefinition = false;
                string checkNames = null;
                // Reads the report's flags and the name of a macro to run, returned through
                // checkNames. A non-empty error text stops the method before anything is merged.
                string errorMsg = clQDVAnalytics.GetFieldsReservedNamesInExcelReport(fullPathToReport,
                    ref hasReportSheets, ref hasExternalCodeToExecute, ref checkNames, ref hasNameProperty,
                    ref hasVstoServerFolderDefinition);

                if (!string.IsNullOrEmpty(errorMsg))
                {
                    // The message begins with CannotReadFlags formatted with the report path,
                    // followed by the reader's error text.
                    return string.Format(LorsaTro.Ui.Properties.Resources.CannotReadFlags, fullPathToReport) +
                           " " + errorMsg;
                }
                
                // The merge returns the path of the combined file, or an empty string when it
                // fails. The temporary-files list is passed in so the merge can add its own paths
                // to it.
                string resultFileName =
                    clQDVAnalytics.AppendDataSourceToExcelReport(fullPathToDataSource, fullPathToReport,
                        true, true, true, tempFilesToDelete, false);

                if (!string.IsNullOrEmpty(resultFileName))
                {
                    // These are declared outside the try block so the catch handler can close
                    // whatever was opened before the failure.
                    Application auxExcelApp = null;
                    Workbook auxWorkbook = null;
                    bool exportFileIsNew = false;

                    try
                    {
                        // Excel is started hidden and without user control, so it runs in the
                        // background without user input.
                        auxExcelApp = new Application();
                        auxExcelApp.Visible = false;
                        auxExcelApp.UserControl = false;
                        // Every optional Open argument is passed as Type.Missing, so Excel uses
                        // its own defaults.
                        auxWorkbook = auxExcelApp.Workbooks.Open(resultFileName, Type.Missing, Type.Missing,
                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);

                        // RefreshAll updates the report's data connections and pivots in the
                        // merged file.
                        auxWorkbook.RefreshAll();
                        if (!string.IsNullOrEmpty(checkNames))
                        {
                            // The macro named by the report's flags runs only when a name was
                            // found.
                            auxExcelApp.Run(checkNames);
                        }

                        if (auxWorkbook != null)
                        {
                            try
                            {
                                // Setting Saved to true lets Close return without prompting to
                                // save changes.
                                auxWorkbook.Saved = true;
                                auxWorkbook.Close();
                            }
                            catch
                            {
                            }
                        }

                        if (auxExcelApp != null)
                        {
                            try
                            {
                                // Quit is wrapped in its own try so a failure while closing Excel
                                // does not turn a completed refresh into an error.
                                auxExcelApp.Quit();
                            }
                            catch
                            {
                            }
                        }

                        // This is recorded before the copy, so the catch handler knows whether the
                        // export path existed before this call.
                        exportFileIsNew = !System.IO.File.Exists(exportResultToFile);
                        // File.Copy without an overwrite argument throws if exportResultToFile
                        // already exists; that error reaches the catch below with exportFileIsNew
                        // false.
                        System.IO.File.Copy(resultFileName, exportResultToFile);
                        return "";
                    }
                    catch (Exception ex)
                    {
                        // Cleanup here mirrors the success path, and each step swallows its own
                        // errors so the original exception's message is the one reported.
                        if (auxWorkbook != null)
                        {
                            try
                            {
                                auxWorkbook.Saved = true;
                                auxWorkbook.Close();
                            }
                            catch
                            {
                            }
                        }

                        if (auxExcelApp != null)
                        {
                            try
                            {
                                auxExcelApp.Quit();
                            }
                            catch
                            {
                            }
                        }

                        // On failure a new export path is queued for deletion by the finally block,
                        // so no result file is left after an error. A file that existed before is kept.
                        if (exportFileIsNew)
                        {
                            tempFilesToDelete.Add(exportResultToFile);
                        }
                        // The message is ErrorComputingWithDS formatted with the report and data
                        // source paths, then the exception text.
                        return string.Format(LorsaTro.Ui.Properties.Resources.ErrorComputingWithDS,
                                   fullPathToReport, fullPathToDataSource) +
                               " " + ex.Message;
                    }
                }
                else
                {
                    // An empty result from the merge is reported with CannotMergeWithReport and
                    // the report path.
                    return string.Format(LorsaTro.Ui.Properties.Resources.CannotMergeWithReport, fullPathToReport);
                }
            }
            catch (Exception ex)
            {
                // Failures outside the Excel step, such as reading the flags or merging, are
                // reported here with both paths.
                return string.Format(LorsaTro.Ui.Properties.Resources.ErrorAttemptingToDisplayReport,
                           fullPathToReport, fullPathToDataSource) +
                       " " + ex.Message;
            }
            finally
            {
                // Every queued path is deleted, and each deletion swallows its own errors, so one
                // file that is locked or missing does not stop the others.
                foreach (var tempFile in tempFilesToDelete)
                {
                    try
                    {
                        File.Delete(tempFile);
                    }
                    catch
                    {
                    }
                }
            }
        }
    }
}
