/*
 * Left, Center or Right; Left is 0, so it is the default value.
 */
namespace Obmevel.Report
{
    public enum NumberAlignment
    {
        Left = 0,
        Center,
        Right
    }
}
