/*
 * A modal dialog that only gathers an account name, password and domain; it checks nothing itself,
 * and the caller reads the three properties after ShowDialog returns.
 */
using System;
using System.Windows.Forms;

namespace CfrPart11
{
	/// <summary>
	/// Asks for a Windows account and its password; with reEnterPasswordOnly the account is fixed and
	/// only the password is asked again.
	/// </summary>
	internal class LogonForm : Form
	{
		private TableLayoutPanel tableLayoutPanel;
		private Label userNameLabel;
		private TextBox userNameBox;
		private Label passwordLabel;
		private TextBox passwordBox;
		private Label domainLabel;
		private TextBox domainBox;
		private Button okButton;
		private Button cancelButton;

		internal LogonForm(string userName, bool reEnterPasswordOnly)
		{
			InitializeComponent();
			// An account given as DOMAIN\name is split into its two boxes.
			int slash = userName.LastIndexOf('\\');
			userNameBox.Text = userName.Substring(slash + 1);
			domainBox.Text = slash > 0 ? userName.Substring(0, slash) : Environment.UserDomainName;
			userNameBox.ReadOnly = reEnterPasswordOnly;
			domainBox.ReadOnly = reEnterPasswordOnly;
			// Focus goes to the password whenever the name is already filled in.
			ActiveControl = reEnterPasswordOnly || userNameBox.Text.Length > 0 ? passwordBox : userNameBox;
		}

		internal string UserName
		{
			get { return userNameBox.Text; }
		}

		internal string Password
		{
			get { return passwordBox.Text; }
		}

		internal string Domain
		{
			get { return domainBox.Text; }
		}

		private void InitializeComponent()
		{
			this.tableLayoutPanel = new TableLayoutPanel();
			this.userNameLabel = new Label();
			this.userNameBox = new TextBox();
			this.passwordLabel = new Label();
			this.passwordBox = new TextBox();
			this.domainLabel = new Label();
			this.domainBox = new TextBox();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.tableLayoutPanel.SuspendLayout();
			this.SuspendLayout();
			this.tableLayoutPanel.ColumnCount = 2;
			this.tableLayoutPanel.RowCount = 4;
			this.tableLayoutPanel.Dock = DockStyle.Fill;
			this.tableLayoutPanel.Controls.Add(this.userNameLabel, 0, 0);
			this.tableLayoutPanel.Controls.Add(this.userNameBox, 1, 0);
			this.tableLayoutPanel.Controls.Add(this.passwordLabel, 0, 1);
			this.tableLayoutPanel.Controls.Add(this.passwordBox, 1, 1);
			this.tableLayoutPanel.Controls.Add(this.domainLabel, 0, 2);
			this.tableLayoutPanel.Controls.Add(this.domainBox, 1, 2);
			this.tableLayoutPanel.Controls.Add(this.okButton, 0, 3);
			this.tableLayoutPanel.Controls.Add(this.cancelButton, 1, 3);
			this.userNameLabel.Text = "User name:";
			this.userNameLabel.AutoSize = true;
			this.userNameBox.Width = 200;
			this.passwordLabel.Text = "Password:";
			this.passwordLabel.AutoSize = true;
			this.passwordBox.Width = 200;
			this.passwordBox.UseSystemPasswordChar = true;
			this.domainLabel.Text = "Domain:";
			this.domainLabel.AutoSize = true;
			this.domainBox.Width = 200;
			this.okButton.Text = "OK";
			this.okButton.DialogResult = DialogResult.OK;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.AcceptButton = this.okButton;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(320, 130);
			this.Controls.Add(this.tableLayoutPanel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = Properties.Resources.ProgramName;
			this.tableLayoutPanel.ResumeLayout(false);
			this.tableLayoutPanel.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
