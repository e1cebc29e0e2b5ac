/*
 * Callback that receives an IElement; it has the same signature as OnLoadStartDelegate.
 */
namespace Obmevel.Report
{
    public delegate void OnLoadEndDelegate(IElement element);
}
