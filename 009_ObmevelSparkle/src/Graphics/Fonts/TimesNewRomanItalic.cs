/*
 * Creates fonts of any size from the system Times New Roman italic face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class TimesNewRomanItalic : Font
	{
		public TimesNewRomanItalic(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Times New Roman", FontStyle.Italic);
	}
}
