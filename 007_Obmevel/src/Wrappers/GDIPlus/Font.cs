/*
 * Wraps a System.Drawing font as a library font built from its TrueType bytes and size. The source
 * font is held in a weak reference. For GDI+, ToNative returns that font while it is alive;
 * otherwise it builds a native object from the base and caches that weakly in turn.
 */
using System;
using System.IO;
using gdi = System.Drawing;
using static Obmevel.Graphics.Native;

namespace Obmevel.Wrappers.GDIPlus
{
	public class Font : Obmevel.Graphics.Font
	{
		private WeakReference _font;

		public Font(gdi.Font font) : base(GetData(font), font.Size)
		{
			_font = new WeakReference(font);
		}

		public static MemoryStream GetData(gdi.Font font)
		{
			if (font == null) {
				throw new ArgumentNullException("font");
			}
			return TTF.FontData.GetData(font);
		}

		/// <summary>
		/// Throws on a null stream or negative index. An index past the face count, or tables
		/// outside the stream, still yield null from the TTF layer.
		/// </summary>
		public static MemoryStream GetDataFromTTC(Stream stream, int fontIndex)
		{
			if (stream == null) {
				throw new ArgumentNullException("stream");
			}
			if (fontIndex < 0) {
				throw new ArgumentOutOfRangeException("fontIndex", "[0, ...]");
			}

			return TTF.FontData.GetDataFromTTC(stream, fontIndex);
		}

		internal override object ToNative(Platform platform)
		{
			switch (platform) {
			case Platform.GDIPlus:
				object o = this._font.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._font.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}
	}
}
