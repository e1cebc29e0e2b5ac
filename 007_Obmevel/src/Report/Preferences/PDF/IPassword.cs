/*
 * Holds the owner and user password strings used for PDF encryption.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IPassword
    {
        string Owner { get; set; }
        string User { get; set; }
    }
}
