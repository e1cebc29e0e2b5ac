using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Polygon vector shape.
    /// </summary>
    public interface IPolygon : IElement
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
        /// Vertexes
        /// </summary>
        PointCollection Points { get; set; }
    }
}
