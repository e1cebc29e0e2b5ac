/*
 * Reads a report-parameter XML file into read-only values that Program and the report classes use.
 * ParseParameters must be called once before the properties mean anything; until then they hold
 * null, 0 or false. An element with a listed name is taken at any depth. Single values keep the
 * last occurrence, while BitmapFileName and TableField entries accumulate in file order. A missing
 * file or malformed XML is absorbed, so values read before the error are kept and the rest stay at
 * their defaults.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Globalization;
using System.Xml;

namespace Reporting
{
    public class ReportParameters
    {
        /// <summary>
        /// Program deletes each file in this list after the report opens; an empty BitmapFileName
        /// element adds a null entry here.
        /// </summary>
        private readonly List<string> bitmapFileNames = new List<string>();
        private readonly string reportXmlFileName;
        private string reportType;
        private string experimentXmlFileName;
        private string imageBitmapFileName;
        private int numberOfLanes;
        private int laneNumber;
        private int curveNumber;
        /// <summary>
        /// DataReport adds the Unapproved watermark only when this is 1.
        /// </summary>
        private int approvedValue;
        private string approvedUserName;
        private string approvedDate;
        private string approvedVersion;
        private string checkInDate;
        private string checkInUser;
        private string softwareVersion;
        private bool analysisParameters;
        /// <summary>
        /// Holds the TableField texts as strings in file order, with null for empty elements.
        /// </summary>
        private readonly ArrayList laneTableColumns = new ArrayList();

        public ReportParameters(string reportXmlFileName)
        {
            this.reportXmlFileName = reportXmlFileName;
        }

        public string ReportType
        {
            get { return (reportType); }
        }
        public string ExperimentFileName
        {
            get { return (experimentXmlFileName); }
        }
        /// <summary>
        /// The list itself is returned, not a copy, so changes made by callers are seen here too.
        /// </summary>
        public List<string> BitmapFileNames
        {
            get { return (bitmapFileNames); }
        }
        public string ImageBitmapFileName
        {
            get { return (imageBitmapFileName); }
        }
        public int NumberOfLanes
        {
            get { return (numberOfLanes); }
        }
        public int LaneNumber
        {
            get { return (laneNumber); }
        }
        public int CurveNumber
        {
            get { return (curveNumber); }
        }
        public bool AnalysisParameters
        {
            get { return analysisParameters; }
        }
        public int ApprovedValue
        {
            get { return approvedValue; }
        }
        public string ApprovedUserName
        {
            get { return approvedUserName; }
        }
        public string ApprovedDate
        {
            get { return approvedDate; }
        }
        public string ApprovedVersion
        {
            get { return approvedVersion; }
        }
        public string CheckInDate
        {
            get { return checkInDate; }
        }
        public string CheckInUser
        {
            get { return checkInUser; }
        }
        public string SoftwareVersion
        {
            get { return softwareVersion; }
        }
        public ArrayList LaneTableColumns
        {
            get { return laneTableColumns; }
        }
        /// <summary>
        /// The whole file is read in one pass. After GetElementValue returns, the reader is past
        /// that element's text and the loop continues from there.
        /// </summary>
        public void ParseParameters()
        {
            try
            {
                using (var reader = new XmlTextReader(reportXmlFileName))
                {
                    reader.WhitespaceHandling = WhitespaceHandling.None;
                    while (reader.Read())
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Names are matched case-sensitively exactly as written here, for
                            // example ShowAnalysisParmeters and CheckinDate; an element spelled
                            // any other way is ignored.
                            switch (reader.Name)
                            {
                                case "ReportType":
                                    reportType = GetElementValue(reader);
                                    break;
                                case "ExperimentFileName":
                                    experimentXmlFileName = GetElementValue(reader);
                                    break;
                                case "NumberOfLanes":
                                    // An empty element gives 0. Non-numeric text throws a
                                    // FormatException, which the catch blocks below do not handle;
                                    // the same holds for the other integer fields.
                                    numberOfLanes = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                                    break;
                                case "BitmapFileName":
                                    bitmapFileNames.Add(GetElementValue(reader));
                                    break;
                                case "ImageBitmapFileName":
                                    imageBitmapFileName = GetElementValue(reader);
                                    break;
                                case "LaneNumber":
                                    laneNumber = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                                    break;
                                case "CurveNumber":
                                    curveNumber = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                                    break;
                                case "ShowAnalysisParmeters":
                                    // Convert.ToBoolean accepts "true" or "false" in any letter
                                    // case, and an empty element gives false.
                                    analysisParameters = Convert.ToBoolean(GetElementValue(reader), CultureInfo.InvariantCulture);
                                    break;
                                case "Approved":
                                    approvedValue = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
                                    break;
                                case "ApprovedUserName":
                                    approvedUserName = GetElementValue(reader);
                                    break;
                                case "ApprovedDate":
                                    approvedDate = GetElementValue(reader);
                                    break;
                                case "ApprovedVersion":
                                    approvedVersion = GetElementValue(reader);
                                    break;
                                case "CheckinDate":
                                    checkInDate = GetElementValue(reader);
                                    break;
                                case "CheckinUserName":
                                    checkInUser = GetElementValue(reader);
                                    break;
                                case "SoftwareVersion":
                                    softwareVersion = GetElementValue(reader);
                                    break;
                                case "TableField":
                                    laneTableColumns.Add(GetElementValue(reader));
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

        /// <summary>
        /// Works the same way as the helper in DataReport, but takes any XmlReader: the first text
        /// inside the element, or null when the element is empty or closes first.
        /// </summary>
        protected static string GetElementValue(XmlReader reader)
        {
            if (reader.IsEmptyElement)
            {
                return null;
            }
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Text)
                {
                    var str = reader.Value;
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
