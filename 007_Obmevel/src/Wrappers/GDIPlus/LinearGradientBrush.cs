/*
 * Wraps a GDI+ linear gradient brush as the library's linear gradient brush, taking its blend,
 * rectangle and transform at construction. The source brush is held weakly, so GDI+ rendering can
 * reuse it while it is alive. After collection, a rebuilt brush is cached weakly in its place.
 */
using System;


using Obmevel.Graphics;

namespace Obmevel.Wrappers.GDIPlus
{
    public class LinearGradientBrush : Obmevel.Graphics.LinearGradientDirectBrush
    {
        private WeakReference _brush = null;

        public LinearGradientBrush(System.Drawing.Drawing2D.LinearGradientBrush brush)
            : base(GetBlend(brush), new Obmevel.Wrappers.GDIPlus.Rectangle(brush.Rectangle), new Obmevel.Wrappers.GDIPlus.Matrix(brush.Transform))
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

        private static Obmevel.Graphics.ColorBlend GetBlend(System.Drawing.Drawing2D.LinearGradientBrush brush)
        {
            // GetBlend runs as the first base-constructor argument, so a null brush raises
            // ArgumentNullException here before brush.Rectangle is read.
            if (brush == null) throw new ArgumentNullException("brush");

            Obmevel.Graphics.ColorBlend blend = null;
            try
            {
                blend = new Obmevel.Wrappers.GDIPlus.ColorBlend(brush.InterpolationColors);
            }
            catch
            {
                blend = new Obmevel.Graphics.ColorBlend();
                blend.Add(new Obmevel.Wrappers.GDIPlus.Color(brush.LinearColors[0]), 0.0f);
                blend.Add(new Obmevel.Wrappers.GDIPlus.Color(brush.LinearColors[1]), 1.0f);
            }

            return blend;
        }
    }
}
