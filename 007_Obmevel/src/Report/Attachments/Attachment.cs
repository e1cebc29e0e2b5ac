/*
 * Holds one report attachment as a fixed record: a required name and content stream plus an
 * optional MIME type and description, set once by the constructor and read back through get-only
 * properties.
 */
using System;
using System.IO;

namespace Obmevel.Report.Attachments
{
    class Attachment
    {
        private String _name;
        private String _mimeType;
        private String _description;
        private Stream _content;

        public Attachment(String name, String mimeType, String description, Stream content)
        {
            // Only name and content are checked; mimeType and description may be null.
            if (name == null) throw new ArgumentNullException("name");
            if (content == null) throw new ArgumentNullException("content");
            _name = name;
            _mimeType = mimeType;
            _description = description;
            // The stream reference is kept as passed, so the caller and this attachment share its
            // position and lifetime.
            _content = content;
        }

        public String Name
        {
            get { return _name; }
        }

        public String MimeType
        {
            get { return _mimeType; }
        }

        public String Description
        {
            get { return _description; }
        }

        public Stream Content
        {
            get { return _content; }
        }
    }
}
