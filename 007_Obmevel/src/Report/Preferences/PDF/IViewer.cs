/*
 * Six viewer flags: hide the toolbar, menubar or window UI; fit or center the window; display the
 * document title.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public interface IViewer
    {
        bool HideToolbar { get; set; }
        bool HideMenubar { get; set; }
        bool HideWindowUI { get; set; }
        bool FitWindow { get; set; }
        bool CenterWindow { get; set; }
        bool DisplayDocTitle { get; set; }
    }
}
