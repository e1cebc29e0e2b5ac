/*
 * Writes a PDF name object: "/" and then the name. When encoding is on, letters, digits, '_', '+'
 * and '-' are kept as they are, and every other character is escaped as '#' plus two hex digits.
 */
using System;
using Obmevel.Utils;

namespace Obmevel.PDF.Atoms
{
    internal class Name : IAtom
    {
        #region Field

        private string _value;

        private bool _encode;

        #endregion
        #region Constructor

        /// <summary>
        /// A name built with one argument is always escaped.
        /// </summary>
        public Name(string value) : this(value, true)
        {
        }

        public Name(string value, bool encode)
        {
            _value = value;
            _encode = encode;
        }

        #endregion

        #region Method

        public void Write(Writer writer)
        {
            if (_encode)
            {
                var buffer = new CharBuffer(25);

                foreach (char c in _value)
                {
                    // Char.IsLetterOrDigit also accepts non-Latin letters, so a letter such as 'é'
                    // is kept and not escaped.
                    if (Char.IsLetterOrDigit(c) || c == '_' || c == '+' || c == '-')
                    {
                        buffer.Add(c);
                    }
                    else
                    {
                        // For a space (32 = 0x20), this appends "#20". Only the char's low byte
                        // goes into the two digits.
                        byte b = (byte)c;
                        buffer.Add('#');
                        buffer.Add(Defs.HexDigits[b >> 4]);
                        buffer.Add(Defs.HexDigits[b & 0x0F]);
                    }
                }

                writer.Write("/");
                // The buffer is empty only when the value is empty, and then "/NoName" is written.
                if (buffer.Count > 0)
                {
                    writer.Write(buffer.ToString());
                }
                else
                {
                    writer.Write("NoName");
                }
            }
            else
            {
                // Without encoding, the value is written verbatim after the slash.
                writer.Write("/");
                writer.Write(_value);
            }
        }

        #endregion
    }
}
