/*
 * Edits two general settings: Load copies them from Global.settings into the checkboxes, and OK
 * writes them back.
 */
using System;
using System.Windows.Forms;

namespace ZenreNex
{
    public partial class frmRepartConfig : Form
    {
        public frmRepartConfig()
        {
            InitializeComponent();
        }

        private void frmPricingConfig_Load(object sender, EventArgs e)
        {
            if (Global.settings.LoadQDVInterfaceAtStartup)
                cbLOADINTERFACEATSTARTUP.Checked = true;

            if (Global.settings.PricingToolPaneWidth != 0)
                cbKEEPPANEWIDTH.Checked = true;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // GENERAL
            Global.settings.LoadQDVInterfaceAtStartup = (cbLOADINTERFACEATSTARTUP.Checked == true);

            // A width of 0 means "do not keep". When the box is checked, the task pane's current
            // width is stored instead.
            if (cbKEEPPANEWIDTH.Checked == true)
                Global.settings.PricingToolPaneWidth = Globals.ThisAddIn.TaskPanelPricingTool.Width;
            else
                Global.settings.PricingToolPaneWidth = 0;

            Close();
        }
    }
}
