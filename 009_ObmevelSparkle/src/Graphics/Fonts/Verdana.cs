/*
 * Creates fonts of any size from the system Verdana regular face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Verdana : Font
	{
		public Verdana(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Verdana", FontStyle.Regular);
	}
}
