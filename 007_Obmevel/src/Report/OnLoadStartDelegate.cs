/*
 * Callback that receives an IElement; it has the same signature as OnLoadEndDelegate.
 */
namespace Obmevel.Report
{
    public delegate void OnLoadStartDelegate(IElement element);
}
