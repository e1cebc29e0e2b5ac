/*
 * A HashSet of ushort values, created with room for 256 entries.
 */
using Obmevel.Utils;

namespace Obmevel.TTF
{
	internal class ActiveGlyphs : HashSet<ushort>
	{
		public ActiveGlyphs() : base(256)
		{
		}
	}
}
