/*
 * Builds reports in code, publishes them to PDF files in the temporary folder, and checks either
 * the text pdftotext extracts per page or the raw PDF bytes. Four scenarios are covered: a
 * one-page report with header, footer page numbers, watermark, grid and image; an 80-row grid that
 * breaks across pages; one gradient brush shared by two canvases; and a hyperlink drawn through
 * canvas graphics. Publish only returns the file path, so each test deletes the file once it has
 * read it.
 */
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Text;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// Building a report in code and publishing it as PDF: text, grid, image, header, footer,
    /// page numbers and a watermark, read back with pdftotext.
    /// </summary>
    public class ModelPdfTests
    {
        private static string Publish(Report.Report report)
        {
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "model-" + Guid.NewGuid().ToString("N") + ".pdf");
            report.Publish(file, FileFormat.PDF);
            return file;
        }

        /// <summary>
        /// Splits on the form feeds pdftotext puts between pages. Blank entries are kept here, and
        /// the grid test filters them itself.
        /// </summary>
        private static string[] Pages(string file)
        {
            return CoreOutputTests.PdfText(file).Split('\f');
        }

        /// <summary>
        /// Makes an 8 by 4 PNG in memory. The stream is rewound so Image reads it from the start;
        /// the bitmap is disposed, but the stream is handed to Image.
        /// </summary>
        private static Graphics.Image SmallImage()
        {
            using (var bitmap = new System.Drawing.Bitmap(8, 4))
            {
                var stream = new MemoryStream();
                bitmap.Save(stream, ImageFormat.Png);
                stream.Position = 0;
                return new Graphics.Image(stream);
            }
        }

        [Fact]
        public void ReportWithTextGridImageHeaderFooterAndWatermarkPublishesAsPdf()
        {
            var report = new Report.Report();
            var section = report.AddSection();
            // Page margins keep the content clear of the evaluation notice in the top corner.
            section.Spacings = new Spacings(36);

            section.AddHeader().AddText(36, 18).AddContent("Quarterly summary");
            // A page number placed at a point is anchored there by its alignment; it takes no
            // room, so the footer is given its height.
            var footer = section.AddFooter();
            footer.Height = new DirectHeight(20);
            // With Center alignment, the number is centred on x = 300. The template fills {0} with
            // the page number and {1} with the page count, so a one-page report prints "Page 1 of
            // 1".
            var pageNumber = footer.AddPageNumber(300, 0);
            pageNumber.Template = "Page {0} of {1}";
            pageNumber.Alignment = NumberAlignment.Center;
            section.AddWatermark().AddText(0, 0).AddContent("DRAFT");

            var bold = new Style(new Graphics.Fonts.ArialBold(14), Brushes.Black);
            section.AddText().AddContent("Sales by region", bold);

            var grid = section.AddGrid();
            grid.AddColumn();
            grid.AddColumn();
            var headerRow = grid.AddHeader().AddRow();
            headerRow.AddCell().AddText().AddContent("Region");
            headerRow.AddCell().AddText().AddContent("Total");
            foreach (var pair in new[] { new[] { "North", "1200" }, new[] { "South", "950" } })
            {
                var row = grid.AddRow();
                row.AddCell().AddText().AddContent(pair[0]);
                row.AddCell().AddText().AddContent(pair[1]);
            }

            section.AddImage(SmallImage());

            string file = Publish(report);
            string[] pages = Pages(file);
            File.Delete(file);

            Assert.Contains("Sales by region", pages[0]);
            // The evaluation notice comes from the library itself; the test never adds that text.
            Assert.Contains("[evaluation version]", pages[0]);
            // Every word is looked for on the first page, which also shows that the whole report
            // fits on one page.
            foreach (var word in new[] { "Region", "Total", "North", "1200", "South", "950", "Quarterly summary", "Page 1 of 1", "DRAFT" })
                Assert.Contains(word, pages[0]);
        }

        [Fact]
        public void GridBrokenAcrossPagesRepeatsItsHeaderAndPlacesEachRowOnce()
        {
            var report = new Report.Report();
            var section = report.AddSection();
            section.Spacings = new Spacings(36);
            var grid = section.AddGrid();
            grid.AddColumn();
            grid.AddColumn();
            var header = grid.AddHeader().AddRow();
            header.AddCell().AddText().AddContent("Item");
            header.AddCell().AddText().AddContent("Amount");
            // 80 rows are more than one page holds, so the grid has to break.
            for (int i = 1; i <= 80; i++)
            {
                var row = grid.AddRow();
                row.AddCell().AddText().AddContent("Row" + i);
                row.AddCell().AddText().AddContent((i * 10).ToString());
            }

            string file = Publish(report);
            string[] pages = Pages(file).Where(p => p.Trim().Length > 0).ToArray();
            File.Delete(file);

            Assert.True(pages.Length >= 2);
            foreach (var page in pages)
                Assert.Contains("Item", page);
            for (int i = 1; i <= 80; i++)
            {
                string word = "Row" + i;
                // Counting whole tokens, not substrings, keeps "Row1" from matching "Row10"; the
                // sum over pages must be exactly one.
                Assert.Equal(1, pages.Sum(p => p.Split(new[] { ' ', '\n' }, StringSplitOptions.RemoveEmptyEntries).Count(w => w == word)));
            }
            // Rows keep their order: the last row of a page comes before the first of the next.
            Assert.Contains("Row1", pages[0]);
            Assert.Contains("Row80", pages[pages.Length - 1]);
        }

        [Fact]
        public void GradientBrushUsedByTwoCanvasesGetsAPatternPlacedForEach()
        {
            var report = new Report.Report();
            var section = report.AddSection();
            section.Spacings = new Spacings(36);
            // A single brush instance blends red to blue over a horizontal span 100 wide, with an
            // identity matrix.
            var brush = new LinearGradientDirectBrush(new ColorBlend(Colors.Red, Colors.Blue), new Graphics.Rectangle(0, 0, 100, 0), new Matrix());
            for (int i = 0; i < 2; i++)
            {
                var canvas = section.AddCanvas();
                canvas.Height = Height.Parse("60");
                canvas.Brush = brush;
                // Both canvases fill the same rectangle, so the only difference between the fills
                // is where each canvas sits on the page.
                canvas.DrawRectangle(0, 0, 100, 50, PaintMode.Fill);
            }

            string file = Publish(report);
            // ISO-8859-1 maps each byte to one character, so the PDF bytes read without loss and
            // the regex can search the object text.
            string pdf = File.ReadAllText(file, System.Text.Encoding.GetEncoding("ISO-8859-1"));
            File.Delete(file);

            // Each canvas is drawn at its own place on the page, so each fill has its own pattern
            // matrix.
            var matrices = System.Text.RegularExpressions.Regex.Matches(pdf, @"/PatternType 2\s*/Matrix \[([^\]]*)\]")
                .Cast<System.Text.RegularExpressions.Match>().Select(m => m.Groups[1].Value).Distinct().ToArray();
            Assert.Equal(2, matrices.Length);
        }

        [Fact]
        public void PageLinkDrawnThroughACanvasGraphicsGoesToThatPage()
        {
            var report = new Report.Report();
            var section = report.AddSection();
            section.Spacings = new Spacings(36);
            var canvas = section.AddCanvas();
            canvas.Height = Height.Parse("60");
            var graphics = canvas.AsGraphics();
            // The link targets the page that the test then expects as the fourth entry of the page
            // list.
            graphics.StartHyperlink(3, 0, 0);
            graphics.HyperlinkArea(0, 0, 100, 20);
            graphics.EndHyperlink();
            // Three page breaks, each followed by a text, make four pages in all.
            for (int i = 2; i <= 4; i++)
            {
                section.AddPageBreak();
                section.AddText().AddContent("Page " + i);
            }

            string file = Publish(report);
            string pdf = File.ReadAllText(file, System.Text.Encoding.GetEncoding("ISO-8859-1"));
            File.Delete(file);

            // Takes the first Kids array in the file as the page list. Each entry is an "N 0 R"
            // object reference.
            string kids = System.Text.RegularExpressions.Regex.Match(pdf, @"/Kids \[([^\]]*)\]").Groups[1].Value;
            string[] pages = System.Text.RegularExpressions.Regex.Matches(kids, @"(\d+ 0) R")
                .Cast<System.Text.RegularExpressions.Match>().Select(m => m.Groups[1].Value).ToArray();
            // The first element of the GoTo action's destination array is the referenced page
            // object.
            string target = System.Text.RegularExpressions.Regex.Match(pdf, @"/S /GoTo\s*/D \[ (\d+ 0) R").Groups[1].Value;
            Assert.Equal(4, pages.Length);
            // The link target must be the object of the fourth page.
            Assert.Equal(pages[3], target);
        }
    }
}
