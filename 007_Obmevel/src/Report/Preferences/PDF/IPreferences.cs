/*
 * Groups PDF info, encryptor, viewer and signature settings, plus a settable ColorSpace.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IPreferences
    {
        IInfo Info { get; }
        IEncryptor Encryptor { get; }
        IViewer Viewer { get; }
        ISignature Signature { get; }

        ColorSpace ColorSpace { get; set; }
    }
}
