namespace Obmevel.PDF.Atoms
{
    /// <summary>
    /// Text string. Latin-1 text is written as it is, other text as UTF-16BE with a byte order
    /// mark. With an encryptor the bytes are encrypted under the current object's key.
    /// </summary>
    internal class String : IAtom
    {
        private string _value;

        public String(string value)
        {
            _value = value;
        }

        public void Write(Writer writer)
        {
            byte[] bytes = System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(_value);
            foreach (char ch in _value)
            {
                if (ch > 255)
                {
                    byte[] text = System.Text.Encoding.BigEndianUnicode.GetBytes(_value);
                    bytes = new byte[text.Length + 2];
                    bytes[0] = 0xFE;
                    bytes[1] = 0xFF;
                    text.CopyTo(bytes, 2);
                    break;
                }
            }

            Encryptor encryptor = writer.Encryptor;
            if (encryptor != null)
            {
                bytes = encryptor.Cipher.Encrypt(bytes, encryptor.Key).ToArray();
            }

            // A reader takes a CR inside a literal string for a line end and keeps it as LF, so
            // bytes that hold one are written as a hex string.
            bool hex = System.Array.IndexOf(bytes, (byte)13) >= 0;
            writer.Write(hex ? "<" : "(");
            StreamFormat format = writer.Format;
            writer.Format = hex ? StreamFormat.Hex : StreamFormat.Escape;
            writer.Write(bytes);
            writer.Format = format;
            writer.Write(hex ? ">" : ")");
        }
    }
}
