/*
 * Builds the report section for one named reference lane from an XML results file by reading the
 * file twice. The first pass writes the title and a summary grid. It also sets flags for whether
 * band names and PIDs were edited and whether the lane has bands. The second pass fills a band
 * table whose columns were chosen from those flags. CreateReportSection must run these steps in
 * this order, because both the header and each row's cells depend on the same flags.
 */
using System;
using System.Xml;
using System.Globalization;
using System.IO;

using Obmevel.Report.Grid;
using Obmevel.Report.Section;

namespace CfrPart11
{
    internal class RefLaneReportSection : ReportSection
    {
        /// <summary>
        /// Lane set by the last CreateReportSection call, compared exactly with ReferenceLaneName
        /// element values in both passes.
        /// </summary>
        private string laneName;

        /// <summary>
        /// Set when a Band element is met while scanning the chosen lane in the first pass; without
        /// it no band table or title is added.
        /// </summary>
        private bool bands;
        /// <summary>
        /// Set from BandNamesEdited and BandPIDEdited; each one adds a header column in
        /// AddBandTable and makes ReadBand emit the matching cell.
        /// </summary>
        private bool bandNames, bandPID;

        private IGrid summaryGrid;

        private IGrid bandTableGrid;

        public RefLaneReportSection(string xmlFileName) : base(xmlFileName)
        {
        }

        public void CreateReportSection(string newLaneName, ISection newSection)
        {
            laneName = newLaneName;
            SetReportSection(newSection);
            AddLaneSummary();
            AddBandTable();
            ReadBandData();
        }

        private void AddBandTable()
        {
            if (!bands)
            {
                return;
            }

            AddGap();
            var grid = section.AddText();
            grid.Style = subTitleStyle;
            grid.AddContent(Properties.Resources.BandTableTitle);

            bandTableGrid = section.AddGrid();
            bandTableGrid.AddHeader().Repeat = true;
            
            // Column order must match the order in which ReadBand adds cells: Band, optional Name,
            // optional PID, Position, Rf, Molecular Size.
            AddColumn(bandTableGrid, "Band");

            if (bandNames)
            {
                AddColumn(bandTableGrid, "Name");
            }
            if (bandPID)
            {
                AddColumn(bandTableGrid, "PID");
            }
            AddColumn(bandTableGrid, "Position");
            AddColumn(bandTableGrid, "Rf");
            AddColumn(bandTableGrid, "Molecular Size");
        }

        private void AddLaneSummary()
        {
            AddGap();
            // The text block is added before the summary grid but filled only when GelFileName is
            // read, so the title still appears above the summary rows.
            var grid = section.AddText();
            AddResultsGrid(out summaryGrid, "Summary");

            // A malformed or missing XML file ends this pass quietly and keeps whatever rows and
            // flags were gathered so far.
            try
            {
                using (XmlTextReader reader = new XmlTextReader(xmlFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "GelFileName":
                                    grid.Style = titleStyle;
                                    grid.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.RefLaneAuditReportTitle, GetElementValue(reader), laneName) );
                                    break;
                                case "SyntheticReferenceLane":
                                    // Compares case-sensitively with "True", so any other text,
                                    // including "true", reports No.
                                    if (GetElementValue(reader) == "True")
                                    {
                                        AddGridRow(summaryGrid, "Synthetic Reference Lane:", "Yes");
                                        break;
                                    }
                                    AddGridRow(summaryGrid, "Synthetic Reference Lane:", "No");
                                    break;
                                case "BandNamesEdited":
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
                                case "ReferenceLaneName":
                                    // Only the matching lane's block is scanned for origin,
                                    // deleted positions and bands; the outer loop then resumes
                                    // where that scan stopped.
                                    if (GetElementValue(reader) == laneName)
                                    {
                                        ReadLaneOnly(reader);
                                    }
                                    break;
                            }
                        }
                    }
                }
            }
            catch (XmlException) { }
            catch (FileNotFoundException) { }
        }

        private void ReadLaneOnly(XmlTextReader reader)
        {
            bool done = false;

            // Scans forward from the lane name until NumberOfRefLaneChanges, adding summary rows
            // and noting whether any Band occurs.
            while (reader.Read() && !done)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Origin":
                            AddGridRow(summaryGrid, "Origin:", GetElementValue(reader));
                            break;
                        case "DeletedBandPosition":
                            AddGridRow(summaryGrid, "Deleted Band Position:", GetElementValue(reader));
                            break;
                        case "Band":
                            bands = true;
                            break;
                        case "NumberOfRefLaneChanges":
                            done = true;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Second pass: reopens the file and, for each ReferenceLaneName equal to laneName, adds
        /// band rows. It returns false if the XML is malformed or missing.
        /// </summary>
        public bool ReadBandData()
        {
            try
            {
                using (XmlTextReader reader = new XmlTextReader(xmlFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name == "ReferenceLaneName" && GetElementValue(reader) == laneName)
                        {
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

        private void ReadLane(XmlTextReader reader)
        {
            bool bandsFinished = false;

            // Band elements are read until RfLineValues, which marks the end of this lane's band
            // list.
            while (reader.Read() && !bandsFinished)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Band":
                            ReadBand(reader);
                            break;
                        case "RfLineValues":
                            bandsFinished = true;
                            break;
                    }
                }
            }
        }

        private void ReadBand(XmlTextReader reader)
        {
            // Each band gets one row, and its cells are appended in header order. Position, Rf and
            // Molecular Size are held back until later elements supply them.
            var row = bandTableGrid.AddRow();
            string position = String.Empty;
            var molecularSize = String.Empty;
            var rf = String.Empty;
            var ended = false;
            while (reader.Read() && !ended)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "Number":
                            // Only the Position cell ever passes a third argument that can be
                            // true: the parsed BandManuallyAdded value.
                            AddValue(row, GetElementValue(reader),false);
                            break;
                        case "Name":
                            // When names are not shown, no cell is added, which keeps the row
                            // aligned with the header built in AddBandTable.
                            if (!bandNames)
                            {
                                break;
                            }
                            AddValue(row, GetElementValue(reader), false);
                            break;
                        case "PID":
                            if (!bandPID)
                            {
                                break;
                            }
                            AddValue(row, GetElementValue(reader), false);
                            break;
                        case "PixelPosition":
                            position = GetElementValue(reader);
                            break;
                        case "MolecularSize":
                            var value = GetElementValue(reader);
                            // "-1" shows as N/A. Otherwise the value is parsed invariantly, so
                            // "1234.5" shows as 1,234.500 under an en-US current culture.
                            molecularSize = value == "-1" 
                                ? "N/A" 
                                : Convert.ToDouble(value, CultureInfo.InvariantCulture).ToString("#,#0.000", CultureInfo.CurrentCulture);
                            break;
                        case "Rf":
                            rf = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture).ToString("#,#0.000", CultureInfo.CurrentCulture);
                            break;
                        case "BandManuallyAdded":
                            // Position is written here rather than at PixelPosition, so it lands
                            // after Name and PID; if PixelPosition has not been read yet, the cell
                            // is empty.
                            AddValue(row, position, Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture));
                            break;
                        case "MatchEdited":
                            // MatchEdited ends the band; Rf and size are then appended last, and
                            // they stay empty if absent.
                            ended = true;
                            break;
                    }
                }
            }
            AddValue(row, rf,false);
            AddValue(row, molecularSize, false);
        }
    }
}
