/*
 * Builds a custom single-byte encoding for a simple font. Each new character gets the next code
 * from 65 to 90 and then from 97 to 122, so it holds at most 52 characters, and the glyph names
 * are written as a Differences array over WinAnsiEncoding. Font.CharCode looks characters up with
 * CharCode and assigns new ones with Add, and it starts a fresh Encoding once Full reports 52
 * names.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Obmevel.PDF.Atoms;
using String = System.String;

namespace Obmevel.PDF
{
    internal class Encoding : Object
    {
        #region Переменные класса
        /// <summary>
        /// Glyph names in the order their codes were assigned, so position i belongs to the i-th
        /// assigned code.
        /// </summary>
        private List<String> _content;
        /// <summary>
        /// Maps each added character to its assigned code.
        /// </summary>
        private Dictionary<char, int> _hash;
        private int _firstIndex;
        private int _lastIndex;
        #endregion

        #region Конструктор
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public Encoding()
        {
            _content = new List<string>(52);
            _hash = new Dictionary<char, int>(100);
            _firstIndex = 65;
            // Set one below the first code so the first Add yields 65; LastIndex stays 64 while
            // the encoding is empty.
            _lastIndex = _firstIndex - 1;
        }
        #endregion

        #region Свойства
        public int FirstIndex
        {
            get { return _firstIndex; }
        }
        public int LastIndex
        {
            get { return _lastIndex; }
        }
        #endregion

        #region Методы класса
        public int CharCode(char ch)
        {
            if (_hash.ContainsKey(ch))
            {
                return _hash[ch];
            }

            // -1 means the character is not in this encoding.
            return -1;
        }

        public int Add(char ch, string name)
        {
            if (!_hash.ContainsKey(ch))
            {
                _lastIndex++;
                // After code 90 the next value would be 91, so it jumps by 6 to 97; the 27th
                // character therefore gets 97.
                if (_lastIndex == 0x5B)
                {
                    _lastIndex += 6;
                }
                _content.Add(name);
                _hash.Add(ch, _lastIndex);
            }

            // For a character already present nothing is added, and the current last code is
            // returned.
            return _lastIndex;
        }

        public bool Full
        {
            get
            {
                // 52 codes fill both ranges (26 + 26).
                if (_content.Count >= 52)
                {
                    return true;
                }

                return false;
            }
        }
        #endregion

        #region Перегрузка методов класса Object
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            Dictionary fonDict = new Dictionary();
            fonDict.WrapBound = 1;
            fonDict.Add(new Name("Type"), new Name("Encoding"));
            fonDict.Add(new Name("BaseEncoding"), new Name("WinAnsiEncoding"));

            int cnt = _content.Count;
            if (cnt > 0)
            {
                Atoms.Array diffArray = new Atoms.Array();
                diffArray.WrapBound = 16;

                diffArray.Add(new Integer(_firstIndex));
                for (int i = 0; i < cnt; i++)
                {
                    // Names 0 to 25 follow the start code 65; before name 26 a second start code,
                    // 97, is inserted to match the jump in Add.
                    if (i == 26)
                    {
                        diffArray.Add(new Integer(97));
                    }
                    diffArray.Add(new Name(_content[i]));
                }

                fonDict.Add(new Name("Differences"), diffArray);
            }

            fonDict.Write(writer);

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
