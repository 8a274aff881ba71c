using System;
using System.Drawing;
using System.Windows.Forms;

namespace LorsaTro.Ui.Scenarios
{
    /// <summary>
    /// Progress of the scenarios generator: the scenario being processed, one bar for the scenarios and one for
    /// the steps of the current scenario, and the log. While the run goes on (the window is not modal) the button
    /// asks the generator to stop (mustCancel); once the generator shows the window as a dialog, the button closes it.
    /// </summary>
    internal class CreateDocumentsProgressBarsForm : Form
    {
        /// <summary>Set when the user asked to stop; the generator stops at its next check.</summary>
        public bool mustCancel = false;

        public Label labelScenario;
        public ProgressBar progressBarMajor;
        public ProgressBar progressBarMinor;
        public ListBox listBoxLog;
        public Button buttonCancel;

        public CreateDocumentsProgressBarsForm()
        {
            InitializeComponent();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            if (Modal)
            {
                Close();
                return;
            }
            AskToCancel();
        }

        private void AskToCancel()
        {
            mustCancel = true;
            buttonCancel.Text = LorsaTro.Ui.Properties.Resources.Cancelling;
            buttonCancel.Enabled = false;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // Shown again, as a dialog, after the run: the dialog must take input (mono leaves a window shown
            // before and then shown as a dialog disabled).
            if (Visible && Modal && !Enabled)
            {
                Enabled = true;
            }
        }

        private void CreateDocumentsProgressBarsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // While the run goes on, the window stays (the generator still writes into it): closing it asks to stop.
            if (!Modal && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                AskToCancel();
            }
        }

        private void InitializeComponent()
        {
            this.labelScenario = new Label();
            this.progressBarMajor = new ProgressBar();
            this.progressBarMinor = new ProgressBar();
            this.listBoxLog = new ListBox();
            this.buttonCancel = new Button();
            this.SuspendLayout();

            this.labelScenario.Location = new Point(12, 9);
            this.labelScenario.Name = "labelScenario";
            this.labelScenario.Size = new Size(560, 20);
            this.labelScenario.TextAlign = ContentAlignment.MiddleLeft;

            this.progressBarMajor.Location = new Point(12, 34);
            this.progressBarMajor.Name = "progressBarMajor";
            this.progressBarMajor.Size = new Size(560, 18);

            this.progressBarMinor.Location = new Point(12, 58);
            this.progressBarMinor.Name = "progressBarMinor";
            this.progressBarMinor.Size = new Size(560, 12);

            this.listBoxLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.listBoxLog.HorizontalScrollbar = true;
            this.listBoxLog.IntegralHeight = false;
            this.listBoxLog.Location = new Point(12, 78);
            this.listBoxLog.Name = "listBoxLog";
            this.listBoxLog.Size = new Size(560, 240);

            this.buttonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.buttonCancel.Location = new Point(472, 328);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new Size(100, 25);
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new EventHandler(this.buttonCancel_Click);

            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(584, 362);
            this.Controls.Add(this.labelScenario);
            this.Controls.Add(this.progressBarMajor);
            this.Controls.Add(this.progressBarMinor);
            this.Controls.Add(this.listBoxLog);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CreateDocumentsProgressBarsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Scenarios";
            this.FormClosing += new FormClosingEventHandler(this.CreateDocumentsProgressBarsForm_FormClosing);
            this.ResumeLayout(false);
        }
    }
}
