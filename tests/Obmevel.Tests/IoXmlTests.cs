/*
 * Round-trips a report through its XML form. Sample builds one report with many kinds of element,
 * Save writes it to a string, and Load reads that string into a fresh report. The first test
 * checks that saving the loaded report gives the same XML and that publishing both reports gives
 * the same PDF text. The other two tests load hand-written XML: one checks the defaults taken when
 * attributes are absent and that an unknown element does not stop the load, the other checks which
 * exceptions bad attribute values raise.
 */
using System;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Graphics.Fonts;
using Obmevel.Report;
using Obmevel.Report.Text;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// Report XML: Report.Save through Report/IO/Writer and Report.Load through Report/IO/Reader.
    /// </summary>
    public class IoXmlTests
    {
        /// <summary>
        /// A one-pixel PNG.
        /// </summary>
        private const string RedPixel = "iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAIAAACQd1PeAAAADElEQVR4nGP4z8AAAAMBAQDJ/pLvAAAAAElFTkSuQmCC";

        /// <summary>
        /// Builds a report that uses nearly every element kind the writer and reader handle, so one
        /// round trip covers each of them. Most elements carry distinct words that the test then
        /// looks for in the PDF text.
        /// </summary>
        private static Report.Report Sample()
        {
            var report = new Report.Report();
            report.Info.Title = "XML sample";
            // A fixed time, shared by both fields, keeps the saved XML the same from one save to
            // the next, so two saves can be compared string for string.
            report.Info.Created = report.Info.Modified = new DateTime(2020, 1, 2, 3, 4, 5);
            var section = report.AddSection();
            // The margins keep the text clear of the evaluation notice in the top corner.
            section.Spacings = new Spacings(36);

            var text = section.AddText();
            text.AddContent("Plain words and ");
            // A second run in its own bold style. It joins the first run, so the PDF text holds
            // the single string "Plain words and bold words.".
            text.AddContent("bold words.", new Style(new ArialBold(14), Brushes.Black), null);

            section.AddHeader().AddPageNumber(500, 20);
            var list = section.AddList();
            list.AddItem().AddText().AddContent("First item");
            list.AddItem().AddText().AddContent("Second item");
            var node = section.AddTree().AddNode();
            node.AddText().AddContent("Tree node");
            node.AddNode().AddText().AddContent("Child node");
            var flow = section.AddFlow();
            // Two columns, with a column break between the two texts, so "Right column" is laid
            // out in the second column and the break itself has to survive the round trip.
            flow.AddColumn();
            flow.AddColumn();
            flow.AddText().AddContent("Left column");
            flow.AddColumnBreak();
            flow.AddText().AddContent("Right column");
            section.AddSlot().AddCell().AddText().AddContent("Slot cell");
            // The image bytes are decoded from the embedded constant straight into memory.
            section.AddImage(new Obmevel.Graphics.Image(new MemoryStream(Convert.FromBase64String(RedPixel))));
            var canvas = section.AddCanvas();
            canvas.Height = Height.Parse("40");
            canvas.Pen = Pens.Black;
            canvas.DrawLine(0, 0, 100, 30);
            canvas.Font = new Arial(10);
            canvas.Brush = Brushes.Black;
            canvas.DrawString(10, 20, "Canvas words");

            var grid = section.AddGrid();
            grid.AddColumn();
            grid.AddColumn();
            var header = grid.AddHeader().AddRow();
            header.AddCell().AddText().AddContent("Name");
            header.AddCell().AddText().AddContent("Amount");
            var row = grid.AddRow();
            row.AddCell().AddText().AddContent("Apples");
            row.AddCell().AddText().AddContent("42");

            var group = section.AddGroup();
            // Border, background and two-value spacings on the group are written as attributes;
            // the second test shows the text form they take.
            group.Borders = new Borders(new Pen(Colors.Black, 2), 5);
            group.Background = new Background(new SolidColorBrush(new Color(255, 230, 230, 230)));
            group.Spacings = new Spacings(4, 8);
            group.AddText().AddContent("Inside a box.");

            var site = section.AddSite();
            site.Height = Height.Parse("120");
            // One shape of each kind goes into the site. The rectangle also gets an Id and a
            // corner radius, so those attributes are written and read as well.
            var rectangle = site.Shapes.AddRectangle();
            rectangle.Id = "box";
            rectangle.X = 10; rectangle.Y = 10; rectangle.Width = 80; rectangle.Height = 40; rectangle.Radius = 4;
            rectangle.Pen = new Pen(Colors.Black, 1);
            rectangle.Brush = new SolidColorBrush(new Color(255, 200, 0, 0));
            var ellipse = site.Shapes.AddEllipse();
            ellipse.X = 100; ellipse.Y = 10; ellipse.Width = 60; ellipse.Height = 40;
            ellipse.Pen = new Pen(Colors.Black, 1);
            var arc = site.Shapes.AddArc();
            arc.X = 170; arc.Y = 10; arc.Width = 40; arc.Height = 40; arc.StartAngle = 0; arc.EndAngle = 90;
            arc.Pen = new Pen(Colors.Black, 1);
            var pie = site.Shapes.AddPie();
            pie.X = 220; pie.Y = 10; pie.Width = 40; pie.Height = 40; pie.StartAngle = 0; pie.EndAngle = 270;
            pie.Brush = new SolidColorBrush(Colors.Black);
            // The path moves to a point, draws a line, then a cubic curve given by two control
            // points and an end point, and closes back to its start.
            var path = site.Shapes.AddPath();
            path.MoveTo(10, 60);
            path.LineTo(50, 100);
            path.CurveTo(60, 60, 80, 60, 90, 100);
            path.ClosePath();
            path.Pen = new Pen(Colors.Black, 1);
            return report;
        }

        /// <summary>
        /// Returns the whole saved XML as a string. It serves both as input to Load and as the
        /// value compared between the original and the loaded report.
        /// </summary>
        private static string Save(Report.Report report)
        {
            var writer = new StringWriter();
            report.Save(writer);
            return writer.ToString();
        }

        /// <summary>
        /// GetTempFileName creates an empty file that Publish writes over. The finally block
        /// deletes it even when publishing or text extraction throws.
        /// </summary>
        private static string PdfText(Report.Report report)
        {
            string file = System.IO.Path.GetTempFileName();
            try
            {
                report.Publish(file, FileFormat.PDF);
                return CoreOutputTests.PdfText(file);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void SavedReportLoadsBackAndPublishesTheSameText()
        {
            var original = Sample();
            string saved = Save(original);

            // A new report, so nothing from the original can leak into what is loaded.
            var loaded = new Report.Report();
            loaded.Load(new StringReader(saved));

            // Identical XML means Load restored everything Save writes. The equal PDF text then
            // checks that the loaded model also lays out the same way.
            Assert.Equal(saved, Save(loaded));
            string text = PdfText(loaded);
            Assert.Equal(PdfText(original), text);
            Assert.Contains("Plain words and bold words.", text);
            Assert.Contains("Apples", text);
            Assert.Contains("Inside a box.", text);
            Assert.Contains("Second item", text);
            Assert.Contains("Canvas words", text);
            Assert.Contains("Child node", text);
            Assert.Contains("Right column", text);

            // A section's texture background is saved with its image.
            var textured = new Report.Report();
            var pixel = new Obmevel.Graphics.Image(new MemoryStream(Convert.FromBase64String(RedPixel)));
            textured.AddSection().Background = new Background(new TextureBrush(pixel));
            // Only the background's reference to the first image name is checked, not the image
            // data.
            Assert.Contains("Source=\"Image1\"", Save(textured));
        }

        [Fact]
        public void ReaderTakesDefaultsForAbsentAttributes()
        {
            var report = new Report.Report();
            // The section has no Orientation, the text has no attributes, and the group holds an
            // element the reader does not know.
            report.Load(new StringReader("<Report><Sections><Section><Text>words</Text>" +
                "<Group Borders=\"#FF0000, 2; 6\" Spacings=\"3, 4\"><Unknown /></Group></Section></Sections></Report>"));

            var section = report.Sections[0];
            // An absent Orientation reads as Portrait.
            Assert.Equal(Orientation.Portrait, section.Orientation);
            string saved = Save(report);
            Assert.Contains("<Text", saved);
            Assert.Contains(">words</Text>", saved);
            // The border and spacing strings come back unchanged, so the reader's parse and the
            // writer's format agree for these values.
            Assert.Contains("Borders=\"#FF0000, 2; 6\"", saved);
            Assert.Contains("Spacings=\"3, 4\"", saved);
        }

        [Fact]
        public void ReaderRejectsBadValues()
        {
            // An orientation name that is not a member fails with ArgumentException. A non-numeric
            // indent fails with FormatException. Each case uses its own report.
            Assert.Throws<ArgumentException>(() => new Report.Report().Load(new StringReader(
                "<Report><Sections><Section Orientation=\"Sideways\" /></Sections></Report>")));
            Assert.Throws<FormatException>(() => new Report.Report().Load(new StringReader(
                "<Report><Sections><Section><Text Indent=\"wide\" /></Section></Sections></Report>")));
        }
    }
}
