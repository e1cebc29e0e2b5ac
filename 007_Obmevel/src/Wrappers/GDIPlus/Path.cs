using System;
using System.Drawing.Drawing2D;
using static Obmevel.Graphics.Native;

namespace Obmevel.Wrappers.GDIPlus
{
	public class Path : Obmevel.Graphics.Path
	{
		private WeakReference _path;

		public Path(GraphicsPath path)
		{
			if (path == null) {
				throw new ArgumentNullException("path");
			}
			_path = new WeakReference(path);
		}

		internal override object ToNative(Platform platform)
		{
			switch (platform) {
			case Platform.GDIPlus:
				object o = this._path.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._path.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}
	}
}
