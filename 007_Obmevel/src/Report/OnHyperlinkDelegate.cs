/*
 * Callback that maps a string id to a string result.
 */
namespace Obmevel.Report
{
    public delegate string OnHyperlinkDelegate(string id);
}
