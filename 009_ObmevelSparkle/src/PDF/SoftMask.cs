/*
 * Holds the bytes and dictionary entries of a PDF soft mask, which callers fill through Content
 * and Dictionary before serialization. Write emits an indirect object. When the content is
 * non-empty, Write copies the dictionary entries into a fresh header, deflates the bytes, encrypts
 * them if the writer carries an encryptor, adds Length and Filter, and writes the stream. An empty
 * mask produces an object with no dictionary and no body.
 */
using System.IO;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    // Soft mask object: a compressed stream with its own dictionary.
    internal class SoftMask : Object
    {
        // Content.
        private MemoryStream _content;

        // Dictionary.
        private Dictionary _dictionary;

        // Constructor.
        public SoftMask()
        {
            _content = new MemoryStream();
            _dictionary = new Dictionary();
        }

        // Get content of soft mask.
        public MemoryStream Content
        {
            get
            {
                return _content;
            }
        }

        // Get dictionary for soft mask.
        public Dictionary Dictionary
        {
            get
            {
                return _dictionary;
            }
        }

        // Serialization.
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            // With an empty buffer the dictionary and stream are skipped entirely, so only the
            // "obj" line and "endobj" are written.
            if (_content.Length > 0)
            {
                // A separate header is built so that Length and Filter are never added to
                // _dictionary itself.
                Dictionary head = new Dictionary();
                head.WrapBound = 1;
                foreach (var entry in _dictionary)
                {
                    head.Add(entry);
                }

                // Rewound because writing into the MemoryStream leaves Position at its end.
                _content.Position = 0;
                _content = _document.Compressor.Deflate(_content);
                Encryptor encryptor = writer.Encryptor;
                if (encryptor != null)
                {
                    _content.Position = 0;
                    _content = encryptor.Cipher.Encrypt(_content, encryptor.Key);
                }

                // Length is measured after deflating and optional encryption, so it counts exactly
                // the bytes passed to WriteUnchecked below.
                head.Add(new Name("Length"), new Long(_content.Length));
                head.Add(new Name("Filter"), new Name("FlateDecode"));
                head.Write(writer);
                writer.Write((byte)10);
                writer.Write("stream");
                writer.Write((byte)13);
                writer.Write((byte)10);
                writer.WriteUnchecked(_content.ToArray());

                // By PDF standard (section A.1) this should be EOL, 
                // but they hadn't take into consideration an ability to contain EOL inside.
                writer.Write((byte)13);
                writer.Write((byte)10);
                writer.Write("endstream");
                // The buffer is dropped once written, so Content returns null after serialization.
                _content = null;
            }

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
    }
}
