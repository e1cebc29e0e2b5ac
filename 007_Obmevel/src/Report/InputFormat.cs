/*
 * Source formats that IReport.Load accepts with a format argument: XML, HTML, RTF, TXT.
 */
namespace Obmevel.Report
{
	// public
	public enum InputFormat
	{
		XML,
		HTML,
		RTF,
		TXT,
	}
}
