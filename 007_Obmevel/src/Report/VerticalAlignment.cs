/*
 * Top, Middle or Bottom; Top is 0, so it is the default value.
 */
namespace Obmevel.Report
{
    public enum VerticalAlignment
    {
        Top = 0,
        Middle,
        Bottom
    }
}
