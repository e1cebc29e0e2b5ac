/*
 * Creates fonts of any size from the system Tahoma bold face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class TahomaBold : Font
	{
		public TahomaBold(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Tahoma", FontStyle.Bold);
	}
}
