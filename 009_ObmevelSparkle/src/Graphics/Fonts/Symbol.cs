/*
 * Creates fonts of any size from the system Symbol face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Symbol : Font
	{
		public Symbol(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Symbol", FontStyle.Regular);
	}
}
