/*
 * Holds an X509Certificate2 for signing, plus reason, location and contact strings.
 */
using System.Security.Cryptography.X509Certificates;

namespace Obmevel.Report.Preferences.PDF
{
    public interface ISignature
    {
        X509Certificate2 Certificate { get; set; }

        string Reason { get; set; }
        string Location { get; set; }
        string ContactInfo { get; set; }
    }
}
