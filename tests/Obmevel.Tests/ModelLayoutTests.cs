/*
 * Publishes small reports to PDF and reads back the text of each page to check the layout rules.
 * The rules covered are text wrapping and page breaks that keep word order, a word with mixed
 * styles staying whole, an element kept with the next one moving with it, and a bound grid and a
 * tree laid out in full. NewReport gives each test a report with one section and margins of 36.
 * PublishPages writes to a uniquely named temporary file, splits the pdftotext output on form
 * feeds and drops pages that are blank. Words breaks a page into tokens on spaces and newlines.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Obmevel.Report;
using Obmevel.Report.Data;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// The layout rules PDF output rests on: text broken into lines and pages, elements kept with
    /// the next one, bound grids and trees laid out to the end.
    /// </summary>
    public class ModelLayoutTests
    {
        /// <summary>
        /// Row source for the bound grid; its Name and Count properties are read through binding
        /// paths.
        /// </summary>
        private class Item
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }

        private static Report.Report NewReport(out Report.Section.ISection section)
        {
            var report = new Report.Report();
            section = report.AddSection();
            section.Spacings = new Spacings(36);
            return report;
        }

        private static string[] PublishPages(Report.Report report)
        {
            // A Guid in the name keeps files from tests that run at the same time apart.
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "layout-" + Guid.NewGuid().ToString("N") + ".pdf");
            report.Publish(file, FileFormat.PDF);
            // pdftotext ends each page with a form feed. Blank pieces, such as the one after the
            // last page, are filtered out so the array holds only pages with text.
            string[] pages = CoreOutputTests.PdfText(file).Split('\f').Where(p => p.Trim().Length > 0).ToArray();
            File.Delete(file);
            return pages;
        }

        private static string[] Words(string page)
        {
            return page.Split(new[] { ' ', '\n' }, StringSplitOptions.RemoveEmptyEntries);
        }

        [Fact]
        public void LongTextWrapsAndGoesOnToTheNextPageInOrder()
        {
            Report.Section.ISection section;
            var report = NewReport(out section);
            var text = section.AddText();
            text.Alignment = TextAlignment.Justify;
            // 1500 justified words, w1 to w1500, are more than one page holds, so the text has to
            // wrap and break across pages.
            text.AddContent(string.Join(" ", Enumerable.Range(1, 1500).Select(i => "w" + i)));

            string[] pages = PublishPages(report);
            // Only tokens starting with "w" are kept, which drops any other text printed on the
            // pages.
            var words = pages.SelectMany(p => Words(p)).Where(w => w.StartsWith("w")).ToList();

            Assert.True(pages.Length >= 2);
            // Comparing sequences catches any word lost, repeated or moved across a line or page
            // break.
            Assert.Equal(Enumerable.Range(1, 1500).Select(i => "w" + i), words);
        }

        [Fact]
        public void WordWhoseStyleChangesInsideWrapsWhole()
        {
            Report.Section.ISection section;
            var report = NewReport(out section);
            var text = section.AddText();
            var bold = new Report.Text.Style(new Graphics.Fonts.ArialBold(12), Graphics.Brushes.Black);
            // Each pass adds "wN pre" and then bold "POST " with no space between them, so
            // "prePOST" is one word made of two styles.
            for (int i = 1; i <= 300; i++)
            {
                text.AddContent("w" + i + " pre");
                text.AddContent("POST ", bold);
            }

            var words = PublishPages(report).SelectMany(p => Words(p))
                .Where(w => w.StartsWith("w") || w.StartsWith("pre") || w == "POST").ToList();

            // The expected order is w1, prePOST, w2, prePOST, and so on up to w300.
            Assert.Equal(Enumerable.Range(1, 300).SelectMany(i => new[] { "w" + i, "prePOST" }), words);
        }

        [Fact]
        public void TextKeptWithNextMovesWithTheGroupThatDoesNotFit()
        {
            Report.Section.ISection section;
            var report = NewReport(out section);
            // A 600-high gap leaves too little room on the first page for the 200-high group after
            // the heading.
            section.AddGap().Height = new DirectHeight(600);
            var heading = section.AddText();
            heading.AddContent("Heading");
            // Because the group moves to the second page, the heading kept with it has to move
            // too, leaving the first page without it.
            heading.KeepWithNext = true;
            var group = section.AddGroup();
            group.Height = new DirectHeight(200);
            group.AddText().AddContent("Body");

            string[] pages = PublishPages(report);

            Assert.Equal(2, pages.Length);
            Assert.DoesNotContain("Heading", pages[0]);
            Assert.Contains("Heading", pages[1]);
            Assert.Contains("Body", pages[1]);

            // A kept text that starts a page and does not fit on it runs on, and what follows stays.
            report = NewReport(out section);
            var kept = section.AddText();
            kept.KeepWithNext = true;
            // The kept text is far longer than one page. Instead of being pushed forward without
            // end, it runs on over several pages.
            kept.AddContent(string.Join(" ", Enumerable.Range(1, 1500).Select(i => "w" + i)));
            section.AddText().AddContent("Tail");
            pages = PublishPages(report);
            Assert.Contains("w1500", pages[pages.Length - 1]);
            // Both the last word and the following text end up on the last page.
            Assert.Contains("Tail", pages[pages.Length - 1]);
        }

        [Fact]
        public void SectionAddedAfterAPublishAppearsInTheNext()
        {
            Report.Section.ISection section;
            var report = NewReport(out section);
            section.AddText().AddContent("First");
            // The output of this first publish is discarded. It only has to happen before the
            // second section is added.
            PublishPages(report);
            var second = report.AddSection();
            second.Spacings = new Spacings(36);
            second.AddText().AddContent("Second");

            string[] pages = PublishPages(report);

            // The new section appears in the second publish, on its own page after the first
            // section's page.
            Assert.Equal(2, pages.Length);
            Assert.Contains("First", pages[0]);
            Assert.Contains("Second", pages[1]);
        }

        [Fact]
        public void BoundGridAndTreeAreLaidOutToTheEnd()
        {
            Report.Section.ISection section;
            var report = NewReport(out section);
            var items = new List<Item>();
            for (int i = 1; i <= 60; i++)
                items.Add(new Item { Name = "Item" + i, Count = i * 3 });
            // The data context is named "items" and wraps the list of 60 Item objects.
            report.DataContext = new DataContext("items", items);

            var grid = section.AddGrid();
            // An empty path binds the grid to the context data itself, so the row template is
            // repeated for each item.
            grid.Binding = new DataBinding("");
            grid.AddColumn();
            grid.AddColumn();
            var template = grid.AddRowTemplate();
            template.AddCell().AddText().AddBinder(new DataBinding("Name"));
            // The format "#{0}" turns a Count into a token; for example, item 5 has Count 15 and
            // prints "#15".
            template.AddCell().AddText().AddBinder(new DataBinding(null, "Count", "#{0}", null));

            var node = section.AddTree().AddNode();
            node.AddText().AddContent("Parent");
            node.AddNode().AddText().AddContent("Child");

            string[] pages = PublishPages(report);
            var words = pages.SelectMany(p => Words(p)).ToList();

            for (int i = 1; i <= 60; i++)
            {
                // Exactly one of each name and count shows that no row was lost or repeated where
                // the grid crosses a page.
                Assert.Equal(1, words.Count(w => w == "Item" + i));
                Assert.Equal(1, words.Count(w => w == "#" + (i * 3)));
            }
            Assert.Equal(1, words.Count(w => w == "Parent"));
            Assert.Equal(1, words.Count(w => w == "Child"));

            // A path naming no member of the data is an error, not an empty cell.
            var bad = new Report.Report();
            // Here the context is a single Item. Binding to "Missing", which is not one of its
            // members, makes Publish throw ArgumentException before any output is written.
            bad.DataContext = new DataContext("items", items[0]);
            bad.AddSection().AddText().AddBinder(new DataBinding("Missing"));
            Assert.Throws<ArgumentException>(() => bad.Publish(new MemoryStream(), FileFormat.PDF));
        }
    }
}
