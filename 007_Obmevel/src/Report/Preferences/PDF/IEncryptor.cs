/*
 * Bundles a PDF password pair and permission flags, both exposed as get-only properties.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IEncryptor
    {
        IPassword Password { get; }
        IPermissions Permissions { get; }
    }
}
