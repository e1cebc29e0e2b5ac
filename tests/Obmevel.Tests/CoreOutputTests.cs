using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using Obmevel.Report;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// Publishing a report as XPS and LEAF, reading LEAF back, and printing.
    /// </summary>
    public class CoreOutputTests
    {
        private static Report.Report TwoPageReport(string first, string second)
        {
            var report = new Report.Report();
            report.Info.Title = "Core output";
            foreach (var content in new[] { first, second })
            {
                // The margins keep the text clear of the evaluation notice at the page corner.
                var section = report.AddSection();
                section.Spacings = new Spacings(36);
                section.AddText().AddContent(content);
            }
            return report;
        }

        internal static string PdfText(string file)
        {
            var info = new ProcessStartInfo("pdftotext", "\"" + file + "\" -") { UseShellExecute = false, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
            {
                string text = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return text;
            }
        }

        [Fact]
        public void XpsIsAZipPackageWithItsPartsAndText()
        {
            var stream = new MemoryStream();
            TwoPageReport("First XPS page", "Second XPS page").Publish(stream, FileFormat.XPS);

            stream.Position = 0;
            using (var zip = new ZipArchive(stream, ZipArchiveMode.Read))
            {
                var names = zip.Entries.Select(e => e.FullName).ToList();
                foreach (var part in new[] { "[Content_Types].xml", "_rels/.rels", "FixedDocumentSequence.fdseq", "Documents/1/FixedDocument.fdoc", "Documents/1/Pages/1.fpage", "Documents/1/Pages/2.fpage", "Documents/1/Pages/_rels/1.fpage.rels" })
                    Assert.Contains(part, names);
                Assert.Contains(names, n => n.StartsWith("Documents/1/Resources/Fonts/") && n.EndsWith(".odttf"));

                string page2;
                using (var reader = new StreamReader(zip.GetEntry("Documents/1/Pages/2.fpage").Open())) page2 = reader.ReadToEnd();
                Assert.StartsWith("<FixedPage", page2);
                Assert.Contains("UnicodeString=\"Second XPS page\"", page2);
                // The font a page uses is a required resource of that page.
                string rels;
                using (var reader = new StreamReader(zip.GetEntry("Documents/1/Pages/_rels/2.fpage.rels").Open())) rels = reader.ReadToEnd();
                Assert.Contains("required-resource", rels);
            }
        }

        [Fact]
        public void LeafIsReadBackPageByPage()
        {
            var stream = new MemoryStream();
            TwoPageReport("First LEAF page", "Second LEAF page").Publish(stream, FileFormat.LEAF);

            stream.Position = 0;
            var document = Readers.LEAF.DocumentReader.Read(stream);
            Assert.Equal("Core output", document.Info.Title);
            Assert.Equal(2, document.Pages.Count);

            // The pages read back draw the same text again, here onto a PDF.
            var pdf = new PDF.Document(new TTF.FontManager());
            foreach (Readers.LEAF.IPage page in document.Pages)
            {
                var target = pdf.AddPage(page.Width, page.Height);
                page.Render(target.Graphics);
                target.Graphics.Flush();
            }
            string file = Path.GetTempFileName();
            pdf.Generate(file);
            string text = PdfText(file);
            File.Delete(file);
            Assert.Contains("First LEAF page", text);
            Assert.Contains("Second LEAF page", text);
        }

        /// <summary>
        /// Needs the CUPS printer "PDF" of printer-driver-cups-pdf, which writes to ~/PDF.
        /// </summary>
        [Fact]
        public void PrintGoesToThePrinterPageByPage()
        {
            string folder = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF");
            var before = Directory.Exists(folder) ? Directory.GetFiles(folder) : new string[0];

            TwoPageReport("First printed page", "Second printed page").Print("PDF");

            // The printer writes the file some time after the job is sent; it is read once it
            // has stopped growing.
            string printed = null;
            long length = -1;
            for (int i = 0; i < 120; i++)
            {
                Thread.Sleep(500);
                if (printed == null && Directory.Exists(folder))
                    printed = Directory.GetFiles(folder).Except(before).FirstOrDefault();
                if (printed == null) continue;
                long now = new FileInfo(printed).Length;
                if (now > 0 && now == length) break;
                length = now;
            }
            Assert.NotNull(printed);
            string text = PdfText(printed);
            Assert.Contains("First printed page", text);
            Assert.Contains("Second printed page", text);
            Assert.Contains("\f", text.TrimEnd('\f'));
            // The report's Letter pages are printed on Letter paper (612 x 792 points).
            var info = new ProcessStartInfo("pdfinfo", "\"" + printed + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
                Assert.Contains("Page size:       612 x 792 pts", process.StandardOutput.ReadToEnd());
        }
    }
}
