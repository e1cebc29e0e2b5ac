using System;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content text element
    /// </summary>
    public interface IRun : IBlock
    {
        /// <summary>
        /// Gets or sets text value;
        /// </summary>
        String Text { get; set; }


        /// <summary>
        /// Gets or sets Text Style.
        /// </summary>
        Style Style { get; set; }


        /// <summary>
        /// Gets or sets Text Hyperlink.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
    }
}
