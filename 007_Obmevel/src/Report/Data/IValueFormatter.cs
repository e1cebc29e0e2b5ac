/*
 * Formats an untyped value as a string and carries its own Id for lookup.
 */
namespace Obmevel.Report.Data
{
    public interface IValueFormatter
    {
        string Id { get; }
        string Format(object value);
    }
}
