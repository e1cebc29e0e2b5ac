/*
 * Arc shape contract: a Pen stroke placed by position, size, start and end angles and a rotation
 * Angle, with no Brush fill, unlike IPie.
 */
using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Arc shape
    /// </summary>
    public interface IArc : IElement
    {
        /// <summary>
        /// Line drawing properties
        /// </summary>
        Pen Pen { get; set; }

        float X { get; set; }
        float Y { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        float StartAngle { get; set; }
        float EndAngle { get; set; }
        float Angle { get; set; }
    }
}
