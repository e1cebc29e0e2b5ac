/*
 * The entry point takes the path of a report-parameter XML file as its first argument, parses it,
 * and builds the report type named there. The finished file is opened through ExeLauncher, and
 * only then are the temporary bitmaps and the parameter file itself deleted.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;

namespace Reporting
{
    internal static class Program
    {
        ///<summary>
        /// The main entry point for the application.
        ///</summary>
        [System.STAThread]
        private static void Main(string[] args)
        {
            // At least one argument is required; without one, args[0] throws before anything is
            // shown.
            var parameters = new ReportParameters(args[0]);
            parameters.ParseParameters();
            var fileName = string.Empty;
            try
            {
                // A report type that matches no case leaves fileName empty and creates no report.
                switch (parameters.ReportType)
                {
                    case "Gel Report":
                        var gelReport = new GelDataReport ( parameters, "defaultlogo.bmp");
                        fileName = gelReport.CreateReport();
                        break;
                    case "Lane Report":
                        var laneReport = new LaneDataReport(parameters, "defaultlogo.bmp");
                        fileName = laneReport.CreateReport();
                        break;
                    case "QCal Report":
                        var calibrationReport = new QuantCalDataReport(parameters, "defaultlogo.bmp");
                        fileName = calibrationReport.CreateReport();
                        break;
                    case "MW Report":
                        var mwReport = new MwCurveDataReport(parameters, "defaultlogo.bmp");
                        fileName = mwReport.CreateReport();
                        break;
                }
            }
            catch (IOException ex)
            {
                // After a failure while building the report, the method returns before the cleanup
                // below, so the bitmap files and the parameter file are left in place.
                MessageBox.Show(ex.Message, Properties.Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            try
            {
                ExeLauncher.LaunchRelativePath(fileName, string.Empty); //throws exception if fails
                // The deletes run only after the launch succeeds. They share one try block, so the
                // first delete that fails silently skips the rest.
                foreach (var deleteFile in parameters.BitmapFileNames)
                {
                    File.Delete(deleteFile);
                }
                if (parameters.ImageBitmapFileName != null)
                    File.Delete(parameters.ImageBitmapFileName);
                File.Delete(args[0]);
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (Win32Exception)
            {
                // A Win32Exception from the launch skips every delete as well as showing this
                // notice.
                MessageBox.Show(Properties.Resources.PDFCannotOpen, Properties.Resources.ProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
    }
}
