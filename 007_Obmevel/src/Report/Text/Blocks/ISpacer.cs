namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content spacing element
    /// </summary>
    public interface ISpacer : IBlock
    {
        /// <summary>
        /// Gets or sets spacing width
        /// </summary>
        float Width { get; set; }
        
        /// <summary>
        /// Gets or sets spacing height
        /// </summary>
        float Height { get; set; }


        /// <summary>
        /// Gets or sets Space Style.
        /// </summary>
        Style Style { get; set; }


        /// <summary>
        /// Gets or sets Space Hyperlink.
        /// </summary>
        Hyperlink Hyperlink { get; set; }
    }
}
