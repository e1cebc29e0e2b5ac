namespace Obmevel.Report.List
{
    /// <summary>
    /// Item repeated for each data item of a bound list, with the data item as its context.
    /// </summary>
    public interface IItemTemplate : IItem
    {
    }
}
