/*
 * Creates fonts of any size from the system Arial bold face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class ArialBold : Font
	{
		public ArialBold(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Arial", FontStyle.Bold);
	}
}
