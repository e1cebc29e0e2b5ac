/*
 * Checks the data report of an experiment version by running the real report code and reading the
 * text of the PDF it produces. Report puts a script named xdg-open first on PATH; the script
 * writes its first argument to a file, Report waits for that file, and pdftotext then reads the
 * path it names, so no viewer is opened. CheckIn performs a full check-out, copy and check-in with
 * a fixed sample analysis file, so each call adds one version.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CfrPart11.Tests
{
    /// <summary>
    /// The data report of an experiment version: made from the version's analysis file and handed
    /// to a stand-in xdg-open that records the file it is asked to open.
    /// </summary>
    public class ReportTests : StoreTest
    {
        private string CheckIn(Experiment experiment, string comment)
        {
            experiment.CheckOut("daemon", "Dana Admin", Work);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "analysis.xml"), Path.Combine(Work, "gel1.xml"), true);
            experiment.CheckIn("daemon", "Dana Admin", comment);
            return comment;
        }

        /// <summary>
        /// The report finds its logo beside the program, the entry assembly. Under the test runner
        /// there is none until the program has been started once in this domain (cancelled here).
        /// </summary>
        private static void StartProgramOnce()
        {
            // Once the domain has an entry assembly, later calls return at once.
            if (System.Reflection.Assembly.GetEntryAssembly() != null) return;
            // Suppressing the disclaimer makes the logon form the first dialog, so cancelling it
            // ends the run; the value is removed again afterwards.
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ProgramTests.Key)) key.SetValue("DontShowDlg", true);
            Ui.Answering(form => Ui.Click(form, "cancelButton"), () => AppDomain.CurrentDomain.ExecuteAssembly(typeof(Program).Assembly.Location));
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(ProgramTests.Key)) key.DeleteValue("DontShowDlg", false);
        }

        private string Report(Action show)
        {
            StartProgramOnce();
            string bin = Directory.CreateDirectory(Path.Combine(Work, "bin")).FullName;
            string opened = Path.Combine(Work, "opened.txt");
            File.Delete(opened);
            // The script records the path it is handed, which tells the test where the report file
            // was written.
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" > '" + opened + "'\n");
            Run("chmod", "+x " + Path.Combine(bin, "xdg-open"));
            string path = Environment.GetEnvironmentVariable("PATH");
            // Prepending makes this xdg-open win over any installed one; PATH is put back even if
            // show throws.
            Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
            try { show(); }
            finally { Environment.SetEnvironmentVariable("PATH", path); }
            // The script runs as a separate process that need not have finished when show returns,
            // so the wait polls for up to about ten seconds (100 × 100 ms).
            for (int i = 0; i < 100 && !File.Exists(opened); i++) System.Threading.Thread.Sleep(100);
            // The path is quoted in case it contains spaces, and "-" makes pdftotext write the
            // text to standard output, which Run returns.
            return Run("pdftotext", "\"" + File.ReadAllText(opened).Trim() + "\" -");
        }

        private static string Run(string program, string arguments)
        {
            var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
            {
                // Output is read to the end before waiting for exit, so the child cannot stall on
                // a full output pipe.
                string output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return output;
            }
        }

        [Fact]
        public void TheLatestReportHasTheGelReferenceLaneAndLaneSectionsAndIsNotApproved()
        {
            var experiment = AddImage();
            CheckIn(experiment, "first");

            string text = Report(experiment.ShowLatestDataReport);

            Assert.Contains("Gel Audit Report: gel1.tif", text);
            Assert.Contains("Reference Lane Audit Report: gel1.tif - Marker A", text);
            Assert.Contains("Lane Audit Report: gel1.tif - Lane 1", text);
            Assert.Contains("Lane Audit Report: gel1.tif - Lane 2", text);
            // Lane 2's empty MatchedRefLaneName adds no row; only lane 1 names its reference lane.
            Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(text, "Matched Reference Lane:").Count);
            Assert.Contains("Page 4 of 4", text);
            // The version appears as "n out of total" checked-in versions.
            Assert.Contains("1 out of 1", text);
            Assert.Contains("Not Approved", text);
        }

        [Fact]
        public void AnOlderVersionIsReportedAsNotApprovedAndTheLatestWithItsApprover()
        {
            var experiment = AddImage();
            CheckIn(experiment, "first");
            CheckIn(experiment, "second");
            experiment.Approve("daemon", "Dana Admin", "fine");

            // Version 1 of two is reported after the approval; only the latest version shows as
            // approved, with its approver as name (login).
            string older = Report(() => experiment.ShowVersionedDataReport(1));
            string latest = Report(experiment.ShowLatestDataReport);

            Assert.Contains("1 out of 2", older);
            Assert.Contains("Not Approved", older);
            Assert.Contains("2 out of 2", latest);
            Assert.DoesNotContain("Not Approved", latest);
            Assert.Contains("Dana Admin (daemon)", latest);
        }
    }
}
