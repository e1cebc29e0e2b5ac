/*
 * Comment dialog: a label, a multiline box filling the middle, and OK and Cancel buttons that end
 * a modal showing; Comment returns the typed text.
 */
using System.Windows.Forms;

namespace CfrPart11
{
	/// <summary>
	/// Asks for the comment that goes into an audit entry.
	/// </summary>
	internal class CommentForm : Form
	{
		private Label commentLabel;
		private TextBox commentBox;
		private FlowLayoutPanel buttonPanel;
		private Button okButton;
		private Button cancelButton;

		internal CommentForm()
		{
			InitializeComponent();
		}

		internal string Comment
		{
			get { return commentBox.Text; }
		}

		private void InitializeComponent()
		{
			this.commentLabel = new Label();
			this.commentBox = new TextBox();
			this.buttonPanel = new FlowLayoutPanel();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.buttonPanel.SuspendLayout();
			this.SuspendLayout();
			this.commentLabel.Text = "Comment:";
			this.commentLabel.Dock = DockStyle.Top;
			this.commentBox.Multiline = true;
			this.commentBox.ScrollBars = ScrollBars.Vertical;
			this.commentBox.Dock = DockStyle.Fill;
			this.buttonPanel.FlowDirection = FlowDirection.RightToLeft;
			this.buttonPanel.Dock = DockStyle.Bottom;
			this.buttonPanel.AutoSize = true;
			this.buttonPanel.Controls.Add(this.cancelButton);
			this.buttonPanel.Controls.Add(this.okButton);
			this.okButton.Text = "OK";
			this.okButton.DialogResult = DialogResult.OK;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(400, 200);
			this.Controls.Add(this.commentBox);
			this.Controls.Add(this.commentLabel);
			this.Controls.Add(this.buttonPanel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = Properties.Resources.ProgramName;
			this.buttonPanel.ResumeLayout(false);
			this.buttonPanel.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
