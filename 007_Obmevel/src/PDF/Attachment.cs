using System;
using System.IO;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class Attachment : Object
    {
        private int _index;
        private string _name;           // = Name of the attachment as it appears in the document. Can be more than a filename. (e.g. filepath).
        private string _mimeType;       // = Subtype MIME type of the attachment.
        private string _description;    // = Allows to give an optional description of the attached file.
        private System.IO.Stream _content;
        private FileSpecification _fs;

        /// <summary>
        /// Creates new object.
        /// </summary>
        /// <param name="name">Name of the attachment as it appears in the document. Can be more than a filename. (e.g. filepath).</param>
        /// <param name="mimeType">Subtype MIME type of the attachment.</param>
        /// <param name="description">Allows to give an optional description of the attached file.</param>
        /// <param name="content">file data.</param>
        /// <exception cref="System.ArgumentNullException">name or content is null</exception>
        public Attachment(int index, string name, string mimeType, string description, System.IO.Stream content)
        {
            if (name == null)
                throw new ArgumentNullException("name");
            if (content == null)
                throw new ArgumentNullException("content");

            _index = index;
            _name = name;
            _mimeType = mimeType;
            _description = description;
            _content = content;
            _fs = new FileSpecification(this);
        }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public string MimeType
        {
            get
            {
                return _mimeType;
            }
        }

        public string Description
        {
            get
            {
                return _description;
            }
        }

        public FileSpecification FileSpecification
        {
            get
            {
                return _fs;
            }
        }

        // Методы:

        public override void AddNotify()
        {
            // Registering the file specification together with the attachment lets both objects
            // receive ids and be written.
            _document.Add(_fs);
        }

        /// <summary>
        /// Gets text of embedded file resource name.
        /// </summary>
        public string ResourceName()
        {
            // The resource name depends only on the index, so indexes must be unique among the
            // attachments of one document.
            return "Attachment" + _index.ToString();
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Dictionary dict = new Dictionary();
            dict.WrapBound = 1;

            // Required.
            dict.Add(new Name("Type"), new Name("EmbeddedFile"));

            if (!string.IsNullOrEmpty(_mimeType))
            {
                dict.Add(new Name("Subtype"), new Name(_mimeType));
            }

            // The stream is rewound so the Size entry and the compression both see the whole
            // content, even if it was read earlier.
            _content.Position = 0;
            Dictionary paramsDict = new Dictionary();
            // Size records the uncompressed length; the cast to int means content over
            // int.MaxValue bytes would not be represented correctly.
            paramsDict.Add(new Name("Size"), new Integer((int) _content.Length));
            dict.Add(new Name("Params"), paramsDict);

            // Compression has to come before encryption, since encrypted bytes would not compress
            // and FlateDecode is applied only after decryption.
            MemoryStream res = _document.FlateCompressor.Deflate(_content);
            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                // The compressed stream is rewound before encrypting so the cipher reads it from
                // its start.
                res.Position = 0;
                res = encryptor.Cipher.Encrypt(res, encryptor.Key, encryptor.Document.Cipher);
            }
            // The source stream reference is dropped after one write, so Write can run only once
            // per attachment; a second call would fail on the null content.
            _content = null;

            // Length must be the size of the final bytes written, after compression and any
            // encryption, not the original size.
            dict.Add(new Name("Length"), new Long(res.Length));
            dict.Add(new Name("Filter"), new Name("FlateDecode"));

            dict.Write(writer);
            writer.Write((byte)Chars.LF);

            writer.Write("stream");
            // The stream keyword is followed by CR LF before the data, and the data is written
            // unchecked so its bytes pass through without alteration.
            writer.Write((byte)Chars.CR);
            writer.Write((byte)Chars.LF);
            writer.WriteUnchecked(res.ToArray());

            writer.Write((byte)Chars.CR);
            writer.Write((byte)Chars.LF);
            writer.Write("endstream");
            writer.Write((byte)Chars.LF);
            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
