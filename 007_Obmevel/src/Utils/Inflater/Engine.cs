using System.IO;
using System.IO.Compression;

namespace Obmevel.Utils.Inflater
{
    /// <summary>
    /// Inflates zlib-framed deflate data, as Deflater.Engine writes it.
    /// </summary>
    internal class Engine
    {
        /// <summary>
        /// Reads from the current position; the two-byte zlib header is skipped and the trailing
        /// checksum is left unread.
        /// </summary>
        public MemoryStream Inflate(Stream stream)
        {
            MemoryStream output = new MemoryStream();
            stream.ReadByte();
            stream.ReadByte();
            using (DeflateStream inflate = new DeflateStream(stream, CompressionMode.Decompress, true))
            {
                inflate.CopyTo(output);
            }
            output.Position = 0;
            return output;
        }
    }
}
