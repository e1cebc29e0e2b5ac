/*
 * XPS settings that expose only a get-only Info object.
 */
namespace Obmevel.Report.Preferences.XPS
{
    public interface IPreferences
    {
        IInfo Info { get; }
    }
}
