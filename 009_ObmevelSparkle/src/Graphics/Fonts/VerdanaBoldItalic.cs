/*
 * Creates fonts of any size from the system Verdana bold italic face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class VerdanaBoldItalic : Font
	{
		public VerdanaBoldItalic(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Verdana", FontStyle.Bold | FontStyle.Italic);
	}
}
