using System;
using System.IO;
using System.Text;
using System.Xml;

namespace Obmevel.XPS
{
	/// <summary>
	/// Writes one XML part into a memory stream. Names are written as given, prefixes included
	/// ("xmlns:cp", "xml:lang"), and numbers with three decimals in the invariant format.
	/// </summary>
	internal class Writer
	{
		private MemoryStream _stream;
		private XmlTextWriter _writer;

		public Writer(MemoryStream stream)
		{
			_stream = stream;
			_writer = new XmlTextWriter(stream, new UTF8Encoding(false));
			_writer.Namespaces = false;
		}

		public MemoryStream Stream
		{
			get { return _stream; }
		}

		public void StartDocument()
		{
			_writer.WriteStartDocument();
		}

		public void EndDocument()
		{
			_writer.WriteEndDocument();
		}

		public void StartElement(string name)
		{
			_writer.WriteStartElement(name);
		}

		public void EndElement()
		{
			_writer.WriteEndElement();
		}

		public void SetAttribute(string name, string value)
		{
			_writer.WriteAttributeString(name, value);
		}

		public void SetAttribute(string name, float value)
		{
			SetAttribute(name, Utils.Converter.ToString(value, 3));
		}

		public void SetAttribute(string name, int value)
		{
			SetAttribute(name, value.ToString(Utils.Converter.NumberFormatInfo));
		}

		public void SetAttribute(string name, Obmevel.Graphics.Matrix value)
		{
			SetAttribute(name, value.ToString());
		}

		public void WriteContent(string value)
		{
			_writer.WriteString(value);
		}

		/// <summary>
		/// W3C date and time in UTC, e.g. 2012-05-31T14:30:00Z.
		/// </summary>
		public void WriteContent(DateTime value)
		{
			_writer.WriteString(value.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", Utils.Converter.DateTimeFormatInfo));
		}

		public void WriteComment(string text)
		{
			_writer.WriteComment(text);
		}

		public void Flush()
		{
			_writer.Flush();
		}
	}
}
