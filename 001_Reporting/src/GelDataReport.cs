/*
 * Builds a PDF gel report beside the experiment file: a title and summary grid, the gel image,
 * then one lane table per channel, up to four, filled from the experiment XML. The steps must run
 * in the order CreateReport calls them, because ReadLaneData adds rows to the grids that
 * AddLaneTable creates. The experiment file is read twice with forward-only readers: once for
 * summary fields and once for lane data. ReadLane and ReadBand share the caller's reader and
 * advance it, so each outer loop resumes after what they consumed.
 */
using System;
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
	internal class GelDataReport : DataReport
    {
        /// <summary>
        /// Created by AddSummary only when ApprovedValue is 1 or 2; it takes the approval rows and
        /// the first report notes.
        /// </summary>
        private IGrid summaryGrid;

        /// <summary>
        /// One grid per channel. Grids 2 to 4 are created only when numberChannels exceeds 1, 2 or
        /// 3, and ReadLane moves to the next grid at each ChannelLane element.
        /// </summary>
        private IGrid laneTableGrid1;

        private IGrid laneTableGrid2;

        private IGrid laneTableGrid3;

        private IGrid laneTableGrid4;

		public GelDataReport(ReportParameters reportParams, string logoFileName) : base(reportParams, logoFileName)
		{
		}

		/// <summary>
		/// The PDF takes the experiment file's base name plus _Gel.pdf and goes in the same folder,
		/// e.g. C:\data\run7.xml gives C:\data\run7_Gel.pdf. That path is returned.
		/// </summary>
		public string CreateReport()
		{
			base.InitialiseReport();
			this.CheckNumberChannels();
			this.AddSummary();
			this.AddImages();
			this.AddLaneTable();
			this.ReadLaneData();
			string fileName = string.Format(CultureInfo.InvariantCulture, "{0}_Gel.pdf", new object[]
			{
				Path.GetFileNameWithoutExtension(reportParams.ExperimentFileName)
			});
			fileName = Path.Combine(Path.GetDirectoryName(this.reportParams.ExperimentFileName), fileName);
			this.report.Publish(fileName, FileFormat.PDF);
			return fileName;
		}

        private void AddImages()
		{
			this.AddGap();
			Image image = new Image(this.reportParams.ImageBitmapFileName);
			IGroup iGroup = this.section.AddGroup();
			iGroup.Alignment.Horizontal = HorizontalAlignment.Center;
			iGroup.AddImage(image);
		}

		private void AddLaneTable()
		{
			this.AddGap();
			IText text = this.section.AddText();
			text.Style = DataReport.subTitleStyle;
			// A single channel gets the plain title; otherwise each table is numbered through
			// LaneTableChannelTitle, starting here with channel 1.
			if (numberChannels > 1)
			{
				text.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.LaneTableChannelTitle, new object[]
				{
					1
				}));
			}
			else
			{
				text.AddContent(Properties.Resources.LaneTableTitle);
			}
			this.AddIndividualLaneTable(out this.laneTableGrid1);
			if (this.numberChannels > 1)
			{
				this.AddGap();
				IText channelTitle = this.section.AddText();
				channelTitle.Style = DataReport.subTitleStyle;
				channelTitle.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.LaneTableChannelTitle, new object[]
				{
					2
				}));
				this.AddIndividualLaneTable(out this.laneTableGrid2);
			}
			if (this.numberChannels > 2)
			{
				this.AddGap();
				IText channelTitle = this.section.AddText();
				channelTitle.Style = DataReport.subTitleStyle;
				channelTitle.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.LaneTableChannelTitle, new object[]
				{
					3
				}));
				this.AddIndividualLaneTable(out this.laneTableGrid3);
			}
			if (this.numberChannels > 3)
			{
				this.AddGap();
				IText channelTitle = this.section.AddText();
				channelTitle.Style = DataReport.subTitleStyle;
				channelTitle.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.LaneTableChannelTitle, new object[]
				{
					4
				}));
				this.AddIndividualLaneTable(out this.laneTableGrid4);
			}
		}

        private void AddIndividualLaneTable(out IGrid laneTableGrid)
		{
			laneTableGrid = this.section.AddGrid();
			// The header row is marked to repeat, and the four columns follow the order in which
			// AddLaneRow adds its values.
			laneTableGrid.AddHeader().Repeat = true;
			DataReport.AddColumn(laneTableGrid, "Lane");
			DataReport.AddColumn(laneTableGrid, "Bands");
			DataReport.AddColumn(laneTableGrid, "Band Volume");
			DataReport.AddColumn(laneTableGrid, "Lane Volume");
		}

        private void AddSummary()
		{
			this.AddGap();
			IText text = this.section.AddText();
			text.Style = DataReport.titleStyle;
			// The title text stays empty here and is filled from the XML below. The summary grid
			// exists only for approval values 1 and 2.
			if (reportParams.ApprovedValue == 2 || reportParams.ApprovedValue == 1)
			{
				this.AddResultsGrid(out this.summaryGrid, "Summary");
			}
			// An approver named dummy is handled like no approver: only the version and status
			// rows are shown, as in the next branch.
			if (reportParams.ApprovedValue == 2 && reportParams.ApprovedUserName != "dummy")
			{
				DataReport.AddGridRow(this.summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
				DataReport.AddGridRow(this.summaryGrid, "Approval Status:", "Approved");
				DataReport.AddGridRow(this.summaryGrid, "Data Creator:", reportParams.CheckInUser);
				DataReport.AddGridRow(this.summaryGrid, "Date Created:", reportParams.CheckInDate);
				DataReport.AddGridRow(this.summaryGrid, "Approved By:", reportParams.ApprovedUserName);
				DataReport.AddGridRow(this.summaryGrid, "Approval Date:", reportParams.ApprovedDate);
			}
			else if (reportParams.ApprovedValue == 2)
			{
				if (reportParams.ApprovedVersion != null)
				{
					DataReport.AddGridRow(this.summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
				}
				DataReport.AddGridRow(this.summaryGrid, "Approval Status:", "Approved");
			}
			else if (reportParams.ApprovedValue == 1)
			{
				if (reportParams.ApprovedVersion != null)
				{
					DataReport.AddGridRow(this.summaryGrid, "Image Data Version:", reportParams.ApprovedVersion);
				}
				if (reportParams.ApprovedUserName != null)
				{
					DataReport.AddGridRow(this.summaryGrid, "Currenly Worked On By:", reportParams.ApprovedUserName);
				}
				DataReport.AddGridRow(this.summaryGrid, "Approval Status:", "Unapproved");
			}
			// A missing or malformed experiment file leaves the summary as built so far, and the
			// report still goes ahead.
			try
			{
				using (XmlTextReader xmlTextReader = new XmlTextReader(reportParams.ExperimentFileName))
				{
					xmlTextReader.WhitespaceHandling = WhitespaceHandling.None;
					bool firstNotes = true;
					while (xmlTextReader.Read())
					{
						if (xmlTextReader.NodeType == XmlNodeType.Element)
						{
							string name;
							// BaseName supplies the title for multi-channel reports and
							// GelFileName for single-channel ones; the element not wanted for the
							// current channel count is passed over.
							if ((name = xmlTextReader.Name) != null)
							{
								if (!(name == "BaseName"))
								{
									if (!(name == "GelFileName"))
									{
										if (name == "ReportNotes")
										{
											string elementValue = DataReport.GetElementValue(xmlTextReader);
											if (firstNotes && elementValue != null)
											{
												DataReport.AddGridRow(this.summaryGrid, "General Notes:", elementValue);
											}
											// Only the first ReportNotes element counts. Even a
											// null value clears the flag, so later notes are
											// ignored.
											firstNotes = false;
										}
									}
									else if (this.numberChannels < 2)
									{
										text.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.GelDataReportTitle, new object[]
										{
											DataReport.GetElementValue(xmlTextReader)
										}));
									}
								}
								else if (this.numberChannels > 1)
								{
									text.AddContent(string.Format(CultureInfo.InvariantCulture, Properties.Resources.GelDataReportTitleForDS, new object[]
									{
										DataReport.GetElementValue(xmlTextReader)
									}));
								}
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
		/// Returns false when the experiment file is missing or not well-formed XML; rows already
		/// added before the error stay in the grids.
		/// </summary>
		public bool ReadLaneData()
		{
			bool afterReferenceLane = false;
			try
			{
				using (XmlTextReader xmlTextReader = new XmlTextReader(this.reportParams.ExperimentFileName))
				{
					xmlTextReader.WhitespaceHandling = WhitespaceHandling.None;
					while (xmlTextReader.Read())
					{
						if (xmlTextReader.NodeType == XmlNodeType.Element)
						{
							string name;
							if ((name = xmlTextReader.Name) != null)
							{
								// Each ReferenceLane element causes the next Lane element to be
								// skipped, while other elements in between leave the flag set. For
								// example, ReferenceLane, Lane, Lane reads only the second lane.
								if (!(name == "ReferenceLane"))
								{
									if (name == "Lane")
									{
										if (afterReferenceLane)
										{
											afterReferenceLane = false;
											continue;
										}
									}
									else
									{
										continue;
									}
								}
								else
								{
									afterReferenceLane = true;
									continue;
								}
								// ReadLane advances this same reader, so the loop carries on from
								// the node after the one where ReadLane stopped.
								this.ReadLane(xmlTextReader);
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
        /// Accumulates one lane until a MatchedRefLaneName element or the end of input. The band
        /// count and volume restart at each ChannelLane, while laneName and laneVolume carry over
        /// until replaced. Example: ChannelLane, Band 2.5, Band 1.0, ChannelLane, Band 4.0 gives a
        /// grid 1 row of 2 bands and 3.50, then a grid 2 row of 1 band and 4.00.
        /// </summary>
        private void ReadLane(XmlTextReader reader)
		{
			double volume = 0.0;
            string laneName = string.Empty;
			double laneVolume = 0.0;
			int channel = 0;
			bool done = false;
			int numberBands = 0;
			IRow iRow = this.laneTableGrid1.AddRow();
			// Read runs before done is tested, so one node past MatchedRefLaneName is consumed
			// before the loop exits.
			while (reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string name;
					if ((name = reader.Name) != null)
					{
						if (!(name == "ChannelLane"))
						{
							if (!(name == "LaneName"))
							{
								if (!(name == "TotalRawLaneVolume"))
								{
									if (!(name == "Band"))
									{
										if (name == "MatchedRefLaneName")
										{
											done = true;
										}
									}
									else
									{
										volume += ReadBand(reader);
										numberBands++;
									}
								}
								else
								{
									laneVolume = Convert.ToDouble(DataReport.GetElementValue(reader), CultureInfo.InvariantCulture);
								}
							}
							else
							{
								laneName = DataReport.GetElementValue(reader);
							}
						}
						else
						{
							// The first ChannelLane only resets the counts. From the second on,
							// the finished row is written and a row is started in the next
							// channel's grid. A fifth or later ChannelLane resets the counts
							// without writing anything.
							channel++;
							switch (channel)
							{
							case 2:
								AddLaneRow(iRow, laneName, numberBands, volume, laneVolume);
								iRow = this.laneTableGrid2.AddRow();
								break;
							case 3:
								AddLaneRow(iRow, laneName, numberBands, volume, laneVolume);
								iRow = this.laneTableGrid3.AddRow();
								break;
							case 4:
								AddLaneRow(iRow, laneName, numberBands, volume, laneVolume);
								iRow = this.laneTableGrid4.AddRow();
								break;
							}
							numberBands = 0;
							volume = 0.0;
						}
					}
				}
			}
			// The last channel's row is written here, since no ChannelLane follows to trigger it.
			AddLaneRow(iRow, laneName, numberBands, volume, laneVolume);
		}

		/// <summary>
		/// Values are parsed with the invariant culture but shown in the current culture with two
		/// decimals. For example, 3.456 shows as 3.46, or as 3,46 where a comma is the decimal
		/// separator.
		/// </summary>
		private static void AddLaneRow(IRow row, string name, IConvertible numberBands, IFormattable volume, IFormattable laneVolume)
		{
			DataReport.AddValueLeft(row, name);
			DataReport.AddValue(row, numberBands.ToString(CultureInfo.CurrentCulture));
			DataReport.AddValue(row, volume.ToString("#0.00", CultureInfo.CurrentCulture));
			DataReport.AddValue(row, laneVolume.ToString("#0.00", CultureInfo.CurrentCulture));
		}

		/// <summary>
		/// Returns the last RawVolume seen before MatchEdited, or 0 when there is none. Like
		/// ReadLane, it consumes one node past the element it stops at.
		/// </summary>
		private static double ReadBand(XmlTextReader reader)
		{
			double result = 0.0;
			bool done = false;
			while (reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string name;
					if ((name = reader.Name) != null)
					{
						if (!(name == "RawVolume"))
						{
							if (name == "MatchEdited")
							{
								done = true;
							}
						}
						else
						{
							result = Convert.ToDouble(DataReport.GetElementValue(reader), CultureInfo.InvariantCulture);
						}
					}
				}
			}
			return result;
		}
	}
}
