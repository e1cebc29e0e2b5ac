/*
 * Creates fonts of any size from the system Arial regular face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Arial : Font
	{
		public Arial(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Arial", FontStyle.Regular);
	}
}
