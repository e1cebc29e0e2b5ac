/*
 * Tests the Express report model from building to output. SamplePage builds one page with a text,
 * a label, a rectangle and a bookmark, and Save writes its XML to a string. The round trips
 * compare that string with the one saved again after Load, so any property lost while reading
 * shows up as a difference. Published PDFs are read through CoreOutputTests.PdfText. Export
 * produces report XML that Report.Report loads and publishes. The last test feeds hand-written XML
 * to check defaults, units and the rejection of bad values.
 */
using System;
using System.IO;
using System.Text;
using Obmevel.Express;
using Obmevel.Graphics;
using Obmevel.Graphics.Fonts;
using Xunit;
using FileFormat = Obmevel.Report.FileFormat;

namespace Obmevel.Tests
{
    /// <summary>
    /// Express reports: saved and loaded as their own XML, published as PDF, exported as report XML.
    /// </summary>
    public class IoExpressTests
    {
        private static Express.Report SamplePage()
        {
            var report = new Express.Report();
            report.Info.Title = "Express sample";
            // Fixed dates in whole seconds keep the first save and the save after reloading equal.
            report.Info.Created = report.Info.Modified = new DateTime(2020, 1, 2, 3, 4, 5);
            var page = report.AddPage();
            var text = page.AddText();
            text.Id = "intro";
            text.Left = 72;
            text.Top = 72;
            text.Width = 400;
            text.AddContent("Plain words and ");
            text.AddContent("bold words.", new Express.Style(new ArialBold(14), Brushes.Black));
            var label = page.AddLabel();
            label.X = 72;
            label.Y = 300;
            label.Text = "A label";
            label.Font = new Arial(12);
            label.Brush = Brushes.Black;
            var rectangle = page.AddRectangle();
            rectangle.X = 72;
            rectangle.Y = 350;
            rectangle.Width = 100;
            rectangle.Height = 50;
            rectangle.Pen = Pens.Black;
            // The bookmark refers to the text through the Id "intro" set above.
            report.AddBookmark("intro", "Introduction", true);
            return report;
        }

        private static string Save(Express.Report report)
        {
            var writer = new StringWriter();
            report.Save(writer);
            return writer.ToString();
        }

        [Fact]
        public void ExpressReportSavesLoadsAndPublishesPdf()
        {
            string saved = Save(SamplePage());

            var loaded = new Express.Report();
            loaded.Load(new StringReader(saved));
            // Equality with the first save shows that Load restored everything Save writes.
            Assert.Equal(saved, Save(loaded));

            string file = System.IO.Path.GetTempFileName();
            try
            {
                loaded.Publish(file, FileFormat.PDF);
                string text = CoreOutputTests.PdfText(file);
                Assert.Contains("Plain words and bold words.", text);
                Assert.Contains("A label", text);
                // The published PDF also carries the evaluation notice as text that pdftotext
                // extracts.
                Assert.Contains("[evaluation version]", text);
            }
            finally
            {
                File.Delete(file);
            }

            // A linked run in the style of the run before it keeps that style, and a landscape
            // page published alone comes out wider than high.
            var report = new Express.Report();
            var page = report.AddPage();
            var bold = new Express.Style(new ArialBold(14), Brushes.Black);
            var linked = page.AddText();
            linked.AddContent("Bold ", bold);
            // The linked run reuses the bold Style object. The expected XML below shows it written
            // inside a Link element as Style2, the same style as the run before it.
            linked.AddContent("link", bold, new Express.Hyperlink("http://example.com"));
            string link = "<Link Reference=\"http://example.com\"><Block Style=\"Style2\">link</Block></Link>";
            Assert.Contains(link, Save(report));
            var exported = new StringWriter();
            report.Export(exported);
            Assert.Contains(link, exported.ToString());
            // Orientation is changed only after Save and Export, so Landscape affects only this
            // page's publish.
            page.Orientation = Report.Orientation.Landscape;
            var pdf = new MemoryStream();
            page.Publish(pdf, FileFormat.PDF);
            // Landscape swaps Letter's 612 × 792 points, giving a MediaBox 792 wide and 612 high.
            Assert.Contains("/MediaBox [ 0 0 792 612 ]", Encoding.ASCII.GetString(pdf.ToArray()));
        }

        [Fact]
        public void ExpressReportExportsAsReportXmlThatLoads()
        {
            var writer = new StringWriter();
            SamplePage().Export(writer);
            string xml = writer.ToString();

            // 612, 792 is Letter size in points, the size that SamplePage never sets.
            Assert.Contains("<Section Size=\"612, 792\">", xml);
            // The plain run stays as bare text inside Text, and only the bold run is wrapped in a
            // Block that names its style.
            Assert.Contains(">Plain words and <Block Style=\"Style2\">bold words.</Block></Text>", xml);

            // The report writer reads it, fonts embedded as resources included.
            var report = new Report.Report();
            report.Load(new StringReader(xml));
            string file = System.IO.Path.GetTempFileName();
            try
            {
                report.Publish(file, FileFormat.PDF);
                string text = CoreOutputTests.PdfText(file);
                Assert.Contains("Plain words and bold words.", text);
                Assert.Contains("A label", text);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ExpressReaderTakesDefaultsAndRejectsBadValues()
        {
            var report = new Express.Report();
            // The Unknown element is skipped. X given as 25.4mm, one inch, is saved as 72 points,
            // and the missing Y is saved as 0.
            report.Load(new StringReader("<Report><Pages><Page><Unknown /><Label X=\"25.4mm\" Text=\"t\" /></Page></Pages></Report>"));
            string saved = Save(report);
            // An absent Orientation is Portrait, an absent Size Letter; lengths take units.
            Assert.Contains("<Page Size=\"612, 792\">", saved);
            Assert.Contains("<Label X=\"72\" Y=\"0\" Text=\"t\"", saved);

            var bad = new Express.Report();
            // An Orientation value that is not one of the known values throws ArgumentException
            // during Load.
            Assert.Throws<ArgumentException>(() =>
                bad.Load(new StringReader("<Report><Pages><Page Orientation=\"Sideways\" /></Pages></Report>")));
        }
    }
}
