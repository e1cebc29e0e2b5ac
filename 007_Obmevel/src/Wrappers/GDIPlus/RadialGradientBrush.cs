/*
 * Wraps a GDI+ path gradient brush as the library's radial gradient brush. The center and radius
 * come from the brush's bounding rectangle, and the brush's center point becomes the focus. As
 * with the other wrappers, the source brush is held weakly and returned for GDI+ rendering while
 * alive; otherwise a brush is rebuilt and cached weakly.
 */
using System;


using Obmevel.Graphics;

namespace Obmevel.Wrappers.GDIPlus
{
    public class RadialGradientBrush : Obmevel.Graphics.RadialGradientDirectBrush
    {
        private WeakReference _brush = null;

        public RadialGradientBrush(System.Drawing.Drawing2D.PathGradientBrush brush)
            : base(GetBlend(brush), GetCenter(brush), GetRadius(brush), GetFocus(brush), new Obmevel.Wrappers.GDIPlus.Matrix(brush.Transform))
        {
            _brush = new WeakReference(brush);
        }

        internal override Object ToNative(Obmevel.Graphics.Native.Platform platform)
        {
            if (platform == Obmevel.Graphics.Native.Platform.GDIPlus)
            {
                Object native = _brush.Target;
                if (native == null)
                {
                    native = base.ToNative(platform);
                    _brush.Target = native;
                }
                return native;
            }
            return base.ToNative(platform);
        }

        private static Obmevel.Graphics.ColorBlend GetBlend(System.Drawing.Drawing2D.PathGradientBrush brush)
        {
            // This is evaluated first among the base-constructor arguments, so a null brush fails
            // here with ArgumentNullException.
            if (brush == null) throw new ArgumentNullException("brush");

            Obmevel.Graphics.ColorBlend blend = null;
            try
            {
                blend = new Obmevel.Wrappers.GDIPlus.ColorBlend(brush.InterpolationColors);
            }
            catch
            {
                blend = new Obmevel.Graphics.ColorBlend();
                blend.Add(new Obmevel.Wrappers.GDIPlus.Color(brush.CenterColor), 0.0f);
                blend.Add(new Obmevel.Wrappers.GDIPlus.Color(brush.SurroundColors[0]), 1.0f);
            }

            return blend;
        }

        private static Obmevel.Graphics.Point GetCenter(System.Drawing.Drawing2D.PathGradientBrush brush)
        {
            // Center of the bounding rectangle: a rectangle at (10, 20) sized 100 by 50 gives (60,
            // 45).
            return new Obmevel.Graphics.Point(brush.Rectangle.Left + brush.Rectangle.Width / 2.0f, brush.Rectangle.Top + brush.Rectangle.Height / 2.0f);
        }

        private static Obmevel.Graphics.Point GetRadius(System.Drawing.Drawing2D.PathGradientBrush brush)
        {
            // Half-width and half-height as a point: the same rectangle gives a radius of (50,
            // 25), so the ellipse fits the rectangle.
            return new Obmevel.Graphics.Point(brush.Rectangle.Width / 2.0f, brush.Rectangle.Height / 2.0f);
        }

        private static Obmevel.Graphics.Point GetFocus(System.Drawing.Drawing2D.PathGradientBrush brush)
        {
            // CenterPoint is read separately from the rectangle, so the focus can sit away from
            // the computed center.
            return new Obmevel.Graphics.Point(brush.CenterPoint.X, brush.CenterPoint.Y);
        }
    }
}
