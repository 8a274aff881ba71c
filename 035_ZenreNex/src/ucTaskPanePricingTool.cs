/*
 *  File : ucTaskPanePricingTool.cs
*/
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraBars.Navigation;

namespace ZenreNex
{
    /// <summary>
    /// Pricing tool TaskPane
    /// </summary>
    public partial class ucTaskPanePricingTool : UserControl
    {
        /// <summary>
        /// Both fonts are built in the constructor from the control's own Font.
        /// </summary>
        private Font fontRegular;
        private Font fontBold;
        /// <summary>
        /// Set by RangeTextBox_MouseClick to whichever range text box was clicked last.
        /// </summary>
        private Control SelectedControl;
        /// <summary>
        /// Mirrors the Show description check box; cbREPARTSHOWDESC_CheckedChanged sets it and the
        /// stored Repart_ShowDescription parameter (1 or 0) together.
        /// </summary>
        private Boolean showDescription;
        /// <summary>
        /// Holds the object given to LoadRepartParameterInControl. Its column objects become combo
        /// Tags, so RangeObjectCombo_SelectedIndexChanged writes ComboChoice straight into it. The
        /// check box handler reads those choices back to reselect after rebinding, so this must be
        /// loaded before that handler runs.
        /// </summary>
        private RepartParameterObject repartParam;
        /// <summary>
        /// LoadDictionaryOfColumns fills all four maps keyed by mnemonic: the "without" maps map a
        /// mnemonic to itself and the "with" maps map it to its header. The combos display Value
        /// and bind Key, so switching maps changes the text shown while the selected key stays the
        /// same.
        /// </summary>
        private Dictionary<String, String> wbsColumnsWithoutDescription = new Dictionary<String, String>();
        private Dictionary<String, String> wbsColumnsWithDescription = new Dictionary<String, String>();
        private Dictionary<String, String> minutesColumnsWithoutDescription = new Dictionary<String, String>();
        private Dictionary<String, String> minutesColumnsWithDescription = new Dictionary<String, String>();

        /// <summary>
        /// Constructor
        /// </summary>
        public ucTaskPanePricingTool()
        {
            // The SizeChanged handler is wired in here, so the Width assignment below already runs
            // through it and writes the same width back to the settings.
            InitializeComponent();

            //Adapt the width of the pricing tool to the value entered by the user in the settings dialog.
            if (Global.settings.PricingToolPaneWidth != 0)
            {
                Width = Global.settings.PricingToolPaneWidth;
            }

            fontRegular = new Font(Font, FontStyle.Regular);
            // The bold font is one and a half times the base size, so an 8 pt Font gives a 12 pt
            // bold font.
            fontBold = new Font(Font.FontFamily, (float)(Font.Size * 1.5), FontStyle.Bold);
        }

        /// <summary>
        /// Refresh the pricing tool TaskPane
        /// </summary>
        /// <param name="app">Name of the application</param>
        public void RefreshPane(string app)
        {
            // Only the "PRICING" argument rebuilds the accordion; any other value leaves the pane
            // as it is.
            if (app == "PRICING")
            {
                // BeginUpdate and EndUpdate bracket the rebuild so the accordion redraws once
                // instead of once per element.
                acTO.BeginUpdate();

                acTO.Elements.Clear();
                acTO.ItemHeight = 20;
                acTO.GroupHeight = 20;

                // Adds one accordion item per entry in Global.TargetOrigins, titled with its key
                // and in dictionary order. Each item holds a ucTargetOriginUI that points back to
                // this pane through TaskPane.
                foreach (KeyValuePair<string, TargetOrigin> t in Global.TargetOrigins)
                {
                    ucTargetOriginUI ucTargetOriginUI = new ucTargetOriginUI
                    {
                        Origin = t.Value,
                        OriginName = t.Key,
                        TaskPane = this,
                        Width = Width,
                        BorderStyle = BorderStyle.Fixed3D,
                        Dock = DockStyle.Fill
                    };
                    AccordionControlElement accordion = new AccordionControlElement
                    {
                        Text = t.Key,
                        Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                    };
                    AccordionContentContainer accordionContentContainer = new AccordionContentContainer();

                    acTO.Controls.Add(accordionContentContainer);
                    accordion.ContentContainer = accordionContentContainer;
                    accordionContentContainer.Controls.Add(ucTargetOriginUI);
                    accordionContentContainer.Appearance.BackColor = SystemColors.Control;
                    accordionContentContainer.Appearance.Options.UseBackColor = true;
                    accordionContentContainer.Height = 580;
                    acTO.Elements.Add(accordion);
                }
                acTO.EndUpdate();
            }
        }

        /// <summary>
        /// Delete an origin
        /// </summary>
        /// <param name="ucT"></param>
        public void DeleteTargetOrigin(ucTargetOriginUI ucT)
        {
            // Only the in-memory dictionary changes here; the change is stored only when Save is
            // clicked.
            Global.TargetOrigins.Remove(ucT.OriginName);
            RefreshPane("PRICING");
        }
        /// <summary>
        /// Flag used to know if the modification have been saved
        /// </summary>
        public Boolean isModified { get; set; }
        /// <summary>
        /// Set the module Flag
        /// </summary>
        /// <param name="b"></param>
        public void SetModified(Boolean b)
        {
            isModified = b;
        }
        /// <summary>
        /// ADD button was cliked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnADD_Click(object sender, EventArgs e)
        {
            TargetOrigin o = new TargetOrigin();

            // The key is built from the count plus one. With two origins it is "Zone #3", and it
            // becomes "Zone #3_1" if that name is already taken.
            String k = "Zone #" + (Global.TargetOrigins.Count + 1).ToString();
            if (Global.TargetOrigins.ContainsKey(k))
            {
                k += "_1";
            }

            // Copies the number format from the first origin whose format is not blank. When there
            // is none, FirstOrDefault yields a default pair with a null Value, so the format stays
            // null.
            o.ColPosValueNumberFormat = Global.TargetOrigins.FirstOrDefault(x => !String.IsNullOrWhiteSpace(x.Value.ColPosValueNumberFormat)).Value?.ColPosValueNumberFormat;

            Global.TargetOrigins.Add(k, o);
            RefreshPane("PRICING");
        }
        /// <summary>
        /// Save the modification
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnSAVE_Click(object sender, EventArgs e)
        {
            // Serialises the whole origin dictionary into the customer origins parameter;
            // isModified is then cleared.
            string json = JSONTools.ToJSONString(Global.TargetOrigins);
            Global.ParameterSet(Global.QDVXLS_ParamCustomerOrigins, json);

            isModified = false;
        }
        /// <summary>
        /// SizeChanged on TaskPane
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ucTaskPanePricingTool_SizeChanged(object sender, EventArgs e)
        {
            // The new width is recorded only when a width was already saved, so a setting of zero
            // stays zero.
            if (Width != 0 && Global.settings.PricingToolPaneWidth != 0)
            {
                Global.settings.PricingToolPaneWidth = Width;
            }
        }
        /// <summary>
        /// Gets the repart parameter tab
        /// </summary>
        public TabPage TabRepartParameter
        {
            get
            {
                return tabREPARTPARAM;
            }
        }
        /// <summary>
        /// Gets the target origin tab
        /// </summary>
        public TabPage TabTargetOrigin
        {
            get
            {
                return tabTARGETORIGIN;
            }
        }
        /// <summary>
        /// Gets the tab slected
        /// </summary>
        public TabPage TabSelected
        {
            get
            {
                Int32 i = tabControl1.SelectedIndex;
                // SelectedIndex is -1 when no tab is selected, and the property returns null
                // instead of indexing.
                if (i == -1)
                {
                    return null;
                }
                return tabControl1.TabPages[i];
            }
        }
        /// <summary>
        /// Gets the tabControl
        /// </summary>
        public System.Windows.Forms.TabControl TabControl
        {
            get
            {
                return tabControl1;
            }
        }
    }
}
