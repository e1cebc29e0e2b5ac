/*
 * Keeps a bit set of the CIDs a font uses and writes it as a Flate-compressed stream object.
 * Callers mark each used code with SetFlag before Write. Write compresses the map, encrypts it
 * when the writer has an encryptor, and records the Length only after both steps.
 */
using System;
using System.IO;

using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class CIDSet : Object
    {
        private byte[] _map;

        public CIDSet()
        {
            // One bit per CID for codes 0 to 65535, 8192 bytes in all.
            _map = new byte[65536 / 8];
        }

        /// <summary>
        /// Bits are filled from the most significant bit of each byte down. Code 10 sets byte 1
        /// with mask 128 &gt;&gt; 2 = 32. Codes outside 0..65535 fall outside the array and throw.
        /// </summary>
        public void SetFlag(int code)
        {
            int index = code / 8;
            int flag = code % 8;
            int mask = 128 >> flag;

            _map[index] = (byte)(_map[index] | mask);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            MemoryStream tempStream = new MemoryStream();
            Writer tempWriter = new Writer(tempStream);

            tempWriter.WriteUnchecked(_map);

            Dictionary dictionary = new Dictionary();
            dictionary.WrapBound = 1;
            
            // Writing the map left the position at the end. It is rewound so the compressor reads
            // the whole map, and it is rewound again before encryption for the same reason.
            tempStream.Position = 0;
            tempStream = _document.Compressor.Deflate(tempStream);

            Encryptor encryptor = writer.Encryptor;

            if (encryptor != null)
            {
                tempStream.Position = 0;
                tempStream = encryptor.Cipher.Encrypt(tempStream, encryptor.Key);
            }

            // Length is taken after compression and encryption so that it matches the bytes
            // actually written between stream and endstream.
            dictionary.Add(new Name("Length"), new Long(tempStream.Length));
            dictionary.Add(new Name("Filter"), new Name("FlateDecode"));

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("stream");
            writer.Write((byte)Chars.CR);
            writer.Write((byte)Chars.LF);

            writer.WriteUnchecked(tempStream.ToArray());

            writer.Write((byte)Chars.CR);
            writer.Write((byte)Chars.LF);
            writer.Write("endstream");
            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
