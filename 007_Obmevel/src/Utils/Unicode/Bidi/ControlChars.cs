/*
 * Named char constants for the Unicode format characters of bidi and joining: the zero-width
 * non-joiner and joiner, the directional marks, the embedding, override and pop codes, and the
 * object replacement character.
 */
namespace Obmevel.Utils.Unicode.Bidi
{
    internal static class ControlChars
    {
        public const char NIL = '\x00';
        public const char ZWNJ = '\x200C';
        public const char ZWJ = '\x200D';

        public const char LRM = '\x200E';
        public const char RLM = '\x200F';

        public const char LRE = '\x202A';
        public const char RLE = '\x202B';
        public const char PDF = '\x202C';
        public const char LRO = '\x202D';
        public const char RLO = '\x202E';

        public const char ORC = '\xFFFC';
    }
}
