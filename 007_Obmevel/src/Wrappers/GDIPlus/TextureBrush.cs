/*
 * Wraps a GDI+ texture brush as the library's texture brush, converting its image and transform.
 * The source brush is held weakly and returned for GDI+ while it is alive. After collection, a
 * brush rebuilt by the base class is cached weakly in its place.
 */
using System;
using System.Drawing;

namespace Obmevel.Wrappers.GDIPlus
{
    public class TextureBrush : Obmevel.Graphics.TextureDirectBrush
    {
        private WeakReference _brush = null;

        public TextureBrush(System.Drawing.TextureBrush brush)
            : base(new Obmevel.Wrappers.GDIPlus.Image(brush.Image), new Obmevel.Wrappers.GDIPlus.Matrix(brush.Transform))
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
    }
}
