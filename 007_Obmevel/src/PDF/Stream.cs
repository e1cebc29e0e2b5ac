/*
 * Holds a stream object's bytes in memory, plus extra dictionary entries that callers can set.
 * When written, the bytes are deflated, then encrypted if the writer has an encryptor, and Length
 * records the final byte count. The second Write overload lets a caller such as TilingPattern pass
 * in a dictionary it has already filled. Each path drops the buffer afterwards, so a stream can be
 * written only once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Obmevel.PDF.Atoms;
using Obmevel.PDF.Operators;

namespace Obmevel.PDF
{
    internal class Stream : Object
    {
        private MemoryStream _content;
        private Obmevel.PDF.Atoms.Dictionary _dictionary;

        public Stream()
        {
            _content = new MemoryStream();
            _dictionary = new Obmevel.PDF.Atoms.Dictionary();
        }

        public MemoryStream Content
        {
            get { return _content; }
        }

        public Obmevel.PDF.Atoms.Dictionary Dictionary
        {
            get { return _dictionary; }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new Obmevel.PDF.Atoms.Dictionary {WrapBound = 0x01};
            Write(writer, dictionary);

            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }

        public void Write(Writer writer, Obmevel.PDF.Atoms.Dictionary dictionary)
        {
            // Entries from the Dictionary property are copied in before Length and Filter are
            // added.
            foreach (Obmevel.PDF.Atoms.Dictionary.Entry entry in _dictionary)
            {
                dictionary.Add(entry);
            }

            // The buffer is rewound to its start before it is handed to the compressor.
            _content.Position = 0;
            // Compression needs _document, so a stream made outside a page must have its Document
            // set before it is written.
            _content = _document.Compressor.Deflate(_content);

            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                _content.Position = 0;
                _content = encryptor.Cipher.Encrypt(_content, encryptor.Key);
            }

            // Length is taken after deflation and encryption, because it must match the bytes that
            // actually follow.
            dictionary.Add(new Name("Length"), new PDF.Atoms.Long(_content.Length));
            dictionary.Add(new Name("Filter"), new Name("FlateDecode"));

            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("stream");
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.WriteUnchecked(_content.ToArray());
            writer.Write((byte)0x0D);
            writer.Write((byte)0x0A);
            writer.Write("endstream");

            // After writing, the buffer is released, and Content returns null from then on.
            _content = null;
        }
    }
}
