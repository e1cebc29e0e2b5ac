/*
 * Describes one font-table entry: family, name and charset, with the name built up one character
 * at a time through ProcessName. Setting Name replaces the whole buffer, while ProcessName appends
 * to it.
 */
using Obmevel.Utils;

namespace Obmevel.Readers.RTF
{
    internal class Font
    {
        private FontFamily _family;
        private CharBuffer _name;
        private byte _charset;

        public Font()
        {
            _family = FontFamily.Default;
            _name = new CharBuffer(35);
            _charset = 0xee;
        }

        public FontFamily Family
        {
            get
            {
                return _family;
            }
            set
            {
                _family = value;
            }
        }

        public string Name
        {
            get
            {
                return _name.ToString();
            }
            set
            {
                _name.Clear();
                _name.Add(value);
            }
        }

        public byte Charset
        {
            get
            {
                return _charset;
            }
            set
            {
                _charset = value;
            }
        }

        /// <summary>
        /// Entries in an RTF font table end with ';', so that character is dropped rather than
        /// becoming part of the name; every other character is appended.
        /// </summary>
        public void ProcessName(char ch)
        {
            if (ch != ';')
            {
                _name.Add(ch);
            }
        }
    }
}
