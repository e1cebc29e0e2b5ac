/*
 * Left, Center, Right or Justify; Left is 0, so it is the default value.
 */
namespace Obmevel.Report
{
    public enum TextAlignment
    {
        Left = 0,
        Center,
        Right,
        Justify
    }
}
