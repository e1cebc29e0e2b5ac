/*
 * Looks up data contexts, value formatters and template selectors, each by a string id.
 */
namespace Obmevel.Report.Data
{
    public interface IDataProvider
    {
        IDataContext GetDataContext(string id);
        IValueFormatter GetValueFormatter(string id);
        ITemplateSelector GetTemplateSelector(string id);
    }
}
