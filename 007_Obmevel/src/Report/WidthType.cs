/*
 * Internal width mode of Default, Direct or Relative; Default is 0.
 */
namespace Obmevel.Report
{
    enum WidthType
    {
        Default = 0,
        Direct,
        Relative
    }
}
