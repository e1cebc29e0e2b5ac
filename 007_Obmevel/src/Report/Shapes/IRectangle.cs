using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Rectangle vector shape.
    /// </summary>
    public interface IRectangle : IElement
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
        /// Radius rounds the corners; Angle rotates the rectangle within its box.
        /// </summary>
        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float Radius { get; set; }
        float Angle { get; set; }
    }
}
