namespace Obmevel.Report.Flow
{
    /// <summary>
    /// Ends the current flow column; the following content goes on in the next column.
    /// </summary>
    public interface IColumnBreak : IElement
    {
    }
}
