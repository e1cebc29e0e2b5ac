namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content flow control element
    /// </summary>
    public interface IFlowControl : IBlock
    {
        /// <summary>
        /// Text flow control mode
        /// </summary>
        TextFlowControl Control { get; }
    }
}
