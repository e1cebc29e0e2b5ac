/*
 * Portrait or Landscape; Portrait is 0, so it is the default value.
 */
namespace Obmevel.Report
{
    public enum Orientation
    {
        Portrait = 0,
        Landscape
    }
}
