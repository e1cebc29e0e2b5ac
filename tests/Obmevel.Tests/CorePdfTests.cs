using System.Diagnostics;
using System.IO;
using Obmevel.Report;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// The PDF writer's encryption branch: passwords set in the report's PDF preferences.
    /// </summary>
    public class CorePdfTests
    {
        private static string Poppler(string tool, string arguments, out int exitCode)
        {
            var info = new ProcessStartInfo(tool, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            using (var process = Process.Start(info))
            {
                string output = process.StandardOutput.ReadToEnd();
                process.StandardError.ReadToEnd();
                process.WaitForExit();
                exitCode = process.ExitCode;
                return output;
            }
        }

        [Fact]
        public void EncryptedPdfOpensOnlyWithAPasswordAndKeepsItsStrings()
        {
            var report = new Report.Report();
            report.Info.Title = "Sealed title \u00e9";
            report.Preferences.PDF.Encryptor.Password.User = "reader";
            report.Preferences.PDF.Encryptor.Password.Owner = "owner";
            var section = report.AddSection();
            section.Spacings = new Spacings(36);
            section.AddText().AddContent("Sealed content");
            string file = Path.GetTempFileName();
            report.Publish(file, FileFormat.PDF);

            int exitCode;
            Poppler("pdftotext", "\"" + file + "\" -", out exitCode);
            Assert.NotEqual(0, exitCode);
            Assert.Contains("Sealed content", Poppler("pdftotext", "-upw reader \"" + file + "\" -", out exitCode));
            Assert.Contains("Sealed content", Poppler("pdftotext", "-opw owner \"" + file + "\" -", out exitCode));
            // Strings such as the title are encrypted with their object's key, so they read back
            // only if that key is right.
            string info = Poppler("pdfinfo", "-upw reader \"" + file + "\"", out exitCode);
            Assert.Contains("Sealed title \u00e9", info);
            Assert.Contains("algorithm:RC4", info);
            // With no owner password the user password stands for it, as the standard says.
            report.Preferences.PDF.Encryptor.Password.Owner = null;
            report.Publish(file, FileFormat.PDF);
            Assert.Contains("Sealed content", Poppler("pdftotext", "-opw reader \"" + file + "\" -", out exitCode));
            File.Delete(file);
        }

        [Fact]
        public void AStringHoldingACarriageReturnReadsBackAsWritten()
        {
            // Inside a literal string a reader turns a CR into LF; encrypted strings hold such
            // bytes by chance, so the writer must keep them.
            var report = new Report.Report();
            report.Info.Title = "Before\rafter";
            report.AddSection().AddText().AddContent("x");
            string file = Path.GetTempFileName();
            report.Publish(file, FileFormat.PDF);
            int exitCode;
            Assert.Contains("Before\rafter", Poppler("pdfinfo", "\"" + file + "\"", out exitCode));
            File.Delete(file);
        }
    }
}
