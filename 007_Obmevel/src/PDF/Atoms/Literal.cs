namespace Obmevel.PDF.Atoms
{
    /// <summary>
    /// Bytes written as a hexadecimal string "&lt;...&gt;", as they are (never encrypted).
    /// </summary>
    internal class Literal : IAtom
    {
        private byte[] _value;

        public Literal(byte[] value)
        {
            _value = value;
        }

        public void Write(Writer writer)
        {
            writer.Write("<");
            StreamFormat format = writer.Format;
            writer.Format = StreamFormat.Hex;
            writer.Write(_value);
            writer.Format = format;
            writer.Write(">");
        }
    }
}
