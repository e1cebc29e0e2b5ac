/*
 * Creates fonts of any size from the system Wingdings face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Wingdings : Font
	{
		public Wingdings(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Wingdings", FontStyle.Regular);
	}
}
