/*
 * Creates fonts of any size from the system Monotype Corsiva face's cached bytes.
 */
using System.Drawing;
using System.IO;

namespace Obmevel.Sparkle.Graphics.Fonts
{
	public class MonotypeCorsiva : Font
	{
		public MonotypeCorsiva(float size)
			: base(_fontData.Stream, size) { }
		private static FontData _fontData = new FontData("Monotype Corsiva", FontStyle.Regular);
	}
}
