using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Ellipse vector shape.
    /// </summary>
    public interface IEllipse : IElement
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
        /// X, Y, Width and Height give the ellipse's bounding box; Angle rotates it.
        /// </summary>
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float Angle { get; set; }
    }
}
