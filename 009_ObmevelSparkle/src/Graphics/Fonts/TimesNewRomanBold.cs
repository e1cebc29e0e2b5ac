/*
 * Creates fonts of any size from the system Times New Roman bold face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class TimesNewRomanBold : Font
	{
		public TimesNewRomanBold(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Times New Roman", FontStyle.Bold);
	}
}
