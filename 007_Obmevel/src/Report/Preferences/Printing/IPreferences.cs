/*
 * Printing settings for paper size and paper orientation, plus a FitToMargins flag.
 */
namespace Obmevel.Report.Preferences.Printing
{
    public interface IPreferences
    {
        PaperSize PaperSize { get; set; }
        PaperOrientation PaperOrientation { get; set; }

        bool FitToMargins { get; set; }
    }
}
