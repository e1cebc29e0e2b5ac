/*
 * Builds one lane's page of an audit report from an XML data file by scanning the file twice with
 * forward-only readers. The first pass (AddLaneSummary with ReadLaneOnly) fills the summary,
 * position, grimace, background, band detection, deconvolution and quantity grids, and as it goes
 * it sets the flags that decide which band and component columns exist. The band and component
 * tables then get headers shaped by those flags. A second pass (ReadBandData with ReadLane,
 * ReadBand and ReadComponent) adds one row per band and per component, writing cells in the same
 * order as the headers. Many cells are written only when a later "Edited" or "Moved" element
 * arrives, so the code depends on the element order in the file.
 */
#region using

using Obmevel.Report.Grid;
using Obmevel.Report.Section;
using Obmevel.Report.Text;
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Xml;

#endregion

namespace CfrPart11
{
    /// <summary>
    /// This class creates a report section or page for each lane
    /// </summary>
    class LaneReportSection : ReportSection
    {
        /// <summary>
        /// Lane number in view
        /// </summary>
        private int laneNumber;
        /// <summary>
        /// Indicates whether deconvolution has been performed
        /// </summary>
        bool deconv;
        /// <summary>
        /// Indicates whether bands are in the lane
        /// </summary>
        bool bands;
        /// <summary>
        /// Indicates whether band names exist
        /// </summary>
        bool bandNames;
        /// <summary>
        /// Indicates whether band PID exists
        /// </summary>
        bool bandPID;
        /// <summary>
        /// Indicates whether a molecular weight marker is present
        /// </summary>
        bool mw;
        /// <summary>
        /// Indicates whether bands in lane are matched
        /// </summary>
        bool matched;

        #region Grids
        /// <summary>
        /// Lane summary grid
        /// </summary>
        IGrid summaryGrid;
        /// <summary>
        /// Lane size grid
        /// </summary>
        IGrid sizeGrid;
        /// <summary>
        /// Lane grimace grid
        /// </summary>
        IGrid grimaceGrid;
        /// <summary>
        /// Lane background grid
        /// </summary>
        IGrid backgroundGrid;
        /// <summary>
        /// Lane band detection grid
        /// </summary>
        IGrid bandDetectGrid;
        /// <summary>
        /// Lane Profile Deconvolution grid
        /// </summary>
        IGrid deconvGrid;
        /// <summary>
        /// Lane Quantity Grid
        /// </summary>
        IGrid quantityGrid;
        /// <summary>
        /// Lane band table grid
        /// </summary>
        IGrid bandTableGrid;
        /// <summary>
        /// Lane table grid
        /// </summary>
        IGrid deconvTableGrid;
        #endregion
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public LaneReportSection(string xmlFileName)
            : base(xmlFileName)
        {
        }
        #endregion
        /// <summary>
        /// Method that creates the lane report once the report section object has
        /// been initialized.
        /// </summary>
        /// <param name="newLaneNumber">the lane number in view</param>
        /// <param name="newSection">The Report section </param>
        public void CreateReportSection(int newLaneNumber, ISection newSection)
        {
            // Stored first because both scans compare each lane's Number in the file against this
            // value to find the lane to report.
            laneNumber = newLaneNumber;
            SetReportSection(newSection);

            // Runs before AddLaneSummary, which reads tlOnly to decide whether a deconvolution
            // grid is created and whether matching details are shown.
            CheckIfOnlyTL();
            // The summary pass must come before the table builders. While reading, it sets
            // bandNames, bandPID, bands, mw, matched and deconv, and AddBandTable and
            // AddComponentTable use these flags to decide whether each table exists and which
            // columns it has.
            AddLaneSummary();

            // Headers are built before any rows are read, so the grids exist when ReadBand and
            // ReadComponent add rows. The column set chosen here must match the cells ReadBand
            // writes, or the values end up under the wrong headings.
            AddBandTable();
            AddComponentTable();

            // Second full scan of the file, which fills the band and component rows. Its bool
            // result is not used here, so a read failure leaves the tables with headers and no
            // rows.
            ReadBandData();
        }
        #region Add Data to Report
        /// <summary>
        /// Component Table gives details of the component bands as found by lane profile deconvolution
        /// </summary>
        void AddComponentTable()
        {

            // deconv is set only when a Gaussian element with the value "True" is read inside this
            // lane during the summary pass. Without it, neither the component title nor the table
            // is produced.
            if (deconv == false)
                return;  /* Don't add any rows */

            AddGap();

            IText deconvTitle = section.AddText();
            deconvTitle.Style = subTitleStyle;
            deconvTitle.AddContent(Properties.Resources.DeconvTableTitle);

            deconvTableGrid = section.AddGrid();
            deconvTableGrid.AddHeader().Repeat = true;

            // The four columns match ReadComponent's cell order: the component index, then height,
            // centre and width, each added as its matching Edited element is read.
            AddColumn(deconvTableGrid, "Band");
            AddColumn(deconvTableGrid, "Gauss Height");
            AddColumn(deconvTableGrid, "Gauss Centre");
            AddColumn(deconvTableGrid, "Gauss Width");
        }
        /// <summary>
        /// Creates a table containing the information for each band in a lane
        /// </summary>
        void AddBandTable()
        {
            // bands becomes true as soon as any Band element is seen inside this lane during the
            // summary pass, so a lane with no bands gets no band table or title.
            if (bands == false)
                return;  /* Don't add any rows */

            AddGap();

            IText bandTitle = section.AddText();
            bandTitle.Style = subTitleStyle;
            bandTitle.AddContent(Properties.Resources.BandTableTitle);

            bandTableGrid = section.AddGrid();
            bandTableGrid.AddHeader().Repeat = true;

            // This column order mirrors the order of the AddValue calls in ReadBand: channel, band
            // number, name, PID, position, left edge, right edge, molecular size, reference band.
            // Each optional column here uses the same condition as its cell there, which keeps the
            // rows aligned.
            if (numberChannels > 1)
            {
                AddColumn(bandTableGrid, "Channel");
            }
            AddColumn(bandTableGrid, "Band");
            // bandNames and bandPID are set from BandNamesEdited and BandPIDEdited wherever they
            // occur in the file, because the summary scan runs to the end of the file.
            if (bandNames == true)
            {
                AddColumn(bandTableGrid, "Name");
            }
            if (bandPID == true)
            {
                AddColumn(bandTableGrid, "PID");
            }
            AddColumn(bandTableGrid, "Position");
            AddColumn(bandTableGrid, "Left Edge");
            AddColumn(bandTableGrid, "Right Edge");
            // mw is set only when the lane has an IsStandard value of "True".
            if (mw == true)
            {
                AddColumn(bandTableGrid, "Molecular Size");
            }
            // matched is set only when a State of "Matched" is read while tlOnly is false.
            if (matched)
            {
                AddColumn(bandTableGrid, "Ref Lane Band");
            }
        }
        /// <summary>
        /// Adds a summary of the lane size, grimace details, background details, general
        /// notes, band detection details, lane call and data depending on the contents of
        /// the lane. 
        /// If not only track length the profile deconv details wil also be added. 
        /// quantify details wil also be added if they are present. 
        /// </summary>
        void AddLaneSummary()
        {
            AddGap();
            // The title text is created empty here and filled later, when BaseName or GelFileName
            // is read. This keeps the title above the grids even though its content is only found
            // during the scan.
            IText laneTitleText = section.AddText();
            laneTitleText.Style = titleStyle;

            // The grids are added in this fixed order, which sets their order on the page. A
            // quantity grid is created later, during the scan, and so appears after them.
            AddResultsGrid(out summaryGrid, "Summary");
            AddResultsGrid(out sizeGrid, "Lane Position");
            AddResultsGrid(out grimaceGrid, "Grimaces");
            AddResultsGrid(out backgroundGrid, "Background");
            AddResultsGrid(out bandDetectGrid, "Band Detection");
            // deconvGrid is created only when tlOnly is false.
            if (tlOnly == false)
            {
                AddResultsGrid(out deconvGrid, "Profile Deconvolution");
            }
            bool allowTitle = false;
            try
            {
                // Opens a new reader on the data file. ReadBandData opens another one later, so
                // the file is read from the start twice.
                using (XmlTextReader reader = new XmlTextReader(xmlFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    // A null resolver means external references in the file are not resolved.
                    reader.XmlResolver = null;

                    // The scan goes on to the end of the file even after the requested lane has
                    // been handled. This is how file-wide elements such as BandNamesEdited are
                    // picked up wherever they appear.
                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "BaseName":
                                    // Multi-channel data takes the lane title from BaseName and
                                    // single-channel data from GelFileName. With two channels, for
                                    // example, only the BaseName case adds content. Each case
                                    // formats a resource string with the file value and the lane
                                    // number.
                                    if (numberChannels > 1)
                                    {
                                        laneTitleText.AddContent(string.Format(CultureInfo.InvariantCulture,
                                            Properties.Resources.LaneAuditReportTitleForDS,
                                            GetElementValue(reader), laneNumber));
                                    }
                                    break;
                                case "GelFileName":
                                    if (numberChannels < 2)
                                    {
                                        laneTitleText.AddContent(string.Format(CultureInfo.InvariantCulture,
                                            Properties.Resources.LaneAuditReportTitle,
                                            GetElementValue(reader), laneNumber));
                                    }
                                    break;
                                case "BandNamesEdited":
                                    // This is a text comparison: only the exact value "True" sets
                                    // the flag.
                                    if (GetElementValue(reader) == "True")
                                    {
                                        bandNames = true;
                                    }
                                    break;
                                case "BandPIDEdited":
                                    if (GetElementValue(reader) == "True")
                                    {
                                        bandPID = true;
                                    }
                                    break;
                                case "ReferenceLane":
                                    // The next Lane element belongs to the reference lane. It is
                                    // passed over instead of being checked by number, so it is
                                    // never reported as the requested lane.
                                    allowTitle = true;
                                    break;
                                case "Lane":
                                    if (allowTitle)
                                        allowTitle = false;
                                    else
                                    {
                                        // FindLaneInXmlFile moves the shared reader forward to the
                                        // lane's first Number element. On a match, ReadLaneOnly
                                        // continues from just after that point; on no match, the
                                        // outer scan resumes from there.
                                        if (FindLaneInXmlFile(reader) == laneNumber)
                                        {
                                            ReadLaneOnly(reader);
                                        }
                                    } //else
                                    break;
                                default:
                                    break;
                            } //switch
                        } //if
                    } //while

                } // using
            }
            catch (XmlException) { }
            catch (FileNotFoundException) { }
        }
        /// <summary>
        /// Adds a lane data to the various grids, 
        /// </summary>
        /// <param name="reader"></param>
        void ReadLaneOnly(XmlTextReader reader)
        {
            // autoBand carries the result of a channel's MinimumSlope over to that channel's
            // NoiseFactor, PercentMaxPeak and MaxPeakMeasure rows.
            bool autoBand = true;
            string bandEdgeDetect = string.Empty;
            // cornerEdited and coordinateString hold the most recent Edited and Co-ordinate values
            // until a Corner element decides which string they are added to.
            string cornerEdited = string.Empty;
            string cornerString = string.Empty;
            string handleString = string.Empty;
            string coordinateString = string.Empty;
            // While grimaceCount is 0, corners belong to the lane outline. After the first Grimace
            // element, coordinates are collected for the current grimace instead.
            int grimaceCount = 0;
            // This is the title used for the final grimace row when no Grimace element appears in
            // the lane.
            string grimaceTitle = "No Grimaces";
            string grimaceReason = string.Empty;
            string backgroundString = string.Empty;
            bool manualCalibration = false;
            string manualCalibrationInput = string.Empty;
            //it will go through the entire document unless everything has been found
            int channelIndex = 1;
            bool laneQuantityAdded = false;
            string strQuantLaneCnt = string.Empty;
            // inComponent is true between a Component element and its WidthEdited element. Inside
            // that span, Height and Width belong to a deconvolution component and are kept out of
            // the lane summary.
            bool inComponent = false;
            bool done = false;
            // The loop condition tests done only after Read has already advanced, so reaching
            // NumberOfRefLaneChanges ends the lane read one node past it; everything for this lane
            // must appear before that element.
            while (reader.Read() && done == false)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "LaneName":
                            AddGridRow(summaryGrid, "Name:", GetElementValue(reader));
                            break;
                        case "ReportNotes":
                            {
                                string reportNotes = GetElementValue(reader);
                                if (reportNotes != null)
                                {
                                    AddGridRow(summaryGrid, "General Notes:", reportNotes);
                                }
                            }
                            break;
                        case "Component":
                            inComponent = true;
                            break;
                        case "WidthEdited":
                            inComponent = false;
                            break;
                        case "Height":
                            // Only lane-level Height and Width, read outside a component, are
                            // added to the summary grid.
                            if (!inComponent)
                                AddGridRow(summaryGrid, "Height:", GetElementValue(reader));
                            break;
                        case "Width":
                            if (!inComponent)
                                AddGridRow(summaryGrid, "Width:", GetElementValue(reader));
                            break;
                        case "LaneCall":
                            {
                                string laneCall = GetElementValue(reader);
                                if (laneCall != null)
                                {
                                    AddGridRow(summaryGrid, "Lane Call:", laneCall);
                                }
                            }
                            break;
                        case "Co-ordinate":
                            coordinateString = GetCoordinateValues(reader, false);
                            break;
                        case "Edited":
                            // The "e" marker is appended after the next corner or handle
                            // coordinate to flag it as edited. Any other value clears the marker.
                            cornerEdited = GetElementValue(reader) == "True" ? "e" : string.Empty;
                            break;
                        case "Corner":
                            // Example: if Co-ordinate yields 10, 20, Edited is "True" and Corner
                            // is "True" with no grimace yet, " (10, 20)e" is appended to
                            // cornerString. If Corner is "False", the same text is appended to
                            // handleString instead.
                            if (grimaceCount == 0)
                            {
                                if (GetElementValue(reader) != "False")
                                {
                                    cornerString = string.Format(CultureInfo.InvariantCulture, "{0} ({1}){2}",
                                        cornerString, coordinateString, cornerEdited);
                                }
                                else
                                {
                                    handleString = string.Format(CultureInfo.InvariantCulture, "{0} ({1}){2}",
                                        handleString, coordinateString, cornerEdited);
                                }
                            }
                            else
                            {
                                // Inside a grimace, edit markers are dropped and only the
                                // coordinates are appended to that grimace's text.
                                grimaceReason = string.Format(CultureInfo.InvariantCulture, "{0} ({1})",
                                    grimaceReason, coordinateString);
                            }
                            break;
                        case "Grimace":
                            // Each Grimace element writes the text collected for the previous
                            // grimace under that grimace's title, then starts the next one.
                            // Example: with two Grimace elements, the first writes no row because
                            // its text is empty, the second writes "Grimace 1", and the line after
                            // the loop writes "Grimace 2".
                            if (grimaceReason.Length > 0)
                                AddGridRow(grimaceGrid, grimaceTitle, grimaceReason);
                            grimaceReason = string.Empty;
                            grimaceCount++;
                            grimaceTitle = string.Format(CultureInfo.InvariantCulture, "Grimace {0}", grimaceCount);
                            break;
                        case "Gaussian":
                            // Gaussian must come before AdvancedFit, because the method row chosen
                            // there depends on deconv.
                            if (GetElementValue(reader) == "True")
                            {
                                deconv = true;
                            }
                            break;
                        case "AdvancedFit":
                            // There are three outcomes: "Advanced Fit" when the value is "True"
                            // and deconv is set, "Simple Fit" when only deconv is set, and
                            // otherwise a "No Deconvolution" row. All three write to deconvGrid.
                            if (GetElementValue(reader) == "True" && deconv)
                            {
                                AddGridRow(deconvGrid, "Method:", "Advanced Fit");
                            }
                            else if (deconv)
                            {
                                AddGridRow(deconvGrid, "Method:", "Simple Fit");
                            }
                            else
                            {
                                AddGridRow(deconvGrid, "No Deconvolution", string.Empty);
                            }
                            break;
                        case "Method":
                            // Method starts each channel's background block. channelIndex only
                            // advances at MinimumSlope, so a channel's Method must come before its
                            // MinimumSlope for the background and band detection headers to show
                            // the same channel number.
                            AddChannelHeader(backgroundGrid, channelIndex);
                            backgroundString = GetElementValue(reader);
                            // The stored name "Rolling Disc" is shown as "Rolling Ball".
                            // backgroundString keeps the raw name, which the parameter cases below
                            // compare against.
                            if (backgroundString == "Rolling Disc")
                            {
                                AddGridRow(backgroundGrid, "Background Type:", "Rolling Ball");
                            }
                            else
                            {
                                AddGridRow(backgroundGrid, "Background Type:", backgroundString);
                            }
                            break;
                        case "RollingBallRadius":
                            // Each background parameter is shown only when it belongs to the
                            // method just read. For example, a ValleySlope under a "Rolling Disc"
                            // method is ignored.
                            if (backgroundString == "Rolling Disc")
                            {
                                AddGridRow(backgroundGrid, "Rolling Ball Radius:", GetElementValue(reader));
                            }
                            break;
                        case "ValleySlope":
                            if (backgroundString == "Valley to Valley")
                            {
                                AddGridRow(backgroundGrid, "Valley Slope:", GetElementValue(reader));
                            }
                            break;
                        case "BackgroundRectangle":
                            if (backgroundString == "Image Rectangle" || backgroundString == "Image Stripe")
                            {
                                AddGridRow(backgroundGrid, "Rectangle:", GetRectangleValues(reader));
                            }
                            break;
                        case "CalibPoint":
                            // For a Manual background, each CalibPoint starts an Input and Output
                            // pair.
                            if (backgroundString == "Manual")
                                manualCalibration = true;
                            break;
                        case "Input":
                            if (manualCalibration)
                                manualCalibrationInput = GetElementValue(reader);
                            break;
                        case "Output":
                            // A calibration row is written only after a non-empty Input. Both
                            // values are then reset, so each CalibPoint gives at most one row.
                            if (manualCalibration && manualCalibrationInput.Length > 0)
                            {
                                AddGridRow(backgroundGrid, "Calibration Point:",
                                    string.Format(CultureInfo.InvariantCulture, Properties.Resources.ManualBackgroundPoint,
                                    manualCalibrationInput, GetElementValue(reader)));
                                manualCalibrationInput = string.Empty;
                                manualCalibration = false;
                            }
                            break;
                        case "MinimumSlope":
                            // The header uses the current index before it is advanced, so the
                            // first channel's band detection block shows "Channel 1" and the next
                            // shows "Channel 2".
                            AddChannelHeader(bandDetectGrid, channelIndex);
                            channelIndex++;
                            string temp = GetElementValue(reader);
                            // A minimum slope of 65535 means automatic detection is off for this
                            // channel.
                            autoBand = temp != Convert.ToString(65535, CultureInfo.InvariantCulture);

                            if (autoBand)
                            {
                                AddGridRow(bandDetectGrid, "Automatic Detection:", "Yes");
                                AddGridRow(bandDetectGrid, "Minimum Band Slope:", temp);
                            }
                            else
                            {
                                AddGridRow(bandDetectGrid, "Automatic Detection:", "No");
                            }
                            break;
                        case "NoiseFactor":
                            // Median filter, maximum peak percentage and peak measure are shown
                            // only while automatic detection is on for the current channel.
                            if (autoBand)
                            {
                                AddGridRow(bandDetectGrid, "Median Filter:", GetElementValue(reader));
                            }
                            break;
                        case "PercentMaxPeak":
                            if (autoBand)
                            {
                                AddGridRow(bandDetectGrid, "Percentage Maximum Peak:", GetElementValue(reader));
                            }
                            break;
                        case "MaxPeakMeasure":
                            if (autoBand)
                            {
                                AddGridRow(bandDetectGrid, "Maximum Peak Measure:", GetElementValue(reader));
                            }
                            break;
                        case "EdgeMethod":
                            bandEdgeDetect = GetElementValue(reader);
                            AddGridRow(bandDetectGrid, "Edge Detection Method:", bandEdgeDetect);
                            break;
                        case "EdgeParameter":
                            // The parameter label depends on the EdgeMethod read before it. Any
                            // other edge method shows no parameter row.
                            if (bandEdgeDetect == "Fixed Width")
                            {
                                AddGridRow(bandDetectGrid, "Fixed Width pixels:", GetElementValue(reader));
                            }
                            else if (bandEdgeDetect == "Percentage")
                            {
                                AddGridRow(bandDetectGrid, "Percentage:", GetElementValue(reader));
                            }
                            break;
                        case "BandsEdited":
                            if (GetElementValue(reader) == "True")
                            {
                                AddGridRow(bandDetectGrid, "Band Positions Edited:", "Yes");
                            }
                            else
                            {
                                AddGridRow(bandDetectGrid, "Band Positions Edited:", "No");
                            }
                            break;
                        case "DeletedBandPosition":
                            AddGridRow(bandDetectGrid, "Deleted Band Position:", GetElementValue(reader));
                            break;
                        case "State":
                            // Matching counts only when tlOnly is false. Setting the flag adds the
                            // Ref Lane Band column to the band table.
                            if (tlOnly == false && (GetElementValue(reader) == "Matched"))
                            {
                                matched = true;
                            }
                            break;
                        case "Band":
                            // Any Band element inside the lane switches the band table on.
                            bands = true;
                            break;
                        case "IsStandard":
                            if (GetElementValue(reader) == "True")
                            {
                                AddGridRow(summaryGrid, "Standard Lane:", "Yes");
                                // A standard lane also adds the Molecular Size column to the band
                                // table.
                                mw = true;
                            }
                            break;
                        case "MatchedRefLaneName":
                            string matchedRefLaneName = GetElementValue(reader);
                            if (tlOnly == false && matchedRefLaneName != null)
                            {
                                AddGridRow(summaryGrid, "Matched Reference Lane:", matchedRefLaneName);
                            }
                            break;
                        case "LaneQuantity":
                            {
                                string strLaneQuantity = GetElementValue(reader);
                                // "0" means there is no lane quantity. Any other value creates a
                                // quantity grid, which later QuantifyBandOne rows are written to.
                                if (strLaneQuantity != "0")
                                {
                                    laneQuantityAdded = true;
                                    AddResultsGrid(out quantityGrid, "Quantity Calibration");
                                    AddGridRow(quantityGrid, "Lane Quantity:", strLaneQuantity);
                                }
                            }
                            break;
                        case "BandOneQuantity":
                            // The band one value is kept until QuantifyBandOne says whether to
                            // show it. That row is shown only after a non-zero lane quantity.
                            strQuantLaneCnt = GetElementValue(reader);
                            break;
                        case "QuantifyBandOne":
                            if (laneQuantityAdded && GetElementValue(reader) == "True")
                            {
                                AddGridRow(quantityGrid, "Band One Quantity:", strQuantLaneCnt);
                            }
                            break;
                        case "UseQuantityStandard":
                            if (GetElementValue(reader) == "True")
                            {
                                // This creates its own "Quantity Calibration" grid and assigns it
                                // to the same field.
                                AddResultsGrid(out quantityGrid, "Quantity Calibration");
                                AddGridRow(quantityGrid, "Standard Lane", string.Empty);
                            }
                            break;
                        case "NumberOfRefLaneChanges":
                            done = true;
                            break;
                        default:
                            break; //default
                    } //switch
                } //if
            } //while
            // The handle and corner rows are always added, even when empty, so the position grid
            // always has both.
            AddGridRow(sizeGrid, "Handles(e = edited):", handleString);
            AddGridRow(sizeGrid, "Corner Handles(e = edited):", cornerString);
            // Writes the last grimace's row. If no Grimace element was read, this gives "No
            // Grimaces" with an empty value.
            AddGridRow(grimaceGrid, grimaceTitle, grimaceReason); // last grimace
        }
        /// <summary>
        /// Adds a channel header
        /// </summary>
        /// <param name="grid">Grid</param>
        /// <param name="channelIndex">Channel Index</param>
        void AddChannelHeader(IGrid grid, int channelIndex)
        {
            // Single-channel data gets no channel headers, so the grids show plain rows.
            if (numberChannels == 1)
                return;
            // Channels after the first are preceded by a blank spacer row. For channel 2, for
            // example, " " is added and then "Channel 2".
            if (channelIndex > 1)
            {
                AddGridRow(grid, " ", string.Empty);
            }
            AddChannelGridRow(grid, string.Format(CultureInfo.InvariantCulture, "Channel {0}", channelIndex));
        }
        /// <summary>
        /// Inspects the XML data file and finds the number of the Lane being viewed.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns>The Lane's number</returns>
        static int FindLaneInXmlFile(XmlTextReader reader)
        {
            // Reads forward from the Lane element until the first Number element gives a non-empty
            // value. The reader is shared, so the caller continues from just after that element.
            string foundLaneNumber = string.Empty;

            while (foundLaneNumber.Length == 0 && reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Number":
                            foundLaneNumber = GetElementValue(reader);
                            break;
                        default:
                            break;
                    } //switch
                } //if
            } //while

            // The number is parsed with the invariant culture so it can be compared with
            // laneNumber.
            return Convert.ToInt32(foundLaneNumber, CultureInfo.InvariantCulture);
        }

        #region Read Band Data
        /// <summary>
        /// Finds the band data in the xml file and adds it to grid
        /// </summary>
        /// <returns></returns>
        public bool ReadBandData()
        {
            // Uses the same reference-lane skip as AddLaneSummary, so both scans pick out the same
            // Lane element for the requested number.
            bool allowTitle = false;
            try
            {
                using (XmlTextReader reader = new XmlTextReader(xmlFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    reader.XmlResolver = null;

                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "ReferenceLane":
                                    allowTitle = true;
                                    break;
                                case "Lane":
                                    if (allowTitle)
                                        allowTitle = false;
                                    else
                                    {
                                        if (FindLaneInXmlFile(reader) == laneNumber)
                                        {
                                            // Only the matching lane's bands and components are
                                            // read. The outer loop then continues to the end of
                                            // the file, skipping all other lanes.
                                            ReadLane(reader);
                                        }
                                    }  //else
                                    break;
                                default:
                                    break;
                            } //switch
                        } //if
                    } //while
                } // using

            }
            catch (XmlException) { return false; }
            catch (FileNotFoundException) { return false; }
            // Returns true when the file was read without these exceptions, whether or not the
            // lane was found. It returns false on malformed XML or a missing file.
            return true;
        }
        /// <summary>
        /// Reads a Lane from the xml file. Steps inside the XML structure and decides where
        /// to direct the reader next depending on the element that it encouters. Reads these
        /// elements as necessary and other elements only if encouterned nested. 
        /// Derives what bands are in what channels automatically.
        /// </summary>
        /// <param name="reader">XMLReader to xml file</param>
        void ReadLane(XmlTextReader reader)
        {
            // componentIndex numbers components from 1 across the whole lane, not separately for
            // each channel.
            int componentIndex = 1;
            // Starts at 0 so that the first ChannelLane element makes it 1.
            int channelIndex = 0;
            bool firstBand = true;
            bool done = false;
            while (reader.Read() && done == false)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "ChannelLane":
                            channelIndex++;
                            // Each new channel's first band gets the channel label. firstBand
                            // already starts as true for channel 1.
                            if (channelIndex > 1)
                            {
                                firstBand = true;
                            }
                            break;
                        case "Band":
                            // ReadBand reads the band's own child elements up to MatchEdited, so
                            // this loop never sees that band's Number or other children.
                            ReadBand(reader, channelIndex, firstBand);
                            firstBand = false;
                            break;
                        case "Component":
                            ReadComponent(componentIndex, reader);
                            componentIndex++;
                            break;
                        case "MatchedRefLaneName":
                            // Reading the lane stops at MatchedRefLaneName, so Band or Component
                            // elements after it are not added.
                            done = true;
                            break;
                        default:
                            break; //default
                    } //switch

                } //if
            } //while
        }
        /// <summary>
        /// Adds a compontent to the deconvolution table
        /// </summary>
        /// <param name="index">Index</param>
        /// <param name="reader">Xml Reader</param>
        void ReadComponent(IConvertible index, XmlTextReader reader)
        {
            // The row is created up front with the component index as its first cell. The
            // remaining cells are added as the Edited elements arrive, in AddComponentTable's
            // column order.
            IRow actualRow = deconvTableGrid.AddRow();
            AddValue(actualRow, index.ToString(CultureInfo.InvariantCulture), false);
            string height = string.Empty;
            string center = string.Empty;
            string width = string.Empty;
            bool done = false;
            while (reader.Read() && done == false)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Height":
                            height = GetElementValue(reader);
                            break;
                        case "Centre":
                            center = GetElementValue(reader);
                            break;
                        case "Width":
                            width = GetElementValue(reader);
                            break;
                        case "HeightEdited":
                            // Height is parsed with the invariant culture and shown with two
                            // decimals and group separators in the current culture. For example,
                            // "1234.5" appears as "1,234.50" under an English culture. Centre and
                            // width are shown exactly as read.
                            AddValue(actualRow, Convert.ToDouble(height, CultureInfo.InvariantCulture)
                                .ToString("#,#0.00", CultureInfo.CurrentCulture),
                                Convert.ToBoolean(GetElementValue(reader), CultureInfo.CurrentCulture));
                            break;
                        case "CentreEdited":
                            AddValue(actualRow, center, Convert.ToBoolean(GetElementValue(reader),
                                CultureInfo.InvariantCulture));
                            break;
                        case "WidthEdited":
                            AddValue(actualRow, width, Convert.ToBoolean(GetElementValue(reader),
                                CultureInfo.InvariantCulture));
                            // WidthEdited is the last element read for a component. The loop stops
                            // after the next Read, one node later.
                            done = true;
                            break;
                        default:
                            break; //default
                    } //switch
                } //if
            }
        }
        /// <summary>
        /// Reads a band from the Xml file and adds as a row to the band table
        /// </summary>
        /// <param name="reader">Xml Reader</param>
        /// <param name="channelIndex">Channel Index</param>
        /// <param name="firstBand">First Band</param>
        void ReadBand(XmlTextReader reader, int channelIndex, bool firstBand)
        {
            // Adds one row per band. Cells are appended in the order they are read and must line
            // up with the headers from AddBandTable.
            IRow actualRow = bandTableGrid.AddRow();
            if (numberChannels > 1)
            {
                // Only the first band of each channel shows "Channel n". The others get a blank
                // cell so every row has the same number of cells.
                if (firstBand)
                {
                    AddValue(actualRow, string.Format(CultureInfo.InvariantCulture, "Channel {0}", channelIndex), false);
                }
                else
                {
                    AddValue(actualRow, " ", false);
                }
            }
            // Position and edges are held until their flag elements (BandManuallyAdded,
            // LeftEdgeMoved, RightEdgeMoved) arrive, because each cell is written together with
            // its edited marker.
            string position = string.Empty;
            string leftEdge = string.Empty;
            string rightEdge = string.Empty;
            string molecularSize = string.Empty;
            // This local matched hides the field of the same name, which is why the field is read
            // as this.matched after the loop.
            string matched = string.Empty;
            int matchedBand = 0;
            bool molecularSizeEdited = false;
            bool matchEdited = false;
            bool done = false;
            while (reader.Read() && done == false)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Number":
                            AddValue(actualRow, GetElementValue(reader), false);
                            break;
                        case "Name":
                            if (bandNames == true)
                            {
                                AddValue(actualRow, GetElementValue(reader), false);
                            }
                            break;
                        case "PID":
                            if (bandPID == true)
                            {
                                AddValue(actualRow, GetElementValue(reader), false);
                            }
                            break;
                        case "PixelPosition":
                            position = GetElementValue(reader);
                            break;
                        case "LeftEdge":
                            leftEdge = GetElementValue(reader);
                            break;
                        case "RightEdge":
                            rightEdge = GetElementValue(reader);
                            break;
                        case "MolecularSize":
                            {
                                // A value of -1 means there is no molecular size and shows "-".
                                // Otherwise the value is shown with two decimals in the current
                                // culture, for example 12500 as "12,500.00". This local mw hides
                                // the field only inside this block.
                                double mw = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);

                                if (mw != -1)
                                    molecularSize = mw.ToString("#,#0.00", CultureInfo.CurrentCulture);
                                else
                                    molecularSize = "-";
                            }
                            break;
                        case "MolecularSizeType":
                            if (GetElementValue(reader) == "Entered")
                            {
                                molecularSizeEdited = true;
                            }
                            break;
                        case "Matched":
                            matched = GetElementValue(reader);
                            break;
                        case "MatchedReferenceBand":
                            // Matched must come before MatchedReferenceBand. The reference band is
                            // stored zero-based and shown one-based, so a stored 0 is shown as
                            // "1".
                            if (matched == "Matched")
                            {
                                matchedBand = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture) + 1;
                            }
                            break;
                        case "BandManuallyAdded":
                            AddValue(actualRow, position, Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture));
                            break;
                        case "LeftEdgeMoved":
                            AddValue(actualRow, leftEdge, Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture));
                            break;
                        case "RightEdgeMoved":
                            AddValue(actualRow, rightEdge, Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture));
                            break;
                        case "MatchEdited":
                            matchEdited = Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture);
                            // MatchEdited is the last element of a band, so reading stops here and
                            // the remaining cells are added below.
                            done = true;
                            break;
                        default:
                            break; //default
                    } //switch
                } //if
            } //while
            // This is the field mw. The column exists only for standard lanes, so the cell is
            // added under the same condition.
            if (mw == true)
            {
                AddValue(actualRow, molecularSize, molecularSizeEdited);
            }
            if (this.matched == true)
            {
                // matchedBand stays 0 when no match was read, so an empty cell is added to keep
                // the reference column aligned.
                if (matchedBand == 0)
                {
                    AddValue(actualRow, string.Empty, matchEdited);
                }
                else
                {
                    AddValue(actualRow, matchedBand.ToString(CultureInfo.InvariantCulture), matchEdited);
                }
            }
        }
        #endregion
        #endregion  
    }
} //end of namespace
