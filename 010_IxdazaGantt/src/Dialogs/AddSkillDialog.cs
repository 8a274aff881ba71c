/*
 * Dialog that asks for a new skill name and adds it to the skill list of the Gantt control
 * assigned through GanttControl.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixdaza.Gantt.Properties;


namespace Ixdaza.Gantt.Dialogs
{
    public partial class AddSkillDialog : Form
    {
        public bool OKPressed;
        protected Gantt m_GanttControl;

        #region Properties

        public Gantt GanttControl
        {
            get { return m_GanttControl; }
            set { m_GanttControl = value; }
        }

        public string SkillText
        {
            get { return txtSkill.Text.Trim(); }
        }

        #endregion

        #region Constructors

        public AddSkillDialog()
        {
            this.InitializeComponent();

            if(!this.DesignMode)
                this.Font = SystemFonts.IconTitleFont;
        }

        #endregion

        /// <summary>
        /// Shows an error box and leaves the dialog open when the trimmed text is empty or matches
        /// an existing skill; only after the SkillItem is added are OKPressed and DialogResult.OK
        /// set, which closes a modally shown form.
        /// </summary>
        private void cmdOK_Click(object sender, EventArgs e)
        {
            if (txtSkill.Text.Trim() == "")
            {
                Globals.ErrMsgBox(Ixdaza.Gantt.Properties.Resources.Message_PleaseEnterNewSkillName);
                return;
            }

            // GanttControl must be assigned before OK is pressed, because this lookup dereferences
            // it.
            if (m_GanttControl.Skills.FindItemByText(txtSkill.Text.Trim()) != null)
            {
                Globals.ErrMsgBox(Ixdaza.Gantt.Properties.Resources.Message_SkillAlreadyExists);
                return;
            }

            m_GanttControl.Skills.Add(new SkillItem(txtSkill.Text.Trim()));

            this.OKPressed = true;
            this.DialogResult = DialogResult.OK;
        }
    }
}
