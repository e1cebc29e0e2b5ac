/*
 * Wraps an int as a numeric atom that the writer emits directly.
 */
namespace Obmevel.PDF.Atoms
{
	internal class Integer: Number
	{
		private int _value;

		public Integer(int value)
		{
			_value = value;
		}

		public override void Write(Writer writer)
		{
			writer.Write(_value);
		}
	}
}
