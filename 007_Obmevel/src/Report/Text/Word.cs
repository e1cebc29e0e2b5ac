/*
 * Represents a word unit whose characters gather in its own CharBuffer. The buffer starts empty
 * for each word and has no setter, so callers fill it rather than replacing it.
 */
using System;
using Obmevel.Utils;

namespace Obmevel.Report.Text
{
    class Word : Unit
    {
        private CharBuffer _text;

        public Word(Style style, Hyperlink hyperlink)
            : base(style, hyperlink)
        {
            _text = new CharBuffer();
        }

        public override UnitType Type
        {
            get { return UnitType.Word; }
        }

        /// <summary>
        /// 字符
        /// </summary>
        public CharBuffer Text
        {
            get { return _text; }
        }
    }
}
