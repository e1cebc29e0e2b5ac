/*
 * Holds an attachment's name, optional MIME type and content stream, set once in the constructor
 * and then exposed read-only.
 */
using System.IO;

namespace Obmevel.XPS
{
	internal class Attachment {
		string _name;
		string _mimeType;
		Stream _content;
		public Attachment(string name, string mimeType, Stream content)
		{
			// Name and content must be non-null, but mimeType may be null.
			if(name == null)throw new System.ArgumentNullException("name");
			if(content == null)throw new System.ArgumentNullException("content");
			_name = name;
			_mimeType = mimeType;
			_content = content;
		}
		public string Name {
			get { return _name; }
		}
		public string MimeType {
			get { return _mimeType; }
		}
		public Stream Content {
			get { return _content; }
		}
	}
}
