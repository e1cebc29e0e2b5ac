/*
 * Callback that receives a string id together with an IElement.
 */
namespace Obmevel.Report
{
    public delegate void OnInjectorDelegate(string id, IElement element);
}
