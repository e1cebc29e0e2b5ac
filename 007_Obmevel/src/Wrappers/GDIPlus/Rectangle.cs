/*
 * Builds the library rectangle from a GDI+ RectangleF's position and size.
 */
using System.Drawing;

namespace Obmevel.Wrappers.GDIPlus
{
    public class Rectangle : Obmevel.Graphics.Rectangle
    {
        public Rectangle(System.Drawing.RectangleF rectangle)
            : base(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height)
        {
        }
    }
}
