namespace Obmevel.Report.Grid
{
    /// <summary>
    /// Row repeated for each item of a bound grid, with the item as its data context.
    /// </summary>
    public interface IRowTemplate : IRow
    {
    }
}
