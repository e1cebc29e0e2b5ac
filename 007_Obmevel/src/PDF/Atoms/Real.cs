/*
 * Wraps a float as a numeric atom and writes it through the Writer's float overload.
 */
namespace Obmevel.PDF.Atoms
{
	internal class Real: Number
	{
		private float _value;

		public Real(float value)
		{
			_value = value;
		}

		public override void Write(Writer writer)
		{
			writer.Write(_value);
		}
	}
}
