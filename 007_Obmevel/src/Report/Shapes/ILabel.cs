using System;

using Obmevel.Graphics;

namespace Obmevel.Report.Shapes
{
    /// <summary>
    /// Label vector shape.
    /// </summary>
    public interface ILabel : IElement
    {
        /// <summary>
        /// Font properties
        /// </summary>
        Font Font { get; set; }

        /// <summary>
        /// Brush properties
        /// </summary>
        Brush Brush { get; set; }

        /// <summary>
        /// X and Y anchor the label text; Angle rotates it about that point.
        /// </summary>
        float X { get; set; }
        float Y { get; set; }
        String Text { get; set; }
        float Angle { get; set; }
    }
}
