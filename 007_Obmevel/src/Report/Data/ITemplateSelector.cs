/*
 * Base type for the grid, list and repeater template selectors; it exposes only an Id.
 */
namespace Obmevel.Report.Data
{
    public interface ITemplateSelector
    {
        string Id { get; }
    }
}
