/*
 * Link action kinds for XPS output: a URI target or a Goto.
 */
namespace Obmevel.XPS
{
    internal enum ActionType : int
    {
        URI,
        Goto
    }
}
