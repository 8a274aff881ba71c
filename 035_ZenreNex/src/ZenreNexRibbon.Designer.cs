using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using log4net;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Excel;
using Microsoft.Office.Tools.Ribbon;
using TypeOfField = Ixdaza.UserApi.TypeOfField;
using ColumnCategory = Ixdaza.UserApi.ColumnCategory;

namespace ZenreNex
{
    public partial class ZenreNexRibbon : Microsoft.Office.Tools.Ribbon.RibbonBase
    {
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        private void ZenreNexRibbon_Load(object sender, Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs e)
        {
            ribbon = this;
            if (Global.settings.LastAppUsed == "PRICING")
            {
                btnPRICING_Click(null, null);
            }
            if (Global.settings.LastAppUsed == "REPARTITION")
            {
                btnREPARTITION_Click(null, null);
            }
        }

        #region General

        /// <summary>
        /// Button to link an estimate file
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnLINKESTIMATE_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Workbook wkb;

            wkb = Globals.ThisAddIn.Application.ActiveWorkbook;

            // Check if the workbook does not generate too much Styles
            if (wkb != null && wkb.Styles.Count > 200)
            {
                string errorMessage;
                errorMessage = string.Format("The workbook {0} has too many styles : {1}", wkb.Name, wkb.Styles.Count);
                log.Error(errorMessage);
                Global.MessageCritical(errorMessage);
                return;
            }

            OpenFileDialog openFileDialog;
            openFileDialog = new OpenFileDialog
            {
                Filter = ZenreNex.Properties.Resources.FilterEstimates,
                CheckFileExists = true,
                Multiselect = false
            };
            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                if (wkb != null)
                {
                    if (Global.settings.LastAppUsed == "PRICING")
                    {
                        Global.goExcelCommonFeatures.SaveIxdazaFileNameToWorkbook(openFileDialog.FileName);
                        Global.goExcelCommonFeatures.SetApplicationTitle(openFileDialog.FileName);

                        btnUNLINK.Enabled = true;
                        btnLINKESTIMATE.Enabled = false;

                        Globals.ThisAddIn.RearrangeButtons("PRICING");

                        // Create the required sheets if not present
                        ExcelFeatures.SheetCheckAndCreate(wkb, Global.gvQDV_MAPPING);
                        ExcelFeatures.SheetCheckAndCreate(wkb, Global.gvCUSTOMER_MAPPING);

                        Global.ParameterSet(Global.QDVXLS_ParamApp, "PRICING");
                        _ = Globals.ThisAddIn.CustomDocumentPropertyUpdate(wkb, "QDVApplication", "PRICING");

                        ApplicationSelect("PRICING");
                    }

                    if (Global.settings.LastAppUsed == "REPARTITION")
                    {
                        Global.goExcelCommonFeatures.SaveIxdazaFileNameToWorkbook(openFileDialog.FileName);
                        Global.goExcelCommonFeatures.SetApplicationTitle(openFileDialog.FileName);

                        btnUNLINK.Enabled = true;
                        btnLINKESTIMATE.Enabled = false;

                        Globals.ThisAddIn.RearrangeButtons("REPARTITION");

                        Global.ParameterSet(Global.QDVXLS_ParamApp, "REPARTITION");
                        _ = Globals.ThisAddIn.CustomDocumentPropertyUpdate(wkb, "QDVApplication", "REPARTITION");

                        ApplicationSelect("REPARTITION");
                    }
                }
            }
            openFileDialog.Dispose();
        }

        /// <summary>
        /// Button to unlink the Estimate file
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnUNLINK_Click(object sender, RibbonControlEventArgs e)
        {
            int li_sheet_num;

            if (Global.MessageConfirm(Properties.Resources.QuestionUnlinkEstimate, Properties.Resources.QuestionAreYouSureTitle) == DialogResult.OK)
            {
                Global.gsEstimateName = "";

                // Remove the QDV_PARAM sheet
                li_sheet_num = ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, Global.QDVXLS_ParamSheetName);
                if (li_sheet_num != -1)
                {
                    dynamic ws = Global.goExcelActiveWorkbook.Sheets[li_sheet_num];
                    var lbDisplayAlert = Globals.ThisAddIn.Application.DisplayAlerts;
                    ws.Application.DisplayAlerts = false;
                    ws.Visible = XlSheetVisibility.xlSheetVisible;
                    ws.Delete();
                    Globals.ThisAddIn.Application.DisplayAlerts = lbDisplayAlert;

                    Global.goExcelCommonFeatures.SetApplicationTitle("");

                    btnUNLINK.Enabled = false;
                    btnLINKESTIMATE.Enabled = true;

                    Globals.ThisAddIn.RearrangeButtons(Global.settings.LastAppUsed);

                    _ = Globals.ThisAddIn.CustomDocumentPropertyDelete(Globals.ThisAddIn.Application.ActiveWorkbook, "QDVApplication");

                    ApplicationSelect("");
                }
                else
                {
                    Global.MessageCritical(Properties.Resources.ErrorUnableUnlinkEstimate);
                }
            }
        }
        #endregion

        #region Pricing

        #region Source button group

        /// <summary>
        /// Button to choose datas to import in the source manager area
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnCHOOSEIMPORT_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Dictionary<string, List<RWColumnMapping>> mappings = new Dictionary<string, List<RWColumnMapping>>();
            Dictionary<string, List<string>> columnsToImport = new Dictionary<string, List<string>>();

            // First check if the correct Estimate file is open
            string estimateFilename = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName);
            if (string.IsNullOrEmpty(estimateFilename))
            {
                return;
            }

            try
            {
                if (!Global.goDealWithEstimate.EstimateOpen(estimateFilename))
                {
                    Global.MessageCritical(Properties.Resources.ErrorWhileOpeningEstimate);
                    return;
                }
            }
            catch (Exception ex)
            {
                log.Error("Error while opening the estimate " + estimateFilename, ex);
            }

            // Get the list of columns from a JSON file (from Parameters))
            string _jsons = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns, "");
            if (!string.IsNullOrEmpty(_jsons))
            {
                columnsToImport = JSONTools.FromJSONString<Dictionary<string, List<string>>>(_jsons);
            }

            // First build the mappings Dictionary object
            // Start with the WBS columns
            string keyname = "[WBS]";
            var vettext = Global.goDealWithEstimate.myEstimate.CurrentVersion.Wbs.ColumnMappings;
            var loMappings = new List<RWColumnMapping>();
            bool mustBeChecked;
            var lstExcludedMnemonic = new List<string> { "WBS_Level", "WBS_Item", "WBS_Description" };
            foreach (var item in vettext)
            {
                // We skip the level, item and description columns (we re-use them as is)
                if (!lstExcludedMnemonic.Contains(item.Mnemonic))
                {
                    mustBeChecked = columnsToImport.ContainsKey(keyname) && columnsToImport[keyname].Contains(item.Mnemonic);
                    var ocm = new RWColumnMapping(true, item.DisplayName, item.Mnemonic, TypeOfField.Unknown,
                        0, ColumnCategory.Wbs, mustBeChecked);
                    loMappings.Add(ocm);
                }
            }
            mappings.Add(keyname, loMappings);

            // Then add the freelists columns
            var libInfo = Global.goDealWithEstimate.GetFreeListsInfoFromEstimate(Global.goDealWithEstimate.myEstimate);

            foreach (var item in libInfo.sheetNamesAndColumns)
            {
                // First build the list of freelist columns in this sheet
                var loColumns = new List<RWColumnMapping>();

                foreach (var item2 in item.Value)
                {
                    var sSplit = item2.Split(new string[] { "/|\\" }, System.StringSplitOptions.RemoveEmptyEntries);
                    mustBeChecked = columnsToImport.ContainsKey(item.Key) && columnsToImport[item.Key].Contains(sSplit[0]);

                    var ocm = new RWColumnMapping(true, sSplit[1], sSplit[0], TypeOfField.Unknown, 0, ColumnCategory.Wbs, mustBeChecked);
                    loColumns.Add(ocm);
                }
                mappings.Add(item.Key, loColumns);
            }

            // Show dialog box
            using (frmChooseImportColumns frmSelect = new frmChooseImportColumns(mappings, ref columnsToImport))
            {
                if (frmSelect.ShowDialog() == DialogResult.OK)
                {
                    var sRetVal = JSONTools.ToJSONString<Dictionary<string, List<string>>>(columnsToImport);
                    Global.goExcelCommonFeatures.ParameterSet(Global.QDVXLS_ParamQDVImportColumns, sRetVal);

                    // Check if the sheet for mapping exists and create it if not
                    ExcelFeatures.SheetCheckAndCreate(Globals.ThisAddIn.Application.ActiveWorkbook, Global.gvQDV_MAPPING);
                    ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, Global.gvQDV_MAPPING, true);

                    BtnREFRESHIMPORT_Click(null, null);
                }
            }
        }


        /// <summary>
        /// Button to refresh the manager sheet with the datas to import
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnREFRESHIMPORT_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            if (string.IsNullOrEmpty(Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName)))
            {
                return;
            }

            Worksheet ws = null;

            // Check the sheet where the source has to be imported
            string mappingRange = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportStartingPosition);
            if (string.IsNullOrEmpty(mappingRange))
            {
                mappingRange = "QDV_MAPPING!$A$2";
            }

            mappingRange = clStringEx.Extract(mappingRange, 0, "!");

            if (string.IsNullOrEmpty(mappingRange))
            {
                Global.MessageInfo(Properties.Resources.InfoChooseAndPressRefresh);
                return;
            }

            // Check if this worksheet exists
            int li_shtnum = ExcelFeatures.SheetExists(Global.ActiveWorkbook(), mappingRange);

            if (li_shtnum == -1)
            {
                Global.MessageCritical(Properties.Resources.ErrorQdvMappingIncorrect);
                return;
            }

            // Get the source worksheet
            ws = Global.ActiveWorkbook().Sheets[li_shtnum] as Worksheet;

            // Check if the mapping has been modified
            var pbr = PricingManagement.SourceRefresh_Check(ws);
            if (!pbr.ResultOK)
            {
                if (pbr.MessageType == Global.MessageType.Info)
                {
                    Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                }

                if (pbr.MessageType == Global.MessageType.Confirm)
                {
                    if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                    {
                        return;
                    }
                }

                if (pbr.MessageType == Global.MessageType.Critical)
                {
                    Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                }

                return;
            }

            ExcelFeatures.ScreenUpdatingStatusSave(false);

            var lwkb = ws.Application.Calculation;
            ws.Activate();

            PricingManagement.SourceRefresh(ws);

            ws.Application.Calculate();
            ws.Application.Calculation = lwkb;

            ExcelFeatures.ScreenUpdatingStatusRestore();
        }

        #endregion

        #region Customer button group

        /// <summary>
        /// Button to define a Target Area
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnCUSTDEFINE_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            PricingManagement.TargetDefineArea();
        }

        /// <summary>
        /// Button to refresh the Customer Target area
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnCUSTREARRANGE_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Worksheet custSheet = ExcelFeatures.GetWorksheet(Global.goExcelActiveWorkbook, Global.goExcelCommonFeatures.CustomerMappingSheetName) ?? Global.goExcelActiveWorkbook.ActiveSheet;

            try
            {

                // disable automatic recalculation
                var lwkb = custSheet.Application.Calculation;
                custSheet.Application.Calculation = XlCalculation.xlCalculationManual;

                // Check if the customer mapping has been modified
                var pbr = PricingManagement.TargetRefresh_Check();
                if (!pbr.ResultOK)
                {
                    if (pbr.MessageType == Global.MessageType.Info)
                    {
                        Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                    }

                    if (pbr.MessageType == Global.MessageType.Confirm)
                    {
                        if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                        {
                            custSheet.Application.Calculation = lwkb;
                            return;
                        }
                    }

                    if (pbr.MessageType == Global.MessageType.Critical)
                    {
                        Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                    }

                    // Revert previous calculation setting before leaving function
                    custSheet.Application.Calculation = lwkb;

                    return;
                }

                ExcelFeatures.ScreenUpdatingStatusSave(false);

                // Get current Target origins (to refresh if needed)
                string sOrigins = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerOrigins, "");
                Dictionary<string, TargetOrigin> dTargets = new Dictionary<string, TargetOrigin>();

                try
                {
                    dTargets = JSONTools.FromJSONString<Dictionary<string, TargetOrigin>>(sOrigins);
                }
                catch { }

                if (dTargets?.Count == 0)
                {
                    PricingManagement.TargetRefreshFromValue();
                }
                else
                {
                    try
                    {
                        pbr = PricingManagement.TargetRefreshFromReference(ref custSheet, ref dTargets);
                        if (!pbr.ResultOK)
                        {
                            Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                            custSheet.Application.Calculation = lwkb;
                            ExcelFeatures.ScreenUpdatingStatusSave(true);
                            return;
                        }
                        Global.ParameterSet(Global.QDVXLS_ParamCustomerOrigins, JSONTools.ToJSONString<Dictionary<string, TargetOrigin>>(dTargets));
                        Global.TargetOrigins = JSONTools.FromJSONString<Dictionary<string, TargetOrigin>>(JSONTools.ToJSONString<Dictionary<string, TargetOrigin>>(dTargets));
                        Globals.ThisAddIn.TaskPanelPricingTool.isModified = false;

                        // Put the appropriate flag for the final column manager
                        Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnMode, 1);

                        var targetsColumn = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVImportColumns, "*");
                        if (targetsColumn != "*")
                        {
                            var result = JSONTools.FromJSONString<Dictionary<string, List<string>>>(targetsColumn);

                            if (result.Count == 1)
                            {
                                var columnsList = result.ElementAt(0).Value;

                                if (columnsList.Count > 0)
                                {
                                    Global.ParameterSet(Global.QDVXLS_ParamCustomerFinalColumnQdvCol, columnsList.ElementAt(0));
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        log.Error("Error when building the CUSTOMER_MAPPING", ex);
                    }
                }

                Globals.ThisAddIn.RearrangeButtons("PRICING");

                // Revert previous calculation setting
                custSheet.Application.Calculation = lwkb;
                custSheet.Application.Calculate();

                ExcelFeatures.ScreenUpdatingStatusSave(true);
            }
            catch (Exception ex)
            {
                log.Error("Error when refreshing target datas", ex);
            }
        }

        /// <summary>
        /// To import a spreadsheet containing a price list
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCUSTIMPORT_Click(object sender, RibbonControlEventArgs e)
        {
            string sourceFileName = "";
            var custSheet = Globals.ThisAddIn.Application.ActiveSheet as Worksheet;

            frmChooseCustImport frmSelect = new frmChooseCustImport();
            DialogResult lrValue = frmSelect.ShowDialog();
            bool flagChangeSources = frmSelect.cbAUTOZONES.Checked;

            if (lrValue == DialogResult.OK)
            {
                ExcelFeatures.ScreenUpdatingStatusSave(false);

                // disable automatic recalculation
                var lwkb = Globals.ThisAddIn.Application.Calculation;
                Globals.ThisAddIn.Application.Calculation = XlCalculation.xlCalculationManual;
                var lbDisplayAlert = Globals.ThisAddIn.Application.DisplayAlerts;
                Globals.ThisAddIn.Application.DisplayAlerts = false;

                // Get the list of selected sheets
                List<string> loSheetsName = new List<string>();
                foreach (ListBoxItem item in frmSelect.clbSHEETS.CheckedItems)
                {
                    loSheetsName.Add(item.Text);
                }

                // Open the workbook - Check if opened before, if not open it
                Microsoft.Office.Interop.Excel.Workbook sourceWorkbook;
                sourceWorkbook = ExcelFeatures.PrepareWorkbookForExternalCopy(frmSelect.tbWORKBOOKNAME.Text, loSheetsName.ToArray());


                if (sourceWorkbook != null)
                {
                    sourceFileName = sourceWorkbook.FullName;

                    foreach (string item in loSheetsName)
                    {
                        int li_shtnum = ExcelFeatures.SheetExists(sourceWorkbook, item);
                        if (li_shtnum != -1)
                        {
                            ((Worksheet)sourceWorkbook.Sheets[li_shtnum]).Copy(Type.Missing, custSheet);

                            if (flagChangeSources)
                            {
                                // adpat the target to the imported data if required
                                // Copy the "column mappings of the external worksheet and add the origin
                                var targetOrigin = new TargetOrigin
                                {
                                    WorksheetName = item,
                                    WorkbookName = Globals.ThisAddIn.Application.ActiveWorkbook.Name,
                                    WorkbookFilePath = Globals.ThisAddIn.Application.ActiveWorkbook.FullName,
                                    Description = sourceWorkbook.Name + " - " + item
                                };

                                int indiceOrigine = Global.TargetOrigins.Count + 1; // add 1 to give a new name
                                                                                    // Note : it may be possible to have orphan zones as we can delete origin zones

                                while (Global.TargetOrigins.Keys.Contains("Zone #" + indiceOrigine.ToString()))
                                {
                                    indiceOrigine += 1;
                                }
                                // addition of a new item
                                Global.TargetOrigins.Add("Zone #" + indiceOrigine.ToString(), targetOrigin);
                            }
                        }
                    }
                    sourceWorkbook.Close(false, Type.Missing, Type.Missing);

                    // refresh the Target Panes to see the new Target Origins
                    if (flagChangeSources)
                    {
                        Globals.ThisAddIn.TaskPanelPricingTool.RefreshPane("PRICING");
                        Globals.ThisAddIn.PricingToolPaneVisibility = true;
                    }

                    // Delete the temporary file
                    if (File.Exists(sourceFileName))
                    {
                        File.Delete(sourceFileName);
                    }
                }

                Globals.ThisAddIn.Application.DisplayAlerts = lbDisplayAlert;
                Globals.ThisAddIn.Application.Calculation = lwkb;

                ExcelFeatures.ScreenUpdatingStatusSave(true);
            }
        }

        /// <summary>
        /// Button to convert QDV Source data to Target
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnQVV2CUST_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Worksheet ws;
            ws = Global.goExcelActiveWorkbook.ActiveSheet;

            // If sheet MAPPING#1 does not exist, create it
            if (ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, "MAPPING#1", true) == -1)
            {
                ExcelFeatures.SheetCheckAndCreate(Globals.ThisAddIn.Application.ActiveWorkbook, "MAPPING#1");
                ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, "MAPPING#1", true);
            }
            // and activate it
            ExcelFeatures.SheetExists(Globals.ThisAddIn.Application.ActiveWorkbook, "MAPPING#1", true);

            ws = Globals.ThisAddIn.Application.ActiveSheet;

            // Confirm if sheet is not empty
            if (!ExcelFeatures.SheetIsEmpty(ws) && Global.MessageConfirm(Properties.Resources.QuestionUseThisNonEmptySheet, Properties.Resources.QuestionAreYouSureTitle) != DialogResult.OK)
            {
                return;
            }

            // Check if mapping has been modified
            var pbr = PricingManagement.GenerateQDVMapping_Check(ws);
            if (!pbr.ResultOK)
            {
                if (pbr.MessageType == Global.MessageType.Info)
                {
                    Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                }

                if (pbr.MessageType == Global.MessageType.Confirm)
                {
                    if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                    {
                        return;
                    }
                }

                if (pbr.MessageType == Global.MessageType.Critical)
                {
                    Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                }

                return;
            }

            ExcelFeatures.ScreenUpdatingStatusSave(false);

            // disable automatic recalculation
            var lwkb = ws.Application.Calculation;
            ws.Application.Calculation = XlCalculation.xlCalculationManual;

            PricingManagement.GenerateQDV2CustomerMapping(ws);

            ws.Application.Calculate();
            ws.Application.Calculation = lwkb;

            ExcelFeatures.ScreenUpdatingStatusRestore();
        }
        #endregion

        #region Crosstab button group

        /// <summary>
        /// Button to Protect/Unprotect the current worksheet
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnSHEETPROTECTION_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Worksheet ws;
            ws = Global.goExcelActiveWorkbook.ActiveSheet;

            if (ws.ProtectContents)
            {
                Global.goExcelCommonFeatures.ProtectSheet(ws, false, false);
                btnSHEETPROTECTION.Label = ZenreNex.Properties.Resources.XLProtect;
            }
            else
            {
                Global.goExcelCommonFeatures.ProtectSheet(ws, true, false);
                btnSHEETPROTECTION.Label = ZenreNex.Properties.Resources.XLUnprotect;
            }
        }
        
        private void GalSTYLES_ItemsLoading(object sender, RibbonControlEventArgs e)
        {
            var ribbonFactory = Globals.Factory.GetRibbonFactory();

            this.galSTYLES.Items.Clear();
            foreach (Microsoft.Office.Interop.Excel.Style item in Global.goExcelActiveWorkbook.Styles)
            {
                var lab = ribbonFactory.CreateRibbonDropDownItem();
                lab.Label = "";

                var bmp = new System.Drawing.Bitmap(170, 50,
                        System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                System.Drawing.Graphics memGraphics =
                        System.Drawing.Graphics.FromImage(bmp);

                System.Drawing.Color lFontTextColor;
                Microsoft.Office.Interop.Excel.Font laFONT;

                laFONT = item.Font;

                // Set the font for the range
                lFontTextColor = System.Drawing.ColorTranslator.FromOle((int)(double)item.Font.Color);

                // Set background color
                memGraphics.FillRectangle(new System.Drawing.SolidBrush(System.Drawing.ColorTranslator.FromOle((int)(double)item.Interior.Color)), 0, 0, 170, 50);

                System.Drawing.Brush drawBrush = new System.Drawing.SolidBrush(lFontTextColor);

                System.Drawing.FontStyle fs = System.Drawing.FontStyle.Regular;

                if (laFONT.Bold)
                {
                    fs |= System.Drawing.FontStyle.Bold;
                }
                if (laFONT.Italic)
                {
                    fs |= System.Drawing.FontStyle.Italic;
                }
                if (laFONT.Strikethrough)
                {
                    fs |= System.Drawing.FontStyle.Strikeout;
                }

                // then draw the text - Set font                    
                System.Drawing.Font drawFont = new System.Drawing.Font(laFONT.Name, (float)(laFONT.Size), fs);
                memGraphics.DrawString(item.Name, drawFont, drawBrush, new System.Drawing.PointF(0, 0));
                lab.Image = bmp;
                lab.Tag = item.Name;
                this.galSTYLES.Items.Add(lab);
            }
        }

        private void GalSTYLES_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            try
            {
                dynamic v;
                v = this.galSTYLES.SelectedItem.Tag;

                Microsoft.Office.Interop.Excel.Range laRangeTmp;
                laRangeTmp = Globals.ThisAddIn.Application.Selection as Microsoft.Office.Interop.Excel.Range;
                laRangeTmp.Style = v.ToString();
            }
            catch
            { }
        }

        /// <summary>
        /// Test button
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnTEST_Click(object sender, RibbonControlEventArgs e)
        {
        }

        /// <summary>
        /// Button to open/close the Pricing Task pane
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnTASKPANE_Click(object sender, RibbonControlEventArgs e)
        {
            Globals.ThisAddIn.PricingToolPaneVisibility = !Globals.ThisAddIn.PricingToolPaneVisibility;
        }
        #endregion

        #region Actions

        /// <summary>
        /// Dynamic menu to set the Target Origin
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void MnuTARGETDEFINE_ItemsLoading(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            if (menuTargetDefineHasBeenDefined)
            {
                return;
            }

            this.btnDefineTargetArea = Globals.Factory.GetRibbonFactory().CreateRibbonButton();
            this.btnDefineTargetArea.Label = Properties.Resources.MenuLabel1;
            this.btnDefineTargetArea.ScreenTip = Properties.Resources.MenuScreenTip1;
            this.btnDefineTargetArea.ControlSize = RibbonControlSize.RibbonControlSizeRegular;
            this.btnDefineTargetArea.Click += new RibbonControlEventHandler(BtnDefineTargetArea_Click);
            this.mnuTARGETDEFINE.Items.Add(this.btnDefineTargetArea);

            this.btnDefineTargetOrigins = Globals.Factory.GetRibbonFactory().CreateRibbonButton();
            this.btnDefineTargetOrigins.Label = Properties.Resources.MenuLabel2;
            this.btnDefineTargetOrigins.ScreenTip = Properties.Resources.MenuScreenTip2;
            this.btnDefineTargetOrigins.ControlSize = RibbonControlSize.RibbonControlSizeRegular;
            this.btnDefineTargetOrigins.Click += new RibbonControlEventHandler(BtnDefineTargetOrigins_Click);
            this.mnuTARGETDEFINE.Items.Add(this.btnDefineTargetOrigins);

            this.btnDefineTargetManual = Globals.Factory.GetRibbonFactory().CreateRibbonButton();
            this.btnDefineTargetManual.Label = Properties.Resources.MenuLabel3;
            this.btnDefineTargetManual.ScreenTip = Properties.Resources.MenuScreenTip3;
            this.btnDefineTargetManual.ControlSize = RibbonControlSize.RibbonControlSizeRegular;
            this.btnDefineTargetManual.Click += new RibbonControlEventHandler(BtnDefineTargetManual_Click);
            this.mnuTARGETDEFINE.Items.Add(this.btnDefineTargetManual);

            menuTargetDefineHasBeenDefined = true;

        }

        /// <summary>
        /// Button to define a Target as manual area
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnDefineTargetManual_Click(object sender, RibbonControlEventArgs e)
        {
            object value = Globals.ThisAddIn.Application.Selection;
            Microsoft.Office.Interop.Excel.Range laRange = null, laRangeValue = null;
            Microsoft.Office.Interop.Excel.Worksheet wks = null;

            // Get the selected range
            if (value is Microsoft.Office.Interop.Excel.Range range)
            {
                laRange = range;
            }

            if (laRange == null)
            {
                Global.MessageCritical(Properties.Resources.ErrorNothingSelected);
                return;
            }

            wks = laRange.Worksheet;
            laRange = ExcelFeatures.GetRange(wks, laRange.Row, 1, ExcelFeatures.LastRow(laRange), 6);
            laRange.Select();

            string textMessage = ZenreNex.Properties.Resources.QuestionZoneWillBeManual;
            string extraMessage = ZenreNex.Properties.Resources.QuestionZoneWillBeManualExtra;

            if (Global.MessageConfirm(textMessage, Properties.Resources.QuestionAreYouSureTitle, extraMessage) != DialogResult.OK)
            {
                return;
            }

            TargetOrigin targetOrigin;
            targetOrigin = new TargetOrigin
            {
                TargetAddress = laRange.Address,
                ManualZone = true,
                StartCol = 1,
                StartRow = laRange.Row,
                LastRow = ExcelFeatures.LastRow(laRange),
                LastCol = ExcelFeatures.LastColumn(laRange),
                ColPosLevel = 3,
                ColPosItem = 4,
                ColPosDescription = 5,
                ColPosValue = 6,
                WorksheetName = laRange.Worksheet.Name,
                WorkbookName = Globals.ThisAddIn.Application.ActiveWorkbook.Name,
                WorkbookFilePath = Globals.ThisAddIn.Application.ActiveWorkbook.FullName
            };

            string description = "Zone #" + (Global.TargetOrigins.Count + 1).ToString();

            if (Global.TargetOrigins.Keys.Contains(description))
            {
                int subindice = 1;
                while (Global.TargetOrigins.Keys.Contains("Zone #" + subindice.ToString()))
                {
                    subindice += 1;
                }

                description = "Zone #" + subindice.ToString();
            }
            Global.TargetOrigins[description] = targetOrigin;

            Global.ParameterSet(Global.QDVXLS_ParamCustomerOrigins, JSONTools.ToJSONString<Dictionary<string, TargetOrigin>>(Global.TargetOrigins));

            // Arrange the area - put a Cross
            ExcelFeatures.RangeToSingleColumnRange(laRange, 0, true).Value = "X";
            // Give a name to the zone
            ExcelFeatures.RangeToSingleColumnRange(laRange, 1, true).Value = description;
            // level is always 1
            ExcelFeatures.RangeToSingleColumnRange(laRange, 2, true).Value = 1;
            // Set the value of level to 0
            wks.Cells[targetOrigin.StartRow, 3].Value = 0;

            // Apply an Identifier for each row of the area
            // Add a Guid identifier to the rows
            wks.Cells[targetOrigin.StartRow, 4].Value = description;
            for (int i = laRange.Row + 1; i <= ExcelFeatures.LastRow(laRange); i++)
            {
                laRangeValue = wks.Cells[i, 2];

                laRangeValue.Formula = string.Format("=\"{0}\"", Guid.NewGuid().ToString());
            }

            // Process Cell Style for Target (description and Value)
            int li_poscol = Convert.ToInt32(Global.ParameterGet(Global.QDVXLS_ParamQDVNbValues, 1));
            PricingManagement.ApplyStylesToTarget(laRange, li_poscol);

            // Refresh Target Panels
            Globals.ThisAddIn.TaskPanelPricingTool.RefreshPane("PRICING");

            // Release all COM objects
            if(laRangeValue != null)
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(laRangeValue);
            if(laRange != null)
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(laRange);
        }

        /// <summary>
        /// Button to define Target Origin from the list Target Manager
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnDefineTargetOrigins_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            string _jsons = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerOrigins, "");
            if (!string.IsNullOrEmpty(_jsons))
            {
                Global.TargetOrigins = JSONTools.FromJSONString<Dictionary<string, TargetOrigin>>(_jsons);
            }

            Globals.ThisAddIn.PricingToolPaneVisibility = true;
            Globals.ThisAddIn.TaskPanelPricingTool.RefreshPane("PRICING");
        }

        /// <summary>
        /// Button to define the target area from the selected cell
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnDefineTargetArea_Click(object sender, RibbonControlEventArgs e)
        {
            PricingManagement.TargetDefineArea();
        }

        #endregion

        #region Target manipulation
        /// <summary>
        /// Switch the "Include" column
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSWITCHINCLUDE_Click(object sender, RibbonControlEventArgs e)
        {
            object value = Globals.ThisAddIn.Application.Selection;
            Microsoft.Office.Interop.Excel.Range laRange = null;

            // Get the selected range
            if (value is Microsoft.Office.Interop.Excel.Range range)
            {
                laRange = range;
            }

            if (laRange == null)
            {
                Global.MessageCritical(Properties.Resources.ErrorNothingSelected);
                return;
            }

            // Check for any restriction
            string s = "";
            var pbr = PricingManagement.SwitchIncludedLineInTarget_Check(laRange, ref s);
            if (!pbr.ResultOK)
            {
                if (pbr.MessageType == Global.MessageType.Info)
                {
                    Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                }

                if (pbr.MessageType == Global.MessageType.Confirm)
                {
                    if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                    {
                        return;
                    }
                }

                if (pbr.MessageType == Global.MessageType.Critical)
                {
                    Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                }

                return;
            }

            pbr = PricingManagement.SwitchIncludedLineInTarget(laRange, ref s);
        }

        /// <summary>
        /// Increase the depth
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDEPTHINCREASE_Click(object sender, RibbonControlEventArgs e)
        {
            object value = Globals.ThisAddIn.Application.Selection;
            Microsoft.Office.Interop.Excel.Range laRange = null;

            // Get the selected range
            if (value is Microsoft.Office.Interop.Excel.Range range)
            {
                laRange = range;
            }

            if (laRange == null)
            {
                Global.MessageCritical(Properties.Resources.ErrorNothingSelected);
                return;
            }

            PricingManagement.LevelIncrease(laRange);
        }

        /// <summary>
        /// Decrease the depth
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnDEPTHDECREASE_Click(object sender, RibbonControlEventArgs e)
        {
            object value = Globals.ThisAddIn.Application.Selection;
            Microsoft.Office.Interop.Excel.Range laRange = null;

            // Get the selected range
            if (value is Microsoft.Office.Interop.Excel.Range range)
            {
                laRange = range;
            }

            if (laRange == null)
            {
                Global.MessageCritical(Properties.Resources.ErrorNothingSelected);
                return;
            }

            PricingManagement.LevelDecrease(laRange);
        }
        #endregion

        #region Column management
        private void btnFINALCOLUMN_Click(object sender, RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Worksheet ws;
            ws = Globals.ThisAddIn.Application.ActiveSheet;

            if (ws.Name == Global.gvCUSTOMER_MAPPING)
            {
                var l = new frmAssistToFinalColumn(ws);
                if (l.ShowDialog() == DialogResult.OK)
                {
                    PricingManagement.AdaptReturnAreaFromCustomerMapping();
                }
            }

        }
        #endregion
        #region Mapping button group

        /// <summary>
        /// Button to Rotate the mapping (inverse Qdv or Customer columns)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnROTATEMAPPING_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Worksheet ws;
            ws = Global.goExcelActiveWorkbook.ActiveSheet;

            // Confirm if the mapping sheet has been modified
            var pbr = PricingManagement.RotateMapping_Check(ws);
            if (!pbr.ResultOK)
            {
                if (pbr.MessageType == Global.MessageType.Info)
                {
                    Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                }

                if (pbr.MessageType == Global.MessageType.Confirm)
                {
                    if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                    {
                        return;
                    }
                }

                if (pbr.MessageType == Global.MessageType.Critical)
                {
                    Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                }

                return;
            }

            ExcelFeatures.ScreenUpdatingStatusSave(false);

            // disable automatic recalculation
            var lwkb = ws.Application.Calculation;
            ws.Application.Calculation = XlCalculation.xlCalculationManual;

            PricingManagement.RotateMapping(ws);

            ws.Application.Calculate();
            ws.Application.Calculation = lwkb;

            ExcelFeatures.ScreenUpdatingStatusRestore();
        }

        /// <summary>
        /// Button to change Percent and Value
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnPERCENTVALUE_Click(object sender, Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs e)
        {
            Microsoft.Office.Interop.Excel.Worksheet ws;
            ws = Global.goExcelActiveWorkbook.ActiveSheet;

            // Confirm if the mapping sheet has been modified
            var pbr = PricingManagement.SwitchPercentAndValue_Check(ws);
            if (!pbr.ResultOK)
            {
                if (pbr.MessageType == Global.MessageType.Info)
                {
                    Global.MessageInfo(pbr.Message, "", pbr.ExtraMessage);
                }

                if (pbr.MessageType == Global.MessageType.Confirm)
                {
                    if (Global.MessageConfirm(pbr.Message) != DialogResult.OK)
                    {
                        return;
                    }
                }

                if (pbr.MessageType == Global.MessageType.Critical)
                {
                    Global.MessageCritical(pbr.Message, "", pbr.ExtraMessage);
                }

                return;
            }

            ExcelFeatures.ScreenUpdatingStatusSave(false);

            // disable automatic recalculation
            var lwkb = ws.Application.Calculation;
            ws.Application.Calculation = XlCalculation.xlCalculationManual;

            System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();
            sw.Start();

            PricingManagement.SwitchPercentAndValue(ws);

            sw.Stop();
            Global.ExcelStatusBarWrite(string.Format(Properties.Resources.StatusMappingGenerationTime, sw.ElapsedMilliseconds.ToString()));

            ws.Application.Calculate();
            ws.Application.Calculation = lwkb;

            ExcelFeatures.ScreenUpdatingStatusRestore();
        }


        #endregion




        private void btnINFO_Click(object sender, RibbonControlEventArgs e)
        {
            var frm = new frmAbout();
            frm.ShowDialog();

        }

        #endregion

        #region General Button Group
        private void btnREPARTITION_Click(object sender, RibbonControlEventArgs e)
        {
            grpESTIMATE.Visible = true;
            grpSOURCE.Visible = false;
            grpCUSTOMER.Visible = false;
            grpCROSSTAB.Visible = false;
            grpMODEL.Visible = true;
            grpEXCEL.Visible = true;
            Global.settings.LastAppUsed = "REPARTITION";
        }

        private void btnPRICING_Click(object sender, RibbonControlEventArgs e)
        {
            grpESTIMATE.Visible = true;
            grpSOURCE.Visible = true;
            grpCUSTOMER.Visible = true;
            grpCROSSTAB.Visible = true;
            grpMODEL.Visible = false;
            grpEXCEL.Visible = true;
            Global.settings.LastAppUsed = "PRICING";
        }

        private void SetAllGroupNonVisible()
        {
            grpESTIMATE.Visible = false;
            grpSOURCE.Visible = false;
            grpCUSTOMER.Visible = false;
            grpCROSSTAB.Visible = false;
            grpMODEL.Visible = false;
            grpEXCEL.Visible = false;
        }

        public void ApplicationSelect(string app)
        {
            if (app == "PRICING")
            {
                btnREPARTITION.Enabled = false;
                btnPRICING.Enabled = true;
                btnPRICING_Click(null, null);
            }
            else
            if (app == "REPARTITION")
            {
                btnREPARTITION.Enabled = true;
                btnPRICING.Enabled = false;
                btnREPARTITION_Click(null, null);
            }
            else
            {
                btnPRICING.Enabled = true;
                btnREPARTITION.Enabled = true;
                SetAllGroupNonVisible();
            }
        }

        private void btnSETTINGS_Click(object sender, RibbonControlEventArgs e)
        {

            if (Global.settings.LastAppUsed == "PRICING")
            {
                var form = new frmPricingConfig();
                form.ShowDialog();
            }

            if (Global.settings.LastAppUsed == "REPARTITION")
            {
                var form = new frmRepartConfig();
                form.ShowDialog();
            }
        }

#endregion

        #region Repartition Button Group

        private void btnREPARTMODEL_Click(object sender, RibbonControlEventArgs e)
        {
            RepartManagement.ReadColumnsFromEstimate();
        }
        #endregion

        public ZenreNexRibbon()
            : base(Globals.Factory.GetRibbonFactory())
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ZenreNexRibbon));
            this.tab2 = this.Factory.CreateRibbonTab();
            this.grpMAIN = this.Factory.CreateRibbonGroup();
            this.btnPRICING = this.Factory.CreateRibbonButton();
            this.btnREPARTITION = this.Factory.CreateRibbonButton();
            this.grpESTIMATE = this.Factory.CreateRibbonGroup();
            this.btnLINKESTIMATE = this.Factory.CreateRibbonButton();
            this.btnUNLINK = this.Factory.CreateRibbonButton();
            this.grpSOURCE = this.Factory.CreateRibbonGroup();
            this.btnCHOOSEIMPORT = this.Factory.CreateRibbonButton();
            this.btnREFRESHIMPORT = this.Factory.CreateRibbonButton();
            this.grpCUSTOMER = this.Factory.CreateRibbonGroup();
            this.btnCUSTIMPORT = this.Factory.CreateRibbonButton();
            this.mnuTARGETDEFINE = this.Factory.CreateRibbonMenu();
            this.btnCUSTREARRANGE = this.Factory.CreateRibbonButton();
            this.btnSWITCHINCLUDE = this.Factory.CreateRibbonButton();
            this.btnDEPTHINCREASE = this.Factory.CreateRibbonButton();
            this.btnDEPTHDECREASE = this.Factory.CreateRibbonButton();
            this.btnFINALCOLUMN = this.Factory.CreateRibbonButton();
            this.grpCROSSTAB = this.Factory.CreateRibbonGroup();
            this.btnQVV2CUST = this.Factory.CreateRibbonButton();
            this.btnROTATEMAPPING = this.Factory.CreateRibbonButton();
            this.btnPERCENTVALUE = this.Factory.CreateRibbonButton();
            this.grpMODEL = this.Factory.CreateRibbonGroup();
            this.btnREPARTMODEL = this.Factory.CreateRibbonButton();
            this.grpEXCEL = this.Factory.CreateRibbonGroup();
            this.btnSHEETPROTECTION = this.Factory.CreateRibbonButton();
            this.galSTYLES = this.Factory.CreateRibbonGallery();
            this.btnTASKPANE = this.Factory.CreateRibbonButton();
            this.grpTEST = this.Factory.CreateRibbonGroup();
            this.btnTEST = this.Factory.CreateRibbonButton();
            this.btnSETTINGS = this.Factory.CreateRibbonButton();
            this.btnINFO = this.Factory.CreateRibbonButton();
            this.tab2.SuspendLayout();
            this.grpMAIN.SuspendLayout();
            this.grpESTIMATE.SuspendLayout();
            this.grpSOURCE.SuspendLayout();
            this.grpCUSTOMER.SuspendLayout();
            this.grpCROSSTAB.SuspendLayout();
            this.grpMODEL.SuspendLayout();
            this.grpEXCEL.SuspendLayout();
            this.grpTEST.SuspendLayout();
            this.SuspendLayout();
            // 
            // tab2
            // 
            this.tab2.Groups.Add(this.grpMAIN);
            this.tab2.Groups.Add(this.grpESTIMATE);
            this.tab2.Groups.Add(this.grpSOURCE);
            this.tab2.Groups.Add(this.grpCUSTOMER);
            this.tab2.Groups.Add(this.grpCROSSTAB);
            this.tab2.Groups.Add(this.grpMODEL);
            this.tab2.Groups.Add(this.grpEXCEL);
            this.tab2.Groups.Add(this.grpTEST);
            resources.ApplyResources(this.tab2, "tab2");
            this.tab2.Name = "tab2";
            // 
            // grpMAIN
            // 
            this.grpMAIN.Items.Add(this.btnPRICING);
            this.grpMAIN.Items.Add(this.btnREPARTITION);
            this.grpMAIN.Name = "grpMAIN";
            // 
            // btnPRICING
            // 
            this.btnPRICING.Image = global::ZenreNex.Properties.Resources.AppMapping;
            resources.ApplyResources(this.btnPRICING, "btnPRICING");
            this.btnPRICING.Name = "btnPRICING";
            this.btnPRICING.ShowImage = true;
            this.btnPRICING.ShowLabel = false;
            this.btnPRICING.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnPRICING_Click);
            // 
            // btnREPARTITION
            // 
            this.btnREPARTITION.Image = global::ZenreNex.Properties.Resources.AppRepartition;
            resources.ApplyResources(this.btnREPARTITION, "btnREPARTITION");
            this.btnREPARTITION.Name = "btnREPARTITION";
            this.btnREPARTITION.ShowImage = true;
            this.btnREPARTITION.ShowLabel = false;
            this.btnREPARTITION.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnREPARTITION_Click);
            // 
            // grpESTIMATE
            // 
            this.grpESTIMATE.Items.Add(this.btnLINKESTIMATE);
            this.grpESTIMATE.Items.Add(this.btnUNLINK);
            resources.ApplyResources(this.grpESTIMATE, "grpESTIMATE");
            this.grpESTIMATE.Name = "grpESTIMATE";
            // 
            // btnLINKESTIMATE
            // 
            this.btnLINKESTIMATE.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnLINKESTIMATE, "btnLINKESTIMATE");
            this.btnLINKESTIMATE.Name = "btnLINKESTIMATE";
            this.btnLINKESTIMATE.ShowImage = true;
            this.btnLINKESTIMATE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnLINKESTIMATE_Click);
            // 
            // btnUNLINK
            // 
            this.btnUNLINK.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnUNLINK, "btnUNLINK");
            this.btnUNLINK.Name = "btnUNLINK";
            this.btnUNLINK.ShowImage = true;
            this.btnUNLINK.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnUNLINK_Click);
            // 
            // grpSOURCE
            // 
            this.grpSOURCE.Items.Add(this.btnCHOOSEIMPORT);
            this.grpSOURCE.Items.Add(this.btnREFRESHIMPORT);
            resources.ApplyResources(this.grpSOURCE, "grpSOURCE");
            this.grpSOURCE.Name = "grpSOURCE";
            // 
            // btnCHOOSEIMPORT
            // 
            this.btnCHOOSEIMPORT.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnCHOOSEIMPORT, "btnCHOOSEIMPORT");
            this.btnCHOOSEIMPORT.Name = "btnCHOOSEIMPORT";
            this.btnCHOOSEIMPORT.ShowImage = true;
            this.btnCHOOSEIMPORT.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnCHOOSEIMPORT_Click);
            // 
            // btnREFRESHIMPORT
            // 
            this.btnREFRESHIMPORT.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnREFRESHIMPORT, "btnREFRESHIMPORT");
            this.btnREFRESHIMPORT.Name = "btnREFRESHIMPORT";
            this.btnREFRESHIMPORT.ShowImage = true;
            this.btnREFRESHIMPORT.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnREFRESHIMPORT_Click);
            // 
            // grpCUSTOMER
            // 
            this.grpCUSTOMER.Items.Add(this.btnCUSTIMPORT);
            this.grpCUSTOMER.Items.Add(this.mnuTARGETDEFINE);
            this.grpCUSTOMER.Items.Add(this.btnCUSTREARRANGE);
            this.grpCUSTOMER.Items.Add(this.btnSWITCHINCLUDE);
            this.grpCUSTOMER.Items.Add(this.btnDEPTHINCREASE);
            this.grpCUSTOMER.Items.Add(this.btnDEPTHDECREASE);
            this.grpCUSTOMER.Items.Add(this.btnFINALCOLUMN);
            resources.ApplyResources(this.grpCUSTOMER, "grpCUSTOMER");
            this.grpCUSTOMER.Name = "grpCUSTOMER";
            // 
            // btnCUSTIMPORT
            // 
            this.btnCUSTIMPORT.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnCUSTIMPORT, "btnCUSTIMPORT");
            this.btnCUSTIMPORT.Name = "btnCUSTIMPORT";
            this.btnCUSTIMPORT.ShowImage = true;
            this.btnCUSTIMPORT.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnCUSTIMPORT_Click);
            // 
            // mnuTARGETDEFINE
            // 
            this.mnuTARGETDEFINE.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.mnuTARGETDEFINE.Dynamic = true;
            resources.ApplyResources(this.mnuTARGETDEFINE, "mnuTARGETDEFINE");
            this.mnuTARGETDEFINE.Name = "mnuTARGETDEFINE";
            this.mnuTARGETDEFINE.ShowImage = true;
            this.mnuTARGETDEFINE.ItemsLoading += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.MnuTARGETDEFINE_ItemsLoading);
            // 
            // btnCUSTREARRANGE
            // 
            this.btnCUSTREARRANGE.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnCUSTREARRANGE, "btnCUSTREARRANGE");
            this.btnCUSTREARRANGE.Name = "btnCUSTREARRANGE";
            this.btnCUSTREARRANGE.ShowImage = true;
            this.btnCUSTREARRANGE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnCUSTREARRANGE_Click);
            // 
            // btnSWITCHINCLUDE
            // 
            resources.ApplyResources(this.btnSWITCHINCLUDE, "btnSWITCHINCLUDE");
            this.btnSWITCHINCLUDE.Name = "btnSWITCHINCLUDE";
            this.btnSWITCHINCLUDE.ShowImage = true;
            this.btnSWITCHINCLUDE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnSWITCHINCLUDE_Click);
            // 
            // btnDEPTHINCREASE
            // 
            resources.ApplyResources(this.btnDEPTHINCREASE, "btnDEPTHINCREASE");
            this.btnDEPTHINCREASE.Name = "btnDEPTHINCREASE";
            this.btnDEPTHINCREASE.ShowImage = true;
            this.btnDEPTHINCREASE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnDEPTHINCREASE_Click);
            // 
            // btnDEPTHDECREASE
            // 
            resources.ApplyResources(this.btnDEPTHDECREASE, "btnDEPTHDECREASE");
            this.btnDEPTHDECREASE.Name = "btnDEPTHDECREASE";
            this.btnDEPTHDECREASE.ShowImage = true;
            this.btnDEPTHDECREASE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnDEPTHDECREASE_Click);
            // 
            // btnFINALCOLUMN
            // 
            resources.ApplyResources(this.btnFINALCOLUMN, "btnFINALCOLUMN");
            this.btnFINALCOLUMN.Name = "btnFINALCOLUMN";
            this.btnFINALCOLUMN.ShowImage = true;
            this.btnFINALCOLUMN.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnFINALCOLUMN_Click);
            // 
            // grpCROSSTAB
            // 
            this.grpCROSSTAB.Items.Add(this.btnQVV2CUST);
            this.grpCROSSTAB.Items.Add(this.btnROTATEMAPPING);
            this.grpCROSSTAB.Items.Add(this.btnPERCENTVALUE);
            resources.ApplyResources(this.grpCROSSTAB, "grpCROSSTAB");
            this.grpCROSSTAB.Name = "grpCROSSTAB";
            // 
            // btnQVV2CUST
            // 
            this.btnQVV2CUST.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnQVV2CUST, "btnQVV2CUST");
            this.btnQVV2CUST.Name = "btnQVV2CUST";
            this.btnQVV2CUST.ShowImage = true;
            this.btnQVV2CUST.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnQVV2CUST_Click);
            // 
            // btnROTATEMAPPING
            // 
            this.btnROTATEMAPPING.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnROTATEMAPPING, "btnROTATEMAPPING");
            this.btnROTATEMAPPING.Name = "btnROTATEMAPPING";
            this.btnROTATEMAPPING.ShowImage = true;
            this.btnROTATEMAPPING.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnROTATEMAPPING_Click);
            // 
            // btnPERCENTVALUE
            // 
            this.btnPERCENTVALUE.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnPERCENTVALUE, "btnPERCENTVALUE");
            this.btnPERCENTVALUE.Name = "btnPERCENTVALUE";
            this.btnPERCENTVALUE.ShowImage = true;
            this.btnPERCENTVALUE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnPERCENTVALUE_Click);
            // 
            // grpMODEL
            // 
            this.grpMODEL.Items.Add(this.btnREPARTMODEL);
            resources.ApplyResources(this.grpMODEL, "grpMODEL");
            this.grpMODEL.Name = "grpMODEL";
            // 
            // btnREPARTMODEL
            // 
            this.btnREPARTMODEL.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btnREPARTMODEL.Image = global::ZenreNex.Properties.Resources.RepartModel_256;
            resources.ApplyResources(this.btnREPARTMODEL, "btnREPARTMODEL");
            this.btnREPARTMODEL.Name = "btnREPARTMODEL";
            this.btnREPARTMODEL.ShowImage = true;
            this.btnREPARTMODEL.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnREPARTMODEL_Click);
            // 
            // grpEXCEL
            // 
            this.grpEXCEL.Items.Add(this.btnSHEETPROTECTION);
            this.grpEXCEL.Items.Add(this.galSTYLES);
            this.grpEXCEL.Items.Add(this.btnTASKPANE);
            resources.ApplyResources(this.grpEXCEL, "grpEXCEL");
            this.grpEXCEL.Name = "grpEXCEL";
            // 
            // btnSHEETPROTECTION
            // 
            this.btnSHEETPROTECTION.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnSHEETPROTECTION, "btnSHEETPROTECTION");
            this.btnSHEETPROTECTION.Name = "btnSHEETPROTECTION";
            this.btnSHEETPROTECTION.OfficeImageId = "SheetProtect";
            this.btnSHEETPROTECTION.ShowImage = true;
            this.btnSHEETPROTECTION.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnSHEETPROTECTION_Click);
            // 
            // galSTYLES
            // 
            this.galSTYLES.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.galSTYLES.ItemImageSize = new System.Drawing.Size(170, 50);
            resources.ApplyResources(this.galSTYLES, "galSTYLES");
            this.galSTYLES.Name = "galSTYLES";
            this.galSTYLES.OfficeImageId = "StylesDialogClassic";
            this.galSTYLES.ShowImage = true;
            this.galSTYLES.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.GalSTYLES_Click);
            this.galSTYLES.ItemsLoading += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.GalSTYLES_ItemsLoading);
            // 
            // btnTASKPANE
            // 
            this.btnTASKPANE.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnTASKPANE, "btnTASKPANE");
            this.btnTASKPANE.Name = "btnTASKPANE";
            this.btnTASKPANE.ShowImage = true;
            this.btnTASKPANE.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnTASKPANE_Click);
            // 
            // grpTEST
            // 
            this.grpTEST.Items.Add(this.btnTEST);
            this.grpTEST.Items.Add(this.btnSETTINGS);
            this.grpTEST.Items.Add(this.btnINFO);
            this.grpTEST.Name = "grpTEST";
            // 
            // btnTEST
            // 
            this.btnTEST.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnTEST, "btnTEST");
            this.btnTEST.Name = "btnTEST";
            this.btnTEST.ShowImage = true;
            this.btnTEST.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.BtnTEST_Click);
            // 
            // btnSETTINGS
            // 
            this.btnSETTINGS.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            resources.ApplyResources(this.btnSETTINGS, "btnSETTINGS");
            this.btnSETTINGS.Name = "btnSETTINGS";
            this.btnSETTINGS.ShowImage = true;
            this.btnSETTINGS.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnSETTINGS_Click);
            // 
            // btnINFO
            // 
            this.btnINFO.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge;
            this.btnINFO.Image = global::ZenreNex.Properties.Resources.info_256;
            resources.ApplyResources(this.btnINFO, "btnINFO");
            this.btnINFO.Name = "btnINFO";
            this.btnINFO.OfficeImageId = "Help";
            this.btnINFO.ShowImage = true;
            this.btnINFO.Click += new Microsoft.Office.Tools.Ribbon.RibbonControlEventHandler(this.btnINFO_Click);
            // 
            // ZenreNexRibbon
            // 
            this.Name = "ZenreNexRibbon";
            this.RibbonType = "Microsoft.Excel.Workbook";
            this.Tabs.Add(this.tab2);
            this.Load += new Microsoft.Office.Tools.Ribbon.RibbonUIEventHandler(this.ZenreNexRibbon_Load);
            this.tab2.ResumeLayout(false);
            this.tab2.PerformLayout();
            this.grpMAIN.ResumeLayout(false);
            this.grpMAIN.PerformLayout();
            this.grpESTIMATE.ResumeLayout(false);
            this.grpESTIMATE.PerformLayout();
            this.grpSOURCE.ResumeLayout(false);
            this.grpSOURCE.PerformLayout();
            this.grpCUSTOMER.ResumeLayout(false);
            this.grpCUSTOMER.PerformLayout();
            this.grpCROSSTAB.ResumeLayout(false);
            this.grpCROSSTAB.PerformLayout();
            this.grpMODEL.ResumeLayout(false);
            this.grpMODEL.PerformLayout();
            this.grpEXCEL.ResumeLayout(false);
            this.grpEXCEL.PerformLayout();
            this.grpTEST.ResumeLayout(false);
            this.grpTEST.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.ComponentModel.IContainer components = null;

        internal Microsoft.Office.Tools.Ribbon.RibbonTab tab2;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpMAIN;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnPRICING;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnREPARTITION;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpESTIMATE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnLINKESTIMATE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnUNLINK;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpSOURCE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnCHOOSEIMPORT;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnREFRESHIMPORT;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpCUSTOMER;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnCUSTIMPORT;
        internal Microsoft.Office.Tools.Ribbon.RibbonMenu mnuTARGETDEFINE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnCUSTREARRANGE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnSWITCHINCLUDE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnDEPTHINCREASE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnDEPTHDECREASE;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnFINALCOLUMN;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpCROSSTAB;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnQVV2CUST;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnROTATEMAPPING;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnPERCENTVALUE;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpMODEL;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnREPARTMODEL;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpEXCEL;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnSHEETPROTECTION;
        internal Microsoft.Office.Tools.Ribbon.RibbonGallery galSTYLES;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnTASKPANE;
        internal Microsoft.Office.Tools.Ribbon.RibbonGroup grpTEST;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnTEST;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnSETTINGS;
        internal Microsoft.Office.Tools.Ribbon.RibbonButton btnINFO;
    }
}
