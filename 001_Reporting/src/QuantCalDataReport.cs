/*
 * Builds a PDF report on one quantity calibration curve, chosen by reportParams.CurveNumber, by
 * reading the experiment XML file twice. The first pass, in AddSummary, fills the summary grid
 * and, for the matching QuantityCalibrationCurve element, stores the fit type, its parameters and
 * the band values in bands. After the image and the empty band table, ReadBandData walks the
 * file's lanes and bands again. It adds a row for each one whose lane and band numbers match the
 * next entry of the sorted bands list. Each row compares the stored calibrated volume with the
 * value the curve gives for the raw volume.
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
    class QuantCalDataReport : DataReport
    {
        /// <summary>
        /// Set by ReadCalibrationCurve and matched against the exact fit names in
        /// GetCalculatedValue; null or an unknown name leaves the raw value unchanged there.
        /// </summary>
        private string curveFitType;
        private IGrid summaryGrid;          // Curve summary Grid at top of report
        private IGrid bandTableGrid;        // Band Table grid

        /// <summary>
        /// Each entry converts to a double whose rounded whole part is a lane number and whose next
        /// four decimal places are a band number, as GetLaneNumberOfBand and GetBandNumberOfBand
        /// decode it.
        /// </summary>
        private readonly ArrayList bands = new ArrayList();           // Used to create the band table
        /// <summary>
        /// Values are kept as strings in file order, and GetCalculatedValue reads index 0 as a, 1
        /// as b and 2 as c.
        /// </summary>
        private readonly ArrayList curveParameters = new ArrayList(); // Calibration curve parameters

        public QuantCalDataReport(ReportParameters reportParams, string logoFileName) : base(reportParams, logoFileName)
        {
        }

        /// <summary>
        /// Returns the path of the written PDF. AddSummary must run first, because ReadBandData
        /// needs bands, curveFitType and curveParameters from it, and AddBandTable must create the
        /// grid before rows are added. For gel1.xml and curve 2 the output is gel1_Curve2.pdf in
        /// the experiment file's directory.
        /// </summary>
        public string CreateReport()
        {
            InitialiseReport();
            AddSummary();
            AddImages();
            AddBandTable();
	        ReadBandData();
	        string tempFileName = string.Format(CultureInfo.InvariantCulture, "{0}_Curve{1}.pdf",
                Path.GetFileNameWithoutExtension(reportParams.ExperimentFileName), reportParams.CurveNumber);
            tempFileName = Path.Combine(Path.GetDirectoryName(reportParams.ExperimentFileName), tempFileName);
            report.Publish(tempFileName, FileFormat.PDF);
            return tempFileName;
        }

        /// <summary>
        /// Centres the first bitmap in its own group, so BitmapFileNames needs at least one entry.
        /// </summary>
        private void AddImages()
        {
            AddGap();
            Image mwCurveImage = new Image(reportParams.BitmapFileNames[0]);
            IGroup imageGroup = section.AddGroup();
            imageGroup.Alignment.Horizontal = HorizontalAlignment.Center;
            imageGroup.AddImage(mwCurveImage);
        }

        /// <summary>
        /// The table is created for every report, and its six columns match the six values ReadBand
        /// adds per row.
        /// </summary>
        private void AddBandTable()
        {
            AddGap();
            IText calibrationBandTableTitle = section.AddText();
            calibrationBandTableTitle.Style = subTitleStyle;
            calibrationBandTableTitle.AddContent(Properties.Resources.BandTableTitle);
            bandTableGrid = section.AddGrid();
            bandTableGrid.AddHeader().Repeat = true;
            AddColumn(bandTableGrid, "Lane");
            AddColumn(bandTableGrid, "Band");
            AddColumn(bandTableGrid, "Raw Volume");
            AddColumn(bandTableGrid, "Entered Volume");
            AddColumn(bandTableGrid, "Calculated Volume");
            AddColumn(bandTableGrid, "Difference");
        }

        /// <summary>
        /// Approval rows follow ApprovedValue. A value of 2 with a user other than dummy gives six
        /// rows; 2 otherwise gives the version when present and Approved; 1 gives the version when
        /// present and Unapproved. The file is then read once for the title, notes and chosen
        /// curve, and a malformed or missing file stops the reading while keeping the rows added so
        /// far.
        /// </summary>
        private void AddSummary()
        {
            AddGap();
            IText reportTitleText = section.AddText();
            reportTitleText.Style = titleStyle;
            AddResultsGrid(out summaryGrid, "Summary");
            AddGridRow(summaryGrid, "Curve Number:", reportParams.CurveNumber.ToString(CultureInfo.InvariantCulture));
            if((reportParams.ApprovedValue == 2) && (reportParams.ApprovedUserName != "dummy"))
            {
                AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                AddGridRow(summaryGrid, "Approval Status:", "Approved");
                AddGridRow(summaryGrid, "Data Creator:", reportParams.CheckInUser);
                AddGridRow(summaryGrid, "Date Created:", reportParams.CheckInDate);
                AddGridRow(summaryGrid, "Approved By:", reportParams.ApprovedUserName);
                AddGridRow(summaryGrid, "Approval Date:", reportParams.ApprovedDate);
            }
            else if(reportParams.ApprovedValue == 2)
            {
                if (reportParams.ApprovedVersion != null)
                    AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                AddGridRow(summaryGrid, "Approval Status:", "Approved");
            }
            else if(reportParams.ApprovedValue == 1)
            {
                if (reportParams.ApprovedVersion != null)
                    AddGridRow(summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
                AddGridRow(summaryGrid, "Approval Status:", "Unapproved");
            }
            try
            {
                // Read the experiment file for the xml data
                using (XmlTextReader myReader = new XmlTextReader(reportParams.ExperimentFileName))
                {
                    myReader.WhitespaceHandling = WhitespaceHandling.None;
                    // Curves are counted from 1 in file order, so CurveNumber 2 selects the second
                    // QuantityCalibrationCurve element.
                    int currentCurve = 1;
                    // Only the first ReportNotes element is considered; firstNotes is cleared even
                    // when that text is null, so later notes are never shown.
                    bool firstNotes = true;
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
                                        string.Format(CultureInfo.InvariantCulture, Properties.Resources.QCalCurveDataReportTitle, GetElementValue(myReader)));
                                    break;
                                }
                                case "ReportNotes":
                                {
                                    string text = GetElementValue(myReader);
                                    if (firstNotes && text != null)
                                    {
                                        AddGridRow(summaryGrid, "General Notes:", text);
                                    }
                                    firstNotes = false;
                                    break;
                                }
                                case "QuantityCalibrationCurve":
                                {
                                    if (reportParams.CurveNumber == currentCurve)
                                    {
                                        ReadCalibrationCurve(myReader);
                                    }
                                    currentCurve++;
                                    break;
                                } 
                            }
                        }
                    }
                }
            }
            catch (XmlException)
            {
                return;
            }
            catch (FileNotFoundException)
            {
                return;
            }
        }

        // Reads the fit type, parameters and bands of the calibration curve
        private void ReadCalibrationCurve(XmlTextReader reader)
        {
            // Reads until BandsUsingCurve, collecting every Type, Parameter and Band of the chosen
            // curve in order.
            bool quit = false;
            while (reader.Read() && !quit)
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Type":
                        {
                            curveFitType = GetElementValue(reader);
                            break;
                        }
                        case "Parameter":
                        {
                            curveParameters.Add(GetElementValue(reader));
                            break;
                        }
                        case "Band":
                        {
                        	bands.Add(GetBandValues(reader));
                            break;
                        }
                        case "BandsUsingCurve": // Force a quit if you find this
                        {
                            quit = true;
                            break;
                        }
                    }
                }
            }
            // ReadBandData moves through bands only when the file reaches the lane and band of the
            // current entry, so this order must match the order in which lanes and bands appear in
            // the file; an entry out of that order keeps later entries from being listed.
            bands.Sort();
        }

        // Adds the bands used by the curve to the band table
        public bool ReadBandData()
        {
            // number is the index of the next expected entry in bands and carries over from lane
            // to lane, and ReadLane returns it advanced by the rows it added. The first Lane after
            // a ReferenceLane is skipped as in the lane report. Returns false for a malformed or
            // missing file and true otherwise.
            try
            {
                bool readingReferenceLane = false;
                int number = 0;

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
                                    number = ReadLane(myReader, number);
	                            break;
                                }
                                default:
                                {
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
        /// Returns 0 once index passes the end of bands, which matches no lane numbered other than
        /// 0, so no more rows are added. Convert.ToInt32 rounds to the nearest integer, so 3.0012
        /// gives lane 3.
        /// </summary>
        private int GetLaneNumberOfBand(int index)
        {
            if (index >= bands.Count)
                return 0;
            double nextBand = Convert.ToDouble(bands[index], CultureInfo.InvariantCulture);
            return Convert.ToInt32(nextBand, CultureInfo.InvariantCulture);
        }
	
        /// <summary>
        /// The band number comes from the four decimal places after the lane: 3.0012 times 10000
        /// rounds to 30012, and subtracting 3 times 10000 gives band 12.
        /// </summary>
        private int GetBandNumberOfBand(int index)
        {
            if (index >= bands.Count)
                return 0;
            double nextBand = Convert.ToDouble(bands[index], CultureInfo.InvariantCulture);
            int laneNo = Convert.ToInt32(nextBand, CultureInfo.InvariantCulture);
            return Convert.ToInt32((nextBand * 10000), CultureInfo.InvariantCulture) - (laneNo * 10000);
        }

        /// <summary>
        /// Reads forward to the first Number element and returns its value. Empty text, as when the
        /// file ends first, or non-numeric text makes Convert.ToInt32 throw FormatException, which
        /// ReadBandData does not catch.
        /// </summary>
        private static int FindNumber(XmlTextReader reader)
        {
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

        /// <summary>
        /// A lane other than that of the next expected band is skipped at once with the index
        /// unchanged. Otherwise each Band goes to ReadBand, and the lane stops early when the next
        /// expected band belongs to another lane or MatchedRefLaneName is reached.
        /// </summary>
        private int ReadLane(XmlTextReader reader, int bandIndex)
        {
            int currentIndex = bandIndex;
            int laneNo = FindNumber(reader);
            if (laneNo != GetLaneNumberOfBand(currentIndex))
            {
                return currentIndex;
            }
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
                            currentIndex = ReadBand(reader, currentIndex);
                            if (laneNo != GetLaneNumberOfBand(currentIndex))
                            {
                                quit = true;
                            }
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
            return currentIndex;
        }

        // Reads the raw and calibrated volumes of a band into a row of the band table
        private int ReadBand(XmlTextReader reader, int bandIndex)
        {
	        // A band whose Number differs from the expected band number is not listed and the
	        // index stays the same, so the lane's next Band is compared with the same entry.
	        int currentIndex = bandIndex;
	        if (FindNumber(reader) != GetBandNumberOfBand(currentIndex))
	        {
		        return currentIndex;
	        }
            // Missing volumes stay 0 with empty text, so a row with no raw volume shows the
            // curve's value at 0.
            double calVolume = 0, rawVolume = 0;
            string rawVolumeText = string.Empty, calVolumeText = string.Empty;
	
            bool quit = false;
            while (reader.Read() && !quit)
            {
                // Loop through until it finds that it reads an Element
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "RawVolume":
                        {
                            rawVolume = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                            rawVolumeText = rawVolume.ToString("#0.00", CultureInfo.CurrentCulture);
                            break;
                        }
                        case "CalibratedVolume":
                        {
                            calVolume = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture);
                            calVolumeText = calVolume.ToString("#0.00", CultureInfo.CurrentCulture);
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
	        // The curve is applied to the raw volume, and the difference is calibrated minus
	        // calculated: with Linear (y = a x + b), a = 2 and b = 1, a raw volume of 10 gives 21,
	        // and a calibrated 20.5 gives -0.50.
	        double volCalc = GetCalculatedValue(rawVolume);
	        double volDiff = calVolume - volCalc;
            IRow currentRow = bandTableGrid.AddRow();
	        AddValue(currentRow, GetLaneNumberOfBand(currentIndex).ToString(CultureInfo.InvariantCulture));
	        AddValue(currentRow, GetBandNumberOfBand(currentIndex).ToString(CultureInfo.InvariantCulture));
            AddValue(currentRow, rawVolumeText);
            AddValue(currentRow, calVolumeText);
            AddValue(currentRow, volCalc.ToString("#0.00", CultureInfo.CurrentCulture));
	        AddValue(currentRow, volDiff.ToString("#0.00", CultureInfo.CurrentCulture));
	        // The index advances only after a row is written, so the next Band is compared against
	        // the next entry of bands.
	        currentIndex += 1;
	        return currentIndex;
        }

        /// <summary>
        /// Applies the stored fit to the given value, using curveParameters as a, b and c. The fit
        /// names must match exactly; any other name, or null, returns the value unchanged. Fewer
        /// parameters than the fit uses make the ArrayList indexer throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        private double GetCalculatedValue(double calVolume)
        {
            double outValue = calVolume;
            switch (curveFitType)
            {
                case "Quadratic (y = a x^2 + b x + c)":
                {
                    outValue = calVolume * calVolume * Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture) + 
                                calVolume * Convert.ToDouble(curveParameters[1], CultureInfo.InvariantCulture) +
                                Convert.ToDouble(curveParameters[2], CultureInfo.InvariantCulture);
                    break;
                }
                case "Quadratic (y = a x^2 + b x + 0)":
                {
                    outValue = calVolume * calVolume * Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture) + 
                                calVolume * Convert.ToDouble(curveParameters[1], CultureInfo.InvariantCulture);
                    break;
                }
                case "Linear (y = a x + b)":
                {
                    outValue = calVolume * Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture) + 
                                Convert.ToDouble(curveParameters[1], CultureInfo.InvariantCulture);
                    break;
                }
                case "Linear (y = a x + 0)":
                {
                    outValue = calVolume * Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture);
                    break;
                }
                case "Linear Log (ln y = a x + b)":
                {
                    // The log fits return exp of the linear term: a = 0.1, b = 1 and x = 10 give
                    // exp(2), about 7.39.
                    outValue = Math.Exp(calVolume * 
                                Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture) + 
                                Convert.ToDouble(curveParameters[1], CultureInfo.InvariantCulture));
                    break;
                }
                case "Linear Log (ln y = a x + 0)":
                {
                    outValue = Math.Exp(calVolume * 
                                Convert.ToDouble(curveParameters[0], CultureInfo.InvariantCulture));
                    break;
                }
            }
            return outValue;
        }
    }
}
