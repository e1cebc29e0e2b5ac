using System.IO;
using System.IO.Compression;

namespace Obmevel.Utils.Deflater
{
    /// <summary>
    /// Deflate compressor. By default the output is zlib-framed (two-byte header, deflate data,
    /// Adler-32 of the input), the form PDF's FlateDecode reads; without the header it is raw
    /// deflate, the form ZIP entries hold.
    /// </summary>
    internal class Engine
    {
        private bool _header;

        public Engine() : this(true)
        {
        }

        public Engine(bool header)
        {
            _header = header;
        }

        /// <summary>
        /// Compresses the stream from its current position to its end.
        /// </summary>
        public MemoryStream Deflate(Stream stream)
        {
            MemoryStream output = new MemoryStream();
            uint a = 1, b = 0;
            if (_header)
            {
                // CMF 0x78: deflate with a 32K window; FLG 0x9C makes CMF·256+FLG a multiple of 31.
                output.WriteByte(0x78);
                output.WriteByte(0x9C);
            }
            using (DeflateStream deflate = new DeflateStream(output, CompressionMode.Compress, true))
            {
                byte[] buffer = new byte[8192];
                int count;
                while ((count = stream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    deflate.Write(buffer, 0, count);
                    for (int i = 0; i < count; i++)
                    {
                        a = (a + buffer[i]) % 65521;
                        b = (b + a) % 65521;
                    }
                }
            }
            if (_header)
            {
                uint adler = (b << 16) | a;
                output.WriteByte((byte)(adler >> 24));
                output.WriteByte((byte)(adler >> 16));
                output.WriteByte((byte)(adler >> 8));
                output.WriteByte((byte)adler);
            }
            output.Position = 0;
            return output;
        }
    }
}
