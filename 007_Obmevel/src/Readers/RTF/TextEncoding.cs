using System.Collections.Generic;
using System.Text;

namespace Obmevel.Readers.RTF
{
    /// <summary>
    /// The code page of an RTF character set (\fcharset), which turns the bytes of \'hh escapes
    /// and 8-bit text into characters.
    /// </summary>
    internal class TextEncoding
    {
        private static readonly Dictionary<int, TextEncoding> _encodings = new Dictionary<int, TextEncoding>();

        private readonly Encoding _encoding;

        private TextEncoding(Encoding encoding)
        {
            _encoding = encoding;
        }

        public Encoding Encoding
        {
            get { return _encoding; }
        }

        /// <summary>
        /// One instance per character set, so callers can tell encodings apart by reference.
        /// </summary>
        public static TextEncoding GetEncoding(int charset)
        {
            TextEncoding encoding;
            if (!_encodings.TryGetValue(charset, out encoding))
            {
                encoding = new TextEncoding(Encoding.GetEncoding(GetCodePage(charset)));
                _encodings.Add(charset, encoding);
            }
            return encoding;
        }

        /// <summary>
        /// A single-byte character in this code page.
        /// </summary>
        public char Encode(byte value)
        {
            return _encoding.GetChars(new byte[] { value })[0];
        }

        private static int GetCodePage(int charset)
        {
            switch (charset)
            {
                case 77: return 10000;
                case 128: return 932;
                case 129: return 949;
                case 130: return 1361;
                case 134: return 936;
                case 136: return 950;
                case 161: return 1253;
                case 162: return 1254;
                case 163: return 1258;
                case 177: return 1255;
                case 178: return 1256;
                case 186: return 1257;
                case 204: return 1251;
                case 222: return 874;
                case 238: return 1250;
                case 254: return 437;
                case 255: return 850;
                default: return 1252;
            }
        }
    }
}
