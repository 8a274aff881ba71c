/*
 * Lets the user pick a report type as the number 0, 1 or 2 and hands the choice back to the owning
 * scenarios form. The constructor reads the owner's current value to preselect a radio button, and
 * any value other than 1 or 2 selects the first one. OK writes the choice through SetTypeOfReport
 * and marks the form confirmed before closing. Any close without that mark calls
 * CancelTypeOfReport, whether it comes from Cancel, Escape (the form's cancel button) or the close
 * box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace LorsaTro.Ui.Scenarios
{
    /// <summary>
    /// Asks which kind of document the QDV (.pfl) reports give: 0 = as the report defines it, 1 = an estimate report,
    /// 2 = a resource report. OK hands the choice to the scenarios dialog (SetTypeOfReport); Cancel or closing the
    /// window tells it to give up (CancelTypeOfReport).
    /// </summary>
    internal class ReportTypeSelector : Form
    {
        private readonly CreateScenariosDocumentsForm _owner;
        /// <summary>
        /// Set only by OK; the FormClosed handler reads it to tell a confirmed close from any other
        /// close.
        /// </summary>
        private bool _confirmed = false;

        private Label labelQuestion;
        private RadioButton radioAsDefined;
        private RadioButton radioEstimateReport;
        private RadioButton radioResourceReport;
        private Button buttonOK;
        private Button buttonCancel;

        public ReportTypeSelector(CreateScenariosDocumentsForm owner)
        {
            InitializeComponent();
            _owner = owner;
            // Any value the owner holds other than 1 or 2 falls to the default branch and checks
            // the first choice.
            switch (_owner.GetTypeOfReport())
            {
                case 1:
                    radioEstimateReport.Checked = true;
                    break;
                case 2:
                    radioResourceReport.Checked = true;
                    break;
                default:
                    radioAsDefined.Checked = true;
                    break;
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // Stays 0 when neither of the two other buttons is checked.
            int typeOfReport = 0;
            if (radioEstimateReport.Checked)
            {
                typeOfReport = 1;
            }
            else if (radioResourceReport.Checked)
            {
                typeOfReport = 2;
            }
            _owner.SetTypeOfReport(typeOfReport);
            // Must be set before Close, because Close runs the FormClosed handler, which would
            // otherwise also cancel.
            _confirmed = true;
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void ReportTypeSelector_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!_confirmed)
            {
                _owner.CancelTypeOfReport();
            }
        }

        private void InitializeComponent()
        {
            this.labelQuestion = new Label();
            this.radioAsDefined = new RadioButton();
            this.radioEstimateReport = new RadioButton();
            this.radioResourceReport = new RadioButton();
            this.buttonOK = new Button();
            this.buttonCancel = new Button();
            this.SuspendLayout();

            this.labelQuestion.Location = new Point(12, 9);
            this.labelQuestion.Name = "labelQuestion";
            this.labelQuestion.Size = new Size(300, 20);
            this.labelQuestion.Text = "Documents built from the QDV reports (.pfl):";

            this.radioAsDefined.Location = new Point(24, 34);
            this.radioAsDefined.Name = "radioAsDefined";
            this.radioAsDefined.Size = new Size(288, 20);
            this.radioAsDefined.Text = "As defined in the report";

            this.radioEstimateReport.Location = new Point(24, 58);
            this.radioEstimateReport.Name = "radioEstimateReport";
            this.radioEstimateReport.Size = new Size(288, 20);
            this.radioEstimateReport.Text = "Estimate report";

            this.radioResourceReport.Location = new Point(24, 82);
            this.radioResourceReport.Name = "radioResourceReport";
            this.radioResourceReport.Size = new Size(288, 20);
            this.radioResourceReport.Text = "Resource report";

            this.buttonOK.Location = new Point(136, 114);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new Size(85, 25);
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new EventHandler(this.buttonOK_Click);

            this.buttonCancel.Location = new Point(227, 114);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new Size(85, 25);
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new EventHandler(this.buttonCancel_Click);

            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(324, 151);
            this.Controls.Add(this.labelQuestion);
            this.Controls.Add(this.radioAsDefined);
            this.Controls.Add(this.radioEstimateReport);
            this.Controls.Add(this.radioResourceReport);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportTypeSelector";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Type of report";
            this.FormClosed += new FormClosedEventHandler(this.ReportTypeSelector_FormClosed);
            this.ResumeLayout(false);
        }
    }
}
