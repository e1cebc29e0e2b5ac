/*
 * A Keyword subtype that adds no behavior, passing symbol and target straight to the base.
 */
namespace Obmevel.RTF
{
	public class DestinationKeyword : Keyword
	{

		public DestinationKeyword( byte symbol, Target target ) : base( symbol, target )
		{
		}
	}
}
