/*
 * Creates fonts of any size from the system Verdana bold face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class VerdanaBold : Font
	{
		public VerdanaBold(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Verdana", FontStyle.Bold);
	}
}
