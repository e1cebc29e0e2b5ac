/*
 * Builds a gel audit-report section by streaming an XML file once with XmlTextReader and writing
 * label/value rows into a set of result grids. CreateReportSection binds the section and runs
 * CheckIfOnlyTL. AddGelAuditData then creates the grids, fills the summary from Experiment
 * check-in data and walks the XML. A main switch handles top-level elements and hands nested
 * blocks to helper readers. The helpers share the same reader and advance it to their own closing
 * element, so the main loop resumes after that block. Several values are held across elements and
 * written only once a later element or the end of the file is reached.
 */
using System;
using System.Xml;
using System.IO;
using System.Drawing;
using System.Collections;
using System.Globalization;

using Obmevel.Report.Grid;
using Obmevel.Report.Section;
using Obmevel.Report.Text;

namespace CfrPart11
{
	internal class GelReportSection : ReportSection
	{
		/// <summary>
		/// Numbers the lane-box edge lines in the order their Line elements arrive. The names
		/// become row labels such as "\tTop Handles: ", and values past Left change how coordinates
		/// are formatted.
		/// </summary>
		enum lineIndex {Top = 0, Bottom = 1, Left = 2, Right = 3, End = 4};
		/// <summary>
		/// Labels successive Parameter rows by enum name: a, b, c, d. A fifth Parameter would print
		/// as "Parameter 4", because Enum.ToString falls back to the number for undefined values.
		/// </summary>
		enum parameter {a = 0, b = 1, c = 2, d = 3};

		/// <summary>
		/// All grids are assigned in AddGelAuditData. rfGrid, matchGrid and normGrid are assigned
		/// only when tlOnly is false; otherwise they keep their default null.
		/// </summary>
		IGrid summaryGrid;
		IGrid auditReportGrid;
		IGrid intenCalibGrid;
		IGrid laneGrid;
		IGrid laneBoxGrid;
		IGrid rfGrid;
		IGrid mwGrid;
		IGrid quantityGrid;
		IGrid normGrid;
		IGrid matchGrid;

		/// <summary>
		/// Supplies the summary rows. experimentVersion is compared with the check-in count to
		/// decide whether approval details are shown.
		/// </summary>
		private readonly Experiment experiment;
		private readonly int experimentVersion;

		public GelReportSection (string xmlFileName, Experiment experiment , int experimentVersion) : base (xmlFileName)
		{
			this.experiment = experiment;
			this.experimentVersion = experimentVersion;
		}
		/// <summary>
		/// The order matters: the section is bound before any grid or text is added.
		/// AddGelAuditData reads tlOnly and numberChannels but assigns neither itself.
		/// numberOfLanes and refLaneNames are filled from the XML.
		/// </summary>
		public void CreateReportSection(ISection newSection, out int numberOfLanes, out ArrayList refLaneNames)
		{
			SetReportSection (newSection);
			CheckIfOnlyTL();
			AddGelAuditData(out numberOfLanes, out refLaneNames);
		}
		private void AddGelAuditData(out int numberOfLanes, out ArrayList refLaneNames)
		{
			// The outputs are set first, so the caller gets 0 and an empty list if the file is
			// missing or malformed.
			numberOfLanes = 0;
			refLaneNames = new ArrayList ();
			AddGap ();
			// The title text is added before the grids so it sits above them. Its content arrives
			// later, when BaseName or GelFileName is met in the file.
			IText titleText = this.section.AddText();
			titleText.Style = titleStyle;
			AddResultsGrid (out summaryGrid, "Summary");
			AddResultsGrid (out auditReportGrid, "Audit Report Notes");
			AddResultsGrid (out intenCalibGrid, "Intensity Calibration");
			AddResultsGrid (out laneGrid, "Lane Creation (General)");
			AddResultsGrid (out laneBoxGrid, "Lane Creation (Lane Boxes)");
			if(!tlOnly) AddResultsGrid (out rfGrid, "Rf Lines");
			AddResultsGrid (out mwGrid, "Molecular Size");
			if(!tlOnly) AddResultsGrid (out matchGrid, "Matching");
			AddResultsGrid (out quantityGrid, "Quantity Calibration");
			if(!tlOnly) AddResultsGrid (out normGrid, "Normalization");
			// The summary depends only on experiment, not on the XML, so its rows appear even when
			// the file cannot be read.
			UpdateSummary ();
			// Only XmlException and FileNotFoundException are absorbed. Rows added before such a
			// failure stay in the grids, and the out values keep whatever was read up to that
			// point.
			try
			{
				using (XmlTextReader reader = new XmlTextReader (xmlFileName))
				{
					reader.WhitespaceHandling = WhitespaceHandling.None;
					// Both counters start at 1, so the first box is labelled "Lane Box 1". If
					// laneBoxCount is still 1 after the loop, no LaneBox element was seen.
					int laneBoxCount = 1, rfCount = 1;
					// These values are collected across separate elements and turned into
					// Molecular Size rows only after the whole file has been read.
					string laneDetection = string.Empty, mwWeight = string.Empty, mwWeights = string.Empty, mwUsing = string.Empty;
					string mwCurveType = string.Empty, matchType = string.Empty, standard = string.Empty, mwUnit = string.Empty, reportMode = string.Empty;
					string modeNote;
					bool mwUsed = false;
					int channelNumber = 1;
					while (reader.Read())
					{
						if (reader.NodeType == XmlNodeType.Element)
						{
							string elementName = reader.Name;
							switch (elementName)
							{
								case "BaseName":
								{
									// BaseName titles files with more than one channel and
									// GelFileName titles the rest. Because the tests are >1 and
									// <2, only one of the two contributes for a given channel
									// count.
									if(numberChannels > 1)
									{
										titleText.AddContent(String.Format(CultureInfo.InvariantCulture , CfrPart11.Properties.Resources.GelAuditReportTitleForDS , GetElementValue(reader)));
									}
									break;
								}
							case "GelFileName":
								{
									if(numberChannels < 2)
									{
										titleText.AddContent(String.Format(CultureInfo.InvariantCulture , CfrPart11.Properties.Resources.GelAuditReportTitle , GetElementValue(reader)));
									}
									break;
								}
							case "YPosition":
								{
									AddGridRow(laneGrid, "Tier Splitter Position:", GetElementValue(reader));
									break;
								}
							case "LaneDetectionMethod":
								{
									laneDetection = GetElementValue(reader);
									AddGridRow(laneGrid, "Lane Detection Method:", laneDetection);
									break;
								}
							case "AutoLaneMethod":
								{
									// laneDetection holds the last LaneDetectionMethod read, so
									// these rows appear only if that element comes earlier in the
									// file.
									if (laneDetection == "Automatic")
										AddGridRow(laneGrid, "Automatic Method:", GetElementValue(reader));
									break;
								}
							case "AutoLaneType":
								{
									if (laneDetection == "Automatic")
										AddGridRow(laneGrid, "Lane Type:", GetElementValue(reader));
									break;
								}
							case "AlfLanes":
								{
									if (laneDetection == "ALF")
										AddGridRow(laneGrid, "Number of Lanes:", GetElementValue(reader));
									break;
								}
							case "AlfInitialGap":
								{
									if (laneDetection == "ALF")
										AddGridRow(laneGrid, "Initial Gap:", GetElementValue(reader));
									break;
								}
							case "AlfInterLaneGap":
								{
									if (laneDetection == "ALF")
										AddGridRow(laneGrid, "Inter Lane Gap:", GetElementValue(reader));
									break;
								}
							case "LaneDetectionAOI":
								{
									if (laneDetection == "Automatic")
										AddGridRow(laneGrid, "Area of Interest:", GetRectangleValues(reader));
									break;
								}
							case "LaneBox":
								{
									// Writes an empty header row; ReadLaneBox then appends that
									// box's rows beneath it.
									AddGridRow(this.laneBoxGrid, String.Format(CultureInfo.InvariantCulture, "Lane Box {0}", laneBoxCount), String.Empty);
									ReadLaneBox(reader);
									laneBoxCount++;
									break;
								}
							case "Rows":
								{
									AddGridRow(laneGrid, "Rows:", GetElementValue (reader));
									break;
								}
							case "Columns":
								{
									AddGridRow(laneGrid, "Columns:", GetElementValue (reader));
									break;
								}
							case "LaneWidth":
								{
									AddGridRow(laneGrid, "Lane Width:", GetElementValue (reader));
									break;
								}
							case "MainLattice":
								{
									AddGridRow(laneGrid, "Main Lattice:", String.Empty);
									ReadLattice(reader);
									break;
								}
							case "OffsetLattice":
								{
									AddGridRow(laneGrid, "Offset Lattice:", String.Empty);
									ReadLattice(reader);
									break;
								}
							case "IntensityCalibrationUnit":
								{
									string calibUnit = GetElementValue (reader);
									// A null value adds no row.
									if(calibUnit != null) {AddGridRow(intenCalibGrid, "Unit:", calibUnit);}
									break;
								}
							case "IntensityCalibrationFile":
								{
									string calibFile = GetElementValue (reader);
									if(calibFile != null) {AddGridRow(intenCalibGrid, "Original Calibration File:", calibFile);}
									break;
								}
							case "IntensityCalibration":
								{
									ReadIntensityCalibration(reader);
									break;
								}
							case "RfLinesCurved":
								{
									// Any value other than the exact string "True", including
									// null, is reported as "No".
									if(GetElementValue(reader) == "True") {AddGridRow(this.rfGrid,"Curved Rf Lines:", "Yes");}
									else {AddGridRow(this.rfGrid,"Curved Rf Lines:", "No");}
									break;
								}
							case "RfLine":
								{
									AddGridRow(this.rfGrid, String.Format(CultureInfo.InvariantCulture, "Rf Line {0}", rfCount), String.Empty);
									ReadRfLine(reader);
									rfCount++;
									break;
								}
							case "MWCalculated":
								{
									// Only stored here. The Molecular Size grid is written after
									// the loop.
									mwUsed = (GetElementValue(reader) == "True");
									break;
								}
							case "MWLinesUseRf":
								{
									string mwUseRf = (GetElementValue(reader) == "True") ? "Yes" : "No";
									mwUsing = mwUseRf;
									break;
								}
							case "MWCurveType":
								{
									mwCurveType = GetElementValue(reader);
									break;
								}
							case "StandardName":
								{
									standard = GetElementValue(reader);
									break;
								}
							case "SizeUnit":
								{
									mwUnit = GetElementValue(reader);
									break;
								}
							case "Weight":
								{
									// Each weight is held until the next Used element decides
									// whether to keep it, so Weight must precede its Used.
									mwWeight = GetElementValue(reader);
									break;
								}
							case "Used":
								{
									if(GetElementValue(reader) == "True")
									{
										// Builds the list by appending. For example, Weight 10
										// with Used True, then Weight 20 with Used False, then
										// Weight 30 with Used True gives " (10) (30)", including
										// the leading space.
										mwWeights = String.Format(CultureInfo.InvariantCulture,"{0} ({1})", mwWeights,  mwWeight);
									}
									break;
								}
							case "NumberOfLanes":
								{
									// Convert.ToInt32 maps null to 0. A non-numeric value throws
									// FormatException, which the catch clauses below do not
									// handle.
									numberOfLanes = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture);
									break;
								}
							case "ReferenceLaneName":
								{
									if (!tlOnly) refLaneNames.Add(GetElementValue(reader));
									break;
								}
							case "QuantityCalibration":
								{
									// With several channels, each calibration block gets a
									// "Channel n" row. From the second channel on, a blank spacer
									// row is added first.
									if(this.numberChannels > 1)
									{
										if(channelNumber > 1)
										{
											AddGridRow(quantityGrid, " ", String.Empty);
										}
										AddChannelGridRow(quantityGrid, String.Format(CultureInfo.InvariantCulture, "Channel {0}" , channelNumber));
									}

									// channelNumber increases for every QuantityCalibration block,
									// whether or not channel rows were written.
									ReadQuantityCalibration(reader);
									channelNumber++;
									break;
								}
							case "MatchingUnit":
								{
									matchType = GetElementValue(reader);
									AddGridRow(matchGrid, "Match by:", matchType);
									break;
								}
							case "MatchingVector":
								{
									// matchType comes from an earlier MatchingUnit element. The
									// value is parsed with the invariant culture but shown in the
									// current culture. For example, Rf vector "12500" becomes 1.25
									// and prints as "1.250" under en-US.
									if(matchType != "Rf")
									{
										AddGridRow(this.matchGrid, "Vector:", GetElementValue(reader));
									}
									else
									{
										double outputVal = Convert.ToDouble(GetElementValue(reader), CultureInfo.InvariantCulture)/10000.0;
										AddGridRow(this.matchGrid, "Vector:", outputVal.ToString("#,#0.000",CultureInfo.CurrentCulture));
									}
									break;
								}
							
							case "MatchingStandardLane":
								{
									if(GetElementValue(reader) == "True")
									{
										AddGridRow(this.matchGrid, "Match Standard Lanes:", "Yes");
									}
									else
									{
										AddGridRow(this.matchGrid, "Match Standard Lanes:", "No");
									}
									break;
								}
							case "SyntheticReferenceLane":
								{
									if(GetElementValue(reader) == "True")
									{
										AddGridRow(this.matchGrid, "Synthetic Reference Lane:", "Yes");
									}
									else
									{
										AddGridRow(this.matchGrid, "Synthetic Reference Lane:", "No");
									}
									break;
								}
							case "ReportMode":
								{
									reportMode = GetElementValue(reader);
									break;
								}
							case "ModeNote":
								{
									// The note is paired with the most recent ReportMode, which
									// becomes the row label, so ReportMode must come first.
									modeNote = GetElementValue(reader)??String.Empty;
									AddGridRow(this.auditReportGrid, reportMode, modeNote);
									break;
								}
							}
						}
					}
					if(laneBoxCount ==1)
					{
						AddGridRow(laneBoxGrid, "No Lane Boxes", String.Empty);
					}
					// The rows use the last values read for each element, whenever they appeared
					// in the file.
					if (mwUsed)
					{
						AddGridRow(mwGrid, "Standard", standard);
						AddGridRow(mwGrid, "\tUnit:", mwUnit);
						AddGridRow(mwGrid, "\tWeights:", mwWeights);
						AddGridRow(mwGrid, "Using Rf Lines:", mwUsing);
						AddGridRow(mwGrid, "Curve Type:", mwCurveType);
					}
					else
					{
						AddGridRow(mwGrid, "No Molecular Size Calibration", String.Empty);
					}
				}
			}
			catch (System.Xml.XmlException ) 
			{}
			catch (FileNotFoundException ) 
			{}
		}
		/// <summary>
		/// Reads the children of one RfLine until ValueEdited. Because Read() runs before done
		/// is tested, one extra node after ValueEdited is consumed before the loop returns.
		/// </summary>
		private void ReadRfLine(XmlTextReader reader)
		{
			// Each Co-ordinate appends " (value)", so two handles give " (A) (B)". The whole
			// string becomes one Handles row.
			string pathOfCoords = String.Empty;
			bool done = false;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					string temp;
					switch (elementName)
					{
						case "LineEdited":
						{
							temp = GetElementValue (reader);
							if(temp == "True") {AddGridRow(this.rfGrid,"\tLine Type:", "Manually created");}
							else {AddGridRow(this.rfGrid,"\tLine Type:", "Created Automatically");}
							break;
						}
						case "RfValue":
						{
							AddGridRow(this.rfGrid,"\tValue:", GetElementValue (reader));
							break;
						}
						case "Co-ordinate":
						{
							pathOfCoords = String.Format(CultureInfo.InvariantCulture, "{0} ({1})", pathOfCoords, GetCoordinateValues(reader, false));
							break;
						}
						case "ValueEdited":
						{							
							done = true;
							break;
						}
					}
				}
			}
			// Written once per Rf line, even if no Co-ordinate was found, in which case the value
			// is empty.
			AddGridRow(rfGrid, "\tHandles", pathOfCoords);

		}
		/// <summary>
		/// Skips everything except CurveFit blocks until an Annotations element is reached. All
		/// intensity-calibration point and curve rows come from CalibrationCurveFit.
		/// </summary>
		private void ReadIntensityCalibration(XmlTextReader reader)
		{
			bool done = false;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "CurveFit":
						{
							CalibrationCurveFit(reader);
							break;
						}
						case "Annotations":
						{							
							done = true;
							break;
						}
					}
				}
			}
		}
		private void CalibrationCurveFit(XmlTextReader reader)
		{
			// Holds the last Position value. Output and ImageRectangle rows are written only while
			// it is "True", so Position must come before the point it controls.
			string enabled = String.Empty;
			bool done = false;
			parameter currentParam = parameter.a;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					string type;
					switch (elementName)
					{
						case "Position":
						{
							enabled = GetElementValue(reader);
							break;
						}
						case "Output":
						{
							if(enabled == "True")
							{
								AddGridRow(this.intenCalibGrid, "Curve Point", String.Empty);
								AddGridRow(this.intenCalibGrid, "\tOutput:", GetElementValue(reader));
							}
							break;
						}
						case "ImageRectangle":
						{
							if(enabled == "True")
							{
								AddGridRow(this.intenCalibGrid, "\tGel Position:", GetRectangleValues(reader));
							}
							break;
						}
						case "Type":
						{
							type = GetElementValue (reader);
							// A null Type is reported as "No Calibration" rather than being
							// skipped.
							if(type != null)
							{
								AddGridRow(intenCalibGrid, "Curve Type:", type);
							}
							else
							{
								AddGridRow(intenCalibGrid, "No Calibration", String.Empty);
							}
							break;
						}
						case "Parameter":
						{
							// The parameter label restarts at "a" on each call, so every curve fit
							// numbers its own parameters.
							AddGridRow(intenCalibGrid, String.Format(CultureInfo.InvariantCulture, "Parameter {0}", currentParam), GetElementValue(reader));
							currentParam++;
							break;
						}
						case "RSquared":
						{							
							done = true;
							break;
						}
					}
				}
			}
		}
		/// <summary>
		/// Corners are written in the order they occur, and reading stops at BottomLeft. A corner
		/// after BottomLeft would be left to the caller's loop.
		/// </summary>
		private void ReadLattice(XmlTextReader reader)
		{
			bool done = false;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "TopLeft":
						{
							AddGridRow(laneGrid, "\tTop Left:", GetCoordinateValues(reader, false));
							break;
						}
						case "TopRight":
						{
							AddGridRow(laneGrid, "\tTop Right:", GetCoordinateValues(reader, false));
							break;
						}
						case "BottomRight":
						{
							AddGridRow(laneGrid, "\tBottom Right:", GetCoordinateValues(reader, false));
							break;
						}
						case "BottomLeft":
						{
							AddGridRow(laneGrid, "\tBottom Left:", GetCoordinateValues(reader, false));
							done = true;
							break;
						}
					}
				}
			}
		}
		private void ReadLaneBox(XmlTextReader reader)
		{
			// name keeps "No Lane Boxes" if no Line element appears, so the final row then reads
			// "No Lane Boxes" with an empty path.
			string pathOfCoords = String.Empty, coords = String.Empty, edited = String.Empty, name = "No Lane Boxes";
			lineIndex currentLine = lineIndex.Top;
			bool done = false;
			string detection = String.Empty;
			string boxType = String.Empty;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "Automatic":
						{
							detection = GetElementValue(reader);
							break;
						}
						case "ALF":
						{
							boxType = GetElementValue(reader);
							break;
						}
						case "OriginalNumberLanes":
						{
							AddGridRow(laneBoxGrid, "\tOriginal Number of Lanes:", GetElementValue (reader));
							break;
						}
						case "NumberLanes":
						{
							AddGridRow(laneBoxGrid, "\tNumber of Lanes:", GetElementValue (reader));
							break;
						}
						case "PercentageWidth":
						{
							// Percentage width is shown only when both the Automatic and ALF flags
							// read "False". Those flags must appear earlier in the same box.
							if(detection == "False" && boxType == "False")
							{
								AddGridRow(laneBoxGrid, "\tPercentage Width:", GetElementValue (reader));
							}
							break;
						}
						case "AuditString":
						{
							string auditString = GetElementValue (reader);
							if(detection == "True" && auditString != null)
							{
								AddGridRow(laneBoxGrid, "\tEditing:", auditString);
							}
							break;
						}
							
						case "Line":
						{
							// A new Line first flushes the handles gathered for the previous line
							// under that line's label.
							if(pathOfCoords.Length > 0)
							{
								AddGridRow(laneBoxGrid, name, pathOfCoords);
								pathOfCoords = String.Empty;
							}
							// Trace: the first Line sets name to "\tTop Handles: " and moves
							// currentLine to Bottom. The third sets "\tLeft Handles: " and moves
							// currentLine to Right.
							name = String.Format(CultureInfo.InvariantCulture, "\t{0} Handles: ", currentLine);
							currentLine++;
							break;
						}

						case "Co-ordinate":
						{
							// currentLine has already moved one step past the line being read.
							// Coordinates under the Left and Right lines (currentLine Right or
							// End) therefore pass true, and those under Top and Bottom pass false.
							if(currentLine > lineIndex.Left)
							{
								coords = GetCoordinateValues(reader, true);
							}
							else
							{
								coords = GetCoordinateValues(reader, false);
							}
							break;
						}
						case "Edited":
						{
							if(GetElementValue(reader) == "True")
							{
								edited = "e";
							}
							else
							{
								edited = String.Empty;
							}
							// A coordinate joins the path only when its Edited element arrives,
							// using the last coords read. An edited handle is suffixed "e", as in
							// " (A)e".
							pathOfCoords = String.Format(CultureInfo.InvariantCulture, "{0} ({1}){2}", pathOfCoords, coords, edited);
							break;
						}

						case "BoxLanes":
						{
							done = true;
							break;
						}
					}
				}
			}
			// Flushes the last line's handles, which no later Line element would otherwise write.
			AddGridRow(laneBoxGrid, name, pathOfCoords);
		}
		private void ReadQuantityCalibration(XmlTextReader reader)
		{
			string calibrationType = String.Empty, value = String.Empty, unit = String.Empty;
			string normaliseType = String.Empty, normaliseValue = String.Empty;
			int curveNumber = 1;
			bool normalise = false;
			bool done = false;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "QuantCalType":
						{
							calibrationType = GetElementValue(reader);
							break;
						}
						case "Unit":
						{
							unit = GetElementValue(reader);
							break;
						}
						case "NumberOfPoints":
						{
							// A curve with "0" points is skipped entirely. curveNumber therefore
							// counts only non-empty curves, and the method and unit rows are
							// written once, before the first curve.
							if(GetElementValue(reader) != "0")
							{
								if(curveNumber == 1)
								{
									if(calibrationType == "Quantify from Standard Lane")
									{
										AddGridRow(this.quantityGrid, "Calibration Method:", calibrationType + " (See individual lanes to see which ones are Standards)");
									}
									else
									{
										AddGridRow(this.quantityGrid, "Calibration Method:", calibrationType);
									}
									AddGridRow(this.quantityGrid, "Calibration Unit:", unit);
								}

								AddGridRow(quantityGrid, String.Format(CultureInfo.InvariantCulture, "Calibration Curve {0}:", curveNumber), String.Empty);
								QuantityCalibrationCurveFit(reader);

								// Standard-lane calibration has no band lists, so
								// QuantityCalibrationCurve is not called for it.
								if(calibrationType != "Quantify from Standard Lane")
								{
									QuantityCalibrationCurve(reader);
								}
								curveNumber++;
							}
							break;
						}
						case "BandQuantification":
						{
							if(calibrationType == "Quantify Average of Selected Bands" || calibrationType == "Quantify Total of Selected Bands" || calibrationType == "Quantify Single Lane")
							{
								BandQuantification(reader, calibrationType, unit);
							}
							break;
						}
						case "Name":
						{
							// Name rows are added only after at least one curve has been written.
							if(curveNumber > 1)
							{
								AddGridRow(this.quantityGrid, "Standard", GetElementValue (reader));
							}
							break;
						}
						case "Value":
						{
							value = String.Format(CultureInfo.InvariantCulture,"{0} ({1})", value, GetElementValue (reader));
							break;
						}
						case "NormalisingType":
						{
							normaliseType = GetElementValue(reader);
							break;
						}
						case "NormalisingValue":
						{
							normaliseValue = GetElementValue(reader);
							break;
						}
						case "NormalisingBand":
						{
							// Uses the NormalisingType and NormalisingValue read earlier in this
							// block, so they must precede the band or lane element.
							AddGridRow(this.normGrid, "Method:", normaliseType);
							AddGridRow(this.normGrid, "Value:", normaliseValue);
							AddGridRow(this.normGrid, "Band Number:", GetBandValues (reader));
							normalise = true;
							break;
						}
						case "NormalisingLane":
						{
							AddGridRow(this.normGrid, "Method:", normaliseType);
							AddGridRow(this.normGrid, "Value:", normaliseValue);
							AddGridRow(this.normGrid, "Lane Number:", GetElementValue (reader));
							normalise = true;
							break;
						}
						case "PickingBands":
						{							
							done = true;
							break;
						}
					}
				}
			}
			// Trace: with "Quantify from Standard Lane" and no non-empty curve, curveNumber is
			// still 1 and only "No Quantity Calibration" is written. The Values row is shown only
			// after at least one curve.
			if (curveNumber == 1 &&
				(calibrationType == "Use Curve to Quantify Selected Bands" ||
				calibrationType == "Quantify from Standard Lane"))
			{
				AddGridRow(this.quantityGrid, "No Quantity Calibration", String.Empty);
			}
			else if(calibrationType == "Quantify Individual Lanes")
			{
				AddGridRow(this.quantityGrid, "Calibration Method:", calibrationType + " (See individual lanes for their calibration values)");
				AddGridRow(this.quantityGrid, "Calibration Unit:", unit);
			}
			else if(calibrationType == "Quantify from Standard Lane")
			{
				AddGridRow(this.quantityGrid, "\tValues:", value);
			}
			// Each calibration block that contains no normalising element adds its own "No
			// Normalization" row.
			if (!normalise)
			{
				AddGridRow(this.normGrid, "No Normalization", String.Empty);
			}
		}
		private void QuantityCalibrationCurve(XmlTextReader reader)
		{
			// Band elements before the BandsUsingCurve marker go to lanesQuant; those after it go
			// to bands. Each entry is wrapped as "(value)" with no separator.
			string lanesQuant = String.Empty, bands = String.Empty; 
			bool useCurve = false;
			bool done = false;
			// done is tested before Read(), so unlike the other readers this loop stops on the
			// terminator without consuming the following node.
			while(!done && reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "BandsUsingCurve":
						{
							useCurve = true;
							break;
						}
						case "Band":
						{
							if(useCurve)
							{
								bands = String.Format(CultureInfo.InvariantCulture, "{0}({1})", bands, GetBandValues(reader));
							}
							else
							{
								lanesQuant = String.Format(CultureInfo.InvariantCulture, "{0}({1})", lanesQuant, GetBandValues(reader));
							}
							break;
						}
						case "QuantityCalibrationCurve":
						{							
							done = true;
							break;
						}
					}
				}
			}			
			AddGridRow(this.quantityGrid, "\tBands to Create Curve:", lanesQuant);
			AddGridRow(this.quantityGrid, "\tBands using Curve:", bands);
		}
		private void QuantityCalibrationCurveFit(XmlTextReader reader)
		{
			bool done = false;
			// Restarts at "a" for each fit, so parameters are numbered per curve.
			parameter i = parameter.a;
			while(reader.Read() && !done)
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "Type":
						{
							AddGridRow(quantityGrid, "\tCurve Type:", GetElementValue(reader));
							break;
						}
						case "Parameter":
						{
							AddGridRow(quantityGrid, String.Format(CultureInfo.InvariantCulture, "\tParameter {0}", i), GetElementValue(reader));
							i++;
							break;
						}
						case "RSquared":
						{							
							done = true;
							break;
						}
					}
				}
			}
		}
		private void BandQuantification(XmlTextReader reader, string type, string unit)
		{
			// quantity starts as "0". If no Quantity element is found, or its value is exactly
			// "0", the method reports "No Quantity Calibration".
			string bands = String.Empty, quantity = "0";
			int selectedLane = 0;
			bool quantifiedBands = false, nonStandard = false, selectedQuantityLane = false;
			while(!nonStandard && reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string elementName = reader.Name;
					switch (elementName)
					{
						case "Quantity":
						{
							quantity = GetElementValue(reader);
							break;
						}
						case "QuantifiedUsingBands":
						{
							quantifiedBands = true;
							break;
						}
						case "Band":
						{
							if(quantifiedBands)
							{
								bands = String.Format(CultureInfo.InvariantCulture, "{0}({1})", bands, GetBandValues (reader));
							}
							break;
						}
						case "SelectedQuantityLane":
						{
							selectedQuantityLane = true;
							// The stored number is shown plus one, so "2" is reported as lane 3. A
							// non-numeric value throws FormatException.
							selectedLane = Convert.ToInt32(GetElementValue(reader), CultureInfo.InvariantCulture) +1;
							break;
						}
						case "QuantityStandard":
						{	
							nonStandard = true;
							break;
						}
					}
				}
			}
			if(quantity != "0")
			{
				AddGridRow(this.quantityGrid, "Calibration Method:", type);
				AddGridRow(this.quantityGrid, "Calibration Unit:", unit);
				AddGridRow(this.quantityGrid, "Quantity:", quantity);
				// A selected lane takes precedence; otherwise the collected band list is shown,
				// which is empty unless QuantifiedUsingBands preceded the Band elements.
				if(selectedQuantityLane)
				{
					AddGridRow(this.quantityGrid, "Lane Number:", selectedLane.ToString(CultureInfo.InvariantCulture));
				}
				else
				{
					AddGridRow(this.quantityGrid, "Quantifying Bands:", bands);
				}
			}
			else
			{
				AddGridRow(this.quantityGrid, "No Quantity Calibration", String.Empty);
			}
		}
		private void UpdateSummary()
		{
			string userName, createdTo, userLevel;
			DateTime dateTime;
			// The four out values supply the creator, date and the two labelled fields below.
			experiment.GetCheckInUser(experimentVersion, out userName, out dateTime, out createdTo, out userLevel);
			
			AddGridRow(this.summaryGrid,"Software Version:", userLevel );
			AddGridRow(this.summaryGrid,"Image Data Version:",String.Format(CultureInfo.InvariantCulture , "{0} out of {1}", experimentVersion , experiment.GetNumberCheckIns()));
			AddGridRow(this.summaryGrid,"Data Creator:", userName);
			// The date and time use the current culture's short formats, while the surrounding
			// pattern is formatted invariantly.
			AddGridRow(this.summaryGrid,"Date Created:",String.Format(CultureInfo.InvariantCulture,"{0} {1} ({2})", dateTime.ToShortDateString(), dateTime.ToShortTimeString(), createdTo));


			// Approval is shown only for the latest check-in that Approved() reports as non-null.
			// For example, version 2 of 3 is always "Not Approved".
			if(this.experimentVersion < this.experiment.GetNumberCheckIns() || this.experiment.Approved() == null)
			{
				AddGridRow(this.summaryGrid,"Approved By:", "Not Approved");
			}
			else
			{
				string toolKit;				
				experiment.ApproverInformation(out userName, out dateTime, out toolKit);
				AddGridRow(this.summaryGrid,"Approved By:", userName);
				AddGridRow(this.summaryGrid,"Approval Date:",String.Format(CultureInfo.InvariantCulture , "{0} {1} ({2})", dateTime.ToShortDateString(), dateTime.ToShortTimeString(), toolKit));
			}
		}
    }
}
