/*
 * XPS info settings that hold only a CreatorType choice.
 */
namespace Obmevel.Report.Preferences.XPS
{
    public interface IInfo
    {
        CreatorType CreatorType { get; set; }
    }
}
