/*
 * Builds a PDF report on one gel lane's molecular weight curve data by reading the experiment XML
 * file twice. The first pass, in AddLaneSummary, fills the summary, background and band detection
 * grids for the lane whose Number equals reportParams.LaneNumber. It also collects the
 * additional-field titles into schemaTitles and sets the bands flag when that lane has Band
 * elements. The image comes next, then the band table header, which is added only when that flag
 * is set. The second pass, in ReadBandData, then adds one table row for each band of the same
 * lane.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Globalization;

using Obmevel.Report;
using Obmevel.Report.Text;
using Obmevel.Report.Grid;
using Obmevel.Graphics;
using Path = System.IO.Path;

namespace Reporting
{
    class MwCurveDataReport : DataReport
    {
        /// <summary>
        /// Set to true by ReadLaneOnly when the report's lane has a Band element before
        /// NumberOfRefLaneChanges, and never reset; AddBandTable reads it, so the first pass must
        /// run before the table is created.
        /// </summary>
        private bool bands = false;

        private IGrid summaryGrid;         // Lane summary Grid at top of report
        private IGrid backgroundGrid;      // Background Grid
        private IGrid bandDetectGrid;      // Band Detection Grid
        private IGrid bandTableGrid;       // Band Table grid

        // Titles of the additional lane data fields
        private readonly ArrayList schemaTitles = new ArrayList();

        public MwCurveDataReport(ReportParameters reportParams, string logoFileName) : base(reportParams, logoFileName)
        {
        }

        /// <summary>
        /// Returns the full path of the written PDF. AddLaneSummary must come before AddBandTable
        /// so the bands flag is known, and AddBandTable must come before ReadBandData, which adds
        /// rows to the grid it creates. ReadBandData's result is not checked, so a file that fails
        /// to parse still yields a published report holding whatever was added before the failure.
        /// </summary>
        public string CreateReport()
        {
            InitialiseReport();
            AddLaneSummary();
            AddMwGraphImage();
            AddBandTable();
            ReadBandData();
	        // The experiment file name without extension is joined with the lane number, so
	        // gel1.xml and lane 3 give gel1_MW_Lane3.pdf; the next statement places it in the
	        // experiment file's directory.
	        string tempFileName = string.Format(CultureInfo.InvariantCulture, "{0}_MW_Lane{1}.pdf",
                Path.GetFileNameWithoutExtension(reportParams.ExperimentFileName), reportParams.LaneNumber);
            tempFileName = Path.Combine(Path.GetDirectoryName(reportParams.ExperimentFileName), 
                            tempFileName);
            report.Publish(tempFileName, FileFormat.PDF); 
            return tempFileName;
        }

        /// <summary>
        /// Takes the first entry of reportParams.BitmapFileNames, so the list needs at least one
        /// file name.
        /// </summary>
        private void AddMwGraphImage()
        {
            AddGap();
            Image mwImage = new Image(reportParams.BitmapFileNames[0]);
            section.AddImage(mwImage);
        }

        /// <summary>
        /// Starts the band table on a new page with a title and six column headers, with the header
        /// repeated on each page the table spans. ReadBand adds six values per row in this same
        /// column order, so the two must change together.
        /// </summary>
        private void AddBandTable()
        {
            // With no bands in the lane, no grid is created and bandTableGrid stays null.
            if (!bands) 
                return;

            section.AddPageBreak();
            IText bandTitleText = section.AddText();
            bandTitleText.Style = subTitleStyle;
            bandTitleText.AddContent(Properties.Resources.BandTableTitle);
            bandTableGrid = section.AddGrid();
            bandTableGrid.AddHeader().Repeat = true;
            AddColumn(bandTableGrid, "Band No");
            AddColumn(bandTableGrid, "Position");
            AddColumn(bandTableGrid, "Rf");
            AddColumn(bandTableGrid, "Entered MW");
            AddColumn(bandTableGrid, "Calculated MW");
            AddColumn(bandTableGrid, "Difference");
        }

        /// <summary>
        /// Adds the title text and three empty grids first, then streams the experiment file
        /// element by element. The title gets its content only when a GelFileName element is met,
        /// and the lane rows are added only once a Lane whose first Number matches
        /// reportParams.LaneNumber is found.
        /// </summary>
        private void AddLaneSummary()
        {
            AddGap();
            IText reportTitleText = section.AddText();
            reportTitleText.Style = titleStyle;
            AddResultsGrid(out summaryGrid, "Summary");
            AddResultsGrid(out backgroundGrid, "Background");
            AddResultsGrid(out bandDetectGrid, "Band Detection");
            // Marks the next Lane element as part of a reference lane, which must not be matched
            // against the report's lane number.
            bool readingReferenceLane = false;
            try
            {
                // Read the experiment file for the xml data
                using (XmlTextReader myReader = new XmlTextReader(reportParams.ExperimentFileName))
                {
                    myReader.WhitespaceHandling = WhitespaceHandling.None;
                    while (myReader.Read())
                    {
                        // Loop through until it finds that it reads an Element
                        if (myReader.NodeType == XmlNodeType.Element)
                        {
                            switch (myReader.Name)
                            {
                                case "GelFileName":
                                {
                                    // Display the name of the gel in the title of the report
                                    reportTitleText.AddContent(
                                        string.Format(CultureInfo.InvariantCulture, 
                                        Properties.Resources.MWCurveDataReportTitle, GetElementValue(myReader), reportParams.LaneNumber));
                                    break;
                                }
                                // The file must list the schema before the matching lane, because
                                // ReadAdditionalLaneData takes its row labels from schemaTitles by
                                // position.
                                case "LaneDataSchema":
                                {
                                    // Find out the additional fields for the rf summary
                                    ReadSchemaTitles(myReader);
                                    break;
                                }
                                case "ReferenceLane":
                                {
                                    readingReferenceLane = true;
                                    break;
                                }
                                // FindLaneInXmlFile moves this same reader forward to the lane's
                                // first Number element, so ReadLaneOnly continues from there; for
                                // a lane that does not match, the outer loop just walks through
                                // the lane's remaining nodes.
                                case "Lane":
                                {
                                    // The first Lane after a ReferenceLane is skipped without
                                    // reading its number, and clearing the flag lets later lanes
                                    // be checked normally.
                                    if (readingReferenceLane)
                                    {
                                        readingReferenceLane = false;
                                        break;
                                    }
                                    // When the reader finds the correct lane ReadLaneOnly is called
                                    if (FindLaneInXmlFile(myReader) == reportParams.LaneNumber)
                                        ReadLaneOnly(myReader);
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (XmlException)
            {
                // A malformed or missing file ends the summary quietly; the rows added so far stay
                // in the grids and the report is still published.
                return;
            }
            catch (FileNotFoundException)
            {
                return;
            }
        }
	
        // Loop reads data until it comes to the end
        private void ReadSchemaTitles(XmlTextReader reader)
        {
            // Only Name elements that come after a FromDatabase element are kept, and because
            // fromDb is never reset, every later Name counts. Each kept name gets a trailing
            // colon, so Sample becomes Sample:.
            bool fromDb = false;
            bool quit = false;
            // Read runs before the quit test, so one more node is consumed after NumberOfGels
            // before the loop ends.
            while (reader.Read() && !quit)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "FromDatabase":
                        {
                            fromDb = true;
                            break;
                        }
                        case "Name":
                        {
                            string fieldName = GetElementValue(reader);
                            if (fieldName != null && fromDb)
                                schemaTitles.Add(string.Format(CultureInfo.InvariantCulture, "{0}:", fieldName));
                            break;
                        }
                        case "NumberOfGels":
                        {
                            quit = true;
                            break;
                        }
                    }
                }
            }
        }
	
        // Adds the details of the current lane to the summary grids
        private void ReadLaneOnly(XmlTextReader reader)
        {
            // findBands starts true and only MinimumSlope turns it off, while the two method
            // strings start empty. Each parameter row below depends on a value read earlier in the
            // same lane, so the file must list Method before the background parameters and
            // EdgeMethod before EdgeParameter.
            bool findBands = true;
            string bandDetectMethod = string.Empty;
            string backgroundMethod = string.Empty;

            bool quit = false; // Used to break when reader finds end of Lane element
            // Read runs before the quit test, so the node after NumberOfRefLaneChanges is also
            // consumed.
            while (reader.Read() && !quit)
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "LaneName":
                        {
                            AddGridRow(summaryGrid, "Name:", GetElementValue(reader));
                            // Approval rows depend on ApprovedValue. A value of 2 with an
                            // ApprovedUserName other than dummy adds six rows; 2 otherwise adds
                            // the version when present and Approved; 1 adds the version when
                            // present and Unapproved; any other value adds nothing after the name.
                            if((reportParams.ApprovedValue == 2) && (reportParams.ApprovedUserName != "dummy"))
                            {
                                AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                                AddGridRow(summaryGrid, "Approval Status:", "Approved");
                                AddGridRow(summaryGrid, "Data Creator:", reportParams.CheckInUser);
                                AddGridRow(summaryGrid, "Date Created:", reportParams.CheckInDate);
                                AddGridRow(summaryGrid, "Approved By:", reportParams.ApprovedUserName);
                                AddGridRow(summaryGrid, "Approval Date:", reportParams.ApprovedDate);
                            }
                            else if (reportParams.ApprovedValue == 2)
                            {
                                if (reportParams.ApprovedVersion != null)
                                    AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                                AddGridRow(summaryGrid, "Approval Status:", "Approved");
                            }
                            else if (reportParams.ApprovedValue == 1)
                            {
                                if (reportParams.ApprovedVersion != null)
                                    AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                                AddGridRow(summaryGrid, "Approval Status:", "Unapproved");
                            }
                            break;
                        }
                        case "ReportNotes":
                        {
                            string text = GetElementValue(reader);
                            // continue moves to the next node of the while loop, so a null note
                            // adds no row.
                            if (text == null) continue;
                            AddGridRow(summaryGrid, "General Notes:", text);
                            break;
                        }
                        case "Method":
                        {
                            backgroundMethod = GetElementValue(reader);
                            // The stored method Rolling Disc is displayed as Rolling Ball, while
                            // backgroundMethod keeps the stored text for the parameter checks
                            // below.
                            if (backgroundMethod == "Rolling Disc")
                                AddGridRow(backgroundGrid, "Background Type:", "Rolling Ball");
                            else
                                AddGridRow(backgroundGrid, "Background Type:", backgroundMethod);
                            break;
                        }
                        case "RollingBallRadius":
                        {
                            // Each background parameter appears only for the method that uses it,
                            // compared against the stored method name.
                            if (backgroundMethod == "Rolling Disc")
                                AddGridRow(backgroundGrid, "Rolling Ball Radius:", GetElementValue(reader));
                            break;
                        }
                        case "ValleySlope":
                        {
                            if (backgroundMethod == "Valley to Valley")
                                AddGridRow(backgroundGrid, "Valley Slope:", GetElementValue(reader));
                            break;
                        }
                        case "BackgroundRectangle":
                        {
                            // Both rectangle-based methods show the same row, formatted by
                            // GetRectangleValues.
                            if (backgroundMethod == "Image Rectangle" || backgroundMethod == "Image Stripe")             
                                AddGridRow(backgroundGrid, "Rectangle:", GetRectangleValues(reader));
                            break;
                        }
                        case "MinimumSlope":
                        {
                            string band = GetElementValue(reader);
                            // The value 65535 turns off automatic detection for the rest of this
                            // lane: findBands stays false, so the NoiseFactor, PercentMaxPeak and
                            // MaxPeakMeasure rows are left out. Any other value, null included, is
                            // shown as the slope.
                            if (band == "65535")
                                findBands = false;
                            if (findBands)
                            {
                                AddGridRow(bandDetectGrid, "Automatic Detection:", "Yes");
                                AddGridRow(bandDetectGrid, "Minimum Band Slope:", band);
                            }
                            else
                                AddGridRow(bandDetectGrid, "Automatic Detection:", "No");
                            break;
                        }
                        case "NoiseFactor":
                        {
                            if (findBands)
                                AddGridRow(bandDetectGrid, "Median Filter:", GetElementValue(reader));
                            break;
                        }
                        case "PercentMaxPeak":
                        {
                            if (findBands)
                                AddGridRow(bandDetectGrid, "Percentage Maximum Peak:", GetElementValue(reader));
                            break;
                        }
                        case "MaxPeakMeasure":
                        {
                            if (findBands)
                                AddGridRow(bandDetectGrid, "Maximum Peak Measure:", GetElementValue(reader));
                            break;
                        }
                        case "EdgeMethod":
                        {
                            // Stored because the label for EdgeParameter depends on it.
                            bandDetectMethod = GetElementValue(reader);
                            AddGridRow(bandDetectGrid, "Edge Detection Method:", bandDetectMethod);
                            break;
                        }
                        case "EdgeParameter":
                        {
                            // Only Fixed Width and Percentage get a row; any other edge method
                            // hides the parameter.
                            if (bandDetectMethod == "Fixed Width")
                                AddGridRow(bandDetectGrid, "Fixed Width pixels:", GetElementValue(reader));
                            else if (bandDetectMethod == "Percentage")
                                AddGridRow(bandDetectGrid, "Percentage:", GetElementValue(reader));
                            break;
                        }
                        case "BandsEdited":
                        {
                            // Only the exact text True gives Yes; any other value, null included,
                            // gives No.
                            if (GetElementValue(reader) == "True")
                                AddGridRow(bandDetectGrid, "Band Positions Edited:", "Yes");
                            else
                                AddGridRow(bandDetectGrid, "Band Positions Edited:", "No");
                            break;
                        }
                        case "AdditionalLaneData":
                        {
                            // Read in the values of the additional lane data fields
                            ReadAdditionalLaneData(reader);
                            break;
                        }
                        case "Band":
                        {
                            // The lane has bands, so a band table is needed
                            bands = true;
                            break;
                        }
                        case "NumberOfRefLaneChanges":
                        {
                            // Force a quit
                            quit = true;
                            break;
                        }
                    }
                }
            }
        }

        // Read in the additional lane data
        private void ReadAdditionalLaneData(XmlTextReader reader)
        {
            // i is the position in schemaTitles for the next Value, so titles and values pair up
            // by order. A Value beyond the title count makes the ArrayList indexer throw
            // ArgumentOutOfRangeException.
            int i = 0;
            // Each Data element sets fieldExists, and the setting holds for every Value until the
            // next Data element.
            bool fieldExists = false; 
            bool quit = false;
            // Here quit is tested before Read, so no node is consumed after ChannelLane.
            while (!quit && reader.Read())
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Data":
                        {
                            fieldExists = (GetElementValue(reader) == "True") ? true : false;
                            break;
                        }
                        case "Value":
                        {
                            string element = String.Empty;
                            // A field without data still adds a row with an empty value, which
                            // keeps its title used and later values aligned with their titles.
                            if (fieldExists)
                                element = GetElementValue(reader);
                            AddGridRow(summaryGrid, schemaTitles[i].ToString(), element);
                            i++;
                            break;
                        }
                        case "ChannelLane":
                        {
                            quit = true;
                            break;
                        }
                    }
                }
            }
        }

        // Finds the correct lane number in the file
        private static int FindLaneInXmlFile(XmlTextReader reader)
        {
            // Reads forward to the first Number element and returns its value as an int; callers
            // then keep reading with the same reader. If the file ends first, the empty string
            // reaches Convert.ToInt32, which throws FormatException, as it also does for
            // non-numeric text; neither caller catches that exception.
            string laneNumber = string.Empty;
            while (laneNumber.Length == 0 && reader.Read())
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Number":
                        {
                            laneNumber = GetElementValue(reader);
                            break;
                        }
                    }
                }
            }
            return Convert.ToInt32(laneNumber, CultureInfo.InvariantCulture);
        }
	
        // Adds the bands of the current lane to the band table
        public bool ReadBandData()
        {
	        // Makes a second pass over the file with a new reader, using the same reference-lane
	        // skip and lane match as AddLaneSummary. It returns false for a malformed or missing
	        // file and true otherwise; rows added before an error stay in the table.
	        try
            {
                bool readingReferenceLane = false;

                // Read the experiment file for the xml data
                using (XmlTextReader myReader = new XmlTextReader(reportParams.ExperimentFileName))
                {
                    myReader.WhitespaceHandling = WhitespaceHandling.None;
                    while (myReader.Read())
                    {
                        // Loop through until it finds that it reads an Element
                        if (myReader.NodeType == XmlNodeType.Element)
                        {
                            switch (myReader.Name)
                            {
                                case ("ReferenceLane"):
                                {
                                    readingReferenceLane = true;
                                    break;
                                }
                                case ("Lane"):
                                {
                                    if (readingReferenceLane)
                                    {
                                        readingReferenceLane = false;
                                        break;
                                    }
                                    // When the reader finds the correct lane ReadLane is called
                                    if (FindLaneInXmlFile(myReader) == reportParams.LaneNumber)
                                        ReadLane(myReader);
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (XmlException)
            {
                return false;
            }
            catch (FileNotFoundException)
            {
                return false;
            }
	        return true;
        }

        /// <summary>
        /// Sends each Band element of the lane to ReadBand and stops at MatchedRefLaneName; the
        /// outer loop ignores any Band elements after that point.
        /// </summary>
        private void ReadLane(XmlTextReader reader)
        {
            bool quit = false; // Used to break when reader finds end of Lane element
            while (reader.Read() && !quit)
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Band":
                        {
                            ReadBand(reader);
                            break;
                        }
                        case ("MatchedRefLaneName"): // Force a quit if you find this
                        {
                            quit = true;
                            break;
                        }
                    }
                }
            }
        }

        // Reads the position and molecular size of a band into a row of the band table
        private void ReadBand(XmlTextReader reader)
        {
            // molSize stays 0 when MolecularSize is missing or negative, and the difference column
            // treats 0 as no entered value. The text fields stay empty when their element is
            // missing, which leaves an empty cell.
            double molSize = 0, molSizeFromCurve = 0;
            string bandNumber = string.Empty, position = string.Empty, molSizeText = string.Empty;
            string bandRfText = string.Empty, molSizeFromCurveText = string.Empty;

            bool quit = false;
            while (reader.Read() && !quit)
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Number":
                        {
                            bandNumber = GetElementValue(reader);
                            break;
                        }
                        case "PixelPosition":
                        {
                            position = GetElementValue(reader);
                            break;
                        }
                        case "Rf":
                        {
                            // Parsed with the invariant culture and shown with three decimals in
                            // the current culture, so 0.5 appears as 0.500, or as 0,500 where the
                            // comma is the decimal separator.
                            bandRfText = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                            break;
                        }
                        case "MolecularSize":
                        {
                            molSize = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                            // A negative entered size shows as - and is set to 0, so no difference
                            // is computed for it.
                            if (molSize < 0)
                            {
                                molSizeText = "-";
                                molSize = 0;
                            }
                            else
                                molSizeText = molSize.ToString("#0.000", CultureInfo.CurrentCulture);
                            break;
                        }
                        case "MolecularSizeFromCurve":
                        {
                            molSizeFromCurve = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                            molSizeFromCurveText = molSizeFromCurve.ToString("#0.000", CultureInfo.CurrentCulture);
                            break;
                        }
                        case ("MatchEdited"): // Force a quit if you find this
                        {
                            quit = true;
                            break;
                        }
                    }
                }
            }
            // The row is written only after the band's elements have been read up to MatchEdited;
            // its six values must follow the column order set in AddBandTable.
            IRow currentRow = bandTableGrid.AddRow();
            AddValue(currentRow, bandNumber);
            AddValue(currentRow, position);
            AddValue(currentRow, bandRfText);
            // With no size from the curve, the entered value goes in the Entered MW column and
            // the Calculated MW column shows "-".
            if (molSizeFromCurveText.Length == 0)
            {
                AddValue(currentRow, molSizeText);
                AddValue(currentRow, "-");
                AddValue(currentRow, "N/A");
            }
            else
            {
                AddValue(currentRow, molSizeText);
                AddValue(currentRow, molSizeFromCurveText);
                // An entered size that is zero, missing or negative leaves molSize at 0 and gives
                // N/A.
                if (molSize == 0)
                {
                    AddValue(currentRow, "N/A");
                }
                else
                {
                    // The difference is calculated minus entered: 48.2 from the curve and 50
                    // entered give -1.800.
                    double diff = molSizeFromCurve - molSize;
                    AddValue(currentRow, diff.ToString("#0.000", CultureInfo.CurrentCulture));
                }
            }
        }
    }
}
