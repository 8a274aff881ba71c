/*
 * Shows a fixed-size modal dialog that edits a SearchSettings object in place. The constructor
 * places the controls at fixed pixel positions, takes every caption from Properties.Resources and
 * fills the controls from the settings. OK validates the input and only then writes all the fields
 * back and closes with DialogResult.OK. Cancel leaves the settings untouched.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixdaza.Gantt.Search
{
    /// <summary>
    /// Asks for the search text and the search options; OK writes them into the settings.
    /// </summary>
    public class SearchDialog : Form
    {
        private readonly SearchSettings m_Settings;
        private readonly TextBox txtSearch = new TextBox();
        private readonly CheckBox chkName = new CheckBox();
        private readonly CheckBox chkDescription = new CheckBox();
        private readonly CheckBox chkProperties = new CheckBox();
        private readonly CheckBox chkMatchCase = new CheckBox();
        private readonly CheckBox chkWholeWord = new CheckBox();
        private readonly Button cmdOK = new Button();
        private readonly Button cmdCancel = new Button();

        public SearchDialog(SearchSettings settings)
        {
            // A null argument gets a fresh default object, so the dialog still works, but the
            // caller cannot see the values entered.
            m_Settings = settings ?? new SearchSettings();
            Text = Properties.Resources.SearchDialogTitle;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(340, 200);
            Font = SystemFonts.IconTitleFont;

            Label lbl = new Label();
            lbl.Text = Properties.Resources.SearchDialogFindWhat;
            lbl.SetBounds(10, 12, 320, 18);
            txtSearch.SetBounds(10, 32, 320, 22);

            chkName.Text = Properties.Resources.SearchInName;
            chkName.SetBounds(10, 62, 160, 20);
            chkDescription.Text = Properties.Resources.SearchInDescription;
            chkDescription.SetBounds(10, 84, 160, 20);
            chkProperties.Text = Properties.Resources.SearchInProperties;
            chkProperties.SetBounds(10, 106, 160, 20);
            chkMatchCase.Text = Properties.Resources.SearchMatchCase;
            chkMatchCase.SetBounds(175, 62, 155, 20);
            chkWholeWord.Text = Properties.Resources.SearchWholeWord;
            chkWholeWord.SetBounds(175, 84, 155, 20);

            cmdOK.Text = Properties.Resources.ButtonOK;
            cmdOK.SetBounds(170, 160, 75, 26);
            cmdOK.Click += cmdOK_Click;
            cmdCancel.Text = Properties.Resources.ButtonCancel;
            // Only Cancel closes through its own DialogResult. OK has none, so cmdOK_Click can
            // keep the dialog open when validation fails.
            cmdCancel.DialogResult = DialogResult.Cancel;
            cmdCancel.SetBounds(255, 160, 75, 26);

            Controls.AddRange(new Control[] { lbl, txtSearch, chkName, chkDescription, chkProperties, chkMatchCase, chkWholeWord, cmdOK, cmdCancel });
            // Enter triggers OK and Escape triggers Cancel.
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;

            // Filled from the settings as they stand, so reopening the dialog shows the previous
            // search.
            txtSearch.Text = m_Settings.SearchString;
            chkName.Checked = m_Settings.SearchInName;
            chkDescription.Checked = m_Settings.SearchInDescription;
            chkProperties.Checked = m_Settings.SearchInProperties;
            chkMatchCase.Checked = m_Settings.MatchCase;
            chkWholeWord.Checked = m_Settings.WholeWord;
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            // An empty search text only moves focus back to the box and keeps the dialog open.
            if (txtSearch.Text.Length == 0)
            {
                txtSearch.Focus();
                return;
            }
            // At least one of the three fields must be checked; match case and whole word are
            // options and do not count.
            if (!chkName.Checked && !chkDescription.Checked && !chkProperties.Checked)
            {
                Helpers.ErrMsgBox(Properties.Resources.SearchNoFieldSelected);
                return;
            }
            // A new search text starts again from the top.
            if (txtSearch.Text != m_Settings.SearchString) m_Settings.ResetLastRowIndex();
            // Assigned after the comparison above, which needs the old text. In the reverse order
            // the comparison would always match and the row index would never reset.
            m_Settings.SearchString = txtSearch.Text;
            m_Settings.SearchInName = chkName.Checked;
            m_Settings.SearchInDescription = chkDescription.Checked;
            m_Settings.SearchInProperties = chkProperties.Checked;
            m_Settings.MatchCase = chkMatchCase.Checked;
            m_Settings.WholeWord = chkWholeWord.Checked;
            // Setting DialogResult closes the modal dialog only after every field has been written
            // back.
            DialogResult = DialogResult.OK;
        }
    }
}
