/*
 * Another Keyword subtype with no added behavior, passing both arguments to the base.
 */
namespace Obmevel.RTF
{
	public class FlagKeyword : Keyword
	{

		public FlagKeyword( byte symbol, Target target ) : base( symbol, target )
		{
		}


	}
}
