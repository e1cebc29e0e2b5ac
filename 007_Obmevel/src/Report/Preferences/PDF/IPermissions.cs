/*
 * Four settable PDF permission flags: Add, Copy, Modify and Print.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IPermissions
    {
        bool Add { get; set; }
        bool Copy { get; set; }
        bool Modify { get; set; }
        bool Print { get; set; }
    }
}
