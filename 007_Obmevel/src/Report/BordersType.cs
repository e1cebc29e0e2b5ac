/*
 * Border kinds; RoundBorders sets Round, which adds rounded corner settings.
 */
namespace Obmevel.Report
{
	// public
	public enum BordersType
	{
		Default,
		Round,
	}
}
