/*
 * Base for content-stream operators. Each operator buffers its output in a private MemoryStream
 * through its own Writer and tracks whether it is open. FlushWrite copies that buffer into a
 * target writer, but only after a subclass has cleared _empty by writing something.
 */
using System.IO;
namespace Obmevel.PDF.Operators
{
	internal class Operator
	{
		protected Document _document;
		protected MemoryStream _stream;
		protected Writer _writer;
		protected bool _active;
		protected bool _empty;

		public Operator(Document document)
		{
			_document = document;
			_stream = new MemoryStream();
			_writer = new Writer(_stream);
			_empty = true;
		}
		
		public virtual void Open()
		{
			_active = true;
		}
		
		public virtual void Close()
		{
			_active = false;
		}
		
		public bool Active
		{
			get { return _active; }
		}
		
		public bool Empty
		{
			get { return _empty; }
		}
		
		public void FlushWrite(Writer writer)
		{
			if(_empty == false)
			{
				writer.WriteUnchecked(_stream.ToArray());
				// A fresh stream and writer replace the old ones so the next flush carries only
				// output written after this one, not the same bytes again.
				_stream = new MemoryStream();
				_writer = new Writer(_stream);
				_empty = true;
			}
		}
	}
}
