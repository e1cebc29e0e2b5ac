/*
 * Creates fonts of any size from the system Impact face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class Impact : Font
	{
		public Impact(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Impact", FontStyle.Regular);
	}
}
