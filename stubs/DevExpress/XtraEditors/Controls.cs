// Stand-in for DevExpress.XtraEditors (DevExpress WinForms): check box, label, button, user control and the
// message dialog form, as plain WinForms controls.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>A check box; its settings item also raises CheckedChanged (sender: this editor).</summary>
    public class CheckEdit : CheckBox
    {
        private RepositoryItemCheckEdit _properties = new RepositoryItemCheckEdit();

        public RepositoryItemCheckEdit Properties
        {
            get { return _properties; }
            internal set { _properties = value ?? new RepositoryItemCheckEdit(); }
        }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            _properties.RaiseCheckedChanged(this);
        }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
    }

    public class SimpleButton : Button
    {
    }

    public class XtraUserControl : UserControl
    {
    }

    /// <summary>What a dialog form shows: its caption, its content control and one button per result.</summary>
    public class XtraDialogArgs
    {
        public string Caption { get; set; } = "";
        public Control Content { get; set; }
        public DialogResult[] Buttons { get; set; } = { DialogResult.OK };
    }

    /// <summary>A modal form showing a content control above a row of buttons.</summary>
    public class XtraDialogForm : Form
    {
        private const int ButtonRowHeight = 44;

        public XtraDialogForm()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
        }

        /// <summary>Shows the content and the buttons; the button clicked gives the result.</summary>
        public DialogResult ShowMessageBoxDialog(XtraDialogArgs args)
        {
            Text = args.Caption ?? "";
            int contentHeight = 0;
            if (args.Content != null)
            {
                Controls.Add(args.Content);
                contentHeight = args.Content.Height;
            }
            var results = args.Buttons != null && args.Buttons.Length > 0 ? args.Buttons : new[] { DialogResult.OK };
            ClientSize = new Size(Math.Max(ClientSize.Width, 120 * results.Length), contentHeight + ButtonRowHeight);
            int x = ClientSize.Width - 10;
            foreach (var result in Enumerable.Reverse(results))
            {
                var button = new SimpleButton { Text = result.ToString(), DialogResult = result, Size = new Size(90, 26) };
                x -= button.Width;
                button.Location = new Point(x, ClientSize.Height - ButtonRowHeight + 9);
                x -= 8;
                Controls.Add(button);
                if (result == DialogResult.Cancel || result == DialogResult.No) CancelButton = button;
            }
            var first = Controls.OfType<SimpleButton>().LastOrDefault();
            if (first != null) AcceptButton = first;
            return ShowDialog();
        }
    }
}
