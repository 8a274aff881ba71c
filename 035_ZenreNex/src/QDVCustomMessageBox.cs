/*
 * Shows a message box built from DevExpress layout items: an icon at the left, the message to its
 * right and, when extra text is given, a Show detail check box that reveals that text below. Show
 * sets the text and icon, sizes the control, maps the standard button set to dialog results and
 * opens it as the content of a modal XtraDialogForm, returning the button chosen. Toggling the
 * check box adds or removes the extra-text item and grows or shrinks both this control and its
 * hosting form by that item's height.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraLayout;
using DevExpress.XtraLayout.Utils;
using ZenreNex.Properties;

namespace ZenreNex
{
    public class QDVCustomMessageBox : XtraUserControl
    {
        private CheckEdit ceShowDetail;
        private LabelControl lblMsgExtra;
        /// <summary>
        /// Extra text kept by Show so the check box handler can put it back into the label each
        /// time details are shown.
        /// </summary>
        private string extraMsgSvg;
        private LayoutControl lc;
        private LayoutControlGroup lg;
        private LayoutControlItem lciCheckBox;
        private LayoutControlItem lciMsg;
        private LayoutControlItem lciExtraMsg;
        private LayoutControlItem lciIcon;
        private LabelControl lblMsg = new LabelControl();
        private PictureBox iconBox = new PictureBox();

        public QDVCustomMessageBox()
        {
            AutoScaleMode = AutoScaleMode.Dpi;
            try
            {
                ceShowDetail = new CheckEdit
                {
                    Text = ZenreNex.Properties.Resources.ShowDetail
                };

                lblMsgExtra = new LabelControl();

                lc = new LayoutControl();
                // Created here but added to the layout only while details are shown.
                lciExtraMsg = new LayoutControlItem();
            }
            catch
            {
            }

            lc.Dock = DockStyle.Fill;
            lc.AutoSize = true;

            lg = lc.AddGroup();
            lg.Name = "MainText";
            lg.Text = "";
            lg.TextVisible = false;
            lg.GroupBordersVisible = false;

            lciIcon = lg.AddItem();
            this.iconBox.MinimumSize = new Size(32, 32);
            this.iconBox.SizeMode = PictureBoxSizeMode.Zoom;
            lciIcon.MinSize = new Size(32, 32);
            lciIcon.Control = iconBox;
            lciIcon.Text = "";
            lciIcon.TextVisible = false;

            lciMsg = lc.AddItem();
            lciMsg.Control = this.lblMsg;
            lciMsg.Name = this.lblMsg.Name;
            lciMsg.Text = this.lblMsg.Text;
            lciMsg.TextVisible = false;
            // Places the message to the right of the icon.
            lciMsg.Move(lciIcon, InsertType.Right);

            lciCheckBox = lc.AddItem();
            lciCheckBox.Control = this.ceShowDetail;
            lciCheckBox.Name = this.ceShowDetail.Name;
            lciCheckBox.Text = this.ceShowDetail.Text;
            this.ceShowDetail.CheckedChanged += CeShowDetail_CheckedChanged;


            this.lblMsgExtra.AutoSize = true;

            lciExtraMsg.Control = this.lblMsgExtra;
            lciExtraMsg.Name = lblMsgExtra.Name;
            lciExtraMsg.Text = "";
            lciExtraMsg.TextVisible = false;


            Controls.Add(lc);
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.Dock = DockStyle.Top;         
        }

        /// <summary>
        /// Uses ParentForm, which exists once Show has placed this control in the dialog form. The
        /// form grows or shrinks by the extra item's height so the buttons keep their place beneath
        /// the content.
        /// </summary>
        private void CeShowDetail_CheckedChanged(object sender, EventArgs e)
        {
            if (ceShowDetail.Checked)
            {
                lblMsgExtra.Text = extraMsgSvg;
                
                lc.AddItem(lciExtraMsg);
                lciExtraMsg.Height = lblMsgExtra.Height;
                
                // Sums the group, check box and extra item plus a 20-pixel margin; for example 60
                // + 20 + 100 + 20 gives 200.
                Height = lg.Height + ceShowDetail.Height + lciExtraMsg.Size.Height + 20;

                ParentForm.Height += lciExtraMsg.Size.Height;
            }
            else
            {
                Height = lg.Height + ceShowDetail.Height + 20;
                ParentForm.Height -= lciExtraMsg.Size.Height;
                lblMsgExtra.Text = "";

                //It is needed to remove the lciExtraMsg after because some times crashes if the user hides and shows the detail two times
                lc.Remove(lciExtraMsg);
            }
            ParentForm.Refresh();


        }

        private void Dialog_Shown(object sender, EventArgs e)
        {
            // Anchors every button to the bottom-right so it stays in that corner when the form
            // height changes with the detail toggle.
            var buttons = (sender as XtraDialogForm).Controls.OfType<SimpleButton>().ToArray();
            foreach (var button in buttons) { if (button != null) { button.Anchor = AnchorStyles.Right | AnchorStyles.Bottom; } }
        }

        public DialogResult Show(string msg, string caption, MessageBoxButtons btns, MessageBoxIcon icon, string msgExtra = "")
        {
            lblMsg.Text = msg;
            this.extraMsgSvg = msgExtra;
            // MessageBoxIcon aliases share values, so Error and Stop take the Hand case,
            // Information the Asterisk case and Warning the Exclamation case; any other value also
            // gets the exclamation icon.
            switch (icon)
            {
                case MessageBoxIcon.Asterisk:
                    this.iconBox.Image = SystemIcons.Asterisk.ToBitmap();
                    break;
                case MessageBoxIcon.Hand:
                    this.iconBox.Image = SystemIcons.Error.ToBitmap();
                    break;
                case MessageBoxIcon.None:
                    this.iconBox.Image = null;

                    break;
                case MessageBoxIcon.Question:
                    this.iconBox.Image = SystemIcons.Question.ToBitmap();
                    break;
                case MessageBoxIcon.Exclamation:
                default:
                    this.iconBox.Image = SystemIcons.Exclamation.ToBitmap();
                    break;
            }
            iconBox.Invalidate();


            // With extra text the check box stays and the height depends on whether details are
            // already checked; without it the check box item is removed from the layout and a
            // 40-pixel margin is used instead.
            if (!string.IsNullOrEmpty(msgExtra)) 
            {
                lblMsgExtra.Text = msgExtra;
                if (ceShowDetail.Checked)
                {
                    lciExtraMsg.Height = lblMsgExtra.Height;

                    Height = lg.Height + ceShowDetail.Height + lciExtraMsg.Size.Height + 20;
                }
                else
                {
                    Height = lg.Height + ceShowDetail.Height + 20;
                }

            }
            else
            {
                lc.Remove(lciCheckBox);
                Height = lg.Height + 40;

            }

            // Width is the right edge of the wider label plus 80; a message ending at 300 and
            // extra text ending at 420 give a width of 500.
            int width = lblMsg.Location.X + lblMsg.Size.Width;
            int widthDesc = string.IsNullOrEmpty(msgExtra) ? 0 : lblMsgExtra.Location.X + lblMsgExtra.Size.Width;
            Width = Math.Max(width, widthDesc) + 80;

            XtraDialogArgs xtraDialogArgs = new XtraDialogArgs();
            xtraDialogArgs.Caption = caption;
            xtraDialogArgs.Content = this;

            // Any button set not listed falls back to a single OK button.
            switch (btns)
            {
                case MessageBoxButtons.OKCancel:
                    xtraDialogArgs.Buttons = new DialogResult[]
                    {
                        DialogResult.OK,
                        DialogResult.Cancel
                    };
                    break;
                case MessageBoxButtons.YesNo:
                    xtraDialogArgs.Buttons = new DialogResult[] { DialogResult.Yes, DialogResult.No };
                    break;
                case MessageBoxButtons.YesNoCancel:
                    xtraDialogArgs.Buttons = new DialogResult[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
                    break;
                case MessageBoxButtons.RetryCancel:
                    xtraDialogArgs.Buttons = new DialogResult[] { DialogResult.Retry, DialogResult.Cancel };
                    break;
                case MessageBoxButtons.AbortRetryIgnore:
                    xtraDialogArgs.Buttons = new DialogResult[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
                    break;
                case MessageBoxButtons.OK:
                default:
                    xtraDialogArgs.Buttons = new DialogResult[]
                    {
                        DialogResult.OK
                    };
                    break;
            }
            // The form starts at the control's computed width; the call blocks until the dialog
            // closes and returns the chosen result.
            var dialogForm = new XtraDialogForm() { Width = Width };
            dialogForm.Shown += Dialog_Shown;
            return dialogForm.ShowMessageBoxDialog(xtraDialogArgs);

        }
    }
}
