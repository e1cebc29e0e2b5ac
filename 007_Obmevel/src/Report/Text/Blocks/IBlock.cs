using System;

namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content block interface.
    /// </summary>
    public interface IBlock
    {
        /// <summary>
        /// Gets or sets block unique identifier. Null for no use.
        /// </summary>
        String Id { get; set; }


        /// <summary>
        /// Gets content block type
        /// </summary>
        BlockType Type { get; }
    }
}
