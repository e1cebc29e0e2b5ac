/*
 * Copies a GDI+ path's figures and fill mode into the library path and keeps the source weakly.
 * For GDI+, ToNative returns the source while it is alive and otherwise rebuilds a native path
 * from the copied figures.
 */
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

			// The figures are copied into the model, from which the other platforms draw and the
			// GDI+ path is rebuilt once the source is gone.
			System.Drawing.PointF[] points = path.PointCount > 0 ? path.PathPoints : new System.Drawing.PointF[0];
			byte[] types = path.PointCount > 0 ? path.PathTypes : new byte[0];
			for (int i = 0; i < points.Length; i++) {
				// The low bits give the point kind. Flag bits such as the close marker are masked
				// off here and tested afterwards.
				switch ((PathPointType)(types[i] & (byte)PathPointType.PathTypeMask)) {
				case PathPointType.Start:
					MoveTo(points[i].X, points[i].Y);
					break;
				case PathPointType.Line:
					LineTo(points[i].X, points[i].Y);
					break;
				// A Bezier segment uses three consecutive points: two control points and the end
				// point. Advancing i by 2 makes the close test read the end point's flags.
				// Example: Start, Bezier, Bezier, Bezier|Close gives MoveTo, CurveTo, ClosePath.
				case PathPointType.Bezier:
					CurveTo(points[i].X, points[i].Y, points[i + 1].X, points[i + 1].Y, points[i + 2].X, points[i + 2].Y);
					i += 2;
					break;
				}
				if ((types[i] & (byte)PathPointType.CloseSubpath) != 0) {
					ClosePath();
				}
			}
			// Winding maps to Winding; any other GDI+ fill mode becomes Alternate.
			Mode = path.FillMode == System.Drawing.Drawing2D.FillMode.Winding ? FillMode.Winding : FillMode.Alternate;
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
