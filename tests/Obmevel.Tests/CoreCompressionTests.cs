/*
 * Checks the deflate and inflate engines and the zip packager. Data goes through Deflater.Engine
 * or Compressor.Deflate and back through the inflater, and the packager's output is opened with
 * System.IO.Compression to show its entries read back. One shared sample feeds all three tests, so
 * changing it changes what each round trip covers. The compressed form is also checked byte by
 * byte for zlib framing: the header's method and check bits, then an Adler-32 trailer recomputed
 * here from the input.
 */
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;

namespace Obmevel.Tests
{
    /// <summary>
    /// The deflate engines every PDF stream, XPS part and LEAF page goes through.
    /// </summary>
    public class CoreCompressionTests
    {
        private static byte[] Sample()
        {
            // Repetitive text with a tail of every byte value, so both matches and literals occur.
            var text = System.Text.Encoding.ASCII.GetBytes(string.Concat(Enumerable.Repeat("BT /F1 12 Tf 72 720 Td (Hello) Tj ET\n", 200)));
            // The sample is 200 copies of a 37-byte line, 7400 bytes, followed by the 256 byte
            // values 0 to 255, for 7656 bytes in all.
            return text.Concat(Enumerable.Range(0, 256).Select(i => (byte)i)).ToArray();
        }

        [Fact]
        public void DeflatedDataInflatesBackAndCarriesZlibFraming()
        {
            var data = Sample();
            var packed = new Utils.Deflater.Engine().Deflate(new MemoryStream(data)).ToArray();
            Assert.True(packed.Length < data.Length);
            // zlib header: deflate method, and CMF*256+FLG a multiple of 31
            Assert.Equal(8, packed[0] & 0x0F);
            // The two header bytes are read as one big-endian 16-bit value; for example, 0x78 0x9C
            // gives 30720 + 156 = 30876, which is 31 × 996.
            Assert.Equal(0, (packed[0] * 256 + packed[1]) % 31);
            // trailer: Adler-32 of the input, big-endian
            uint a = 1, b = 0;
            // Adler-32 keeps two sums modulo 65521: a starts at 1 and adds each byte, and b adds
            // each new a. Neither sum gets near the uint limit before the modulo is taken.
            foreach (var x in data) { a = (a + x) % 65521; b = (b + a) % 65521; }
            uint adler = (b << 16) | a;
            var trailer = packed.Skip(packed.Length - 4).ToArray();
            // The shifts and byte casts take the checksum's four bytes from high to low, so the
            // last four packed bytes must hold it in big-endian order.
            Assert.Equal(new[] { (byte)(adler >> 24), (byte)(adler >> 16), (byte)(adler >> 8), (byte)adler }, trailer);

            var unpacked = new Utils.Inflater.Engine().Inflate(new MemoryStream(packed)).ToArray();
            Assert.Equal(data, unpacked);
        }

        [Fact]
        public void DeflateReadsFromTheStreamsCurrentPosition()
        {
            var data = Sample();
            // With Position at 100, the first 100 bytes must be left out, so the result is
            // compared with the 7556 bytes from index 100 on.
            var stream = new MemoryStream(data) { Position = 100 };
            var unpacked = Utils.Compressor.Inflate(Utils.Compressor.Deflate(stream)).ToArray();
            Assert.Equal(data.Skip(100).ToArray(), unpacked);
        }

        [Fact]
        public void RawDeflateWithoutHeaderIsAZipEntry()
        {
            var data = Sample();
            var zip = new MemoryStream();
            var packager = new Utils.Packager(zip);
            packager.AddItem("a/part.xml", new MemoryStream(data));
            // An empty stream is added as well, so the packager must also write an entry that has
            // no bytes.
            packager.AddItem("empty.txt", new MemoryStream());
            packager.Seal();

            zip.Position = 0;
            using (var archive = new ZipArchive(zip, ZipArchiveMode.Read))
            {
                // Entry names and their order must match the AddItem calls, with the folder's
                // slash kept in the name.
                Assert.Equal(new[] { "a/part.xml", "empty.txt" }, archive.Entries.Select(e => e.FullName).ToArray());
                var copy = new MemoryStream();
                using (var entry = archive.GetEntry("a/part.xml").Open()) entry.CopyTo(copy);
                Assert.Equal(data, copy.ToArray());
            }
        }
    }
}
