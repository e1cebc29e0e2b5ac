/*
 * Main window that lists one experiment per XML audit file in the configured folder and drives
 * check-out, check-in, approval, archive and restore through the Experiment class. Each grid row
 * keeps its Experiment in Tag. Button handlers fetch the single selected row through
 * GetSelectedRow, call the Experiment operation, then update that row's cells and call
 * EnableButtons. EnableButtons first sets the buttons from the selected experiment's state and
 * then applies the user type's restrictions. Because that second step only ever disables buttons,
 * the role limits take precedence. Approving or undoing an approval first requires the password to
 * be re-entered through CheckPassword, which records success or failure in the security audit
 * trail.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using System.Diagnostics;

using WindowsSecurity;
using CfrSettings;
using CfrPart11.Properties;

namespace CfrPart11
{
	/// <summary>
	/// Summary description for ExperimentForm.
	/// </summary>
	internal class ExperimentForm : Form
	{
		/// <summary>
		/// Folder holding the experiments' XML audit files, taken from FolderSettings.Folder at
		/// construction; PopulateImageList reads it, including when Restore_Click rebuilds the
		/// list.
		/// </summary>
		private readonly DirectoryInfo auditFileFolder;
        /// <summary>
        /// Role of the signed-in user; ReadOnly and Observer lose actions in EnableButtonsForUser,
        /// and Administrator may check in or undo check-out on any checked-out, unapproved
        /// experiment.
        /// </summary>
        private readonly UserType userType;
        /// <summary>
        /// Logon name passed to every Experiment operation; it may carry a domain prefix, which
        /// CheckPassword strips before comparing with the name typed in the logon dialog.
        /// </summary>
        private readonly string userName;
        /// <summary>
        /// Friendly name looked up from userName, shown in the title and passed alongside userName
        /// to Experiment operations.
        /// </summary>
        private readonly string displayName;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private DataGridView experimentView;
		private TableLayoutPanel tableLayoutPanel1;
		private TableLayoutPanel tableLayoutPanel2;
		private OpenFileDialog addImageFileDialog;
		private FolderBrowserDialog folderBrowserDialog;
		private Button CheckIn;
		private Button GetExperiment;
		private Button History;
		private Button CheckOut;
		private Button Approve;
		private Button UndoCheckOut;
		private Button UndoApproval;
		private Label label2;
		private Label label3;
		private Label label4;
		private LinkLabel AddImage;
		private Button DataReport;
		private Label VersionLabel;
		private Button Archive;
		private Button Restore;
		private OpenFileDialog openZipFileDialog;
		/// <summary>
		/// The grid's columns are added in the order Image, Approved, UserColumn, CheckOutFolder,
		/// which matches the cell indices 0 to 3 that AddImageRow fills and the handlers overwrite.
		/// </summary>
		private DataGridViewTextBoxColumn Image;
		private DataGridViewTextBoxColumn Approved;
        private DataGridViewTextBoxColumn UserColumn;
		private DataGridViewTextBoxColumn CheckOutFolder;
		private SaveFileDialog saveZipFileDialog;

		/// <summary>
		/// Display form
		/// </summary>
		/// <param name="userName">Current user name</param>
		/// <param name="userType">Current user type</param>
		internal ExperimentForm( string userName, UserType userType )
		{
			// Controls must exist before the grid is filled and the buttons are set below.
			InitializeComponent();

			// Assigned before PopulateImageList, which reads it.
			auditFileFolder = new DirectoryInfo( FolderSettings.Folder );
            this.userType = userType;
            this.userName = userName;

			PopulateImageList();
			this.displayName = User.GetDomainUserDisplayName( userName );
			// Runs after the grid is filled so the buttons reflect whatever row is selected at
			// that point.
			EnableButtons();
			// The resource format string receives the display name and the user type, in that
			// order.
			this.Text = string.Format( CultureInfo.InvariantCulture, Resources.ExperimentFormTitle, displayName, userType );
			FindVersion();
		}

		/// <summary>
		/// Reads the file version of the executing assembly's file on disk and formats it into
		/// VersionLabel.
		/// </summary>
		private void FindVersion()
		{
			System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			if ( assembly != null && assembly.Location != null )
			{
				var fvi = FileVersionInfo.GetVersionInfo( assembly.Location );

				VersionLabel.Text = string.Format( CultureInfo.InvariantCulture, Resources.VersionLabelFormat, fvi.FileVersion );
			}
		}

		/// <summary>
		/// Rebuilds the grid from the audit folder, reading and checking each XML file as an
		/// Experiment and adding one row per file that passes.
		/// </summary>
		private void PopulateImageList() // ExperimentForm
		{
			// Check the audit folder exists
			if ( ! this.auditFileFolder.Exists )
			{
				// A missing folder returns before the grid is cleared, so existing rows stay as
				// they were.
				return;
			}

			FileInfo[] auditFiles = this.auditFileFolder.GetFiles( "*.xml" );

			// Clear the previous list.
			experimentView.Rows.Clear();

			Experiment experiment;
			foreach ( FileInfo auditFileName in auditFiles )
			{
				// A file that fails to read or fails CheckAuditFile is reported by name and
				// skipped, so one bad file does not stop the rest from loading.
				try
				{
				    experiment = Experiment.ReadAuditFile( auditFileName );
				    experiment.CheckAuditFile();

				    AddImageRow( experiment );
				}
				catch ( InvalidOperationException )
				{
					// Report corruption and continue with other files.
					MessageBox.Show( string.Format( CultureInfo.CurrentCulture, Resources.AuditFileError, auditFileName.Name ),
						Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
				catch ( ExperimentException )
				{
					// Report corruption and continue with other files.
					MessageBox.Show( string.Format( CultureInfo.CurrentCulture, Resources.AuditFileError, auditFileName.Name ),
						Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
			}

			// With three rows the current cell moves to row 0; with zero or one row it is left
			// unchanged.
			if ( experimentView.Rows.Count > 1 )
			{
				experimentView.CurrentCell = experimentView.Rows[0].Cells[0];
			}
		}

		/// <summary>
		/// Builds one grid row whose Tag holds the Experiment, so later handlers can cast the Tag
		/// back; cells are added in column order: image name, approval value, checkout user,
		/// checkout folder.
		/// </summary>
		private void AddImageRow( Experiment experiment )
		{
			DataGridViewRow dataGridViewRow = new DataGridViewRow();
			dataGridViewRow.Tag = experiment;

			var cellTextBox = new DataGridViewTextBoxCell();
			cellTextBox.Value = experiment.imageFileName;
			dataGridViewRow.Cells.Add( cellTextBox );

			cellTextBox = new DataGridViewTextBoxCell();
			cellTextBox.Value = experiment.Approved();
			dataGridViewRow.Cells.Add( cellTextBox );

			cellTextBox = new DataGridViewTextBoxCell();
			if (experiment.checkoutUser != null)
			{
			    cellTextBox.Value = string.Format(CultureInfo.InvariantCulture, "{0} ({1})", experiment.displayUser, experiment.checkoutUser);
			}
			else
			{
			    cellTextBox.Value = null;
			}
			dataGridViewRow.Cells.Add( cellTextBox );

			cellTextBox = new DataGridViewTextBoxCell();
			// The folder cell is filled only while a checkout user is set, keeping columns 2 and 3
			// empty together.
			if (experiment.checkoutUser != null)
			{
			    cellTextBox.Value = experiment.checkoutPath;
			}
			else
			{
			    cellTextBox.Value = null;
			}
			dataGridViewRow.Cells.Add( cellTextBox );

			experimentView.Rows.Add( dataGridViewRow );
		}

		/// <summary>
		/// Makes the last row current; AddImage_LinkClicked calls it right after AddImageRow, so
		/// the last row is the one just added.
		/// </summary>
		private void SelectNewRow() //ExperimentForm
		{
			experimentView.CurrentCell = experimentView.Rows[experimentView.Rows.Count - 1].Cells[0];
		}

		/// <summary>
		/// Only an experiment that is not already checked out goes on to the folder prompt and
		/// check-out.
		/// </summary>
		private void CheckOut_Click( object sender, EventArgs e ) //ExperimentForm
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			// Check whether experiment is currently checked out.
			if ( ! experiment.CheckedOut() )
			{
				AttemptCheckOut( dataGridViewRow, experiment );
			}
		}

		/// <summary>
		/// Releases the check-out and empties the user and folder cells.
		/// </summary>
		private void AttemptUndoCheckOut( DataGridViewRow row, Experiment exp )
		{
			try
			{
				exp.UndoCheckOut( userName, displayName );
			}
			catch ( IOException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
			catch ( UnauthorizedAccessException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}

			// These cells are cleared and the buttons refreshed even when UndoCheckOut threw one
			// of the two caught exceptions.
			row.Cells[2].Value = null;
			row.Cells[3].Value = null;

			EnableButtons();
		}

		/// <summary>
		/// Asks for a target folder, then checks the experiment out to it; cancelling the dialog
		/// changes nothing.
		/// </summary>
		private void AttemptCheckOut( DataGridViewRow row, Experiment exp )
		{
			DialogResult result = folderBrowserDialog.ShowDialog();
			if ( result != DialogResult.OK )
			{
				return;
			}
			try
			{
				// The row is updated only when CheckOut returns true; a false result leaves the
				// row and buttons untouched without a message.
				if ( exp.CheckOut( userName, displayName, folderBrowserDialog.SelectedPath ) )
				{
				    if (exp.checkoutUser != null)
				    {
				        row.Cells[2].Value = string.Format(CultureInfo.InvariantCulture, "{0} ({1})", exp.displayUser, exp.checkoutUser);
				    }
				    else
				    {
				        row.Cells[2].Value = null;
				    }

				    // The folder shown comes from the dialog just used, not from the experiment's
				    // checkoutPath as in AddImageRow.
				    row.Cells[3].Value = folderBrowserDialog.SelectedPath;
				    EnableButtons();
				}
			}
			catch ( IOException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
			catch ( UnauthorizedAccessException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
		}
		/// <summary>
		/// Returns the first selected row. The grid allows a single full-row selection, and
		/// DisableButtons switches off every button whose handler calls this whenever the selection
		/// count is not one.
		/// </summary>
		private DataGridViewRow GetSelectedRow() // ExperimentForm
		{
			var experimentRowEnumerator = experimentView.SelectedRows.GetEnumerator();
			experimentRowEnumerator.MoveNext();

			var dataGridViewRow = (DataGridViewRow) experimentRowEnumerator.Current;
			return dataGridViewRow;
		}

		/// <summary>
		/// Asks for a comment, then checks the experiment in; cancelling the comment dialog skips
		/// the check-in, and on success the user and folder cells are cleared.
		/// </summary>
		private void CheckIn_Click( object sender, EventArgs e )
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			var commentForm = new CommentForm();
			DialogResult result = commentForm.ShowDialog();

			if ( result == DialogResult.OK )
			{
				try
				{
					experiment.CheckIn( userName, displayName, commentForm.Comment );
					dataGridViewRow.Cells[2].Value = null;
					dataGridViewRow.Cells[3].Value = null;
					EnableButtons();
				}
				catch ( IOException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
				catch ( UnauthorizedAccessException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
				catch ( ExperimentException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
			}
		}

		private void GetExperiment_Click( object sender, EventArgs e ) //ExperimentForm
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			DialogResult result = folderBrowserDialog.ShowDialog();
			if ( result != DialogResult.OK )
			{
				return;
			}

			try
			{
				// Copies the experiment into the chosen folder; the row and the buttons are not
				// changed afterwards.
				experiment.GetExperiment( string.Empty, folderBrowserDialog.SelectedPath, true );
			}
			catch ( IOException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
			catch ( UnauthorizedAccessException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
		}

		/// <summary>
		/// Opens the history dialog modally for the selected experiment; nothing in the row changes
		/// afterwards.
		/// </summary>
		private void History_Click( object sender, EventArgs e ) //ExperimentForm
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			var historyForm = new HistoryForm( experiment );
			historyForm.ShowDialog();
		}

		/// <summary>
		/// The password is confirmed before the comment is asked for, so a failed or cancelled
		/// logon ends the action without showing the comment dialog.
		/// </summary>
		private void Approve_Click( object sender, EventArgs e ) // ExperimentForm
		{
			if ( ! CheckPassword() )
			{
				return;
			}

			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment)dataGridViewRow.Tag;

			var commentForm = new CommentForm();
			DialogResult result = commentForm.ShowDialog();

			if ( result == DialogResult.OK )
			{
				AttemptApproval( dataGridViewRow, experiment, commentForm.Comment );
			}
		}

		/// <summary>
		/// On success column 1 shows Resources.ApprovalValue; after a caught error the cell and
		/// buttons keep their previous state.
		/// </summary>
		private void AttemptApproval( DataGridViewRow row, Experiment exp, string comment )
		{
			try
			{
				exp.Approve(userName, displayName, comment);
				row.Cells[1].Value = Resources.ApprovalValue;
				EnableButtons();
			}
			catch ( IOException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
			catch ( UnauthorizedAccessException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
		}

		/// <summary>
		/// Clearing column 1 only updates the display; EnableButtonsForExperiment reads approval
		/// from exp.Approved(), not from the cell.
		/// </summary>
		private void AttemptUndoApproval( DataGridViewRow row, Experiment exp, string comment )
		{
			try
			{
				exp.UndoApproval(userName, displayName, comment);
				row.Cells[1].Value = null;
				EnableButtons();
			}
			catch ( IOException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
			catch ( UnauthorizedAccessException err )
			{
				MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
			}
		}

		/// <summary>
		/// Re-authenticates the current user through the logon dialog and returns true only when
		/// the typed name matches and the Windows logon succeeds. Every other outcome, including a
		/// cancelled dialog, is recorded with PasswordFail.
		/// </summary>
		private bool CheckPassword() // ExperimentForm
		{
            var logonForm = new LogonForm(userName, true);
			DialogResult result = logonForm.ShowDialog();

            if (result == DialogResult.OK )
            {
                if (userName.Substring(userName.IndexOf("\\") + 1) == logonForm.UserName)
                {
                    // A zero handle means the credentials were rejected. That path shows no
                    // message of its own and falls through to PasswordFail.
                    IntPtr userHandle = LogOnApi.ValidateLogOn(logonForm.UserName, logonForm.Password, logonForm.Domain);
                    if (userHandle != IntPtr.Zero)
                    {
                        SecurityAuditTrail.PasswordOk(userName);

                        return true;
                    }
                }
                else
                {
                    MessageBox.Show( Resources.WrongUser, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
                }
            }

			SecurityAuditTrail.PasswordFail(userName);

		    return false;
		}

		private void experimentView_RowEnter( object sender, EventArgs e ) //ExperimentForm
		{
			EnableButtons();
	    }

		/// <summary>
		/// Recomputes every button from the current selection and then from the user type; call it
		/// after any change to a row's experiment or to the grid's rows.
		/// </summary>
		private void EnableButtons() // expform
		{
		    if (experimentView.SelectedRows.Count != 1)
			{
				DisableButtons();
			}
		    else
			{
				EnableButtonsForExperiment();
			}
		    // Must run last: it only disables buttons, and running it first would let the
		    // experiment rules switch role-restricted buttons back on.
		    EnableButtonsForUser();
	    }

        /// <summary>
        /// Used when the selection count is not one, so no row-based action can run without a
        /// selected row.
        /// </summary>
        private void DisableButtons() // expform
        {
            CheckOut.Enabled = false;
            CheckIn.Enabled = false;
            Approve.Enabled = false;
            History.Enabled = false;
            GetExperiment.Enabled = false;
            UndoApproval.Enabled = false;
            UndoCheckOut.Enabled = false;
            DataReport.Enabled = false;
            Archive.Enabled = false;

            // Restore and AddImage need no selected row and stay available, subject to
            // EnableButtonsForUser.
            Restore.Enabled = true;
            AddImage.Enabled = true;
        }

        /// <summary>
        /// ReadOnly users keep check-out, check-in and add-image but lose approval, archive and
        /// restore; Observers lose every changing action. History, GetExperiment and DataReport are
        /// not touched here.
        /// </summary>
        private void EnableButtonsForUser() // expform
        {
            if ( userType == UserType.ReadOnly )
            {
                Approve.Enabled = false;
                UndoApproval.Enabled = false;
                Archive.Enabled = false;
                Restore.Enabled = false;
            }
            if ( userType == UserType.Observer )
            { 
                AddImage.Enabled = false;
                CheckOut.Enabled = false;
                CheckIn.Enabled = false;
                Approve.Enabled = false;
                UndoApproval.Enabled = false;
                UndoCheckOut.Enabled = false;
                Archive.Enabled = false;
                Restore.Enabled = false;
            }
        }

	    /// <summary>
	    /// Sets the buttons from the selected experiment's state. Approved experiments allow only
	    /// undoing the approval and archiving. Those checked out by this user, or with an
	    /// Administrator signed in, allow check-in and undo check-out. Experiments checked out by
	    /// someone else allow no changes, and free ones allow check-out, approval and archiving.
	    /// </summary>
	    private void EnableButtonsForExperiment() // exp form
		{
			DataGridViewRow selectedDataRow = GetSelectedRow();
			var exp = (Experiment) selectedDataRow.Tag;

			History.Enabled = true;
			GetExperiment.Enabled = true;
			// The data report is offered only after at least one check-in has been recorded.
			DataReport.Enabled = exp.GetNumberCheckIns() > 0;

		    // A non-null Approved() marks the experiment as approved; the same value fills column
		    // 1 in AddImageRow.
		    if (exp.Approved() != null)
			{
				CheckOut.Enabled = false;
				UndoCheckOut.Enabled = false;
				CheckIn.Enabled = false;
				Approve.Enabled = false;
				UndoApproval.Enabled = true;
				Archive.Enabled = true;
			}
		    else
			{
				// CanUserCheckIn decides whether the current user owns the check-out;
				// Administrator bypasses that test.
				if ( exp.CheckedOut() && (exp.CanUserCheckIn( userName ) || (userType == UserType.Administrator)) )
				{
					CheckOut.Enabled = false;
					UndoCheckOut.Enabled = true;
					CheckIn.Enabled = true;
					Approve.Enabled = false;
					UndoApproval.Enabled = false;
					Archive.Enabled = false;
				}
				else
				{
					// Checked out, but not by this user and the user is not an Administrator:
					// every state-changing button stays off.
					if ( exp.CheckedOut() )
					{
						CheckOut.Enabled = false;
						UndoCheckOut.Enabled = false;
						CheckIn.Enabled = false;
						Approve.Enabled = false;
						UndoApproval.Enabled = false;
						Archive.Enabled = false;
					}
					else
					{
						CheckOut.Enabled = true;
						UndoCheckOut.Enabled = false;
						CheckIn.Enabled = false;
						Approve.Enabled = true;
						UndoApproval.Enabled = false;
						Archive.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Unlike undoing an approval, this asks for neither a password nor a comment.
		/// </summary>
		private void UndoCheckOut_Click( object sender, EventArgs e )
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			AttemptUndoCheckOut( dataGridViewRow, experiment );
		}

		/// <summary>
		/// Same sequence as Approve_Click: password first, then comment, then the Experiment call.
		/// </summary>
		private void UndoApproval_Click( object sender, EventArgs e ) // exp form
		{
			if ( ! CheckPassword() )
			{
				return;
			}

			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			var commentForm = new CommentForm();
			DialogResult result = commentForm.ShowDialog();

			if ( result == DialogResult.OK )
			{
				AttemptUndoApproval( dataGridViewRow, experiment, commentForm.Comment );
			}
		}

		/// <summary>
		/// Registers each chosen file as a new experiment and appends and selects its row. A file
		/// that raises IOException is reported and the loop continues with the next file.
		/// </summary>
		private void AddImage_LinkClicked( object sender, LinkLabelLinkClickedEventArgs e )
		{
			DialogResult result = addImageFileDialog.ShowDialog();
			if ( result == DialogResult.OK )
			{
				foreach ( string fileName in addImageFileDialog.FileNames )
				{
					try
					{
						var experiment = new Experiment();
						experiment.AddImage( userName, displayName, fileName );
						AddImageRow( experiment );
						SelectNewRow();
						EnableButtons();
					}
					catch ( IOException err )
					{
						MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
					}
				}
			}
		}

		private void DataReport_Click( object sender, EventArgs e )
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

            // The wait cursor stays while the report is produced or opened, and is restored after
            // either caught exception.
            Cursor.Current = Cursors.WaitCursor;

			try
			{
				experiment.ShowLatestDataReport();
			} 
			catch (ExperimentException err)
			{
				MessageBox.Show(err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			} 
			catch (System.ComponentModel.Win32Exception )
			{
				// A Win32Exception from opening the report file is reported with a fixed message
				// instead of the exception text.
				MessageBox.Show(Resources.PDFCannotOpen, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}

			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Archives the selected experiment to a zip file named by the user, then drops its row
		/// when ArchiveExperiment returns true.
		/// </summary>
		private void Archive_Click( object sender, EventArgs e ) // exp form
		{
			DataGridViewRow dataGridViewRow = GetSelectedRow();
			Experiment experiment = (Experiment) dataGridViewRow.Tag;

			// Default archive file name is the same as the image file name
			saveZipFileDialog.FileName = Path.GetFileNameWithoutExtension( experiment.imageFileName );
			DialogResult result = saveZipFileDialog.ShowDialog();

			if ( result == DialogResult.OK )
			{
				try
				{
                    if (experiment.ArchiveExperiment(saveZipFileDialog.FileName))
					{
						// Removing the row leaves nothing selected, so the first row is made
						// current again when more than one row remains.
						experimentView.Rows.Remove( dataGridViewRow );
						if ( experimentView.Rows.Count > 1 )
						{
							experimentView.CurrentCell = experimentView.Rows[0].Cells[0];
						}
					}

					// Runs whether or not the archive succeeded, so the buttons match the new
					// selection.
					EnableButtons();
				}
				catch ( IOException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
				catch ( UnauthorizedAccessException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
			}
		}

		/// <summary>
		/// Restores an experiment from a chosen zip file, then reloads the whole grid from the
		/// audit folder rather than adding a single row.
		/// </summary>
		private void Restore_Click( object sender, EventArgs e )
		{
			DialogResult result = openZipFileDialog.ShowDialog();

			if ( result == DialogResult.OK )
			{
				try
				{
					var experiment = new Experiment();
					experiment.RestoreExperiment( openZipFileDialog.FileName );

					// Rebuilding the grid also picks up the restored audit file and clears any
					// rows that no longer have a file.
					PopulateImageList();
					EnableButtons();
				}
				catch ( IOException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
				catch ( UnauthorizedAccessException err )
				{
					MessageBox.Show( err.Message, Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1 );
				}
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) //ExperimentForm
		{
			// Only managed designer components are disposed here, and only when called with
			// disposing true; base.Dispose always runs.
			if ( disposing )
			{
				if ( components != null ) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager( typeof( ExperimentForm ) );
			this.experimentView = new System.Windows.Forms.DataGridView();
			this.Image = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Approved = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.UserColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.CheckOutFolder = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
			this.CheckOut = new System.Windows.Forms.Button();
			this.CheckIn = new System.Windows.Forms.Button();
			this.Approve = new System.Windows.Forms.Button();
			this.UndoCheckOut = new System.Windows.Forms.Button();
			this.UndoApproval = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.History = new System.Windows.Forms.Button();
			this.DataReport = new System.Windows.Forms.Button();
			this.GetExperiment = new System.Windows.Forms.Button();
			this.label4 = new System.Windows.Forms.Label();
			this.Archive = new System.Windows.Forms.Button();
			this.Restore = new System.Windows.Forms.Button();
			this.AddImage = new System.Windows.Forms.LinkLabel();
			this.VersionLabel = new System.Windows.Forms.Label();
			this.addImageFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
			this.openZipFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.saveZipFileDialog = new System.Windows.Forms.SaveFileDialog();
			((System.ComponentModel.ISupportInitialize)(this.experimentView)).BeginInit();
			this.tableLayoutPanel1.SuspendLayout();
			this.tableLayoutPanel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// experimentView
			// 
			this.experimentView.AllowUserToAddRows = false;
			this.experimentView.AllowUserToDeleteRows = false;
			this.experimentView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.experimentView.Columns.AddRange( new System.Windows.Forms.DataGridViewColumn[] {
            this.Image,
            this.Approved,
            this.UserColumn,
            this.CheckOutFolder} );
			resources.ApplyResources( this.experimentView, "experimentView" );
			this.experimentView.MultiSelect = false;
			this.experimentView.Name = "experimentView";
			this.experimentView.ReadOnly = true;
			this.experimentView.RowHeadersVisible = false;
			this.experimentView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			// RowEnter comes before the row is selected, so the buttons follow the selection instead.
			this.experimentView.SelectionChanged += new System.EventHandler( this.experimentView_RowEnter );
			// 
			// Image
			// 
			this.Image.Frozen = true;
			resources.ApplyResources( this.Image, "Image" );
			this.Image.Name = "Image";
			this.Image.ReadOnly = true;
			// 
			// Approved
			// 
			resources.ApplyResources( this.Approved, "Approved" );
			this.Approved.Name = "Approved";
			this.Approved.ReadOnly = true;
			// 
			// UserColumn
			// 
			resources.ApplyResources( this.UserColumn, "UserColumn" );
			this.UserColumn.Name = "UserColumn";
			this.UserColumn.ReadOnly = true;
			// 
			// CheckOutFolder
			// 
			this.CheckOutFolder.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			resources.ApplyResources( this.CheckOutFolder, "CheckOutFolder" );
			this.CheckOutFolder.Name = "CheckOutFolder";
			this.CheckOutFolder.ReadOnly = true;
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources( this.tableLayoutPanel1, "tableLayoutPanel1" );
			this.tableLayoutPanel1.Controls.Add( this.tableLayoutPanel2, 1, 1 );
			this.tableLayoutPanel1.Controls.Add( this.experimentView, 0, 1 );
			this.tableLayoutPanel1.Controls.Add( this.AddImage, 0, 0 );
			this.tableLayoutPanel1.Controls.Add( this.VersionLabel, 1, 0 );
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// tableLayoutPanel2
			// 
			resources.ApplyResources( this.tableLayoutPanel2, "tableLayoutPanel2" );
			this.tableLayoutPanel2.Controls.Add( this.CheckOut, 0, 1 );
			this.tableLayoutPanel2.Controls.Add( this.CheckIn, 0, 2 );
			this.tableLayoutPanel2.Controls.Add( this.Approve, 0, 5 );
			this.tableLayoutPanel2.Controls.Add( this.UndoCheckOut, 0, 3 );
			this.tableLayoutPanel2.Controls.Add( this.UndoApproval, 0, 6 );
			this.tableLayoutPanel2.Controls.Add( this.label2, 0, 0 );
			this.tableLayoutPanel2.Controls.Add( this.label3, 0, 4 );
			this.tableLayoutPanel2.Controls.Add( this.History, 0, 12 );
			this.tableLayoutPanel2.Controls.Add( this.DataReport, 0, 11 );
			this.tableLayoutPanel2.Controls.Add( this.GetExperiment, 0, 10 );
			this.tableLayoutPanel2.Controls.Add( this.label4, 0, 9 );
			this.tableLayoutPanel2.Controls.Add( this.Archive, 0, 7 );
			this.tableLayoutPanel2.Controls.Add( this.Restore, 0, 8 );
			this.tableLayoutPanel2.Name = "tableLayoutPanel2";
			// 
			// CheckOut
			// 
			resources.ApplyResources( this.CheckOut, "CheckOut" );
			this.CheckOut.Name = "CheckOut";
			this.CheckOut.UseVisualStyleBackColor = true;
			this.CheckOut.Click += new System.EventHandler( this.CheckOut_Click );
			// 
			// CheckIn
			// 
			resources.ApplyResources( this.CheckIn, "CheckIn" );
			this.CheckIn.Name = "CheckIn";
			this.CheckIn.UseVisualStyleBackColor = true;
			this.CheckIn.Click += new System.EventHandler( this.CheckIn_Click );
			// 
			// Approve
			// 
			resources.ApplyResources( this.Approve, "Approve" );
			this.Approve.Name = "Approve";
			this.Approve.UseVisualStyleBackColor = true;
			this.Approve.Click += new System.EventHandler( this.Approve_Click );
			// 
			// UndoCheckOut
			// 
			resources.ApplyResources( this.UndoCheckOut, "UndoCheckOut" );
			this.UndoCheckOut.Name = "UndoCheckOut";
			this.UndoCheckOut.UseVisualStyleBackColor = true;
			this.UndoCheckOut.Click += new System.EventHandler( this.UndoCheckOut_Click );
			// 
			// UndoApproval
			// 
			resources.ApplyResources( this.UndoApproval, "UndoApproval" );
			this.UndoApproval.Name = "UndoApproval";
			this.UndoApproval.UseVisualStyleBackColor = true;
			this.UndoApproval.Click += new System.EventHandler( this.UndoApproval_Click );
			// 
			// label2
			// 
			resources.ApplyResources( this.label2, "label2" );
			this.label2.Name = "label2";
			// 
			// label3
			// 
			resources.ApplyResources( this.label3, "label3" );
			this.label3.Name = "label3";
			// 
			// History
			// 
			resources.ApplyResources( this.History, "History" );
			this.History.Name = "History";
			this.History.UseVisualStyleBackColor = true;
			this.History.Click += new System.EventHandler( this.History_Click );
			// 
			// DataReport
			// 
			resources.ApplyResources( this.DataReport, "DataReport" );
			this.DataReport.Name = "DataReport";
			this.DataReport.UseVisualStyleBackColor = true;
			this.DataReport.Click += new System.EventHandler( this.DataReport_Click );
			// 
			// GetExperiment
			// 
			resources.ApplyResources( this.GetExperiment, "GetExperiment" );
			this.GetExperiment.Name = "GetExperiment";
			this.GetExperiment.UseVisualStyleBackColor = true;
			this.GetExperiment.Click += new System.EventHandler( this.GetExperiment_Click );
			// 
			// label4
			// 
			resources.ApplyResources( this.label4, "label4" );
			this.label4.Name = "label4";
			// 
			// Archive
			// 
			resources.ApplyResources( this.Archive, "Archive" );
			this.Archive.Name = "Archive";
			this.Archive.UseVisualStyleBackColor = true;
			this.Archive.Click += new System.EventHandler( this.Archive_Click );
			// 
			// Restore
			// 
			resources.ApplyResources( this.Restore, "Restore" );
			this.Restore.Name = "Restore";
			this.Restore.UseVisualStyleBackColor = true;
			this.Restore.Click += new System.EventHandler( this.Restore_Click );
			// 
			// AddImage
			// 
			resources.ApplyResources( this.AddImage, "AddImage" );
			this.AddImage.Name = "AddImage";
			this.AddImage.TabStop = true;
			this.AddImage.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler( this.AddImage_LinkClicked );
			// 
			// VersionLabel
			// 
			resources.ApplyResources( this.VersionLabel, "VersionLabel" );
			this.VersionLabel.Name = "VersionLabel";
			// 
			// addImageFileDialog
			// 
			this.addImageFileDialog.AddExtension = false;
			resources.ApplyResources( this.addImageFileDialog, "addImageFileDialog" );
			this.addImageFileDialog.Multiselect = true;
			// 
			// folderBrowserDialog
			// 
			resources.ApplyResources( this.folderBrowserDialog, "folderBrowserDialog" );
			// 
			// openZipFileDialog
			// 
			this.openZipFileDialog.DefaultExt = "zip";
			resources.ApplyResources( this.openZipFileDialog, "openZipFileDialog" );
			// 
			// saveZipFileDialog
			// 
			this.saveZipFileDialog.DefaultExt = "zip";
			resources.ApplyResources( this.saveZipFileDialog, "saveZipFileDialog" );
			// 
			// ExperimentForm
			// 
			resources.ApplyResources( this, "$this" );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add( this.tableLayoutPanel1 );
			this.Name = "ExperimentForm";
			((System.ComponentModel.ISupportInitialize)(this.experimentView)).EndInit();
			this.tableLayoutPanel1.ResumeLayout( false );
			this.tableLayoutPanel1.PerformLayout();
			this.tableLayoutPanel2.ResumeLayout( false );
			this.tableLayoutPanel2.PerformLayout();
			this.ResumeLayout( false );
			this.PerformLayout();

		}
		#endregion
	}
}
