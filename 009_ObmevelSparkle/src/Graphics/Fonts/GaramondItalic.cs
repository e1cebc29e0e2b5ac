/*
 * Creates fonts of any size from the system Garamond italic face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class GaramondItalic : Font
	{
		public GaramondItalic(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Garamond", FontStyle.Italic);
	}
}
