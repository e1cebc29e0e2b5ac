/*
 * Callback that maps a string id to a string; it has the same shape as OnHyperlinkDelegate.
 */
namespace Obmevel.Report
{
    public delegate string OnMergeCodeDelegate(string id);
}
