using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Pie vector shape.
    /// </summary>
    public interface IPie : IElement
    {
        /// <summary>
        /// Border drawing properties
        /// </summary>
        Pen Pen { get; set; }

        /// <summary>
        /// Fill properties
        /// </summary>
        Brush Brush { get; set; }

        /// <summary>
        /// X, Y, Width and Height give the bounding box; the start and end angles bound the slice.
        /// </summary>
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float StartAngle { get; set; }
        float EndAngle { get; set; }
        float Angle { get; set; }
    }
}
