/*
 * Keeps one bit per 16-bit code and writes the bit map as a compressed, optionally encrypted PDF
 * stream object. SetFlag marks codes before Write. Write deflates the whole 8192-byte map,
 * encrypts it when the writer carries an encryptor, and records the final length in the stream
 * dictionary.
 */
using System.IO;

namespace Obmevel.Sparkle.PDF
{
    internal class CIDSet : PDF.Object
    {
        private byte[] _map;

        public CIDSet()
            : base()
        {
            // 8192 bytes cover all 65536 codes; negative codes overflow the array.
            _map = new byte[8192];
        }

        public void SetFlag(int code)
        {
            // Bits run from the high end of each byte: code 10 lands in byte 1 with m = 2, so the
            // mask 128 >> 2 = 32 is set.
            int b = code / 8;
            int m = code % 8;
            int bf = 128 >> m;
            _map[b] = (byte)(_map[b] | bf);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            System.IO.MemoryStream adjustedStream = new System.IO.MemoryStream();
            Writer adjustedWriter = new Writer(adjustedStream);
            adjustedWriter.WriteUnchecked(_map);

            PDF.Atoms.Dictionary dic = new PDF.Atoms.Dictionary();
            dic.WrapBound = 1;

            // The buffer is rewound before deflating, and again before encrypting, so each step
            // reads the whole buffer from its start.
            adjustedStream.Position = 0;
            adjustedStream = _document.Compressor.Deflate(adjustedStream);

            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                adjustedStream.Position = 0;
                adjustedStream = encryptor.Cipher.Encrypt(adjustedStream, encryptor.Key);
            }

            // Length is taken after compression and encryption, so it matches the bytes written
            // between stream and endstream.
            dic.Add(new PDF.Atoms.Name("Length"), new PDF.Atoms.Long(adjustedStream.Length));
            dic.Add(new PDF.Atoms.Name("Filter"), new PDF.Atoms.Name("FlateDecode"));
            dic.Write(writer);
            writer.Write((byte)10);

            writer.Write("stream");
            writer.Write((byte)13);
            writer.Write((byte)10);
            writer.WriteUnchecked(adjustedStream.ToArray());
            writer.Write((byte)13);
            writer.Write((byte)10);
            writer.Write("endstream");
            writer.Write((byte)10);

            writer.Write("endobj");
            writer.Write((byte)10);
        }
    }
}
