/*
 * Prints a page collection one page per callback: Print stores the pages, resets the index and
 * starts the document, and the PrintPage handler draws the current page onto a new Canvas and
 * reports whether more pages remain.
 */
using System;
using System.Windows.Controls;
using System.Windows.Printing;

namespace Obmevel.Report.Printing
{
    internal class PrintManager
    {
        private Report _report;
        private PrintDocument _pd;
        private IPageCollection _pages;
        private int _index;

        public PrintManager(Report report)
        {
            _report = report;
            _pd = new PrintDocument();
            _pd.PrintPage += new EventHandler<PrintPageEventArgs>(PrintPage);
        }

        public void Print(IPageCollection pages, string documentName)
        {
            _pages = pages;
            // Resetting to zero lets the same manager print again after an earlier run.
            _index = 0;
            _pd.Print(documentName);
        }

        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            IPage page = _pages[_index];
            Canvas canvas = new Canvas();
            Graphics gr = new Graphics(canvas);
            page.Draw(gr);
            e.PageVisual = canvas;
            _index++;
            // With 3 pages, the third callback leaves _index at 3, so HasMorePages becomes false
            // and printing ends.
            if (_index < _pages.Count)
            {
                e.HasMorePages = true;
            }
            else
            {
                e.HasMorePages = false;
            }
        }
    }
}
