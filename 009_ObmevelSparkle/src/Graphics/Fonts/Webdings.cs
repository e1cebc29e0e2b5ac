/*
 * Creates fonts of any size from the system Webdings face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Webdings : Font
	{
		public Webdings(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Webdings", FontStyle.Regular);
	}
}
