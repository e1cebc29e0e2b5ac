/*
 * Converts a GDI+ pen into the library pen: color, width, dash style, dash pattern, start cap,
 * line join and miter limit. The end cap is not carried over. The source pen is held weakly and
 * returned by ToNative for GDI+ while it lives; after collection, a native pen is rebuilt from the
 * converted values and cached weakly.
 */
using System;
using static Obmevel.Graphics.Native;

namespace Obmevel.Wrappers.GDIPlus
{
	public class Pen : Obmevel.Graphics.Pen
	{
		private WeakReference _pen;

		/// <summary>
		/// A Solid style passes a null pattern without reading DashPattern. Any other style, Custom
		/// included, passes the pen's pattern even when GetDashStyle maps it to Solid.
		/// </summary>
		public Pen(System.Drawing.Pen pen) : base(new Color(pen.Color), pen.Width, GetDashStyle(pen.DashStyle), pen.DashStyle == System.Drawing.Drawing2D.DashStyle.Solid ? null : pen.DashPattern, GetLineCap(pen.StartCap), GetLineJoin(pen.LineJoin), pen.MiterLimit)
		{
			_pen = new WeakReference(pen);
		}

		internal override object ToNative(Platform platform)
		{
			switch (platform) {
			case Platform.GDIPlus:
				object o = this._pen.Target;
				if (o == null) {
					o = base.ToNative(platform);
					this._pen.Target = o;
				}
				return o;
			default:
				return base.ToNative(platform);
			}
		}

		/// <summary>
		/// Styles not listed here, Custom among them, fall back to Solid.
		/// </summary>
		private static Obmevel.Graphics.DashStyle GetDashStyle(System.Drawing.Drawing2D.DashStyle dashStyle)
		{
			switch (dashStyle) {
			case System.Drawing.Drawing2D.DashStyle.Solid:      return Obmevel.Graphics.DashStyle.Solid;
			case System.Drawing.Drawing2D.DashStyle.Dash:       return Obmevel.Graphics.DashStyle.Dash;
			case System.Drawing.Drawing2D.DashStyle.DashDot:    return Obmevel.Graphics.DashStyle.DashDot;
			case System.Drawing.Drawing2D.DashStyle.DashDotDot: return Obmevel.Graphics.DashStyle.DashDotDot;
			case System.Drawing.Drawing2D.DashStyle.Dot:        return Obmevel.Graphics.DashStyle.Dot;
			}
			return Obmevel.Graphics.DashStyle.Solid;
		}

		/// <summary>
		/// Caps other than Flat, Round and Square, such as triangle, anchor and custom caps, become
		/// Flat.
		/// </summary>
		private static Obmevel.Graphics.LineCap GetLineCap(System.Drawing.Drawing2D.LineCap lineCap)
		{
			switch (lineCap) {
			case System.Drawing.Drawing2D.LineCap.Flat:   return Obmevel.Graphics.LineCap.Flat;
			case System.Drawing.Drawing2D.LineCap.Round:  return Obmevel.Graphics.LineCap.Round;
			case System.Drawing.Drawing2D.LineCap.Square: return Obmevel.Graphics.LineCap.Square;
			}
			return Obmevel.Graphics.LineCap.Flat;
		}

		/// <summary>
		/// MiterClipped is not listed, so it becomes Miter.
		/// </summary>
		private static Obmevel.Graphics.LineJoin GetLineJoin(System.Drawing.Drawing2D.LineJoin lineJoin)
		{
			switch (lineJoin) {
			case System.Drawing.Drawing2D.LineJoin.Miter: return Obmevel.Graphics.LineJoin.Miter;
			case System.Drawing.Drawing2D.LineJoin.Round: return Obmevel.Graphics.LineJoin.Round;
			case System.Drawing.Drawing2D.LineJoin.Bevel: return Obmevel.Graphics.LineJoin.Bevel;
			}
			return Obmevel.Graphics.LineJoin.Miter;
		}
	}
}
