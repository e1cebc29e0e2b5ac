/*
 * Copies a GDI+ color blend into the library blend, one stop per color, each paired with the
 * position at the same index, and keeps the source in a weak reference. When a GDI+ object is
 * requested, it returns that source while it is still alive. Once the source has been collected,
 * it builds a new one through the base class and caches that one weakly.
 */
using System;

namespace Obmevel.Wrappers.GDIPlus
{
    public class ColorBlend : Obmevel.Graphics.ColorBlend
    {
        private WeakReference _blend = null;

        public ColorBlend(System.Drawing.Drawing2D.ColorBlend blend)
        {
            if (blend == null) throw new ArgumentNullException("blend");
            _blend = new WeakReference(blend);
            // Positions must have at least as many entries as Colors.
            for (Int32 i = blend.Colors.Length, j = 0; j < i; j++)
            {
                Color color = new Obmevel.Wrappers.GDIPlus.Color(blend.Colors[j]);
                Single position = blend.Positions[j];
                this.Add(color, position);
            }
        }

        internal override Object ToNative(Obmevel.Graphics.Native.Platform platform)
        {
            if (platform == Obmevel.Graphics.Native.Platform.GDIPlus)
            {
                Object native = _blend.Target;
                if (native == null)
                {
                    native = base.ToNative(platform);
                    _blend.Target = native;
                }
                return native;
            }
            return base.ToNative(platform);
        }
    }
}
