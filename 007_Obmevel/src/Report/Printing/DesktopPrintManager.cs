using System.Drawing.Printing;

namespace Obmevel.Report
{
    /// <summary>
    /// Prints projected pages through System.Drawing.Printing: one PrintPage a page, each drawn
    /// with Page.Draw onto the printer's graphics, on paper of the page's size.
    /// </summary>
    internal class PrintManager
    {
        private Report _report;
        private PrintDocument _pd;
        private Projection.PageCollection _pages;
        private int _index;

        /// <summary>
        /// A null or empty printer name keeps the default printer.
        /// </summary>
        public PrintManager(Report report, string printerName)
        {
            _report = report;
            _pd = new PrintDocument();
            if (!string.IsNullOrEmpty(printerName))
            {
                _pd.PrinterSettings.PrinterName = printerName;
            }
            _pd.QueryPageSettings += QueryPageSettings;
            _pd.PrintPage += PrintPage;
        }

        public void Print(Projection.PageCollection pages)
        {
            _pages = pages;
            _index = 0;
            if (_pages.Count > 0)
            {
                // Mono prints on the default page settings and does not apply QueryPageSettings,
                // so they take the first page's paper.
                QueryPageSettings(_pd, new QueryPageSettingsEventArgs(_pd.DefaultPageSettings));
                _pd.Print();
            }
        }

        /// <summary>
        /// Paper sizes are in hundredths of an inch, pages in points (72 an inch).
        /// </summary>
        private void QueryPageSettings(object sender, QueryPageSettingsEventArgs e)
        {
            Projection.Page page = _pages[_index];
            e.PageSettings.PaperSize = new PaperSize("Custom", (int)(page.Width * 100 / 72 + 0.5f), (int)(page.Height * 100 / 72 + 0.5f));
            e.PageSettings.Landscape = false;
        }

        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            _pages[_index].Draw(new Printing.Graphics(e.Graphics, _report.TrueTypeFontManager));
            _index++;
            e.HasMorePages = _index < _pages.Count;
        }
    }
}
