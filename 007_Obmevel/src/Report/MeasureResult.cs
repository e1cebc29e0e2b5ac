/*
 * Internal three-state result of All, Some or None; default(MeasureResult) is All.
 */
namespace Obmevel.Report
{
    enum MeasureResult
    {
        All = 0,
        Some,
        None
    }
}
