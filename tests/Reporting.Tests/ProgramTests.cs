/*
 * Runs the Reporting program end to end for each report type through ReportFolder. Each test
 * writes bitmaps and a parameter file that names the report type and its options, runs the
 * program, and gets back the path the opener was asked to open. Every test checks that this path
 * is the PDF named after run1 beside the experiment file and reads its text with pdftotext. The
 * gel test also checks which inputs were removed, and the lane test first edits the experiment
 * file.
 */
using System.IO;
using System.Xml;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>
    /// Each report type from the program's start: Reporting.exe reads the parameter file, writes the
    /// PDF beside the experiment file, hands it to the opener and removes its temporary inputs.
    /// </summary>
    public class ProgramTests
    {
        [Fact]
        public void GelReport_IsWrittenOpenedAndItsInputsRemoved()
        {
            using (var folder = new ReportFolder())
            {
                var gel = folder.Bitmap("gel.bmp");
                // The parameters give an approval state of 2, the approving user and version, and
                // the check-in user.
                var parameters = folder.Parameters("<ReportType>Gel Report</ReportType><ImageBitmapFileName>" + gel + "</ImageBitmapFileName>" +
                    "<Approved>2</Approved><ApprovedUserName>jsmith</ApprovedUserName><ApprovedVersion>3</ApprovedVersion>" +
                    "<CheckinUserName>adoe</CheckinUserName>");

                var opened = folder.RunProgram(parameters);

                // The PDF name comes from the experiment file's base name, run1, followed by
                // "_Gel".
                var pdf = Path.Combine(folder.Folder, "run1_Gel.pdf");
                Assert.Equal(pdf, opened);
                var text = ReportFolder.PdfText(pdf);
                Assert.Contains("Gel Data Report: run1.tif", text);
                Assert.Contains("Lane One", text);
                Assert.Contains("100.25", text);
                // The bitmap and the parameter file are deleted after the run, while the
                // experiment file stays.
                Assert.False(File.Exists(gel));
                Assert.False(File.Exists(parameters));
                Assert.True(File.Exists(folder.Experiment));
            }
        }

        [Fact]
        public void LaneReport_OfAllLanes_HasTheOverviewAndAPagePerLane()
        {
            using (var folder = new ReportFolder())
            {
                // Lane 2 is made a lane without bands.
                var experiment = new XmlDocument();
                experiment.Load(folder.Experiment);
                // The XPath picks the first Band under the channel lane of lane 2 and removes it
                // from its parent.
                var band = experiment.SelectSingleNode("/Experiment/Lane[Number=2]/ChannelLane/Band");
                band.ParentNode.RemoveChild(band);
                // Saved over run1.xml before the program runs, so the program reads the edited
                // experiment.
                experiment.Save(folder.Experiment);
                // Two lanes, with one bitmap per lane in lane order, analysis parameters shown,
                // and three table columns.
                var parameters = folder.Parameters("<ReportType>Lane Report</ReportType><NumberOfLanes>2</NumberOfLanes>" +
                    "<ImageBitmapFileName>" + folder.Bitmap("gel.bmp") + "</ImageBitmapFileName>" +
                    "<BitmapFileName>" + folder.Bitmap("lane1.bmp") + "</BitmapFileName><BitmapFileName>" + folder.Bitmap("lane2.bmp") + "</BitmapFileName>" +
                    "<ShowAnalysisParmeters>True</ShowAnalysisParmeters><Approved>2</Approved>" +
                    "<TableField>Position</TableField><TableField>Volume</TableField><TableField>Name</TableField>");

                var opened = folder.RunProgram(parameters);

                var pdf = Path.Combine(folder.Folder, "run1_AllLanes.pdf");
                Assert.Equal(pdf, opened);
                // Three pages: the overview, then one page for each of the two lanes.
                Assert.Equal(3, ReportFolder.PdfPages(pdf));
                var overview = ReportFolder.PdfText(pdf, 1);
                Assert.Contains("Gel Data Report: run1.tif", overview);
                // The lane table lists the lanes, not the reference lane.
                Assert.Contains("Lane One", overview);
                // "Ref " with its trailing space would only match a reference lane row, not other
                // words containing those letters.
                Assert.DoesNotContain("Ref ", overview);
                Assert.Contains("General notes for the gel.", overview);
                var lane1 = ReportFolder.PdfText(pdf, 2);
                Assert.Contains("Lane Data Report: run1.tif - Lane 1", lane1);
                Assert.Contains("Rolling Ball", lane1);
                Assert.Contains("b1", lane1);
                var lane2 = ReportFolder.PdfText(pdf, 3);
                Assert.Contains("Lane Data Report: run1.tif - Lane 2", lane2);
                // With its band removed, lane 2's page has no band table.
                Assert.DoesNotContain("Band Table", lane2);
            }
        }

        [Fact]
        public void QCalReport_ShowsTheCurveAndItsBands()
        {
            using (var folder = new ReportFolder())
            {
                // Curve number 1 gives the file name run1_Curve1.pdf.
                var parameters = folder.Parameters("<ReportType>QCal Report</ReportType><CurveNumber>1</CurveNumber>" +
                    "<BitmapFileName>" + folder.Bitmap("curve.bmp") + "</BitmapFileName><Approved>2</Approved>");

                var opened = folder.RunProgram(parameters);

                var pdf = Path.Combine(folder.Folder, "run1_Curve1.pdf");
                Assert.Equal(pdf, opened);
                var text = ReportFolder.PdfText(pdf);
                Assert.Contains("Quantity Calibration Curve Report: run1.tif", text);
                // Linear fit y = 0.5 x + 1 of the raw volume 100.25, against the entered 51.00.
                Assert.Contains("51.13", text);
                Assert.Contains("-0.13", text);
            }
        }

        [Fact]
        public void MwReport_ShowsTheLaneBandsMolecularWeights()
        {
            using (var folder = new ReportFolder())
            {
                var parameters = folder.Parameters("<ReportType>MW Report</ReportType><LaneNumber>1</LaneNumber>" +
                    "<BitmapFileName>" + folder.Bitmap("mw.bmp") + "</BitmapFileName><Approved>2</Approved>");

                var opened = folder.RunProgram(parameters);

                // The lane number goes into the name, giving run1_MW_Lane1.pdf.
                var pdf = Path.Combine(folder.Folder, "run1_MW_Lane1.pdf");
                Assert.Equal(pdf, opened);
                var text = ReportFolder.PdfText(pdf);
                Assert.Contains("Molecular Weight Report: run1.tif - Lane 1", text);
                Assert.Contains("Calculated MW", text);
                // The molecular weight is printed with three decimals.
                Assert.Contains("52.500", text);
            }
        }
    }
}
