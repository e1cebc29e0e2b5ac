namespace Obmevel.Report.Text.Blocks
{
    /// <summary>
    /// Text content block type
    /// </summary>
    public enum BlockType : byte
    {
        /// <summary>
        /// Values match the public block interfaces; order sets the byte values callers may store.
        /// </summary>
        Run,
        Binder,
        Spacer,
        Image,
        Metafile,
        Plot,
        FlowControl
    }
}
