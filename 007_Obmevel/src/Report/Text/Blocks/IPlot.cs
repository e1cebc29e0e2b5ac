using Obmevel.Graphics;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content graphics element
    /// </summary>
    public interface IPlot : IBlock
    {
        /// <summary>
        /// Gets or sets graph drawing method
        /// </summary>
        IDrawing Drawing { get; set; }


        /// <summary>
        /// Gets or sets graph width
        /// </summary>
        float Width { get; set; }

        /// <summary>
        /// Gets or sets graph height
        /// </summary>
        float Height { get; set; }


        /// <summary>
        /// Gets or sets Block Spacings. Default value is {0, 0, 0, 0}.
        /// </summary>
        Spacings Spacings { get; set; }


        /// <summary>
        /// Gets or sets Block Baseline Alignment.
        /// </summary>
        BaselineAlignment Alignment { get; set; }


        /// <summary>
        /// Gets or sets Block Hyperlink.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
    }
}
