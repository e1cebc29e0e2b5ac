/*
 * Default, Auto, Portrait or Landscape; default(PaperOrientation) is Default.
 */
namespace Obmevel.Report.Preferences.Printing
{
    public enum PaperOrientation
    {
        Default = 0,
        Auto,
        Portrait,
        Landscape
    }
}
