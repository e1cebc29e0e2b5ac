/*
 * Wraps a 64-bit integer as a PDF number atom that writes its value through the given Writer.
 */
namespace Obmevel.PDF.Atoms
{
    internal class Long : Number
    {
        private long _value;

        public Long(long value)
        {
            _value = value;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_value);
        }
    }
}
