using System;
using System.IO;
using System.Reflection;
using log4net;
using Excel = Microsoft.Office.Interop.Excel;

namespace ZenreNex
{
    /// <summary>
    /// The add-in: at startup it reads the settings, creates the pricing tool task pane and follows the
    /// workbook Excel activates (its parameters, its application - pricing or repartition - and the
    /// ribbon's buttons); the cell right-clicked last is kept for the commands of the context menu.
    /// </summary>
    public sealed partial class ThisAddIn
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private Microsoft.Office.Tools.CustomTaskPane pricingToolPane;
        private bool externalAssembliesLoaded = false;

        /// <summary>
        /// The pricing tool shown in the task pane.
        /// </summary>
        internal ucTaskPanePricingTool TaskPanelPricingTool { get; private set; }

        /// <summary>
        /// The cells and the sheet of the last right-click.
        /// </summary>
        internal Excel.Range RightClicRange { get; private set; }
        internal Excel.Worksheet RightClicSheet { get; private set; }

        /// <summary>
        /// True when the add-in runs under a debugger (started from the development environment): the
        /// parameter sheet stays visible then.
        /// </summary>
        internal bool IsRunFromIDE
        {
            get { return System.Diagnostics.Debugger.IsAttached; }
        }

        /// <summary>
        /// Name of the active sheet of the active workbook ("" when there is none).
        /// </summary>
        internal string ActiveSheetName
        {
            get
            {
                Excel.Worksheet sheet = Application.ActiveSheet as Excel.Worksheet;
                return sheet == null ? "" : sheet.Name;
            }
        }

        /// <summary>
        /// Shows or hides the pricing tool task pane.
        /// </summary>
        internal bool PricingToolPaneVisibility
        {
            get { return pricingToolPane != null && pricingToolPane.Visible; }
            set
            {
                if (pricingToolPane != null)
                {
                    pricingToolPane.Visible = value;
                }
            }
        }

        private void ThisAddIn_Startup(object sender, EventArgs e)
        {
            Logging.Setup();

            Global.settings.Initialize();
            Global.settings.LoadConfig();

            Global.goExcelCommonFeatures = new CommonFeatures();
            Global.goDealWithEstimate = new DealWithEstimate();

            TaskPanelPricingTool = new ucTaskPanePricingTool();
            pricingToolPane = CustomTaskPanes.Add(TaskPanelPricingTool, "Pricing tool");
            if (Global.settings.PricingToolPaneWidth != 0)
            {
                pricingToolPane.Width = Global.settings.PricingToolPaneWidth;
            }

            Application.WorkbookActivate += Application_WorkbookActivate;
            Application.SheetBeforeRightClick += Application_SheetBeforeRightClick;

            if (Application.ActiveWorkbook != null)
            {
                Application_WorkbookActivate(Application.ActiveWorkbook);
            }

            // Starts in the background, so Excel is not held while the estimate interface loads.
            if (Global.settings.LoadQDVInterfaceAtStartup)
            {
                Global.goDealWithEstimate.InitializeQDVInterface();
            }
        }

        private void ThisAddIn_Shutdown(object sender, EventArgs e)
        {
            Application.WorkbookActivate -= Application_WorkbookActivate;
            Application.SheetBeforeRightClick -= Application_SheetBeforeRightClick;

            Global.settings.SaveConfig();
            Global.goDealWithEstimate?.ReleaseQDVInterface();
        }

        /// <summary>
        /// A workbook becomes the active one: its parameters are upgraded to this version of the tools, its
        /// zones are read back, and the ribbon shows the application it was linked with.
        /// </summary>
        private void Application_WorkbookActivate(Excel.Workbook Wb)
        {
            Global.goExcelActiveWorkbook = Wb;

            try
            {
                VersionMngt.CheckForUpgrade(Wb);

                string origins = Global.ParameterGetAsString(Global.QDVXLS_ParamCustomerOrigins, "");
                Global.TargetOrigins = string.IsNullOrEmpty(origins)
                    ? new System.Collections.Generic.Dictionary<string, TargetOrigin>()
                    : JSONTools.FromJSONString<System.Collections.Generic.Dictionary<string, TargetOrigin>>(origins);

                string app = Global.ParameterGetAsString(Global.QDVXLS_ParamApp, "");
                string estimate = Global.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName, "");
                Global.gsEstimateName = estimate;

                if (ZenreNexRibbon.ribbon != null)
                {
                    ZenreNexRibbon.ribbon.btnLINKESTIMATE.Enabled = string.IsNullOrEmpty(estimate);
                    ZenreNexRibbon.ribbon.btnUNLINK.Enabled = !string.IsNullOrEmpty(estimate);
                    ZenreNexRibbon.ribbon.ApplicationSelect(app);
                }
                RearrangeButtons(app);
                Global.goExcelCommonFeatures.SetApplicationTitle(estimate);
                TaskPanelPricingTool?.RefreshPane(app);
            }
            catch (Exception ex)
            {
                log.Error("Workbook activation: " + ex.Message, ex);
            }
        }

        private void Application_SheetBeforeRightClick(object Sh, Excel.Range Target, ref bool Cancel)
        {
            RightClicSheet = Sh as Excel.Worksheet;
            RightClicRange = Target;
        }

        /// <summary>
        /// Arranges the ribbon's commands for the application of the workbook (PRICING or REPARTITION): the
        /// commands of that application are enabled, those of the other one disabled; the protection button
        /// tells what it will do to the active sheet.
        /// </summary>
        internal void RearrangeButtons(string app)
        {
            ZenreNexRibbon ribbon = ZenreNexRibbon.ribbon;
            if (ribbon == null)
            {
                return;
            }

            if (app == "PRICING" || app == "REPARTITION")
            {
                bool pricing = app == "PRICING";
                ribbon.btnCHOOSEIMPORT.Enabled = pricing;
                ribbon.btnREFRESHIMPORT.Enabled = pricing;
                ribbon.btnCUSTIMPORT.Enabled = pricing;
                ribbon.mnuTARGETDEFINE.Enabled = pricing;
                ribbon.btnCUSTREARRANGE.Enabled = pricing;
                ribbon.btnSWITCHINCLUDE.Enabled = pricing;
                ribbon.btnDEPTHINCREASE.Enabled = pricing;
                ribbon.btnDEPTHDECREASE.Enabled = pricing;
                ribbon.btnFINALCOLUMN.Enabled = pricing;
                ribbon.btnQVV2CUST.Enabled = pricing;
                ribbon.btnROTATEMAPPING.Enabled = pricing;
                ribbon.btnPERCENTVALUE.Enabled = pricing;
                ribbon.btnREPARTMODEL.Enabled = !pricing;
            }

            Excel.Worksheet sheet = Application.ActiveSheet as Excel.Worksheet;
            ribbon.btnSHEETPROTECTION.Label = sheet != null && sheet.ProtectContents ? Properties.Resources.XLUnprotect : Properties.Resources.XLProtect;
        }

        /// <summary>
        /// Sets (adds or replaces) a custom document property of the workbook; False when it cannot be written.
        /// </summary>
        internal bool CustomDocumentPropertyUpdate(Excel.Workbook wb, string name, string value)
        {
            try
            {
                CustomDocumentPropertyDelete(wb, name);
                dynamic properties = wb.CustomDocumentProperties;
                properties.Add(name, false, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, value);
                return true;
            }
            catch (Exception ex)
            {
                log.Error("Custom document property " + name + ": " + ex.Message, ex);
                return false;
            }
        }

        /// <summary>
        /// Removes a custom document property of the workbook; False when there was none.
        /// </summary>
        internal bool CustomDocumentPropertyDelete(Excel.Workbook wb, string name)
        {
            dynamic properties = wb.CustomDocumentProperties;
            foreach (dynamic property in properties)
            {
                if (property.Name == name)
                {
                    property.Delete();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Lets the estimate interface's assemblies load from the folder of the program that opens estimate
        /// files when they are not beside the add-in.
        /// </summary>
        internal void LoadExternalAssemblies()
        {
            if (externalAssembliesLoaded)
            {
                return;
            }
            externalAssembliesLoaded = true;

            string program = new SystemEx().GetExecutableFromExtension(".qdv");
            if (string.IsNullOrEmpty(program))
            {
                return;
            }
            string programFolder = Path.GetDirectoryName(program);

            AppDomain.CurrentDomain.AssemblyResolve += (sender, args) =>
            {
                string assemblyFile = Path.Combine(programFolder, new AssemblyName(args.Name).Name + ".dll");
                return File.Exists(assemblyFile) ? Assembly.LoadFrom(assemblyFile) : null;
            };
        }

        private void InternalStartup()
        {
            this.Startup += new System.EventHandler(ThisAddIn_Startup);
            this.Shutdown += new System.EventHandler(ThisAddIn_Shutdown);
        }
    }
}
