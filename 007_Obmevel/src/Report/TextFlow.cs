/*
 * LTR or RTL; LTR is 0, so it is the default value.
 */
namespace Obmevel.Report
{
    public enum TextFlow
    {
        LTR = 0,
        RTL
    }
}
