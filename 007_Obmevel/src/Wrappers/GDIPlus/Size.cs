/*
 * Builds the library size from a GDI+ SizeF's width and height.
 */
using System.Drawing;

namespace Obmevel.Wrappers.GDIPlus
{
    public class Size : Obmevel.Graphics.Size
    {
        public Size(System.Drawing.SizeF size)
            : base(size.Width, size.Height)
        {
        }
    }
}
