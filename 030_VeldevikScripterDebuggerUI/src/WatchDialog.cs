using System;
using System.Drawing;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.UI
{
	/// <summary>
	/// Represents a dialog to watch a variable.
	/// </summary>
	public partial class WatchDialog : System.Windows.Forms.Form
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="WatchDialog"/> class.
		/// </summary>
		public WatchDialog()
		{
			InitializeComponent();
			DisplayScalingHelper.SetFont(this, new Font("Segoe UI", 9));
		}

		/// <summary>
		/// Loads contents from resource.
		/// </summary>
		public void Localize()
		{
			LoadFromResource();
		}

		private void ExpressionTextBox_TextChanged(object sender, EventArgs e)
		{
			UpdateButton();
		}

		/// <summary>
		/// Updates the State of the Buttons
		/// </summary>
		private void UpdateButton()
		{
			// Whitespace alone, for example "  ", keeps OK disabled.
			okButton.Enabled = !string.IsNullOrWhiteSpace(expressionTextBox.Text);
		}

		private void WatchDialog_Load(object sender, EventArgs e)
		{
			LoadFromResource();
			// TextChanged has not fired for the initial text, so the button state is set here.
			UpdateButton();
		}

		private void WatchDialog_Shown(object sender, EventArgs e)
		{
			// Focus is set in Shown, because during Load the form is not yet visible.
			expressionTextBox.Focus();
		}

		private void LoadFromResource()
		{
			this.Text = Veldevik.Common.StringConsts.WatchDlgCaption;
			expressionLabel.Text = StringConsts.ExpressionCaptionWatchDlg;
			okButton.Text = StringConsts.OKCaptionWatchDlg;
			cancelButton.Text = StringConsts.CancelCaptionWatchDlg;
		}
	}
}
