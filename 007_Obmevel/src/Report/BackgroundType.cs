/*
 * Background kinds; ImageBackground and LinearGradientBackground set Image and LinearGradient as
 * their type.
 */
namespace Obmevel.Report
{
	// public
	public enum BackgroundType
	{
		Default,
		Image,
		LinearGradient,
	}
}
