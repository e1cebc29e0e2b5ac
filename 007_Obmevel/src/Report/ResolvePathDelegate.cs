/*
 * Callback that maps one string path to another string.
 */
namespace Obmevel.Report
{
    public delegate string ResolvePathDelegate(string path);
}
