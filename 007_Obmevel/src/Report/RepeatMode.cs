/*
 * Repeat choices for ImageBackground.Repeat; ImageBackground.Reset selects None.
 */
namespace Obmevel.Report
{
	// public
	public enum RepeatMode
	{
		None,
		Horizontal,
		Vertical,
		All,
	}
}
