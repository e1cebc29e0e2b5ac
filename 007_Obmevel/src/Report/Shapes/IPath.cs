using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Path vector shape.
    /// </summary>
    public interface IPath : IElement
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
        /// Move to point
        /// </summary>
        void MoveTo(float x, float y);

        /// <summary>
        /// Draw line to point
        /// </summary>
        void LineTo(float x, float y);

        /// <summary>
        /// Draw curve to point
        /// </summary>
        void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3);

        /// <summary>
        /// Close current subpath
        /// </summary>
        void ClosePath();
    }
}
