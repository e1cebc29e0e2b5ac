/*
 * Callback that opens an image Stream for a given string path.
 */
using System.IO;

namespace Obmevel.Report
{
    public delegate Stream LoadImageDelegate(string path);
}
