/*
 * Builds the library point from a GDI+ PointF's coordinates.
 */
using System.Drawing;

namespace Obmevel.Wrappers.GDIPlus
{
    public class Point : Obmevel.Graphics.Point
    {
        public Point(System.Drawing.PointF point)
            : base(point.X, point.Y)
        {
        }
    }
}
