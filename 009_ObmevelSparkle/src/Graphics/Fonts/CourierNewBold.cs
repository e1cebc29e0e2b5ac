/*
 * Creates fonts of any size from the system Courier New bold face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class CourierNewBold : Font
	{
		public CourierNewBold(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Courier New", FontStyle.Bold);
	}
}
