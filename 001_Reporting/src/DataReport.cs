/*
 * Holds the common page layout and helpers that the report types build on. InitialiseReport
 * creates the report object and one A4 section. It then sets up the footer, the optional watermark
 * and the repeating header in that order, because the header and footer are added to the section.
 * The report, section and header fields are shared state that later calls write into, so
 * InitialiseReport must run before AddGap, AddResultsGrid or any other section-level helper. The
 * static grid helpers add rows, cells and column titles to a grid they are given, using the shared
 * static styles. The XML helpers read values from a reader positioned on an element, and
 * CheckNumberChannels uses one of them to scan the experiment file named in the parameters.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml;
using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Grid;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using Brushes = Obmevel.Graphics.Brushes;
using Fonts = Obmevel.Graphics.Fonts;
using GridHeader = Obmevel.Report.Grid.IHeader;
using IHeader = Obmevel.Report.Section.IHeader;
using Image = Obmevel.Graphics.Image;
using Pens = Obmevel.Graphics.Pens;
using Style = Obmevel.Report.Text.Style;
using Path = System.IO.Path;

namespace Reporting
{
    class DataReport
    {
        /// <summary>
        /// Created by InitialiseReport and null until it runs; the section and header fields follow
        /// the same rule.
        /// </summary>
        internal Report report;
        internal ISection section;
        internal IHeader header;
        protected ReportParameters reportParams;
        private readonly string logoFileName;
        /// <summary>
        /// Set by CheckNumberChannels. It stays 0 if the file is missing, is malformed or has no
        /// NumberOfChannels element.
        /// </summary>
        protected int numberChannels;

        /// <summary>
        /// These styles are static, so every instance and subclass shares the same Style objects,
        /// and changing a property on one changes it for every report.
        /// </summary>
        protected static Style headerStyle = new Style(new Fonts.Arial(8f), Brushes.Black);
        protected static Style titleStyle = new Style(new Fonts.ArialBold(16), Brushes.Black);
        protected static Style subTitleStyle = new Style(new Fonts.ArialBold(10), Brushes.Black);
        protected static Style valueStyle = new Style(new Fonts.Arial(8f), Brushes.Black);
        protected static Style typeStyle = new Style(new Fonts.ArialBold(8), Brushes.Black);
        protected static Style channelStyle = new Style(new Fonts.Arial(8), Brushes.Black) { Underline = Pens.Black };
        protected static Style tableTitleStyle = new Style(new Fonts.ArialBold(7), Brushes.White);
        protected static Brush tableHeaderBrush = Brushes.SaddleBrown;
        protected static Style tableValueStyle = new Style(new Fonts.Arial(7f), Brushes.Black);
        protected static Style watermarkStyle = new Style(new Fonts.Arial(60), Brushes.Gainsboro);

        public DataReport(ReportParameters reportParams, string logoFileName)
        {
            this.reportParams = reportParams;
            // The logo name is resolved against the folder of the entry assembly rather than the
            // working directory; Path.Combine keeps a rooted logoFileName as it is.
            this.logoFileName = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), logoFileName);
        }

        protected void InitialiseReport()
        {
            report = new Report();
            var assembly = Assembly.GetExecutingAssembly();
            if (assembly != null && assembly.Location != null)
            {
                var versionInfo = FileVersionInfo.GetVersionInfo(assembly.Location);
                report.Info.Title = "Analysis Report";
                report.Info.Author = versionInfo.CompanyName;
                report.Info.Copyright = versionInfo.LegalCopyright;
            }
            // The section must exist before the header, because the header is added to it.
            InitialiseSection();
            InitialiseHeader();
        }

        private void InitialiseSection()
        {
            section = report.AddSection();
            section.Size = PageSize.A4;
            // All four page spacings are 35. The page-number position below and the logo position
            // in the header are both measured from the right spacing.
            section.Spacings.All = 35;
            // The page number stands in a footer repeated on every page, the first included, counted
            // from 1; Right alignment ends it 10 points inside the right spacing.
            var footer = section.AddFooter();
            footer.Height = new DirectHeight(20);
            var pageNumbering = footer.AddPageNumber(section.Size.Width - section.Spacings.Right - 10f, 0f);
            pageNumbering.Style = new Style(new Fonts.Arial(12f), Brushes.Black);
            pageNumbering.Template = Properties.Resources.ReportNumbering;
            pageNumbering.Alignment = NumberAlignment.Right;

            // Only an ApprovedValue of exactly 1 from the parameter file adds the Unapproved
            // watermark; any other value, 0 included, adds none.
            if (reportParams.ApprovedValue == 1)
            {
                var stationery = section.AddWatermark();
                // Repeat puts the watermark on every page. The same text is placed twice, at 650
                // and 250 with the other arguments equal, so each page carries two copies.
                stationery.Repeat = true;
                var stationeryText = stationery.AddText(70f, 650f, -30f);
                stationeryText.Style = watermarkStyle;
                stationeryText.AddContent(Properties.Resources.Unapproved);
                stationeryText = stationery.AddText(70f, 250f, -30f);
                stationeryText.Style = watermarkStyle;
                stationeryText.AddContent(Properties.Resources.Unapproved);
            }
        }

        private void InitialiseHeader()
        {
            header = section.AddHeader();
            header.Height = new DirectHeight(50);
            // The header is 50 high and repeated on every page, so the logo, version and date
            // appear on each one.
            header.Repeat = true;
            var image = new Image(logoFileName);
            // The logo's right edge is placed on the right spacing. For example, a logo 120 wide
            // on a page 595 wide gives x = 595 - 35 - 120 = 440.
            header.AddImage(image, section.Size.Width - section.Spacings.Right - image.Width, 0);
            var assembly = Assembly.GetExecutingAssembly();
            if (assembly != null && assembly.Location != null)
            {
                var versionInfo = FileVersionInfo.GetVersionInfo(assembly.Location);
                var version = versionInfo.FileMajorPart.ToString(CultureInfo.InvariantCulture) + "." + versionInfo.FileMinorPart.ToString(CultureInfo.InvariantCulture);
                IText text = header.AddText(0, 0);
                text.Style = headerStyle;
                text.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.ReportVersionFormat, versionInfo.ProductName, version));
                text = header.AddText(0, 12);
                text.Style = headerStyle;
                var isDSTCurrent = TimeZone.CurrentTimeZone.StandardName;
                // The time zone label is the daylight name while daylight saving is in effect now,
                // and the standard name otherwise.
                if (TimeZone.CurrentTimeZone.IsDaylightSavingTime(DateTime.Now)) isDSTCurrent = TimeZone.CurrentTimeZone.DaylightName;
                // InvariantCulture governs only the outer format. ToShortTimeString and
                // ToShortDateString still use the current culture, so the printed time and date
                // follow the machine's settings.
                text.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.ReportDate, DateTime.Now.ToLocalTime().ToShortTimeString(), DateTime.Now.ToLocalTime().ToShortDateString(), isDSTCurrent));
            }
        }

        protected void CheckNumberChannels()
        {
            try
            {
                // A missing file or malformed XML is absorbed by the catch blocks below, which
                // leaves numberChannels unchanged.
                using (var inputTextReader = new XmlTextReader(reportParams.ExperimentFileName))
                {
                    inputTextReader.WhitespaceHandling = WhitespaceHandling.None;
                    var numberChannelsFound = false;
                    // The scan stops after the first NumberOfChannels element found at any depth,
                    // so any later ones are ignored.
                    while (inputTextReader.Read() && !numberChannelsFound)
                    {
                        if (inputTextReader.NodeType == XmlNodeType.Element)
                        {
                            switch (inputTextReader.Name)
                            {
                                case "NumberOfChannels":
                                    // An empty element gives null, which Convert.ToInt32 turns
                                    // into 0. Non-numeric text throws a FormatException, which
                                    // these catch blocks do not handle.
                                    numberChannels = Convert.ToInt32(GetElementValue(inputTextReader), CultureInfo.InvariantCulture);
                                    numberChannelsFound = true;
                                    break;
                            }
                        }
                    }
                }
            }
            catch (XmlException)
            {
            }
            catch (FileNotFoundException)
            {
            }
        }

        protected void AddGap()
        {
            var gap = section.AddGap();
            gap.Height = new DirectHeight(10);
        }

        /// <summary>
        /// Puts a 10-high gap and a subtitle above a new grid, which is handed back through grid.
        /// The relative widths 30 and 70 split the grid width 30 to 70 between a name column and a
        /// value column, which the two cells from AddGridRow fill.
        /// </summary>
        protected void AddResultsGrid(out IGrid grid, string name)
        {
            AddGap();
            var text = section.AddText();
            text.Style = subTitleStyle;
            text.AddContent(name);
            grid = section.AddGrid();
            grid.Borders = new Borders(Pens.White, Pens.Black);
            IColumn column = grid.AddColumn();
            column.Width = new RelativeWidth(30);
            column = grid.AddColumn();
            column.Width = new RelativeWidth(70);
        }

        protected static void AddGridRow(IGrid grid, string rowName, string rowValue)
        {
            // A null grid is ignored, so callers can pass a grid that was never created without
            // checking it first.
            if (grid == null)
            {
                return;
            }
            IRow row = grid.AddRow();
            AddRowCell(row, typeStyle, rowName);
            AddRowCell(row, valueStyle, rowValue);
        }

        protected static void AddChannelGridRow(IGrid grid, string rowName)
        {
            if (grid == null)
            {
                return;
            }
            // Only one underlined cell is added, so in a two-column grid the value column of this
            // row stays empty.
            IRow row = grid.AddRow();
            AddRowCell(row, channelStyle, rowName);
        }

        protected static void AddRowCell(IRow row, Style style, string content)
        {
            ICell cell = row.AddCell();
            // Padding is 1 on every side, and the text is centred vertically so that name and
            // value line up when one of them wraps.
            cell.Paddings.All = 1;
            cell.Alignment.Vertical = VerticalAlignment.Middle;
            IText text = cell.AddText();
            text.Style = style;
            text.AddContent(content);
        }

        /// <summary>
        /// Each call adds a column 60 wide and a matching title cell, so titles line up with
        /// columns in call order. The grid must already hold a header: if Find returns none, the
        /// cast gives null and the next Find call throws.
        /// </summary>
        protected static void AddColumn(IGrid table, string title)
        {
            IColumn column = table.AddColumn();
            column.Width = new DirectWidth(60);
            // The grid's one header row, made with its first column.
            var gridHeader = (GridHeader)table.Find(element => element is GridHeader);
            // The first call adds the header row; each later call finds that same row and appends
            // its cell, so all titles share one row.
            ICell cell = ((IRow)gridHeader.Find(element => element is IRow) ?? gridHeader.AddRow()).AddCell();
            cell.Borders = new Borders(Pens.Black);
            cell.Paddings.All = 3;
            cell.Background.Brush = tableHeaderBrush;
            cell.Alignment.Vertical = VerticalAlignment.Bottom;
            IText text = cell.AddText();
            text.Style = tableTitleStyle;
            text.AddContent(title);
            text.Alignment = TextAlignment.Center;
        }

        /// <summary>
        /// Numbers are right-aligned. When the value is null, AddAnyValue returns no text, so no
        /// alignment is set.
        /// </summary>
        protected static void AddValue(IRow row, string value)
        {
            var text = AddAnyValue(row, value);
            if (text != null) text.Alignment = TextAlignment.Right;
        }
        
        protected static void AddValueLeft(IRow row, string value)
        {
            var text = AddAnyValue(row, value);
            if (text != null) text.Alignment = TextAlignment.Left;
        }

        protected static IText AddAnyValue(IRow row, string value)
        {
            ICell cell = row.AddCell();
            cell.Borders = new Borders(Pens.Black);
            cell.Paddings.All = 1;
            cell.Alignment.Vertical = VerticalAlignment.Bottom;
            // A null value still adds an empty bordered cell, which keeps the later values of the
            // row under their own column titles.
            if (value != null)
            {
                IText text = cell.AddText();
                text.Style = tableValueStyle;
                text.AddContent(value);
                return text;
            }
            return null;
        }

        protected static string GetRectangleValues(XmlTextReader reader)
        {
            var left = reader.GetAttribute("Left");
            var right = reader.GetAttribute("Right");
            var top = reader.GetAttribute("Top");
            var bottom = reader.GetAttribute("Bottom");
            // A missing attribute comes back as null, which string.Format prints as empty. The
            // order passed is left, right, top, bottom.
            return string.Format(CultureInfo.InvariantCulture, Properties.Resources.RectangleFormat, left, right, top, bottom);
        }

        protected static double GetBandValues(XmlTextReader reader) 
        {
            double laneNumber = Convert.ToDouble(reader.GetAttribute("LaneNumber"), CultureInfo.InvariantCulture);
            double bandNumber = Convert.ToDouble(reader.GetAttribute("BandNumber"), CultureInfo.InvariantCulture);
            // Packs lane and band into one sortable number; for example, lane 3 and band 12 give 3
            // + 12/10000 = 3.0012. A missing attribute counts as 0. A band of 10000 or more spills
            // into the lane part.
            return (laneNumber + (bandNumber / 10000));
        }

        /// <summary>
        /// Returns the first text inside the element the reader is on, or null for an empty element
        /// such as &lt;a/&gt; or &lt;a&gt;&lt;/a&gt;.
        /// </summary>
        protected static string GetElementValue(XmlTextReader reader)
        {
            if (reader.IsEmptyElement)
            {
                return null;
            }
            // If a child element comes before any text, the loop reads into it and returns that
            // child's first text.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Text)
                {
                    var str = reader.Value;
                    // On a text node, Skip moves to the next node, usually the end tag, so the
                    // caller's own Read loop carries on after this element.
                    reader.Skip();
                    return str;
                }
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    return null;
                }
            }
            return null;
        }
    }
}
