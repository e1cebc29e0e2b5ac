/*
 * Wraps a GDI+ solid brush as a library brush that carries only its color. The source brush is
 * kept weakly and returned by ToNative for GDI+ until it is collected. After that a native brush
 * is rebuilt from the color and cached weakly.
 */
using System;
using static Obmevel.Graphics.Native;

namespace Obmevel.Wrappers.GDIPlus
{
	public class SolidColorBrush : Obmevel.Graphics.SolidColorBrush
	{
		private WeakReference _brush;

		public SolidColorBrush(System.Drawing.SolidBrush brush) : base(new Color(brush.Color))
		{
			_brush = new WeakReference(brush);
		}

		internal override object ToNative(Platform platform)
		{
			switch (platform) {
			case Platform.GDIPlus:
				object o = this._brush.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._brush.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}
	}
}
