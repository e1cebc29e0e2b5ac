/*
 * Stretch choices: none, horizontal only, vertical only, or both directions.
 */
namespace Obmevel.Report
{
	// public
	public enum StretchMode
	{
		None,
		Horizontal,
		Vertical,
		All,
	}
}
