/*
 * Holds one colour as red, green and blue bytes, each from 0 to 255. A new instance is black
 * because bytes start at zero, and TextReader uses that for indexes absent from the colour table.
 */
namespace Obmevel.Readers.RTF
{
    internal class Color
    {
        private byte _r;
        private byte _g;
        private byte _b;

        public byte R
        {
            get
            {
                return _r;
            }
            set
            {
                _r = value;
            }
        }

        public byte G
        {
            get
            {
                return _g;
            }
            set
            {
                _g = value;
            }
        }

        public byte B
        {
            get
            {
                return _b;
            }
            set
            {
                _b = value;
            }
        }
    }
}
