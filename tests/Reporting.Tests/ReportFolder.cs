using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>
    /// A folder of its own for one test: a copy of experiment.xml as run1.xml, the bitmaps and the
    /// parameter file the test writes, and the PDF the report puts beside the experiment file.
    /// </summary>
    internal sealed class ReportFolder : IDisposable
    {
        private static readonly string OutputFolder = Path.GetDirectoryName(typeof(ReportFolder).Assembly.Location);

        public readonly string Folder = Path.Combine(Path.GetTempPath(), "Reporting.Tests." + Guid.NewGuid().ToString("N"));

        public ReportFolder()
        {
            Directory.CreateDirectory(Folder);
            File.Copy(Path.Combine(OutputFolder, "experiment.xml"), Experiment);
        }

        public string Experiment
        {
            get { return Path.Combine(Folder, "run1.xml"); }
        }

        /// <summary>The logo the program ships, given by full path to a report made in this process.</summary>
        public static string Logo
        {
            get { return Path.Combine(OutputFolder, "defaultlogo.bmp"); }
        }

        public string Bitmap(string name)
        {
            var file = Path.Combine(Folder, name);
            using (var bitmap = new Bitmap(40, 20))
            {
                bitmap.Save(file, ImageFormat.Bmp);
            }
            return file;
        }

        /// <summary>Writes the parameter file: the experiment file and the given elements.</summary>
        public string Parameters(string elements)
        {
            var file = Path.Combine(Folder, "params.xml");
            File.WriteAllText(file, "<ReportParameters><ExperimentFileName>" + Experiment + "</ExperimentFileName>" + elements + "</ReportParameters>");
            return file;
        }

        public ReportParameters ParsedParameters(string elements)
        {
            var parameters = new ReportParameters(Parameters(elements));
            parameters.ParseParameters();
            return parameters;
        }

        /// <summary>
        /// Runs Reporting.exe under mono on the parameter file, with a stand-in xdg-open first on
        /// PATH that records the file it is asked to open. Returns that file, or null.
        /// </summary>
        public string RunProgram(string parameterFile)
        {
            var bin = Path.Combine(Folder, "bin");
            var opened = Path.Combine(Folder, "opened.txt");
            Directory.CreateDirectory(bin);
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" > '" + opened + "'\n");
            Run("chmod", "+x " + Path.Combine(bin, "xdg-open"), null);
            Run("mono", "\"" + Path.Combine(OutputFolder, "Reporting.exe") + "\" \"" + parameterFile + "\"", bin);
            // xdg-open is started, not waited for.
            for (var i = 0; i < 100 && !File.Exists(opened); i++) System.Threading.Thread.Sleep(100);
            return File.Exists(opened) ? File.ReadAllText(opened).Trim() : null;
        }

        /// <summary>The text of a PDF, or of one page of it (from 1), by pdftotext, laid out as on the page
        /// or, raw, in the order it was drawn (which keeps rotated words whole).</summary>
        public static string PdfText(string pdf, int page = 0, bool raw = false)
        {
            var pages = page > 0 ? "-f " + page + " -l " + page + " " : "";
            return Run("pdftotext", (raw ? "-raw " : "-layout ") + pages + "\"" + pdf + "\" -", null);
        }

        public static int PdfPages(string pdf)
        {
            foreach (var line in Run("pdfinfo", "\"" + pdf + "\"", null).Split('\n'))
            {
                if (line.StartsWith("Pages:")) return int.Parse(line.Substring(6).Trim());
            }
            return 0;
        }

        private static string Run(string program, string arguments, string pathFirst)
        {
            var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            if (pathFirst != null) info.EnvironmentVariables["PATH"] = pathFirst + ":" + Environment.GetEnvironmentVariable("PATH");
            using (var process = Process.Start(info))
            {
                var error = process.StandardError.ReadToEndAsync();
                var output = process.StandardOutput.ReadToEndAsync();
                // A program that waits on a message box is ended rather than left open.
                if (!process.WaitForExit(180000))
                {
                    process.Kill();
                    Assert.True(false, program + " did not end: " + error.Result);
                }
                Assert.True(process.ExitCode == 0, program + " failed: " + error.Result);
                return output.Result;
            }
        }

        public void Dispose()
        {
            Directory.Delete(Folder, true);
        }
    }
}
