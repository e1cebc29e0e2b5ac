/*
 * A three-way choice of All, Even or Odd; All = 0 makes it the default value.
 */
namespace Obmevel.Report
{
    public enum MasterRange
    {
        All = 0,
        Even,
        Odd
    }
}
