/*
 * Bundles a resource type, an integer id and a memory stream, fixed in the constructor and exposed
 * through read-only properties.
 */
namespace Obmevel.Report
{
    internal class Resource
    {
        private ResourceType    _type;
        private int             _id;
        private System.IO.MemoryStream _stream;

        /// <summary>
        /// The stream reference is stored as given, so the caller and this object share one stream.
        /// </summary>
        public Resource(ResourceType type, int id, System.IO.MemoryStream stream)
        {
            _type   = type;
            _id     = id;
            _stream = stream;
        }

        public ResourceType Type
        {
            get { return _type; }
        }

        public int Id
        {
            get { return _id; }
        }

        public System.IO.MemoryStream Stream
        {
            get { return _stream; }
        }
    }
}
