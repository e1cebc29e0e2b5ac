using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Polyline vector shape.
    /// </summary>
    public interface IPolyline : IElement
    {
        /// <summary>
        /// Border drawing properties
        /// </summary>
        Pen Pen { get; set; }

        /// <summary>
        /// Vertexes
        /// </summary>
        PointCollection Points { get; set; }
    }
}
