/*
 * Creates fonts of any size from the system Courier New regular face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class CourierNew : Font
	{
		public CourierNew(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Courier New", FontStyle.Regular);
	}
}
