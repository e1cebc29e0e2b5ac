/*
 * Keeps at most one operator selected over a stream. Selecting a different operator closes the
 * previous one if it is active and flushes its buffered bytes into the stream's Content, then
 * opens the new one if needed. Selecting null just closes and flushes the current operator.
 */
using System.IO;
using Obmevel.PDF.Operators;

namespace Obmevel.PDF.Operators
{
	internal class Semaphore
	{
		private Stream _stream;
		private Operator _operator;

		public Semaphore(Stream stream)
		{
			_stream = stream;
		}
		
		public Stream Stream
		{
			get { return _stream; }
		}
		
		public void Select(Operator op)
		{
			if(_operator != op)
			{
				if(_operator != null && _operator.Active)
				{
					// Close runs before the flush so any closing text it writes, such as ET for
					// text, lands in the flushed bytes.
					_operator.Close();
					if(_stream != null) _operator.FlushWrite(new Writer(_stream.Content));
				}
				if(op != null && op.Active == false)
				{
					op.Open();
				}
				_operator = op;
			}
		}
	}
}
