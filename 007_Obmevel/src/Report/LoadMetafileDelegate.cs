/*
 * Callback that opens a metafile Stream for a given string path.
 */
using System.IO;

namespace Obmevel.Report
{
    public delegate Stream LoadMetafileDelegate(string path);
}
