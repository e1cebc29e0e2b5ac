/*
 * Gray, RGB or CMYK colour space; Gray is 0, so it is the default value.
 */
namespace Obmevel.Report.Preferences.PDF
{
    public enum ColorSpace
    {
        Gray = 0,
        RGB,
        CMYK
    }
}
