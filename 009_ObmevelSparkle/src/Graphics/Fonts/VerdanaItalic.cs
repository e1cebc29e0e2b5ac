/*
 * Creates fonts of any size from the system Verdana italic face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class VerdanaItalic : Font
	{
		public VerdanaItalic(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Verdana", FontStyle.Italic);
	}
}
