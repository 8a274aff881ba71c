/*
 * Copies the shared Global.settings values into the form's controls when it loads, and writes them
 * back only when OK is clicked, after which the form closes. Between the two steps, the two colour
 * buttons hold their chosen colour in their own BackColor, and the shared click handler lets the
 * user change it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZenreNex
{
    /// <summary>
    /// Settings of the pricing tool: the general ones (as frmRepartConfig) and the pricing ones (zones
    /// created after an import, the visual alert of the controls that are not OK and its colours).
    /// </summary>
    public partial class frmPricingConfig : Form
    {
        public frmPricingConfig()
        {
            InitializeComponent();
        }

        private void frmPricingConfig_Load(object sender, EventArgs e)
        {
            // GENERAL
            if (Global.settings.LoadQDVInterfaceAtStartup)
                cbLOADINTERFACEATSTARTUP.Checked = true;

            // A stored width of 0 means the pane width is not kept, so any other value ticks the
            // box.
            if (Global.settings.PricingToolPaneWidth != 0)
                cbKEEPPANEWIDTH.Checked = true;

            // PRICING
            cbAUTOZONES.Checked = Global.settings.AutoCreateZonesAfterImport;
            // Clamps the stored value to 0..2 before it is used as an index, so an out-of-range
            // setting cannot make the SelectedIndex assignment throw (for example 5 gives 2 and -1
            // gives 0).
            cmbVISUALALERT.SelectedIndex = Math.Max(0, Math.Min(2, Global.settings.PricingVisualAlertNonOk));
            // A stored 0 means no alert colour, and it is shown as the plain control colour that
            // btnOK_Click turns back into 0.
            btnALERTFONTCOLOR.BackColor = Global.settings.PricingVisualAlertFontColor != 0 ? Color.FromArgb(Global.settings.PricingVisualAlertFontColor) : SystemColors.Control;
            btnALERTBACKCOLOR.BackColor = Global.settings.PricingVisualAlertBackColor != 0 ? Color.FromArgb(Global.settings.PricingVisualAlertBackColor) : SystemColors.Control;
        }

        /// <summary>
        /// Both colour buttons use this handler, and sender tells which one was clicked; cancelling
        /// the dialog leaves the button's colour as it was.
        /// </summary>
        private void btnCOLOR_Click(object sender, EventArgs e)
        {
            Button button = (Button)sender;
            using (ColorDialog dialog = new ColorDialog { Color = button.BackColor })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    button.BackColor = dialog.Color;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // GENERAL
            Global.settings.LoadQDVInterfaceAtStartup = (cbLOADINTERFACEATSTARTUP.Checked == true);

            // Records the pricing pane's width at the moment OK is clicked, not its width when the
            // form opened.
            if (cbKEEPPANEWIDTH.Checked == true)
                Global.settings.PricingToolPaneWidth = Globals.ThisAddIn.TaskPanelPricingTool.Width;
            else
                Global.settings.PricingToolPaneWidth = 0;

            // PRICING
            Global.settings.AutoCreateZonesAfterImport = cbAUTOZONES.Checked;
            Global.settings.PricingVisualAlertNonOk = cmbVISUALALERT.SelectedIndex;
            // The control colour means "no colour": 0 keeps the cells' own colour.
            Global.settings.PricingVisualAlertFontColor = btnALERTFONTCOLOR.BackColor == SystemColors.Control ? 0 : btnALERTFONTCOLOR.BackColor.ToArgb();
            // ToArgb keeps the alpha byte, so the stored number gives back the same colour through
            // Color.FromArgb when the form loads.
            Global.settings.PricingVisualAlertBackColor = btnALERTBACKCOLOR.BackColor == SystemColors.Control ? 0 : btnALERTBACKCOLOR.BackColor.ToArgb();

            Close();
        }
    }
}
