using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Line vector shape.
    /// </summary>
    public interface ILine : IElement
    {
        /// <summary>
        /// Line drawing properties
        /// </summary>
        Pen Pen { get; set; }

        /// <summary>
        /// A line is drawn between the two end points with the current Pen.
        /// </summary>
        float X1 { get; set; }
        float Y1 { get; set; }
        float X2 { get; set; }
        float Y2 { get; set; }
    }
}
