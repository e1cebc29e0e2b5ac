/*
 * Callback that opens a font Stream for a given string path.
 */
using System.IO;

namespace Obmevel.Report
{
    public delegate Stream LoadFontDelegate(string path);
}
