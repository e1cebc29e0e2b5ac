using System.Collections.Generic;

namespace Obmevel.Report.IO
{
    /// <summary>
    /// Metadata read from a Metadata element and handed to OnMetadataDelegate.
    /// </summary>
    internal class Metadata : IMetadata
    {
        private readonly Dictionary<string, string> _properties = new Dictionary<string, string>();

        public string Id { get; set; }

        public Dictionary<string, string> Properties
        {
            get { return _properties; }
        }
    }
}
