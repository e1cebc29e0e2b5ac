/*
 * Declares a contract that exposes a resource's name as a read-only string.
 */
namespace Obmevel.Graphics.Fonts
{
    interface IResource
    {
        string ResourceName { get;}
    }
}
