using System.Collections;

using Obmevel.Report;
using Obmevel.Report.Section;

namespace CfrPart11
{
    class CombinedReport : Report
    {
        private readonly LaneReportSection laneReportSection;
        private readonly RefLaneReportSection refLaneReportSection;
        private readonly GelReportSection gelReportSection;

        public CombinedReport(string xmlFileName, Experiment experiment, int experimentVersion)
            : base("defaultlogo.bmp")
        {
            //Get the three report sections for the gel section, lane and refernence lanes
            gelReportSection = new GelReportSection(xmlFileName, experiment, experimentVersion);
            laneReportSection = new LaneReportSection(xmlFileName);
            refLaneReportSection = new RefLaneReportSection(xmlFileName);
        }

        //method to create all three sections and then publish it as a pdf
        public void CreateReport(string reportFileName)
        {
            InitialiseReport();

            //create gel section where lane count and list of refLanes is set up
            int laneCount;
            ArrayList refLanes;
            gelReportSection.CreateReportSection(section, out laneCount, out refLanes);

            //create ref lanes
            foreach (string refLaneName in refLanes)
            {
                section.AddPageBreak();
                refLaneReportSection.CreateReportSection(refLaneName, section);
            }

            //create norm lanes
            for (int laneIndex = 1; laneIndex <= laneCount; laneIndex++)
            {
                section.AddPageBreak();
                laneReportSection.CreateReportSection(laneIndex, section);
            }
            report.Publish(reportFileName, FileFormat.PDF);
        }
    }
}
