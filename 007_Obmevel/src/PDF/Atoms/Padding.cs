/*
 * Repeats one character a fixed number of times as raw bytes.
 */
namespace Obmevel.PDF.Atoms
{
	internal class Padding: IAtom
	{
		private char _ch;
		private int _count;

		public Padding(char ch,int count)
		{
			_ch = ch;
			_count = count;
		}
		
		public void Write(Writer writer)
		{
			for(int i=0; i<_count; i++)
			{
				// The cast keeps only the char's low byte; a count of zero or less writes nothing.
				writer.Write((byte)_ch);
			}
		}
	}
}
