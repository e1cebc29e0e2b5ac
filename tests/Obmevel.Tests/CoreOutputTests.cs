/*
 * Publishes small reports as XPS and LEAF, sends one to a printer, and checks how paths with
 * several figures are drawn. TwoPageReport builds each input. PdfText runs the external pdftotext
 * tool and returns the text it extracts, and other test classes call it too. The LEAF test reads
 * its output back and redraws each page onto a new PDF, so text found there has passed through the
 * writer, the reader and the renderer. The printing test needs a CUPS printer and polls a folder
 * for the file it writes.
 */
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
        /// <summary>
        /// Each string gets its own section, so the report has two pages as long as each text fits
        /// on one.
        /// </summary>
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

        /// <summary>
        /// Internal so that IoExpressTests and IoImportTests can share it. Standard output is read
        /// to the end before WaitForExit, so a full pipe cannot block the child process.
        /// </summary>
        internal static string PdfText(string file)
        {
            // The "-" argument makes pdftotext write to standard output, which is redirected here;
            // UseShellExecute must be false for redirection to work.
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

            // Publish leaves the stream at its end, and rewinding lets ZipArchive read the package
            // from the start.
            stream.Position = 0;
            using (var zip = new ZipArchive(stream, ZipArchiveMode.Read))
            {
                var names = zip.Entries.Select(e => e.FullName).ToList();
                // Only page 1's rels part is required by name here; page 2's rels part is opened
                // further down, and that call throws if it is missing.
                foreach (var part in new[] { "[Content_Types].xml", "_rels/.rels", "FixedDocumentSequence.fdseq", "Documents/1/FixedDocument.fdoc", "Documents/1/Pages/1.fpage", "Documents/1/Pages/2.fpage", "Documents/1/Pages/_rels/1.fpage.rels" })
                    Assert.Contains(part, names);
                // Any name is accepted for a font part; only its folder and the .odttf extension
                // are checked.
                Assert.Contains(names, n => n.StartsWith("Documents/1/Resources/Fonts/") && n.EndsWith(".odttf"));

                string page2;
                using (var reader = new StreamReader(zip.GetEntry("Documents/1/Pages/2.fpage").Open())) page2 = reader.ReadToEnd();
                Assert.StartsWith("<FixedPage", page2);
                // The text is looked for in the UnicodeString attribute, so the glyph runs must
                // carry their characters, not only glyph indices.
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
            // The reader takes the stream from its current position, hence the rewind above.
            var document = Readers.LEAF.DocumentReader.Read(stream);
            Assert.Equal("Core output", document.Info.Title);
            Assert.Equal(2, document.Pages.Count);

            // The pages read back draw the same text again, here onto a PDF.
            var pdf = new PDF.Document(new TTF.FontManager());
            foreach (Readers.LEAF.IPage page in document.Pages)
            {
                // Each PDF page gets the width and height of the LEAF page drawn onto it.
                var target = pdf.AddPage(page.Width, page.Height);
                page.Render(target.Graphics);
                // Flush is called after each page's Render, before the next page is added and
                // before Generate.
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
            // HOME must be set, because Path.Combine throws when one of its parts is null.
            string folder = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF");
            // The files already in the folder are recorded so that the new print can be told apart
            // from earlier output.
            var before = Directory.Exists(folder) ? Directory.GetFiles(folder) : new string[0];

            TwoPageReport("First printed page", "Second printed page").Print("PDF");

            // The printer writes the file some time after the job is sent; it is read once it
            // has stopped growing.
            string printed = null;
            long length = -1;
            // At most 120 checks, half a second apart, so the wait ends after about 60 seconds.
            for (int i = 0; i < 120; i++)
            {
                Thread.Sleep(500);
                if (printed == null && Directory.Exists(folder))
                    printed = Directory.GetFiles(folder).Except(before).FirstOrDefault();
                if (printed == null) continue;
                long now = new FileInfo(printed).Length;
                // The file counts as finished when two readings in a row give the same non-zero
                // length, so a newly created empty file does not count.
                if (now > 0 && now == length) break;
                length = now;
            }
            Assert.NotNull(printed);
            string text = PdfText(printed);
            Assert.Contains("First printed page", text);
            Assert.Contains("Second printed page", text);
            // pdftotext ends each page with a form feed; one still found after the trailing ones
            // are trimmed shows a page break between the two texts.
            Assert.Contains("\f", text.TrimEnd('\f'));
            // The report's Letter pages are printed on Letter paper (612 x 792 points).
            var info = new ProcessStartInfo("pdfinfo", "\"" + printed + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
                Assert.Contains("Page size:       612 x 792 pts", process.StandardOutput.ReadToEnd());
        }

        [Fact]
        public void PathWithTwoOpenFiguresDrawsNoLineBetweenThem()
        {
            // Two MoveTo/LineTo pairs make two open figures, one at y 10 and one at y 50.
            var path = new Obmevel.Graphics.Path();
            path.MoveTo(10, 10);
            path.LineTo(50, 10);
            path.MoveTo(10, 50);
            path.LineTo(50, 50);

            // Replayed onto the printer's graphics (in points, 96 pixels to 72 points).
            using (var bitmap = new System.Drawing.Bitmap(80, 80))
            {
                using (var native = System.Drawing.Graphics.FromImage(bitmap))
                {
                    native.Clear(System.Drawing.Color.White);
                    // 96 pixels to 72 points scales coordinates by 4/3, so the line at y 10 lands
                    // near pixel row 13 and the end at x 50 near column 67.
                    var graphics = new Report.Printing.Graphics(native, new Obmevel.TTF.FontManager());
                    graphics.Pen = new Obmevel.Graphics.Pen(Obmevel.Graphics.Colors.Black, 1);
                    graphics.StartShape(Obmevel.Graphics.PaintMode.Stroke);
                    path.Playback(graphics);
                    graphics.EndShape();
                }
                Assert.True(bitmap.GetPixel(20, 13).R < 128);
                // Pixel (67, 40) is at x 50, y 30 in points, between the right ends of the two
                // figures; it must stay white, so nothing joins them there.
                Assert.Equal(255, bitmap.GetPixel(67, 40).R);
            }

            // Built as a System.Drawing path.
            using (var bitmap = new System.Drawing.Bitmap(80, 80))
            {
                using (var native = System.Drawing.Graphics.FromImage(bitmap))
                {
                    native.Clear(System.Drawing.Color.White);
                    // The GDI+ path is drawn without scaling, so y 10 is pixel row 10 and the gap
                    // is checked at row 30.
                    native.DrawPath(System.Drawing.Pens.Black, (System.Drawing.Drawing2D.GraphicsPath)path.ToNative(Obmevel.Graphics.Native.Platform.GDIPlus));
                }
                Assert.True(bitmap.GetPixel(30, 10).R < 128);
                Assert.Equal(255, bitmap.GetPixel(30, 30).R);
            }
        }

        [Fact]
        public void SystemDrawingPathKeepsItsFiguresInTheModel()
        {
            using (var native = new System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding))
            {
                native.AddLines(new[] { new System.Drawing.PointF(0, 0), new System.Drawing.PointF(10, 0), new System.Drawing.PointF(10, 10) });
                native.CloseFigure();
                // The Bezier comes after CloseFigure, so it begins a second figure with its own M.
                native.AddBezier(20, 0, 25, 5, 30, 5, 35, 0);

                // The wrapper's text keeps the Winding fill mode as "F 1", closes the triangle
                // with Z and starts the curve with a new M.
                var path = new Obmevel.Wrappers.GDIPlus.Path(native);

                // The path data as written into XPS.
                Assert.Equal("F 1 M 0, 0 L 10, 0 10, 10 Z M 20, 0 C 25, 5 30, 5 35, 0", path.ToString());
            }
        }
    }
}
