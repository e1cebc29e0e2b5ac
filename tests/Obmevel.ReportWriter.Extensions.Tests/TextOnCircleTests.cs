using System;
using System.Diagnostics;
using System.IO;
using Obmevel.Graphics;
using Obmevel.Report;
using Xunit;

namespace Obmevel.ReportWriter.Extensions.Tests
{
    /// <summary>
    /// TextOnCircle as a host uses it: the factory registered on a report, a frame added to a
    /// section, the report published as PDF and saved as XML.
    /// </summary>
    public class TextOnCircleTests
    {
        private static Report.Report Sample()
        {
            var report = new Report.Report();
            // XML keeps whole seconds, so fixed dates let the saved report compare with its reload.
            report.Info.Created = report.Info.Modified = new DateTime(2020, 1, 2, 3, 4, 5);
            report.RegisterExtensionFactory("circle", new TextOnCircleFactory("circle"));
            var section = report.AddSection();
            // Page margins keep the content clear of the evaluation notice in the top corner.
            section.Spacings = new Spacings(72);
            var circle = (TextOnCircle)section.AddFrame("circle", "title").Extension;
            circle.Text = "ROUNDTEXT";
            circle.Font = new Graphics.Fonts.Arial(14);
            circle.Color = new Color(255, 200, 0, 0);
            circle.Radius = 150;
            circle.Angle = -100;
            return report;
        }

        private static string PdfText(Report.Report report)
        {
            string file = System.IO.Path.GetTempFileName();
            try
            {
                report.Publish(file, FileFormat.PDF);
                var info = new ProcessStartInfo("pdftotext", "\"" + file + "\" -") { UseShellExecute = false, RedirectStandardOutput = true };
                using (var process = Process.Start(info))
                {
                    string text = process.StandardOutput.ReadToEnd();
                    process.WaitForExit();
                    return text;
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void FrameFromTheRegisteredFactoryDrawsItsTextInThePdf()
        {
            string text = PdfText(Sample());
            Assert.Contains("ROUNDTEXT", text);
        }

        [Fact]
        public void SavedFrameLoadsBackWithItsPropertiesThroughTheRegisteredFactory()
        {
            var writer = new StringWriter();
            Sample().Save(writer);
            string saved = writer.ToString();
            Assert.Contains("FactoryId=\"circle\"", saved);
            Assert.Contains("<Data>", saved);

            var loaded = new Report.Report();
            loaded.RegisterExtensionFactory("circle", new TextOnCircleFactory("circle"));
            loaded.Load(new StringReader(saved));

            // The frame's data holds every property (text, font, size, colour, radius, angle), so
            // the loaded report saves the same XML only if each one came back.
            var again = new StringWriter();
            loaded.Save(again);
            Assert.Equal(saved, again.ToString());
        }

        [Fact]
        public void FramesAfterATextLoadBackWithTheTextThatFollows()
        {
            var report = new Report.Report();
            report.Info.Created = report.Info.Modified = new DateTime(2020, 1, 2, 3, 4, 5);
            report.RegisterExtensionFactory("circle", new TextOnCircleFactory("circle"));
            var section = report.AddSection();
            section.Spacings = new Spacings(72);
            section.AddText().AddContent("before");
            foreach (string id in new[] { "first", "second" })
            {
                var circle = (TextOnCircle)section.AddFrame("circle", id).Extension;
                circle.Text = id;
                circle.Font = new Graphics.Fonts.Arial(14);
                circle.Color = new Color(255, 0, 0, 0);
            }
            section.AddText().AddContent("after");
            var writer = new StringWriter();
            report.Save(writer);

            var loaded = new Report.Report();
            loaded.RegisterExtensionFactory("circle", new TextOnCircleFactory("circle"));
            loaded.Load(new StringReader(writer.ToString()));

            // Each frame, the text after them and the section's Spacings save the same XML again
            // only if they loaded.
            var again = new StringWriter();
            loaded.Save(again);
            Assert.Equal(writer.ToString(), again.ToString());
        }
    }
}
