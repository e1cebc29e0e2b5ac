/*
 * Tests for the report classes. Each test builds a ReportFolder in a using block so it is disposed
 * at the end. It turns an XML fragment into parameters with folder.ParsedParameters, builds a
 * report with ReportFolder.Logo and calls CreateReport, which returns the path of the PDF. The
 * test then checks that PDF through ReportFolder.PdfText and PdfPages. Every bitmap named in a
 * fragment comes from folder.Bitmap, except in the missing-bitmap test.
 */
using System.IO;
using System.Text.RegularExpressions;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>
    /// The rules the reports rest on: the approval lines and the watermark, which lanes a lane
    /// report covers, the column an entered molecular size stands in, and a bitmap that is not there.
    /// </summary>
    public class ReportRuleTests
    {
        /// <summary>
        /// A lane report with a single lane, lane 2. Callers append exactly one BitmapFileName for
        /// it.
        /// </summary>
        private const string OneLane = "<ReportType>Lane Report</ReportType><NumberOfLanes>1</NumberOfLanes><LaneNumber>2</LaneNumber>";

        [Fact]
        public void UnapprovedReport_CarriesTheWatermarkOnEveryPage()
        {
            using (var folder = new ReportFolder())
            {
                // Two lanes, so the fragment has the gel bitmap plus one bitmap per lane. Approved
                // is 1, and the assertions show this counts as unapproved even with an approver
                // name and version given.
                var parameters = folder.ParsedParameters("<ReportType>Lane Report</ReportType><NumberOfLanes>2</NumberOfLanes>" +
                    "<ImageBitmapFileName>" + folder.Bitmap("gel.bmp") + "</ImageBitmapFileName>" +
                    "<BitmapFileName>" + folder.Bitmap("lane1.bmp") + "</BitmapFileName><BitmapFileName>" + folder.Bitmap("lane2.bmp") + "</BitmapFileName>" +
                    "<Approved>1</Approved><ApprovedUserName>jsmith</ApprovedUserName><ApprovedVersion>2</ApprovedVersion>");

                var pdf = new LaneDataReport(parameters, ReportFolder.Logo).CreateReport();

                // On an unapproved report the first page carries the "Currently Worked On By:"
                // line.
                Assert.Contains("Currently Worked On By:", ReportFolder.PdfText(pdf, 1));
                // Three pages are expected for this two-lane report, and the loop checks each of
                // them.
                Assert.Equal(3, ReportFolder.PdfPages(pdf));
                for (var page = 1; page <= 3; page++)
                {
                    // Each page has the approval status line and the two watermark lines.
                    var text = ReportFolder.PdfText(pdf, page);
                    Assert.Matches("Approval Status: +Unapproved", text);
                    // The watermark is counted in the raw page text, while the status line is
                    // matched in the plain text.
                    Assert.Equal(3, Regex.Matches(ReportFolder.PdfText(pdf, page, raw: true), "Unapproved").Count);
                }

                // An empty element, as many writers emit, leaves the next element its own value.
                Assert.Equal(1, folder.ParsedParameters("<ApprovedVersion/><Approved>1</Approved>").ApprovedValue);
            }
        }

        [Fact]
        public void ApprovedReport_HasTheApproverAndCheckInLines_AndNoWatermark()
        {
            using (var folder = new ReportFolder())
            {
                // Approved is 2 here, the approved state. The check-in user and date are expected
                // under "Data Creator:".
                var parameters = folder.ParsedParameters("<ReportType>Gel Report</ReportType><ImageBitmapFileName>" + folder.Bitmap("gel.bmp") + "</ImageBitmapFileName>" +
                    "<Approved>2</Approved><ApprovedUserName>jsmith</ApprovedUserName><ApprovedDate>2010-05-04</ApprovedDate>" +
                    "<ApprovedVersion>3</ApprovedVersion><CheckinDate>2010-05-03</CheckinDate><CheckinUserName>adoe</CheckinUserName>");

                var text = ReportFolder.PdfText(new GelDataReport(parameters, ReportFolder.Logo).CreateReport());

                Assert.Contains("Approved By:", text);
                Assert.Contains("jsmith", text);
                Assert.Contains("Data Creator:", text);
                Assert.Contains("adoe", text);
                Assert.Contains("2010-05-03", text);
                // Approved reports must not show "Unapproved" anywhere, either as status or as
                // watermark.
                Assert.DoesNotContain("Unapproved", text);
            }
        }

        [Fact]
        public void ApprovedByTheDummyUser_HasOnlyTheShortApprovalLines()
        {
            using (var folder = new ReportFolder())
            {
                // The approver is "dummy", which should drop the approver line and the check-in
                // user.
                var parameters = folder.ParsedParameters("<ReportType>QCal Report</ReportType><CurveNumber>1</CurveNumber>" +
                    "<BitmapFileName>" + folder.Bitmap("curve.bmp") + "</BitmapFileName>" +
                    "<Approved>2</Approved><ApprovedUserName>dummy</ApprovedUserName><CheckinUserName>adoe</CheckinUserName>");

                var text = ReportFolder.PdfText(new QuantCalDataReport(parameters, ReportFolder.Logo).CreateReport());

                // The bare word "Approved" still appears even though the full approval lines are
                // gone.
                Assert.Contains("Approved", text);
                Assert.DoesNotContain("Approved By:", text);
                Assert.DoesNotContain("adoe", text);
            }
        }

        [Fact]
        public void LaneReportOfOneLane_CoversOnlyThatLane_WithoutTheGelOverview()
        {
            using (var folder = new ReportFolder())
            {
                var parameters = folder.ParsedParameters(OneLane + "<BitmapFileName>" + folder.Bitmap("lane2.bmp") + "</BitmapFileName>");

                var pdf = new LaneDataReport(parameters, ReportFolder.Logo).CreateReport();

                // The file name joins the run name with the lane number, so LaneNumber 2 gives
                // run1_Lane2.pdf inside the folder.
                Assert.Equal(Path.Combine(folder.Folder, "run1_Lane2.pdf"), pdf);
                var text = ReportFolder.PdfText(pdf);
                // Lane 2 is written out as "Lane Two"; no other lane and no gel overview section
                // should appear.
                Assert.Contains("Lane Two", text);
                Assert.DoesNotContain("Lane One", text);
                Assert.DoesNotContain("Gel Data Report", text);
            }
        }

        [Fact]
        public void MwReport_BandWithAnEnteredSizeAndNoneFromTheCurve_ShowsItAsEntered()
        {
            using (var folder = new ReportFolder())
            {
                // The experiment file is rewritten before parsing so that the band with -1 as its
                // molecular size gets an entered size of 30.0.
                File.WriteAllText(folder.Experiment, File.ReadAllText(folder.Experiment).Replace("<MolecularSize>-1</MolecularSize>", "<MolecularSize>30.0</MolecularSize>"));
                var parameters = folder.ParsedParameters("<ReportType>MW Report</ReportType><LaneNumber>2</LaneNumber>" +
                    "<BitmapFileName>" + folder.Bitmap("mw.bmp") + "</BitmapFileName><Approved>2</Approved>");

                // The expected row shows the entered 30.000, a dash for the missing calculated
                // size, and N/A for the difference.
                var text = ReportFolder.PdfText(new MwCurveDataReport(parameters, ReportFolder.Logo).CreateReport());

                // Band No, Position, Rf, Entered MW, Calculated MW, Difference.
                Assert.Matches(@"130 +0\.300 +30\.000 +- +N/A", text);
            }
        }

        [Fact]
        public void MissingBitmap_StopsTheReportWithAnIOError_BeforeAnyPdf()
        {
            using (var folder = new ReportFolder())
            {
                // gone.bmp is never created by folder.Bitmap, so the lane bitmap path points at
                // nothing.
                var parameters = folder.ParsedParameters(OneLane + "<BitmapFileName>" + Path.Combine(folder.Folder, "gone.bmp") + "</BitmapFileName>");

                // ThrowsAny also accepts subclasses of IOException, such as FileNotFoundException.
                Assert.ThrowsAny<IOException>(() => new LaneDataReport(parameters, ReportFolder.Logo).CreateReport());
                // The failure must leave no partial PDF behind under the name the report would
                // have used.
                Assert.False(File.Exists(Path.Combine(folder.Folder, "run1_Lane2.pdf")));
            }
        }
    }
}
