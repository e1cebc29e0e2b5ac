/*
 * Target formats for IReport.Save: XML, CS, VB or TXT.
 */
namespace Obmevel.Report
{
	// public
	public enum OutputFormat
	{
		XML,
		CS,
		VB,
		TXT,
	}
}
