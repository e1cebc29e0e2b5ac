using System.IO;

namespace Obmevel.Utils
{
    /// <summary>
    /// Zlib-framed deflate and inflate of a whole stream.
    /// </summary>
    internal static class Compressor
    {
        public static MemoryStream Deflate(Stream stream)
        {
            return new Deflater.Engine().Deflate(stream);
        }

        public static MemoryStream Inflate(Stream stream)
        {
            return new Inflater.Engine().Inflate(stream);
        }
    }
}
