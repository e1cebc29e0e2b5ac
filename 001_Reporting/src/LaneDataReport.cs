/*
 * Builds a PDF report from an experiment XML file. When several lanes are requested, it first adds
 * a gel summary, the gel image and one lane table per channel. It then adds, for each lane, a lane
 * summary, that lane's profile image and a band table split across up to four grids. Each reading
 * method opens the file with its own forward-only XmlTextReader and passes it to helpers, which
 * consume elements up to a stop element so the caller's loop resumes after them. Grids and current
 * rows live in fields: Add methods create them and Read methods fill them, so each Add must run
 * before its matching Read.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Xml;

using Obmevel.Graphics;
using Obmevel.Report;
using Obmevel.Report.Grid;
using Obmevel.Report.Text;
using Path = System.IO.Path;

namespace Reporting
{
    /// <summary>
    /// <see cref="LaneDataReport"/> represents a report object which creates Lane data reports in PDF.
    /// </summary>
    internal class LaneDataReport : DataReport
    {
        #region private members

        /// <summary>
        /// Number of LaneTableColumns entries placed in each band grid before the rest spill into
        /// the next grid; the working copy below is the one the band methods read.
        /// </summary>
        private const int columnsPerTableConst = 7;

        /// <summary>
        /// Lowered once by CreateReport when there is more than one channel, so a Channel column
        /// fits beside Band No in each band grid.
        /// </summary>
        private int columnsPerTable = columnsPerTableConst;

        /// <summary>
        /// Decides whether AddBandTable builds any band grids for the lane currently being written.
        /// </summary>
        private bool bands;
        /// <summary>
        /// Row labels for additional lane data, each a schema Name with a trailing colon;
        /// ReadAdditionalLaneData pairs them with Value elements by position, and this class only
        /// appends to the list.
        /// </summary>
        private readonly ArrayList schemaTitles = new ArrayList();

        /// <summary>
        /// Image resolution read during AddLaneSummary; ReadBand uses it to turn pixel widths into
        /// millimetres and keeps pixel values when it is zero or less.
        /// </summary>
        private int tiffPixelsPerMeter;

        /// <summary>
        /// Gel-level summary grid, created in AddSummary only when ApprovedValue is 1 or 2.
        /// </summary>
        private IGrid summaryGelGrid;
        /// <summary>
        /// One lane table per channel: grid n exists only when numberChannels is at least n, and
        /// ReadLaneForGel writes the row for channel n into grid n.
        /// </summary>
        private IGrid laneTableGrid1;
        private IGrid laneTableGrid2;
        private IGrid laneTableGrid3;
        private IGrid laneTableGrid4;

        /// <summary>
        /// Per-lane settings grids, recreated on every AddLaneSummary call; the background and band
        /// detection grids are created only when AnalysisParameters is set.
        /// </summary>
        private IGrid summaryGrid;
        private IGrid backgroundGrid;
        private IGrid bandDetectGrid;
 
        /// <summary>
        /// The band table split by column: grid 1 takes the first columnsPerTable entries of
        /// LaneTableColumns, grid 2 the next block, grid 3 the next, and grid 4 every column after
        /// that.
        /// </summary>
        private IGrid bandTableGrid1;
        private IGrid bandTableGrid2;
        private IGrid bandTableGrid3; 
        private IGrid bandTableGrid4;

        /// <summary>
        /// Rows for the band being written, one per band grid; AddBandRows creates them and
        /// AddTableValue fills them, and a row is only replaced when its grid is needed for the
        /// current column count.
        /// </summary>
        private IRow row1;
        private IRow row2;
        private IRow row3;
        private IRow row4;

        #endregion

        /// <summary>
        /// <para>Initializes a new instance of <see cref="LaneDataReport"/> class.</para>
        /// </summary>
        /// <param name="reportParams">Instance of <see cref="ReportParameters"/></param>
        /// <param name="logoFileName">Name of the logo file and where it is located on the harddrive</param>
        public LaneDataReport(ReportParameters reportParams, string logoFileName)
            : base(reportParams, logoFileName)
        {
        }

        #region public methods
        /// <summary>
        /// Creates Report File.
        /// </summary>  
        public string CreateReport()
        {
            // numberChannels is read right after these calls. It drives the title format, the
            // number of lane tables and whether band grids carry a Channel column.
            InitialiseReport();
            CheckNumberChannels();

            // With more than one channel, each band grid gains a leading Channel column, so one
            // fewer data column fits per grid: 7 becomes 6.
            if (numberChannels > 1)
                columnsPerTable--;

            // Example: an experiment file gel.xml gives gel_AllLanes.pdf. It gives gel_Lane3.pdf
            // when only lane 3 is requested; in both cases the name is joined to the experiment
            // file's directory before publishing.
            string reportFileName = 
                string.Format(CultureInfo.InvariantCulture, 
                "{0}_AllLanes.pdf", Path.GetFileNameWithoutExtension(reportParams.ExperimentFileName));
            int firstLane = 1;
            int lastLane = reportParams.NumberOfLanes;
            // A single requested lane skips the gel summary, gel image and lane table, and the
            // loop below then runs once, for LaneNumber only.
            if (reportParams.NumberOfLanes == 1)
            {
                reportFileName =
                    string.Format(CultureInfo.InvariantCulture,
                    "{0}_Lane{1}.pdf", Path.GetFileNameWithoutExtension(reportParams.ExperimentFileName),
                    reportParams.LaneNumber);

                firstLane = reportParams.LaneNumber;
                lastLane = reportParams.LaneNumber;
            }
            else
            {
                // Order matters here: AddSummary creates the gel summary grid that its own parsing
                // writes notes into, and AddLaneTable creates the lane grids that ReadLaneData
                // fills.
                AddSummary();
                AddImages();
                AddLaneTable();
                ReadLaneData();
                section.AddPageBreak();
            }

            // ii indexes BitmapFileNames from zero regardless of the lane number. For a single
            // lane 3 the first bitmap is used, and for several lanes bitmap k goes with lane k+1.
            int ii = 0;
            for (int lane = firstLane; lane <= lastLane; lane++)
            {
                // Lanes after the first start on a new page; the first lane follows the page break
                // added after the gel section, or opens the document when only one lane is
                // reported.
                if (lane != firstLane)
                    section.AddPageBreak();
                // AddLaneSummary must come first: it clears and sets the bands flag that
                // AddBandTable checks and reads the pixels-per-meter value ReadBand uses.
                // AddBandTable must precede ReadBandData because it creates the grids whose rows
                // ReadBand fills.
                AddLaneSummary(lane);
                AddLaneProfileImage(reportParams.BitmapFileNames[ii]);
                AddBandTable();
                ReadBandData(lane);
                ii++;
            }

            reportFileName = Path.Combine(Path.GetDirectoryName(reportParams.ExperimentFileName), reportFileName);
            // The returned path is the full path built above, so the caller gets the location of
            // the published PDF.
            report.Publish(reportFileName, FileFormat.PDF);

            return reportFileName;
        }
        #endregion

        #region AddImages
        /// <summary>
        /// Adds the gel image.
        /// </summary>
        private void AddImages()
        {
            AddGap();

            // The whole-gel image is placed in a group so it can be centred; lane profile images
            // in AddLaneProfileImage go straight into the section without a group.
            Image lanesImage = new Image(reportParams.ImageBitmapFileName);
            IGroup group1 = this.section.AddGroup();

            group1.Alignment.Horizontal = HorizontalAlignment.Center;
            group1.AddImage(lanesImage);
        }
        #endregion

        #region Add Lane Table
        /// <summary>
        /// Adds one titled lane table per channel, up to four. One channel uses LaneTableTitle;
        /// several use LaneTableChannelTitle formatted with the channel number 1 to 4, and channels
        /// beyond four get no table.
        /// </summary>
        private void AddLaneTable()
        {
            AddGap();

            IText subTitle1 = section.AddText();
            subTitle1.Style = subTitleStyle;

            if (numberChannels > 1)
                subTitle1.AddContent(
                    string.Format(CultureInfo.InvariantCulture,  
                    Properties.Resources.LaneTableChannelTitle, 1));
            else
                subTitle1.AddContent(Properties.Resources.LaneTableTitle);

            // Grid 1 is always created, even for single-channel data, because ReadLaneForGel
            // starts every lane's row in it.
            AddIndividualLaneTable(out laneTableGrid1);

            if (numberChannels > 1)
            {
                AddGap();
                IText subTitle2 = section.AddText();
                subTitle2.Style = subTitleStyle;
                subTitle2.AddContent(
                    string.Format(CultureInfo.InvariantCulture, 
                    Properties.Resources.LaneTableChannelTitle, 2));
                AddIndividualLaneTable(out laneTableGrid2);
            }

            if (numberChannels > 2)
            {
                AddGap();
                IText subTitle3 = section.AddText();
                subTitle3.Style = subTitleStyle;
                subTitle3.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.LaneTableChannelTitle, 3));
                AddIndividualLaneTable(out laneTableGrid3);
            }

            if (numberChannels > 3)
            {
                AddGap();
                IText subTitle4 = section.AddText();
                subTitle4.Style = subTitleStyle;
                subTitle4.AddContent(
                    string.Format(CultureInfo.InvariantCulture, 
                    Properties.Resources.LaneTableChannelTitle, 4));
                AddIndividualLaneTable(out laneTableGrid4);
            }
        }

        /// <summary>
        /// Creates one lane grid whose header repeats on each page it spans. The four columns
        /// match, in order, the four cells AddLaneRow writes per row.
        /// </summary>
        private void AddIndividualLaneTable(out IGrid laneTableGrid)
        {
            laneTableGrid = section.AddGrid();
            laneTableGrid.AddHeader().Repeat = true;

            AddColumn(laneTableGrid, "Lane");
            AddColumn(laneTableGrid, "Bands");
            AddColumn(laneTableGrid, "Band Volume");
            AddColumn(laneTableGrid, "Lane Volume");
        }

        #endregion

        #region Add Gel Summary and Settings
        /// <summary>
        /// Adds Gel Summary.
        /// </summary>
        private void AddSummary()
        {
            AddGap();

            // The title text is left empty here and filled from BaseName or GelFileName while the
            // experiment file is parsed below.
            IText title = section.AddText();
            title.Style = titleStyle;

            // Add Summary table
            string programVersion = this.reportParams.SoftwareVersion;
            // The same default is applied in ReadLaneOnly, so the gel summary and every lane
            // summary show the same version text.
            if (string.IsNullOrEmpty(programVersion))
                programVersion = "8.0";

            // add Gel Summary settings 
            if (this.reportParams.ApprovedValue == 2 || this.reportParams.ApprovedValue == 1)
            {                
                // The gel summary grid is made only for ApprovedValue 1 or 2; for other values no
                // approval rows are written here.
                AddResultsGrid(out this.summaryGelGrid, "Summary");
            }
            // ApprovedValue 2 is reported as Approved and 1 as Unapproved. With the user name
            // "dummy", only version and status rows appear, without creator, approver or dates.
            if (this.reportParams.ApprovedValue == 2)
            {
                if (reportParams.ApprovedUserName != "dummy")
                {
                    AddGridRow(summaryGelGrid, "Software Version:", programVersion);
                    AddGridRow(summaryGelGrid, "Image Data Version:", reportParams.ApprovedVersion);
                    AddGridRow(summaryGelGrid, "Approval Status:", "Approved");
                    AddGridRow(summaryGelGrid, "Data Creator:", reportParams.CheckInUser);
                    AddGridRow(summaryGelGrid, "Date Created:", reportParams.CheckInDate);
                    AddGridRow(summaryGelGrid, "Approved By:", reportParams.ApprovedUserName);
                    AddGridRow(summaryGelGrid, "Approval Date:", reportParams.ApprovedDate);
                }
                else
                {
                    AddGridRow(summaryGelGrid, "Software Version:", programVersion);
                    // Image Data Version is written only when ApprovedVersion is not null, unlike
                    // the full approved branch above, which always writes it.
                    if (reportParams.ApprovedVersion != null)
                        AddGridRow(summaryGelGrid, "Image Data Version:", reportParams.ApprovedVersion);
                    AddGridRow(summaryGelGrid, "Approval Status:", "Approved");
                }
            }
            else if (this.reportParams.ApprovedValue == 1)
            {
                AddGridRow(summaryGelGrid, "Software Version:", programVersion);
                if (reportParams.ApprovedVersion != null)
                    AddGridRow(summaryGelGrid, "Image Data Version:", reportParams.ApprovedVersion);

                // The worked-on-by row needs a real user name: a null name and the name "dummy"
                // both suppress it.
                if ((reportParams.ApprovedUserName != null) && (reportParams.ApprovedUserName != "dummy"))
                    AddGridRow(summaryGelGrid, "Currently Worked On By:", reportParams.ApprovedUserName);
                
                AddGridRow(summaryGelGrid, "Approval Status:", "Unapproved");
            }

            // Open Experiment file to read title and lane summary information
            try
            {
                // The file is read as a forward-only stream of element nodes, and with XmlResolver
                // null no external resources are resolved while parsing.
                using (XmlTextReader reader = new XmlTextReader(this.reportParams.ExperimentFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    // Whitespace nodes are dropped so the NodeType test below sees only element,
                    // text and end nodes.
                    reader.XmlResolver = null;

                    // Get File Title.
                    //
                    bool firstNotes = true;
                    while (reader.Read())
                    {
                        if (reader.NodeType != XmlNodeType.Element)
                            continue;
                        switch (reader.Name)
                        {
                            case "BaseName":
                                // The title comes from BaseName for multi-channel data and from
                                // GelFileName otherwise, each formatted into its resource string's
                                // placeholder.
                                if (numberChannels > 1)
                                    title.AddContent(string.Format(CultureInfo.InvariantCulture, 
                                        Properties.Resources.GelDataReportTitleForDS, GetElementValue(reader)));
                                break;

                            case "GelFileName":
                                if (numberChannels < 2)
                                    title.AddContent(string.Format(CultureInfo.InvariantCulture, 
                                        Properties.Resources.GelDataReportTitle, GetElementValue(reader)));
                                break;

                            case "ReportNotes":
                                string notesText = GetElementValue(reader);
                                // Only the first ReportNotes element is considered: firstNotes is
                                // cleared even when that element has no value, so later
                                // ReportNotes elements never reach the gel summary.
                                if (firstNotes && notesText != null)
                                    AddGridRow(summaryGelGrid, "General Notes:", notesText);
                                firstNotes = false;
                                break;
                        }
                    }
                }
            }
            catch (XmlException)
            {
                // A malformed or missing experiment file leaves the report with whatever rows were
                // already added and no title, and CreateReport carries on.
                ;
            }
            catch (FileNotFoundException)
            {
                ;
            }
        }

        /// <summary>
        /// Adds Bitmap to section. The Bitmap can profile or a single lane.
        /// </summary>
        /// <param name="bitmapFileName">The path of the Bitmap file. </param>
        private void AddLaneProfileImage(string bitmapFileName)
        {
            AddGap();

            // Each lane bitmap is added straight to the section, so it keeps the section's default
            // placement rather than being centred like the gel image.
            Image laneImage = new Image(bitmapFileName);
            section.AddImage(laneImage);
        }
        #endregion

       #region Add Band Table
        /// <summary>
        /// Adds a Table of band data.
        /// </summary>
        private void AddBandTable()
        {
            // bands is cleared in AddLaneSummary for each lane and set in ReadLaneOnly when a
            // Band element is seen.
            if (!bands)
                return;

            // From here on, every band grid for this lane is created in a fixed order, grid 1
            // first, and that order decides where each block of columns appears on the page.
            AddGap();

            IText subTitle2 = section.AddText();
            subTitle2.Style = subTitleStyle;
            subTitle2.AddContent(Properties.Resources.BandTableTitle);

            // Grids are created only as far as the column count needs. With 15 columns and two
            // channels (6 per grid), 15 > 6 and 15 > 12 create grids 2 and 3, and 15 > 18 fails.
            // Columns 0 to 5, 6 to 11 and 12 to 14 then land in grids 1, 2 and 3.
            AddIndividualBandTable(out bandTableGrid1);

            // Line up the text including the bands (text starts at certain point anyway)
            if (reportParams.LaneTableColumns.Count > columnsPerTable)
            {
                AddGap();
                AddIndividualBandTable(out bandTableGrid2);
            }

            if (reportParams.LaneTableColumns.Count > columnsPerTable * 2)
            {
                AddGap();
                AddIndividualBandTable(out bandTableGrid3);
            }

            if (reportParams.LaneTableColumns.Count > columnsPerTable * 3)
            {
                AddGap();
                AddIndividualBandTable(out bandTableGrid4);
            }

            // Add columns to the table - note: all tables must have the same number of  columns (Obmevel rule).
            int colCount = 0;
            // colCount is each column's position in LaneTableColumns and uses the same thresholds
            // as AddTableValue, so headers and values line up. Every column from position 3 times
            // columnsPerTable onward goes to grid 4.
            foreach (string column in reportParams.LaneTableColumns)
            {
                if (colCount < columnsPerTable)
                    AddColumn(bandTableGrid1, column);
                else if (colCount < columnsPerTable * 2)
                    AddColumn(bandTableGrid2, column);
                else if (colCount < columnsPerTable * 3)
                    AddColumn(bandTableGrid3, column);
                else
                    AddColumn(bandTableGrid4, column);
                colCount ++;
            }
        }

        /// <summary>
        /// Creates one band grid with a repeating header and its leading columns: Channel when
        /// there is more than one channel, then Band No. AddBandRows fills these first cells
        /// through AddChannelValue and the band number.
        /// </summary>
        private void AddIndividualBandTable(out IGrid grid)
        {
            grid = section.AddGrid();
            grid.AddHeader().Repeat = true;
            
            if (numberChannels > 1)
                AddColumn(grid, "Channel");            
          
            AddColumn(grid, "Band No");
        }

        #endregion

        #region Add Lane Summary Section
        /// <summary>
        /// Adds Summary and profile image to the section, including optional Background and Band Detection settings.
        /// </summary>
        /// <param name="laneNumber">The current lane number.</param>
        private void AddLaneSummary(int laneNumber)
        {
            // Each lane summary begins a fresh block of content; the title text is filled later
            // from BaseName or GelFileName together with the lane number.
            AddGap();
           
            // Start Adding Text
            IText title = section.AddText();
            title.Style = titleStyle;

            // The Summary grid is recreated for every lane, so ReadLaneOnly and
            // ReadAdditionalLaneData write into this lane's grid rather than the previous one.
            AddResultsGrid(out summaryGrid, "Summary");
            bands = false;

            if (reportParams.AnalysisParameters)
            {
                AddResultsGrid(out backgroundGrid, "Background");
                AddResultsGrid(out bandDetectGrid, "Band Detection");
            }

            // laneSection records that a ReferenceLane element was seen. The next Lane element is
            // then treated as the reference lane's own and is not compared by number.
            bool laneSection = false;

            // open Experiment file to read title and lane summary information
            try
            {
               using (XmlTextReader reader = new XmlTextReader(this.reportParams.ExperimentFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    reader.XmlResolver = null;

                    // Get File TItle
                    // Get Summary Information for lane
                    while (reader.Read())
                    {
                        if (reader.NodeType != XmlNodeType.Element)
                            continue;

                        switch (reader.Name)
                        {
                            case "BaseName":
                                if (numberChannels > 1)
                                    title.AddContent(string.Format(CultureInfo.InvariantCulture, 
                                        Properties.Resources.LaneDataReportTitleForDS, GetElementValue(reader), laneNumber));
                                break;

                            case "GelFileName":
                                if (numberChannels < 2)
                                    title.AddContent(string.Format(CultureInfo.InvariantCulture, 
                                        Properties.Resources.LaneDataReportTitle, GetElementValue(reader), laneNumber));
                                break;

                            case "TiffPixelsPerMeter":
                                // The value is kept for ReadBand, which runs later for the same
                                // lane. A value Convert.ToInt32 cannot parse throws
                                // FormatException, which neither catch block below handles.
                                tiffPixelsPerMeter = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                                break;

                            case "LaneDataSchema":
                                // ReadSchemaTitles consumes the reader up to NumberOfGels, and
                                // this loop then resumes from where it stopped.
                                ReadSchemaTitles(reader);
                                break;
                                
                            case "ReferenceLane":
                                laneSection = true;
                                break;

                            case "Lane":
                                if (laneSection)
                                {
                                    laneSection = false;
                                    continue;
                                }

                                // is this the lane we want?
                                int currentLane = FindLaneInXmlFile(reader);

                                if (currentLane == laneNumber)
                                {
                                    ReadLaneOnly(reader);         
                                }
                                break;
                         }        
                    }
                }
            }
            catch (XmlException)
            {
                ;
            }
            catch (FileNotFoundException)
            {
                ;
            }
        }

        /// <summary>
        /// Reads column titles from LaneDataSchema.
        /// </summary>
        /// <param name="reader">XML string reader descibing the lane data schema.</param>
        private void ReadSchemaTitles(XmlTextReader reader)
        {
            // Names count only after a FromDatabase element has appeared; earlier Name elements
            // are ignored. Example: FromDatabase, then Name Sample and Name Dose, gives the titles
            // "Sample:" and "Dose:".
            bool first = false;
            bool loop = true;
            
            // Read is evaluated before loop, so after NumberOfGels sets loop to false, one more
            // node is consumed before the method returns.
            while (reader.Read() && loop)
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                switch (reader.Name)
                {
                    case "FromDatabase":
					    first = true;
					    break;

                    case "Name":
					    string name = GetElementValue(reader);
					    if (name != null && first)
					        schemaTitles.Add(string.Format(CultureInfo.InvariantCulture, "{0}:", name));
                        break;
                    
                    case "NumberOfGels":		
					    loop = false;
					    break;
				}
			}
        }

        /// <summary>
        ///  Reads Data from Experiment File.
        /// </summary>
        /// <param name="reader">XML string reader</param>
        private void ReadLaneOnly(XmlTextReader reader)
        {          
            // Runs with the reader positioned inside the wanted lane and consumes its elements
            // until NumberOfRefLaneChanges, writing into summaryGrid, backgroundGrid and
            // bandDetectGrid.
            string programVersion = this.reportParams.SoftwareVersion;
            if (string.IsNullOrEmpty(programVersion))
                programVersion = "8.0";

            // band starts true and is only ever set to false here. After one channel's
            // MinimumSlope of 65535, the detection rows of later channels in this lane also show
            // No.
            bool band = true;
            string manualPick = string.Empty;
            string backgroundType = string.Empty;
            // Method uses currentChannel for the background header and MinimumSlope advances it,
            // so each channel's Method is expected before its MinimumSlope. Example: Method gives
            // Channel 1, MinimumSlope gives Channel 1 and moves to 2, and the next Method gives
            // Channel 2.
            int currentChannel = 1;
            bool done = false;                     
            
            while (reader.Read() && !done) 
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
               
                switch (reader.Name)
                {
                    case "LaneName":

                        // The approval rows follow the same rules as AddSummary but go into this
                        // lane's Summary grid after the lane name; for ApprovedValue other than 1
                        // or 2, only the name row appears.
                        AddGridRow(summaryGrid, "Name:", GetElementValue(reader));
                        
                        if ((this.reportParams.ApprovedValue == 2) && (reportParams.ApprovedUserName != "dummy"))
                        {
                            AddGridRow(summaryGrid, "Software Version:", programVersion);
                            AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                            AddGridRow(summaryGrid, "Approval Status:", "Approved");
                            AddGridRow(summaryGrid, "Data Creator:", reportParams.CheckInUser);
                            AddGridRow(summaryGrid, "Date Created:", reportParams.CheckInDate);
                            AddGridRow(summaryGrid, "Approved By:", reportParams.ApprovedUserName);
                            AddGridRow(summaryGrid, "Approval Date:", reportParams.ApprovedDate);
                        }
                        else if (this.reportParams.ApprovedValue == 2)
                        {
                            AddGridRow(summaryGrid, "Software Version:", programVersion);
                            if (reportParams.ApprovedVersion != null)
                                AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                            AddGridRow(summaryGrid, "Approval Status:", "Approved");
                        }
                        else if (this.reportParams.ApprovedValue == 1)
                        {
                            AddGridRow(summaryGrid, "Software Version:", programVersion);
                            if (reportParams.ApprovedVersion != null)
                                AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);

                            if ((reportParams.ApprovedUserName != null)&&(reportParams.ApprovedUserName != "dummy"))
                                AddGridRow(summaryGrid, "Currently Worked On By:", reportParams.ApprovedUserName);
                            
                            AddGridRow(summaryGrid, "Approval Status:", "Unapproved");
                        }
                        break;                                             
                    
                    case "ReportNotes":             
                        // Unlike AddSummary, every ReportNotes element before the stop element
                        // adds a row, and null values are skipped.
                        string reportText = GetElementValue(reader);
                        if (reportText != null)
                            AddGridRow(summaryGrid, "General Notes:", reportText);
                        break;
                   
                    // Read Background Settings
                    //
                    case "Method":
                        AddChannelHeader(backgroundGrid, currentChannel);
                        // backgroundType keeps the latest Method value for the parameter cases
                        // below. Rolling Disc is displayed as Rolling Ball, while every other
                        // method name is shown as read.
                        if((backgroundType = GetElementValue(reader)) == "Rolling Disc")
                        {
                            AddGridRow(backgroundGrid, "Background Type:", "Rolling Ball");
                        }
                        else
                            AddGridRow(backgroundGrid, "Background Type:", backgroundType);
                        break;
                    
                    case "RollingBallRadius":
                        // Each background parameter is written only when it belongs to the latest
                        // Method; otherwise the element is skipped.
                        if (backgroundType == "Rolling Disc")
                        {
                            AddGridRow(backgroundGrid, "Rolling Ball Radius:", GetElementValue(reader));
                        }
                        break;
                    
                    case "ValleySlope":
                        if (backgroundType == "Valley to Valley")
                            AddGridRow(backgroundGrid, "Valley Slope:", GetElementValue(reader)); 
                        break;
                    
                    case "BackgroundRectangle":
                        if (backgroundType == "Image Rectangle" || backgroundType == "Image Stripe")
                        {
                            AddGridRow(backgroundGrid, "Rectangle:", GetRectangleValues(reader));
                        }         
                        break;
                    
                    // Read Band Detection Settings                     
                    //
                    case "MinimumSlope":
                        AddChannelHeader(bandDetectGrid, currentChannel);
                        currentChannel ++;

                        string minSlope = GetElementValue(reader);
                        // A MinimumSlope of 65535 clears the band flag. The detection rows are
                        // then replaced by a single No row, and NoiseFactor, PercentMaxPeak and
                        // MaxPeakMeasure are skipped.
                        if (minSlope == "65535")
                            band = false;

                        if (band)
                        {
                            AddGridRow(bandDetectGrid, "Automatic Detection:", "Yes");
                            AddGridRow(bandDetectGrid, "Minimum Band Slope:", minSlope);
                        }
                        else
                            AddGridRow(bandDetectGrid, "Automatic Detection:", "No");
                        break;
                    
                    case "NoiseFactor":
                        if (band)
                            AddGridRow(bandDetectGrid, "Median Filter:", GetElementValue(reader));
                        break;
                    
                    case "PercentMaxPeak":
                        if (band)
                            AddGridRow(bandDetectGrid, "Percentage Maximum Peak:", GetElementValue(reader));
                        break;
                    
                    case "MaxPeakMeasure":
                        if (band)
                            AddGridRow(bandDetectGrid, "Maximum Peak Measure:", GetElementValue(reader));
                        break;
                    
                    case "EdgeMethod":
                        // manualPick holds the edge method for the EdgeParameter that follows.
                        // Methods other than Fixed Width or Percentage show no parameter row.
                        manualPick = GetElementValue(reader);
                        AddGridRow(bandDetectGrid, "Edge Detection Method:", manualPick);
                        break;
                    
                    case "EdgeParameter":
                        if (manualPick == "Fixed Width")
                            AddGridRow(bandDetectGrid, "Fixed Width pixels:", GetElementValue(reader));                           
                        else if (manualPick == "Percentage")
                            AddGridRow(bandDetectGrid, "Percentage:", GetElementValue(reader));                        
                        break;
                    
                    case "BandsEdited":
                        // Any value other than the exact text True, including an empty element, is
                        // reported as No.
                        if (GetElementValue(reader) == "True")
                        {
                            AddGridRow(bandDetectGrid, "Band Positions Edited:", "Yes");
                        }
                        else
                            AddGridRow(bandDetectGrid, "Band Positions Edited:", "No");
                        break;
                    
                    // Read Additional Lane Data
                    //
                    case "AdditionalLaneData":
                        // ReadAdditionalLaneData consumes elements up to ChannelLane and adds its
                        // rows to this lane's Summary grid.
                        ReadAdditionalLaneData(reader);
                        break;                                       
                    
                    case "Band":
                        // Any Band element before the stop element marks the lane as having bands,
                        // so AddBandTable will build the band grids.
                        bands = true;
                        break;                       

                    case "NumberOfRefLaneChanges":
                        // Read is tested before done, so one further node is consumed after
                        // NumberOfRefLaneChanges before control returns to AddLaneSummary.
                        done = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Reads additional lane/gel settings.
        /// </summary>
        /// <param name="reader">XML reader.</param>
        private void ReadAdditionalLaneData(XmlTextReader reader)
        {
            // numberColumns pairs each Value element with schemaTitles by position: the third
            // Value gets the third title. More Value elements than titles make the ArrayList
            // indexer throw ArgumentOutOfRangeException, which the callers do not catch.
            int numberColumns = 0;
            bool headersAndData = false;

            bool done = false;

            // done is tested before Read, so the loop stops right at ChannelLane without consuming
            // another node, and ReadLaneOnly's loop moves on from there.
            while (!done && reader.Read())
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                switch (reader.Name)
                {
                    case "Data":
                        headersAndData = GetElementValue(reader) == "True";
                        break;

                    case "Value":
                        string value = string.Empty;
                        // When Data is not True, each Value still adds a row, but with an empty
                        // value, so the titles always appear.
                        if (headersAndData)
                            value = GetElementValue(reader);
                        
                        AddGridRow(summaryGrid, schemaTitles[numberColumns].ToString(), value);
                        numberColumns++;

                        break;

                    case "ChannelLane":
                        done = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Adds a channel sub-heading if more than one channel is used.
        /// </summary>
        private void AddChannelHeader(IGrid grid, int channelIndex)
        {
            // With one channel no headers are added. From channel 2 onward, a blank spacer row
            // separates the channel blocks; for example, channel 2 adds a blank row and then the
            // Channel 2 row.
            if (numberChannels == 1)
                return;

            if (channelIndex > 1)
                AddGridRow(grid, " ", string.Empty); // add gap

            AddChannelGridRow(grid, string.Format(CultureInfo.InvariantCulture, "Channel {0}", channelIndex));         
        }
        #endregion

        #region Read Xml Lane Data file
        /// <summary>
        /// Locates the next lane number in the experiment file.
        /// </summary>
        /// <param name="reader"> XML reader</param>
        private static int FindLaneInXmlFile(XmlTextReader reader)
        {
            // Scans forward to the next Number element and returns its integer value. If the file
            // ends first, number stays empty and Convert.ToInt32 throws FormatException, which is
            // not among the exceptions the callers catch.
            string number = string.Empty;

            while (number.Length == 0 && reader.Read())
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                if (reader.Name == "Number")
                    number = GetElementValue(reader);
            }

            return Convert.ToInt32(number, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads band data in Experiment File.
        /// </summary>
        /// <param name="laneNumber">The current lane.</param>
        /// <returns>Returns true on success. </returns>
        public bool ReadBandData(int laneNumber)
        {
            // Makes a fresh pass over the file and skips the Lane right after a ReferenceLane, as
            // AddLaneSummary does. It hands the matching lane to ReadLane, returns false on a
            // malformed or missing file, and CreateReport ignores the result.
            bool laneSection = false;
           
            try
            {
                using (XmlTextReader reader = new XmlTextReader(this.reportParams.ExperimentFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    reader.XmlResolver = null;

                    while (reader.Read())
                    {
                        if (reader.NodeType != XmlNodeType.Element)
                            continue;                           

                        switch (reader.Name)
                        {
                            case "ReferenceLane":
                                laneSection = true;
                                continue;

                            case "Lane":
                                if (laneSection)
                                {
                                    laneSection = false;
                                    continue;
                                }
                                break;

							default:
                                // Every other element restarts the loop, so only a non-reference
                                // Lane element reaches the lane number lookup below.
                                continue;
                        }

                        // is this the lane we want?
                        int currentLane = FindLaneInXmlFile(reader);

                        if (currentLane == laneNumber)
                        {
                            // ReadLane consumes only up to MatchedRefLaneName, so the scan then
                            // continues and later lanes are still checked by number.
                            ReadLane(reader);       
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
        /// Reads lane element from an experiment file.
        /// </summary>
        /// <param name="reader">The lane XML reader.</param>
        private void ReadLane(XmlTextReader reader)
        {            
            // currentChannel counts ChannelLane elements from 1, and a Band before any ChannelLane
            // gets channel 0. firstBand is true for the first band of each channel, so only that
            // row carries the Channel label.
            int currentChannel = 0;
            bool firstBand = true;

            bool done = false;

            while (reader.Read() && !done) 
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                switch (reader.Name)
                {
                    case "ChannelLane":
                        currentChannel ++;
                        if (currentChannel > 1)
                            firstBand = true;
                        break; 

                    case "Band":
                     	ReadBand(reader, currentChannel, firstBand);
                        firstBand = false;
                        break;
						
 					case "MatchedRefLaneName":
						// MatchedRefLaneName ends the lane's band data; the stop is checked after
						// the next Read, so one more node is consumed.
						done = true;
                        break;
				}
            }
        }

        /// <summary>
        /// Reads band element from an experiment file.
        /// </summary>
        /// <param name="reader">XML reader.</param>
        /// <param name="channelIndex">The channel index (there is one band element for each channel).</param>
        /// <param name="firstBand">True if this is the first band row in the table.</param>
        private void ReadBand(XmlTextReader reader, int channelIndex, bool firstBand)
        {
            // Band fields absent from the element keep these defaults: empty text and zero
            // numbers, so their columns show blank cells or 0.00.
            string bandNumber = string.Empty;
            string bandName = string.Empty;
            string bandPid = string.Empty;
            string bandPos = string.Empty;
            string bandPosMm = string.Empty;
            string bandPosInch = string.Empty;
            string bandXCoord = string.Empty;
            string bandYCoord = string.Empty;
            string bandWidth = string.Empty;
            string bandArea = string.Empty;
            string bandCalcVol = string.Empty;
            string bandNorm = string.Empty;
            string bandMW = string.Empty;
            string bandRf = string.Empty;

            string bandPer = string.Empty;
            string bandPerCalib = string.Empty;
            string bandPerNorm = string.Empty;
            string lanePer = string.Empty;

            string bandCalibCurve = string.Empty;
            string bandPickID = string.Empty;
            string bandPickCoords = string.Empty;
            double bandOD = 0;
            double bandOD_BG = 0;
            double peakHeight = 0;
            double peakHeightBackground = 0;

            double widthHalfMax = 0;
            int leftEdge = 0;
            int rightEdge = 0;

            bool done = false;

			while (reader.Read() && !done) // Read XML Lane Data file.
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                switch (reader.Name)
                {
                    case "Number":
                        bandNumber = GetElementValue(reader);
                        break;

                    case "Name":
                        bandName = GetElementValue(reader);
                        break;

                    case "PID":
                        bandPid = GetElementValue(reader);
                        break;

					case "PixelPosition":
                        bandPos = GetElementValue(reader);
                        break;

                    case "PixelPositionMM":                        
                        // Numbers are parsed with the invariant culture and shown with the current
                        // culture. A value of -1 or less shows as a dash: -1 gives "-", and 12.5
                        // gives "12.50" in an English culture.
                        double millimetres = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        if (millimetres > -1)
                            bandPosMm =
                                millimetres.ToString("#0.00", CultureInfo.CurrentCulture);
                        else
                            bandPosMm = "-";
                        break;

                    case "PixelPositionInch":                        
                        double inches = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        if (inches > -1)
                            bandPosInch =
                                inches.ToString("#0.00", CultureInfo.CurrentCulture);
                        else
                            bandPosInch = "-";
                        break;

                    case "XCoord":
                        bandXCoord = GetElementValue(reader);
                        break;

                    case "YCoord":
                        bandYCoord = GetElementValue(reader);
                        break;

                    case "PeakHeight":
                        peakHeight = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;
                       
                    case "PeakHeightBackground":
                        peakHeightBackground = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "Area":
                        bandArea = GetElementValue(reader);
                        break;

                    case "RawVolume":
                        bandOD = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "RawVolumeBackground":
                        bandOD_BG = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "GaussianVolume":
                        // The Gaussian volume is stored in bandWidth, which is what the Gaussian
                        // Vol columns read below.
                        bandWidth = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.00", CultureInfo.CurrentCulture);
                        break;

                    case "CalibratedVolume":
                        double calib = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);

                        // The calibrated volume uses the same dash rule as the positions: only
                        // values above -1 are formatted.
                        if (calib > -1)
                           bandCalcVol = 
                            calib.ToString("#0.00", CultureInfo.CurrentCulture);
                        else
                            bandCalcVol = "-";
                        break;

                    case "NormalisedVolume":
                        bandNorm = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.00", CultureInfo.CurrentCulture);
                        break;

                    case "Rf":
                        bandRf = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                        break;

					case "MolecularSize":
                        double size = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);

                        // Molecular size uses >= 0 rather than > -1, so any negative value, such
                        // as -0.5, shows as a dash.
                        if (size >= 0)
                            bandMW = 
                                size.ToString("#0.000", CultureInfo.CurrentCulture);
                        else
                            bandMW = "-";
                        break;

                    case "BandPer":
                        bandPer = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                        break;

                    case "BandPerCalibrated":
                        bandPerCalib = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                        break;

                    case "BandPerNormalised":
                        bandPerNorm = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                        break;

                    case "LanePer":
                        lanePer = 
                            Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#0.000", CultureInfo.CurrentCulture);
                        break;         

                    case "CalibrationCurve":
                        bandCalibCurve = GetElementValue(reader);
                        // Only the exact text -1 is replaced by a dash; any other curve value
                        // passes through unchanged.
                        if (bandCalibCurve == "-1")
                            bandCalibCurve = "-";
                        break;
                     
                    case "PickID":
                        bandPickID = GetElementValue(reader);
                        break;

                    case "PickCoord":
                        bandPickCoords = GetElementValue(reader);
                        break;

                    case "WidthHalfMax":
                        widthHalfMax = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "LeftEdge":
                        leftEdge = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "RightEdge":
                        rightEdge = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "MatchEdited":
                        // MatchEdited ends the band, and one more node is consumed before the loop
                        // exits because Read is evaluated first.
                        done = true;
                        break;
                }
            }

            // The band's rows must exist before AddTableValue runs, since it writes into row1 to
            // row4.
            AddBandRows(channelIndex, firstBand, bandNumber);

            // columnCount is the column's position in LaneTableColumns and picks the grid in
            // AddTableValue. It advances even for names not matched below, so those columns get no
            // cell, but later columns stay in their grid.
            int columnCount = 0;
            foreach (string column in reportParams.LaneTableColumns)
            {
                string val = column;
                // Names with bracketed units are folded. Any name containing Norm'd Vol( or Calib
                // Vol( shows the calibrated volume, and any containing pI or Base shows the
                // molecular size; for example, Norm'd Vol(ng) shows bandCalcVol, while plain
                // Norm'd Vol shows bandNorm.
                if (val.Contains("Norm'd Vol("))
                    val = "Calib Vol";
                else if (val.Contains("Calib Vol("))
                    val = "Calib Vol";

                if (val.Contains("pI"))
                    val = "MW";
                else if (val.Contains("Base"))
                    val = "MW";

                switch (val)
                {
                    case "Volume(IOD)":
                    case "Volume":
                        // bandOD holds the RawVolume value, formatted here with two decimals.
                        AddTableValue(columnCount, bandOD.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "Gaussian Vol(IOD)":
                    case "Gaussian Vol":
                        AddTableValue(columnCount, bandWidth);
                        break;

                    case "Position":
                        AddTableValue(columnCount, bandPos);
                        break;

                    case "Position (mm)":
                        AddTableValue(columnCount, bandPosMm);
                        break;

                    case "Position (Inches)":
                        AddTableValue(columnCount, bandPosInch);
                        break;

                    case "Area":
                        AddTableValue(columnCount, bandArea);
                        break;

                    case "Band %":
                        AddTableValue(columnCount, bandPer);
                        break;

                    case "Band %(Calib)":
                    case "Band %(Norm)":
                        AddTableValue(columnCount, bandPerCalib);
                        break;

                    case "Band %(Norm'd)":
                        AddTableValue(columnCount, bandPerNorm);
                        break;

                    case "X Coord (pels)":
                        AddTableValue(columnCount, bandXCoord);
                        break;

                    case "Y Coord (pels)":
                        AddTableValue(columnCount, bandYCoord);
                        break;

                    case "Lane %":
                        AddTableValue(columnCount, lanePer);
                        break;

                    case "Peak Height(OD)":
                    case "Peak Height":
                        AddTableValue(columnCount, peakHeight.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "Peak+BkGnd(OD)":
                    case "Peak+BkGnd":
                        // Peak plus background: a PeakHeight of 1.20 and a PeakHeightBackground of
                        // 0.30 give 1.50.
                        double total = peakHeight + peakHeightBackground;
                        AddTableValue(columnCount, total.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "Rf":
                        AddTableValue(columnCount, bandRf);
                        break;

                    case "Name":
                        AddTableValue(columnCount, bandName);
                        break;

                    case "PID":
                        AddTableValue(columnCount, bandPid);
                        break;

                    case "Vol+BkGnd(IOD)":
                    case "Vol+BkGnd":
                        // Volume plus background: a RawVolume of 10.00 and a RawVolumeBackground
                        // of 2.50 give 12.50.
                        double sum = bandOD + bandOD_BG;
                        AddTableValue(columnCount, sum.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "BkGnd(IOD)":
                    case "BkGnd":
                        AddTableValue(columnCount, bandOD_BG.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "Norm'd Vol":
                        AddTableValue(columnCount, bandNorm);
                        break;

                    case "Calib Vol":
                        AddTableValue(columnCount, bandCalcVol);
                        break;

                    case "Calib Curve":
                        AddTableValue(columnCount, bandCalibCurve);
                        break;

                    case "Pick ID":
                        AddTableValue(columnCount, bandPickID);
                        break;

                    case "Pick Coords":
                        AddTableValue(columnCount, bandPickCoords);
                        break;

					case "MW":
                    case "MW (kd)":
                        AddTableValue(columnCount, bandMW);
                        break;

                    case "FWHM":
                    case "FWHM (mm)":
                        // Converts pixels to millimetres: 20 pixels at 10000 pixels per meter give
                        // 20 × 1000 / 10000 = 2.00. With no positive resolution, the pixel value
                        // is shown.
                        if (this.tiffPixelsPerMeter > 0)
                            widthHalfMax = widthHalfMax * 1000.0/this.tiffPixelsPerMeter;
                        AddTableValue(columnCount, widthHalfMax.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;

                    case "Width":
                    case "Width (mm)":
                        // The band width is the edge difference. Edges 100 and 130 give 30 pixels,
                        // or 3.00 at 10000 pixels per meter.
                        double width = (double)rightEdge  - (double)leftEdge;
                        if (this.tiffPixelsPerMeter > 0)
                            width = ((double)rightEdge  - (double)leftEdge)*1000.0/this.tiffPixelsPerMeter;
                        AddTableValue(columnCount, width.ToString("#0.00", CultureInfo.CurrentCulture));
                        break;
                }
                columnCount++;
            }
        }

        /// <summary>
        /// Adds the correct line up of cell rows depending on the column order.
        /// </summary>
        /// <param name="channelIndex">The current channel number.</param>
        /// <param name="firstBand">True if this is the first band row in the table.</param>
        /// <param name="number">Band number.</param>
        private void AddBandRows(int channelIndex, bool firstBand, string number)
        {
            // Creates one row per band grid using the same count tests as AddBandTable, so every
            // grid that exists gets a row with the same leading Channel and Band No cells.
            row1 = bandTableGrid1.AddRow();
            AddChannelValue(channelIndex, firstBand, row1);
            AddValue(row1, number);

            if (reportParams.LaneTableColumns.Count > columnsPerTable)
            { 
                row2 = bandTableGrid2.AddRow();
                AddChannelValue(channelIndex, firstBand, row2);
                AddValue(row2, number);
            }
            if (reportParams.LaneTableColumns.Count > columnsPerTable * 2)
            { 
                row3 = bandTableGrid3.AddRow();
                AddChannelValue(channelIndex, firstBand, row3);
                AddValue(row3, number);
            }
            if (reportParams.LaneTableColumns.Count > columnsPerTable * 3)
            { 
                row4 = bandTableGrid4.AddRow();
                AddChannelValue(channelIndex, firstBand, row4);
                AddValue(row4, number);
            }
        }

        /// <summary>
        /// Adds no cell for single-channel data, matching grids that have no Channel column.
        /// Otherwise it labels only the first band of a channel and puts a blank in the rest.
        /// </summary>
        private void AddChannelValue(int channelIndex, bool firstBand, IRow row)
        {
            if (numberChannels == 1)
                return;

            if (firstBand)
                AddValue(row, string.Format(CultureInfo.InvariantCulture, "Channel {0}", channelIndex));
            else
                AddValue(row, " ");
        }

        /// <summary>
        /// Sends a value to the row of the grid that holds its column. With 6 per grid, column 7
        /// gives 7 &lt; 12 and goes to row2, while column 20 fails every test and goes to row4.
        /// </summary>
        private void AddTableValue(int columnCount, string value)
        {
            if (columnCount < columnsPerTable)
                AddValue(row1, value);
            else if (columnCount < columnsPerTable * 2)
                AddValue(row2, value);
            else if (columnCount < columnsPerTable * 3)
                AddValue(row3, value);
            else
                AddValue(row4, value);
        }

        #endregion

        #region Read Xml Lane Data for the gel file
        /// <summary>
        /// Reads lane element from an experiment file.
        /// </summary> 
        public bool ReadLaneData()
        {
            // Every non-reference Lane becomes one row per channel in the lane tables, in file
            // order, with no lane number filter.
            bool laneSection = false;

            try
            {
                using (XmlTextReader reader = new XmlTextReader(this.reportParams.ExperimentFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    reader.XmlResolver = null;

                    while (reader.Read())
                    {
                        if (reader.NodeType != XmlNodeType.Element)
                            continue;

                        switch (reader.Name)
                        {
                            case "ReferenceLane":
                                laneSection = true;
                                continue;

                            case "Lane":
                                if (laneSection)
                                {
                                    laneSection = false;
                                    continue;
                                }
                                break;
 
                            default:
                                continue;
                        }                     

                        // ReadLaneForGel consumes the lane up to MatchedRefLaneName, and the scan
                        // then continues to the next Lane element.
                        ReadLaneForGel(reader);                        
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
        /// Opens the channel 1 row before any ChannelLane is seen. When ChannelLane elements 2, 3
        /// and 4 arrive, it writes the open row and opens one in the next channel's grid; the last
        /// open row is written after the loop.
        /// </summary>
        private void ReadLaneForGel(XmlTextReader reader)
        {                 
            double volume = 0;
            string name = string.Empty;
            double laneVolume = 0;
            int currentChannel = 0;
            bool done = false;

            int numberBands = 0;            

            // The row goes into laneTableGrid1, which AddLaneTable must have created first.
            IRow currentRow = laneTableGrid1.AddRow();

            while (reader.Read() && !done) 
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                switch (reader.Name)
                {
                    case "LaneName":
                        name = GetElementValue(reader);
                        break;

                    case "ChannelLane":
                        currentChannel ++;
                        
                        switch (currentChannel)
                        {
                            case 2:
                                AddLaneRow(currentRow, name, numberBands, volume, laneVolume);
                                currentRow = laneTableGrid2.AddRow();
                                break;

                            case 3:
                                AddLaneRow(currentRow, name, numberBands, volume, laneVolume);
                                currentRow = laneTableGrid3.AddRow();
                                break;

                            case 4:
                                AddLaneRow(currentRow, name, numberBands, volume, laneVolume);
                                currentRow = laneTableGrid4.AddRow();
                                break;
                        }
                        // Band count and summed volume restart at each ChannelLane. Example:
                        // channel 1 bands with RawVolume 1.5, 2.0 and 0.5 give Bands 3 and Band
                        // Volume 4.00.
                        numberBands = 0;
                        volume = 0;
                        break;

                    case "TotalRawLaneVolume":
                        // The lane volume is kept until the next TotalRawLaneVolume element and
                        // written with each channel row.
                        laneVolume = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;                     

                    case "Band":
                        // The static ReadBand overload consumes the band up to MatchEdited and
                        // returns its RawVolume.
                        volume += ReadBand(reader);
                        numberBands ++;
                        break;

					case "MatchedRefLaneName":
						done = true;
                        break;
				}
            }
            // The row for the last channel seen, or for channel 1 when there is only one, is
            // written here after the lane ends.
            AddLaneRow(currentRow, name, numberBands, volume, laneVolume);
        }

        /// <summary>
        /// Writes the four cells in column order: the name aligned left, the band count, and the
        /// two volumes with two decimals in the current culture, such as 3 and 4.00.
        /// </summary>
        private static void AddLaneRow(IRow row, string name, IConvertible numberBands, IFormattable volume, IFormattable laneVolume)
        {  
            AddValueLeft(row, name);
            AddValue(row, numberBands.ToString(CultureInfo.CurrentCulture));
            AddValue(row, volume.ToString("#0.00", CultureInfo.CurrentCulture));                       
            AddValue(row, laneVolume.ToString("#0.00", CultureInfo.CurrentCulture));  
        }

        /// <summary>
        /// Returns the last RawVolume seen before MatchEdited, or 0 when the band has none; unlike
        /// the instance ReadBand, it writes nothing to the report.
        /// </summary>
        private static double ReadBand(XmlTextReader reader)
        {  
            double volume = 0;

            bool done = false;
            // Read is evaluated before done, so one node past MatchEdited is consumed before the
            // volume is returned.
            while (reader.Read() && !done) // Read XML Lane Data file.
            {
                if (reader.NodeType != XmlNodeType.Element)
                    continue;

                switch (reader.Name)
                {
                    case "RawVolume":
                        volume = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                        break;

                    case "MatchEdited":
                        done = true;
                        break;
                }
            } 
            return volume;
        }
        #endregion
    }
}
