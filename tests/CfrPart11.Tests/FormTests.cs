/*
 * Exercises ExperimentForm and HistoryForm through their private fields and handlers, which are
 * reached by reflection with Ui.Get, Ui.Call and Ui.Click, against experiments that StoreTest puts
 * in the per-test store. Ui.Answering runs a handler while a timer answers each dialog it opens,
 * typically filling a comment or password box and pressing OK, and it returns the text of any
 * message boxes. Assertions read back the grid rows, the set of enabled buttons and the audit
 * file, so each test covers both what a form shows and what it stores.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CfrPart11.Properties;
using WindowsSecurity;
using Xunit;

namespace CfrPart11.Tests
{
    public class ExperimentFormTests : StoreTest
    {
        /// <summary>
        /// Showing the form raises its Load event, and the tests read the controls only after that.
        /// </summary>
        private ExperimentForm Open(string user, UserType type)
        {
            var form = new ExperimentForm(user, type);
            form.Show();
            return form;
        }

        /// <summary>
        /// Returns the enabled buttons' names in this fixed order, so every expected array below
        /// must list them in the same order.
        /// </summary>
        private static string[] Enabled(ExperimentForm form)
        {
            return new[] { "CheckOut", "CheckIn", "UndoCheckOut", "Approve", "UndoApproval", "Archive", "Restore", "GetExperiment", "DataReport", "History" }
                .Where(name => Ui.Get<Button>(form, name).Enabled).ToArray();
        }

        [Fact]
        public void TheStoredExperimentsAreListedWithTheirStateAndADamagedAuditFileIsReported()
        {
            // gel1 is checked out by another user and gel2 is approved; broken.xml is cut-off XML
            // that cannot be read as an audit file.
            AddImage("gel1.tif").CheckOut("sys", "Sam Reader", Work);
            AddImage("gel2.tif").Approve("daemon", "Dana Admin", "ok");
            File.WriteAllText(Path.Combine(Store, "broken.xml"), "<Experiment><imageFileName>");

            ExperimentForm form = null;
            // Opening the form lists the store and reports the unreadable file in a message box,
            // which Answering closes and records; the answer action does nothing because no other
            // dialog is expected.
            var messages = Ui.Answering(f => { }, () => form = Open("daemon", UserType.Administrator));
            using (form)
            {
                var rows = Ui.Get<DataGridView>(form, "experimentView").Rows.Cast<DataGridViewRow>()
                    .Select(r => string.Join("|", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value))).OrderBy(r => r).ToArray();
                // The cells are image name, approval, check-out user and check-out folder; empty
                // cells join as empty text, so gel1 shows no approval and gel2 no check-out.
                Assert.Equal(new[] { "gel1.tif||Sam Reader (sys)|" + Work, "gel2.tif|" + Resources.ApprovalValue + "||" }, rows);
                Assert.Equal(new[] { string.Format(Resources.AuditFileError, "broken.xml") }, messages);
            }
        }

        [Fact]
        public void EachUserTypeGetsItsButtons()
        {
            AddImage().CheckOut("sys", "Sam Reader", Work);

            // The same checked-out experiment gives each user type a different set: CheckIn and
            // UndoCheckOut go to the administrator and to the read-only user who holds it, the
            // observer only views, and User may also restore.
            using (var form = Open("daemon", UserType.Administrator))
                Assert.Equal(new[] { "CheckIn", "UndoCheckOut", "Restore", "GetExperiment", "History" }, Enabled(form));
            using (var form = Open("sys", UserType.ReadOnly))
                Assert.Equal(new[] { "CheckIn", "UndoCheckOut", "GetExperiment", "History" }, Enabled(form));
            using (var form = Open("nobody", UserType.Observer))
                Assert.Equal(new[] { "GetExperiment", "History" }, Enabled(form));
            using (var form = Open("bin", UserType.User))
                Assert.Equal(new[] { "Restore", "GetExperiment", "History" }, Enabled(form));
        }

        [Fact]
        public void CheckingInAsksForACommentAndFreesTheExperiment()
        {
            AddImage().CheckOut("daemon", "Dana Admin", Work);
            // The check-in needs an analysis file named after the image in the check-out folder.
            File.WriteAllText(Path.Combine(Work, "gel1.xml"), "<Experiment/>");
            using (var form = Open("daemon", UserType.Administrator))
            {
                // The comment dialog is filled and confirmed while CheckIn_Click is invoked
                // directly with a null sender and null arguments.
                Ui.Answering(f =>
                {
                    Ui.Get<TextBox>(f, "commentBox").Text = "bands picked";
                    Ui.Click(f, "okButton");
                }, () => Ui.Call(form, "CheckIn_Click", null, null));

                var stored = Experiment.ReadAuditFile(new FileInfo(Path.Combine(Store, "gel1.tif.xml")));
                Assert.Equal(1, stored.GetNumberCheckIns());
                Assert.Equal("bands picked", stored.actions.Last().comment);
                var row = Ui.Get<DataGridView>(form, "experimentView").Rows[0];
                // Cell 2 is the check-out user, which is cleared by the check-in.
                Assert.Null(row.Cells[2].Value);
                Assert.Equal(new[] { "CheckOut", "Approve", "Archive", "Restore", "GetExperiment", "DataReport", "History" }, Enabled(form));
            }
        }

        [Fact]
        public void ApprovingNeedsThePasswordAgainAndAComment()
        {
            var experiment = AddImage();
            using (var form = Open("daemon", UserType.Administrator))
            {
                var messages = Ui.Answering(f =>
                {
                    // A wrong password on the logon dialog ends the approval with no message and
                    // no approval written.
                    Ui.Get<TextBox>(f, "passwordBox").Text = "wrong";
                    Ui.Click(f, "okButton");
                }, () => Ui.Call(form, "Approve_Click", null, null));
                Assert.Empty(messages);
                Assert.Null(Experiment.ReadAuditFile(new FileInfo(Path.Combine(Store, "gel1.tif.xml"))).Approved());

                Ui.Answering(f =>
                {
                    // One handler answers both dialogs: the logon form gets the password StoreTest
                    // gave every user, and the comment form gets the comment.
                    if (f is LogonForm) Ui.Get<TextBox>(f, "passwordBox").Text = "secret";
                    else Ui.Get<TextBox>(f, "commentBox").Text = "lanes checked";
                    Ui.Click(f, "okButton");
                }, () => Ui.Call(form, "Approve_Click", null, null));

                var stored = Experiment.ReadAuditFile(new FileInfo(Path.Combine(Store, "gel1.tif.xml")));
                Assert.Equal(Resources.ApprovalValue, stored.Approved());
                Assert.Equal("lanes checked", stored.actions.Last().comment);
                // While approved, Approve and CheckOut give way to UndoApproval.
                Assert.Equal(new[] { "UndoApproval", "Archive", "Restore", "GetExperiment", "History" }, Enabled(form));
            }
        }
    }

    public class HistoryFormTests : StoreTest
    {
        [Fact]
        public void EachCheckInIsANewVersionAndVersionZeroHasNoDataReport()
        {
            var experiment = AddImage();
            experiment.CheckOut("daemon", "Dana Admin", Work);
            experiment.CheckIn("daemon", "Dana Admin", "first analysis");
            experiment.Approve("daemon", "Dana Admin", "fine");

            using (var form = new HistoryForm(experiment))
            {
                form.Show();
                var view = Ui.Get<DataGridView>(form, "experimentView");
                // Each row is read as version, user, action text and comment (cells 0, 2, 3 and
                // 4); the check-out belongs to version 0 and the approval to version 1.
                var rows = view.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value + " " + r.Cells[2].Value + " " + r.Cells[3].Value + " " + r.Cells[4].Value).ToArray();
                Assert.Equal(new[]
                {
                    "0 Dana Admin (daemon) Add Image file ",
                    "0 Dana Admin (daemon) Start Analysing Data ",
                    "1 Dana Admin (daemon) Store Analysed Data first analysis",
                    "1 Dana Admin (daemon) Approve Data fine",
                }, rows);
                Assert.Equal("History of gel1.tif", form.Text);
                // The report button is off at first and comes on once a version-1 row is made
                // current.
                Assert.False(Ui.Get<Button>(form, "DataReport").Enabled);

                view.CurrentCell = view.Rows[2].Cells[0];
                Assert.True(Ui.Get<Button>(form, "DataReport").Enabled);
            }
        }

        [Fact]
        public void ThePrintPreviewShowsTheVersionListUnderTheTitle()
        {
            var experiment = AddImage();
            using (var form = new HistoryForm(experiment))
            {
                form.Show();
                int pages = 0;
                string title = null;
                System.Exception error = null;
                Ui.Answering(preview =>
                {
                    var bar = preview.Controls.OfType<PrintBar>().Single();
                    // The page count may not be set when the preview opens, so the loop pumps
                    // messages and polls it for up to about two seconds (100 × 20 ms).
                    for (int i = 0; i < 100 && pages == 0; i++)
                    {
                        Application.DoEvents();
                        System.Threading.Thread.Sleep(20);
                        pages = Ui.Get<int>(bar, "noOfPages");
                    }
                    title = preview.Text;
                    // An emptied page box and a zoom of 0 are passed over.
                    Ui.Get<ToolStripTextBox>(bar, "tstxtPageNo").Text = string.Empty;
                    // Any exception is recorded instead of thrown, so the preview is still closed
                    // and the handler can return.
                    error = Record.Exception(() => { Ui.Call(bar, "tsbNextPage_Click", null, null); bar.Zoom = 0; });
                    preview.Close();
                }, () => Ui.Call(form, "PrintPreview_Click", null, null));

                Assert.Equal(1, pages);
                Assert.Equal("History of gel1.tif", title);
                Assert.Null(error);
            }
        }
    }
}
