/*
 * Groups output preferences into PDF, XPS and printing objects, each exposed through a get-only
 * property. It also has one settable flag for embedding restricted fonts.
 */
using PDF = Obmevel.Report.Preferences.PDF;
using XPS = Obmevel.Report.Preferences.XPS;
using Printing = Obmevel.Report.Preferences.Printing;

namespace Obmevel.Report.Preferences
{
    public interface IPreferences
    {
        PDF.IPreferences PDF { get; }
        XPS.IPreferences XPS { get; }
        Printing.IPreferences Printing { get; }

        bool AllowToEmbedRestrictedFonts { get; set; }
    }
}
