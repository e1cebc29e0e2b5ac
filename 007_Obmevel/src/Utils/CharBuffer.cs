/*
 * Character specialization of Buffer<Char> that adds string conversion and bulk string appends. It
 * reads and writes the base's _buffer, _count and _capacity directly, so only the first _count
 * slots count as content.
 */
using System;

namespace Obmevel.Utils
{
    internal class CharBuffer : Buffer<Char>
    {
        public CharBuffer() : base(10)
        {
        }

        public CharBuffer(int capacity) : base(capacity)
        {
        }

        public CharBuffer(char[] buffer) : base(buffer)
        {
        }

        public CharBuffer(char[] buffer, int length) : base(buffer, length)
        {
        }

        public override string ToString()
        {
            return new String(_buffer, 0, _count);
        }

        /// <summary>
        /// Copies only the first _count characters before reversing, so the stored order is left
        /// untouched; for example, contents 'abc' return 'cba'.
        /// </summary>
        public string ToReverseString()
        {
            var buffer = new char[_count];
            System.Array.Copy(_buffer, buffer, _count);
            System.Array.Reverse(buffer);

            return new String(buffer);
        }

        public void Add(string s)
        {
            if ((_count + s.Length) > _capacity)
            {
                Grow(s.Length);
            }

            char c;
            var enumerator = s.GetEnumerator();
            while (enumerator.MoveNext())
            {
                c = enumerator.Current;

                _buffer[_count] = c;
                _count++;
            }
        }
    }
}
