/*
 * Pairs a string Id with an untyped Data object; IDataProvider hands these out by id.
 */
namespace Obmevel.Report.Data
{
    public interface IDataContext
    {
        string Id { get; }
        object Data { get; }
    }
}
