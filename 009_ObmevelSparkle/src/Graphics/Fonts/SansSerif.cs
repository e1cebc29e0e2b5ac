/*
 * Creates fonts of any size from the system MS Sans Serif face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class SansSerif : Font
	{
		public SansSerif(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("MS Sans Serif", FontStyle.Regular);
	}
}
