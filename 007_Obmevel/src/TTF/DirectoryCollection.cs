using System.Collections.Generic;

namespace Obmevel.TTF
{
    /// <summary>
    /// Table directory entries by tag.
    /// </summary>
    internal class DirectoryCollection : Dictionary<uint, Directory>
    {
    }
}
