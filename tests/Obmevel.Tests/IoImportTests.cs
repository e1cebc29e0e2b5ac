/*
 * Imports an HTML fragment and an RTF fragment into report text, publishes each one as a PDF, and
 * checks the words with pdftotext and the fonts with pdffonts. NewText and AssertPublished hold
 * the steps that these two tests share. A third test drives the RTF control directly and renders
 * its content to bitmaps one area at a time. In that loop, GetbmpRendered returns where it stopped
 * and whether text remains, and each stop is fed back as the next start.
 */
using System.Diagnostics;
using System.IO;
using System.Text;
using Obmevel.Report;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// HTML and RTF fragments imported into report text keep their words and styles.
    /// </summary>
    public class IoImportTests
    {
        private static string Fonts(string file)
        {
            // pdffonts lists the file's fonts by name; its output is only searched for a word.
            var info = new ProcessStartInfo("pdffonts", "\"" + file + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
            using (var process = Process.Start(info))
            {
                string fonts = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return fonts;
            }
        }

        /// <summary>
        /// The page margins keep the text clear of the evaluation notice in the top corner.
        /// </summary>
        private static Report.Text.IText NewText(Report.Report report)
        {
            var section = report.AddSection();
            section.Spacings = new Spacings(36);
            return section.AddText();
        }

        private static void AssertPublished(Report.Report report, string words)
        {
            string file = System.IO.Path.GetTempFileName();
            try
            {
                report.Publish(file, FileFormat.PDF);
                Assert.Contains(words, CoreOutputTests.PdfText(file));
                // The bold run is set in the bold face of its family.
                Assert.Contains("Bold", Fonts(file));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void HtmlFragmentBecomesStyledText()
        {
            var report = new Report.Report();
            NewText(report).AddHTMLContent("<p>Fish &amp; <b>chips</b> <i>today</i></p>");

            // The &amp; entity must come out as a single "&" among the extracted words, with the
            // tags dropped.
            AssertPublished(report, "Fish & chips today");
        }

        [Fact]
        public void RtfFragmentBecomesStyledText()
        {
            var report = new Report.Report();
            // \fs24 is in half-points, so the text is 12 pt; only the group {\b chips} sets a word
            // in bold.
            string rtf = @"{\rtf1\ansi{\fonttbl{\f0\fswiss Arial;}}\f0\fs24 Fish and {\b chips} today\par}";
            NewText(report).AddRTFContent(new MemoryStream(Encoding.ASCII.GetBytes(rtf)));

            AssertPublished(report, "Fish and chips today");
        }

        [Fact]
        public void RtfRendersToImagesAnAreaAtATime()
        {
            var rtf = new StringBuilder(@"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0\fs24 ");
            // Thirty paragraphs, each with one bold word, give more text than a single area holds.
            for (int i = 0; i < 30; i++)
                rtf.Append("Line " + i + @" with {\b bold} words\par ");
            rtf.Append("}");

            using (var box = new Obmevel.RTF.micrtf())
            {
                box.Rtf = rtf.ToString();
                box.BackColor = System.Drawing.Color.White;

                // An area 300 pt wide and 200 pt high, given in twips, takes whole lines.
                int from = 0, areas = 0, last;
                bool more;
                float reductionH, reductionW;
                do
                {
                    // 6000 × 4000 twips is 300 × 200 points at 20 twips to a point. At 96 pixels
                    // per inch that is 400 × 267 pixels.
                    using (var image = (System.Drawing.Bitmap)box.GetbmpRendered(false, 6000, 4000, from, out last, out more, out reductionH, out reductionW))
                    {
                        Assert.Equal(400, image.Width);
                        // The height can be less than 267, because an area takes only whole lines.
                        Assert.InRange(image.Height, 1, 267);
                        // The last column is white while some sampled pixel is darker, so text was
                        // drawn in the image and the image's right edge stays clear.
                        Assert.Equal(System.Drawing.Color.White.ToArgb(), image.GetPixel(399, 0).ToArgb());
                        Assert.NotEqual(System.Drawing.Color.White.ToArgb(), DarkestPixel(image).ToArgb());
                    }
                    Assert.True(last > from);
                    // last must be the first character of a line: mapping it to its line and back
                    // to that line's first character gives last again.
                    Assert.Equal(0, box.GetFirstCharIndexFromLine(box.GetLineFromCharIndex(last)) - last);
                    // The next area starts where this one stopped, so no text is drawn twice and
                    // none is skipped.
                    from = last;
                    areas++;
                }
                while (more);

                // After the final area the stop equals the text length, and the 30 lines fill
                // exactly 3 areas.
                Assert.Equal(box.TextLength, from);
                Assert.Equal(3, areas);
            }
        }

        private static System.Drawing.Color DarkestPixel(System.Drawing.Bitmap image)
        {
            var darkest = System.Drawing.Color.White;
            // Only every second column and row is sampled, a quarter of the pixels.
            for (int x = 0; x < image.Width; x += 2)
                for (int y = 0; y < image.Height; y += 2)
                    if (image.GetPixel(x, y).GetBrightness() < darkest.GetBrightness())
                        darkest = image.GetPixel(x, y);
            return darkest;
        }
    }
}
