/*
 * Runs the program's entry point and answers its startup dialogs in turn: an optional disclaimer,
 * whose do-not-show choice is kept in a per-user registry value, and then the logon form. Each
 * test first counts the entries already in the IQTLSecurity event log, so only the entries the run
 * adds are compared. Dispose removes the registry value so that one test's disclaimer choice does
 * not carry over to the next.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using CfrPart11.Properties;
using Microsoft.Win32;
using Xunit;

namespace CfrPart11.Tests
{
    public class ProgramTests : StoreTest
    {
        internal const string Key = "Software\\CydaTra\\ImageQuant TL\\IQTLSecurITy\\v8.10";

        public override void Dispose()
        {
            using (var key = Registry.CurrentUser.CreateSubKey(Key)) key.DeleteValue("DontShowDlg", false);
            base.Dispose();
        }

        private static string[] AuditEntries()
        {
            // A log that has not been created yet counts as empty.
            if (!EventLog.Exists("IQTLSecurity")) return new string[0];
            using (var log = new EventLog("IQTLSecurity"))
                return log.Entries.Cast<EventLogEntry>().Select(e => e.Message).ToArray();
        }

        private static void LogOn(Form form, string user, string password)
        {
            Ui.Get<TextBox>(form, "userNameBox").Text = user;
            Ui.Get<TextBox>(form, "passwordBox").Text = password;
            Ui.Click(form, "okButton");
        }

        private static void RunMain()
        {
            // Invoke blocks until Main returns, so the answer action must close every form Main
            // opens.
            typeof(Program).Assembly.EntryPoint.Invoke(null, null);
        }

        [Fact]
        public void TheDisclaimerThenAWrongPasswordThenTheRightOneOpenTheExperimentsAndEachStepIsAudited()
        {
            // Passes when the variable is unset or names the local event log store.
            Assert.StartsWith("local:", Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") ?? "local:");
            // With the value gone, the disclaimer appears on this run.
            using (var key = Registry.CurrentUser.CreateSubKey(Key)) key.DeleteValue("DontShowDlg", false);
            int before = AuditEntries().Length;
            int logons = 0;
            string title = null;

            var messages = Ui.Answering(form =>
            {
                if (form is LicenseForm)
                {
                    Ui.Get<CheckBox>(form, "dontShowBox").Checked = true;
                    Ui.Click(form, "acceptButton");
                }
                else if (form is LogonForm)
                {
                    // The first logon uses a wrong password and the second the right one; the
                    // failure gives the one message box recorded.
                    LogOn(form, "daemon", logons++ == 0 ? "wrong" : "secret");
                }
                else
                {
                    // Any other form is the experiments window, whose title shows the user's full
                    // name and type; closing it ends Main.
                    title = form.Text;
                    form.Close();
                }
            }, RunMain);

            Assert.Equal(new[] { Resources.LoginFailed }, messages);
            Assert.Equal(2, logons);
            Assert.Equal("Experiments - Dana Admin (Administrator)", title);
            using (var key = Registry.CurrentUser.OpenSubKey(Key))
                Assert.True(Convert.ToBoolean(key.GetValue("DontShowDlg")));
            // Closing the window is audited as a log-off, after the failed and the successful
            // logons.
            Assert.Equal(new[] { "daemon has failed to logon", "daemon has logged on sucessfully", "daemon has logged off" }, AuditEntries().Skip(before));
        }

        [Fact]
        public void ARestrictedUserIsRefusedAndAuditedAndCancelEndsTheLogon()
        {
            // Setting the value skips the disclaimer, so the logon form is the first dialog.
            using (var key = Registry.CurrentUser.CreateSubKey(Key)) key.SetValue("DontShowDlg", true);
            int before = AuditEntries().Length;
            bool opened = false;

            var messages = Ui.Answering(form =>
            {
                if (form is LogonForm) LogOn(form, "bin", "secret");
                else opened = true;
            }, RunMain);

            // The refusal shows one message, opens no other form and writes one audit entry.
            Assert.Equal(new[] { Resources.NoPrivileges }, messages);
            Assert.False(opened);
            Assert.Equal(new[] { "bin has no privileges for action" }, AuditEntries().Skip(before));

            // Cancelling the logon ends Main with no message.
            messages = Ui.Answering(form => Ui.Click(form, "cancelButton"), RunMain);
            Assert.Empty(messages);
        }
    }
}
