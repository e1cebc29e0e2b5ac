/*
 * Wraps a bool as a PDF atom that writes the bare keyword true or false.
 */
namespace Obmevel.PDF.Atoms
{
    internal class Boolean : IAtom
    {
        private bool _value;

        public Boolean(bool value)
        {
            _value = value;
        }

        public void Write(Writer writer)
        {
            writer.Write(_value);
        }
    }
}
