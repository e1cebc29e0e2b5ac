namespace CfrPart11 {
    using System;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Globalization;
    using System.Drawing;

    /// <summary>
    /// If we annotate our Experiments to allow for full experiment versioning
    /// then we have the capability to allow the user to view any version.  This form
    /// is tasked with that operation and consists of a list of the experiment versions
    /// with the user performing the action and the timestamp and button to display
    /// that particular version.
    /// </summary>
    internal class HistoryForm : System.Windows.Forms.Form {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog;
        private System.Windows.Forms.DataGridView experimentView;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Button GetExperiment;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button PrintPreview;
        private System.Windows.Forms.Button DataReport;
        private System.Windows.Forms.DataGridViewTextBoxColumn Version;
        private System.Windows.Forms.DataGridViewTextBoxColumn Date;
        private System.Windows.Forms.DataGridViewTextBoxColumn User;
        private System.Windows.Forms.DataGridViewTextBoxColumn Action;
        private System.Windows.Forms.DataGridViewTextBoxColumn Comment;
        // our experiment whose history we are showing
        private readonly Experiment experiment;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HistoryForm));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.experimentView = new System.Windows.Forms.DataGridView();
            this.Version = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Date = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.User = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Action = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Comment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.GetExperiment = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.PrintPreview = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.DataReport = new System.Windows.Forms.Button();
            this.folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.experimentView)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.experimentView, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel2, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // experimentView
            // 
            this.experimentView.AllowUserToAddRows = false;
            this.experimentView.AllowUserToDeleteRows = false;
            this.experimentView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.experimentView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Version,
            this.Date,
            this.User,
            this.Action,
            this.Comment});
            resources.ApplyResources(this.experimentView, "experimentView");
            this.experimentView.MultiSelect = false;
            this.experimentView.Name = "experimentView";
            this.experimentView.ReadOnly = true;
            this.experimentView.RowHeadersVisible = false;
            this.experimentView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.experimentView.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.experimentView_RowEnter);
            // 
            // Version
            // 
            this.Version.Frozen = true;
            resources.ApplyResources(this.Version, "Version");
            this.Version.Name = "Version";
            this.Version.ReadOnly = true;
            // 
            // Date
            // 
            resources.ApplyResources(this.Date, "Date");
            this.Date.Name = "Date";
            this.Date.ReadOnly = true;
            // 
            // User
            // 
            resources.ApplyResources(this.User, "User");
            this.User.Name = "User";
            this.User.ReadOnly = true;
            // 
            // Action
            // 
            resources.ApplyResources(this.Action, "Action");
            this.Action.Name = "Action";
            this.Action.ReadOnly = true;
            // 
            // Comment
            // 
            this.Comment.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            resources.ApplyResources(this.Comment, "Comment");
            this.Comment.Name = "Comment";
            this.Comment.ReadOnly = true;
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.GetExperiment, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.label1, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.PrintPreview, 0, 4);
            this.tableLayoutPanel2.Controls.Add(this.label2, 0, 3);
            this.tableLayoutPanel2.Controls.Add(this.DataReport, 0, 2);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // GetExperiment
            // 
            resources.ApplyResources(this.GetExperiment, "GetExperiment");
            this.GetExperiment.Name = "GetExperiment";
            this.GetExperiment.UseVisualStyleBackColor = true;
            this.GetExperiment.Click += new System.EventHandler(this.GetExperiment_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // PrintPreview
            // 
            resources.ApplyResources(this.PrintPreview, "PrintPreview");
            this.PrintPreview.Name = "PrintPreview";
            this.PrintPreview.UseVisualStyleBackColor = true;
            this.PrintPreview.Click += new System.EventHandler(this.PrintPreview_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // DataReport
            // 
            resources.ApplyResources(this.DataReport, "DataReport");
            this.DataReport.Name = "DataReport";
            this.DataReport.UseVisualStyleBackColor = true;
            this.DataReport.Click += new System.EventHandler(this.DataReport_Click);
            // 
            // folderBrowserDialog
            // 
            resources.ApplyResources(this.folderBrowserDialog, "folderBrowserDialog");
            // 
            // HistoryForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "HistoryForm";
            this.tableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.experimentView)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        /// <summary>
        /// Given an annotated Experiment we will display a version for each
        /// ActionType.CheckIn or ActionType.Creation, showing the date and the user who
        /// performed the operation.
        /// </summary>
        /// <param name="experiment"></param>
        internal HistoryForm(Experiment experiment) {

            if (experiment == null) {
                return;
            }
            this.experiment = experiment;
            InitializeComponent();
            PopulateVersionList();
            // The title is composed with the invariant culture from the resource format and the
            // experiment's imageFileName.
            Text = String.Format(CultureInfo.InvariantCulture, Properties.Resources.HistoryFormTitle, experiment.imageFileName);
        }

        /// <summary>
        /// For each checkin or creation, add a row to our list, showing the
        /// version number, the user and timestamp.
        /// </summary>
        private void PopulateVersionList() {
            // clear out any existing rows
            experimentView.Rows.Clear();
            // Starting at -1 makes the first Creation or CheckIn version 0. Any other action takes
            // the number of the latest version before it, and actions that come before any version
            // show -1.
            Int32 versionNumber = -1;
            foreach (AuditAction auditAction in experiment.actions) {
                if (auditAction.action == ActionType.Creation || auditAction.action == ActionType.CheckIn) {
                    versionNumber++;
                }
                AddVersionRow(auditAction, versionNumber);
            }
            // This needs at least one action, because with no rows Rows[0] throws
            // ArgumentOutOfRangeException. Setting CurrentCell also selects the first row, so the
            // button state matches the initial row.
            experimentView.CurrentCell = experimentView.Rows[0].Cells[0];
        }

        /// <summary>
        /// Add a single row for the given AuditAction
        /// </summary>
        /// <param name="auditAction"></param>
        private void AddVersionRow(AuditAction auditAction, Int32 versionNumber) {
            DataGridViewRow row = new DataGridViewRow();

            DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
            // The Version cell holds text that is later read back with Convert.ToInt32 and the
            // invariant culture, so it must stay a plain invariant integer.
            cell.Value = String.Format(CultureInfo.InvariantCulture, "{0}", versionNumber);
            row.Cells.Add(cell);

            cell = new DataGridViewTextBoxCell();
            // Only the layout of the pieces is invariant. ToShortDateString and ToShortTimeString
            // still follow the current culture.
            cell.Value = String.Format(CultureInfo.InvariantCulture,"{0} {1} ({2})",
                    auditAction.date.ToShortDateString(), auditAction.date.ToShortTimeString(), auditAction.zoneName);
            row.Cells.Add(cell);

            cell = new DataGridViewTextBoxCell();
            cell.Value = String.Format(CultureInfo.InvariantCulture,"{0} ({1})", auditAction.displayName, auditAction.user);
            row.Cells.Add(cell);

            cell = new DataGridViewTextBoxCell();
            cell.Value = auditAction.ActionString;
            row.Cells.Add(cell);

            cell = new DataGridViewTextBoxCell();
            cell.Value = auditAction.comment;
            row.Cells.Add(cell);

            experimentView.Rows.Add(row);
        }

        /// <summary>
        /// Retrieve the currently selected row.  Since we allow only one selection we
        /// just return the first one.
        /// </summary>
        /// <returns>Selected DataGridViewRow</returns>
        private DataGridViewRow GetSelectedRow() {
            // This assumes exactly one selected row. MultiSelect is off and FullRowSelect is on,
            // so the first entry is the whole selection.
            System.Collections.IEnumerator enumerator = experimentView.SelectedRows.GetEnumerator();
            enumerator.MoveNext();
            DataGridViewRow row = (DataGridViewRow)(enumerator.Current);
            return row;
        }

        /// <summary>
        /// Retrieve the given version of the experiment and save it to the user selected
        /// directory.
        /// This is accomplished by getting the minor audit for the index of a given
        /// creation action since we implicitly save experiments as a side effect of creation
        /// and we've set up minor audits for every checkin and creation in which we can get the
        /// experiment in any state at any given time.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void GetExperiment_Click(object sender, EventArgs e) {
            DataGridViewRow row = GetSelectedRow();

            // get the directory into which we save the image
            DialogResult result = folderBrowserDialog.ShowDialog();
            // Cancelling the folder dialog leaves without saving anything.
            if (result != DialogResult.OK) {
                return;
            }
            try {
                // The number passed is the version shown in the row, not the row index. Several
                // rows can share one number. Only IOException is caught here, so other exceptions
                // propagate.
                experiment.GetExperimentVersion(Convert.ToInt32(row.Cells[0].Value, CultureInfo.InvariantCulture), folderBrowserDialog.SelectedPath);
            } catch (System.IO.IOException ex) {
                MessageBox.Show(ex.Message, Properties.Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }
        /// <summary>
        /// Print preview our list of versions.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PrintPreview_Click(object sender, EventArgs e) {
            DataGridViewPrinter da = new DataGridViewPrinter();
            // The printed title reuses the form caption, which includes the image file name.
            da.Title = Text;
            // LineLimit lays out only whole lines and NoClip lets text overhang its layout
            // rectangle, so a long title is not cut mid-line.
            da.TitleFormatFlags = System.Drawing.StringFormatFlags.LineLimit | System.Drawing.StringFormatFlags.NoClip;
            da.SubTitle = String.Empty;
            da.SubTitleFormatFlags = System.Drawing.StringFormatFlags.LineLimit | System.Drawing.StringFormatFlags.NoClip;
            da.PageNumbers = true;
            da.PageNumberInHeader = true;
            da.PorportionalColumns = false;
            da.HeaderCellAlignment = System.Drawing.StringAlignment.Near;
            da.PrintPreviewDataGridView(experimentView);
        }

        /// <summary>
        /// For the currently selected row, create a version title based
        /// on that version and open the experiment report for that version.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DataReport_Click(object sender, EventArgs e) {
            DataGridViewRow row = GetSelectedRow();
            try {
                // ExperimentException is shown as an error with its own message.
                experiment.ShowVersionedDataReport(Convert.ToInt32(row.Cells[0].Value, CultureInfo.InvariantCulture));
            } catch (ExperimentException error) {
                MessageBox.Show(error.Message, Properties.Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            } catch (Win32Exception) {
                // A Win32Exception while showing the report is reported as information with the
                // PDFCannotOpen text instead of as an error.
                MessageBox.Show(Properties.Resources.PDFCannotOpen, Properties.Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Our PDF report for version 0 is not valid, so on a row change see if we are at
        /// version 0 and if so make sure our DataReport button is disabled.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void experimentView_RowEnter(object sender, DataGridViewCellEventArgs e) {
            // RowEnter comes before the row is selected, so the entered row is read by its index.
            DataGridViewRow row = experimentView.Rows[e.RowIndex];
            // Version 0 is the first Creation or CheckIn row, and its data report is not offered.
            // Every other value, including -1, enables the button.
            if (Convert.ToInt32(row.Cells[0].Value,CultureInfo.InvariantCulture) == 0) {
                DataReport.Enabled = false;
            } else {
                DataReport.Enabled = true;
            }
        }
    }
}
