/*
 * A fixed modal dialog whose Accept and Decline buttons close it with OK or Cancel, so the caller
 * reads the choice from the ShowDialog result.
 */
using System;
using System.Windows.Forms;

using Microsoft.Win32;

namespace CfrPart11
{
	/// <summary>
	/// The disclaimer shown at start. OK accepts it; with "Do not show this again" ticked the
	/// per-user DontShowDlg value that Program reads is set.
	/// </summary>
	internal class LicenseForm : Form
	{
		private TextBox disclaimerBox;
		private CheckBox dontShowBox;
		private FlowLayoutPanel buttonPanel;
		private Button acceptButton;
		private Button declineButton;

		internal LicenseForm()
		{
			InitializeComponent();
		}

		private void acceptButton_Click(object sender, EventArgs e)
		{
			if (dontShowBox.Checked)
			{
				// CreateSubKey opens the key when it already exists, so accepting again just
				// rewrites the same value.
				using (RegistryKey key = Registry.CurrentUser.CreateSubKey("Software\\CydaTra\\ImageQuant TL\\IQTLSecurITy\\v8.10"))
				{
					key.SetValue("DontShowDlg", true);
				}
			}
		}

		private void InitializeComponent()
		{
			this.disclaimerBox = new TextBox();
			this.dontShowBox = new CheckBox();
			this.buttonPanel = new FlowLayoutPanel();
			this.acceptButton = new Button();
			this.declineButton = new Button();
			this.buttonPanel.SuspendLayout();
			this.SuspendLayout();
			this.disclaimerBox.Multiline = true;
			this.disclaimerBox.ReadOnly = true;
			this.disclaimerBox.TabStop = false;
			this.disclaimerBox.Dock = DockStyle.Fill;
			this.disclaimerBox.Text = "This program keeps an audit trail of every change to the experiments it stores. "
				+ "Sign in only with your own account: your name, the time and your comment are recorded with each action "
				+ "and count as your electronic signature.";
			this.dontShowBox.Text = "Do not show this again";
			this.dontShowBox.Dock = DockStyle.Bottom;
			this.buttonPanel.FlowDirection = FlowDirection.RightToLeft;
			this.buttonPanel.Dock = DockStyle.Bottom;
			this.buttonPanel.AutoSize = true;
			this.buttonPanel.Controls.Add(this.declineButton);
			this.buttonPanel.Controls.Add(this.acceptButton);
			this.acceptButton.Text = "Accept";
			this.acceptButton.DialogResult = DialogResult.OK;
			this.acceptButton.Click += new EventHandler(this.acceptButton_Click);
			this.declineButton.Text = "Decline";
			this.declineButton.DialogResult = DialogResult.Cancel;
			this.AcceptButton = this.acceptButton;
			this.CancelButton = this.declineButton;
			this.ClientSize = new System.Drawing.Size(420, 220);
			this.Controls.Add(this.disclaimerBox);
			this.Controls.Add(this.dontShowBox);
			this.Controls.Add(this.buttonPanel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = Properties.Resources.ProgramName;
			this.buttonPanel.ResumeLayout(false);
			this.buttonPanel.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
