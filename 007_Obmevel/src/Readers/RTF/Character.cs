/*
 * Holds the character formatting in force while RTF is read. It has on/off flags for bold, italic,
 * underline, capitals, subscript and superscript, plus font, size and colour values. A fresh or
 * reset instance has every flag off and every number at -1, and the copy constructor lets one
 * instance start from another's values. TextReader rebuilds its style from this state whenever
 * Changed is set, then clears the flag.
 */
namespace Obmevel.Readers.RTF
{
    internal class Character
    {
        private bool _bold;
        private bool _italic;
        private bool _underline;
        private bool _capital;
        private bool _subscript;
        private bool _superscript;
        private int _fontIndex;
        private int _fontSize;
        private int _colorIndex;
        private int _backColorIndex;
        private bool _changed;

        public Character()
        {
            Reset();
        }

        /// <summary>
        /// Copies every field, Changed included, so a copy of a changed state still reports the
        /// change; a null source gives the same result as the parameterless constructor.
        /// </summary>
        public Character(Character value)
        {
            if (value != null)
            {
                _bold = value.Bold;
                _italic = value.Italic;
                _underline = value.Underline;
                _capital = value.Capital;
                _subscript = value.Subscript;
                _superscript = value.Superscript;
                _fontIndex = value.FontIndex;
                _fontSize = value.FontSize;
                _colorIndex = value.ColorIndex;
                _backColorIndex = value.BackColorIndex;
                _changed = value.Changed;
            }
            else
            {
                Reset();
            }
        }

        /// <summary>
        /// Returns to the unset state, where -1 in the four numeric fields means no value was
        /// given. TextReader maps that to the reader's default font, the default colour index or a
        /// 12 point size.
        /// </summary>
        public void Reset()
        {
            _bold = false;
            _italic = false;
            _underline = false;
            _capital = false;
            _subscript = false;
            _superscript = false;
            _fontIndex = -1;
            _fontSize = -1;
            _colorIndex = -1;
            _backColorIndex = -1;
            _changed = false;
        }

        public bool Bold
        {
            get
            {
                return _bold;
            }
            set
            {
                _bold = value;
            }
        }

        public bool Italic
        {
            get
            {
                return _italic;
            }
            set
            {
                _italic = value;
            }
        }

        public bool Underline
        {
            get
            {
                return _underline;
            }
            set
            {
                _underline = value;
            }
        }

        public bool Capital
        {
            get
            {
                return _capital;
            }
            set
            {
                _capital = value;
            }
        }

        public bool Subscript
        {
            get
            {
                return _subscript;
            }
            set
            {
                _subscript = value;
            }
        }

        public bool Superscript
        {
            get
            {
                return _superscript;
            }
            set
            {
                _superscript = value;
            }
        }

        public int FontIndex
        {
            get
            {
                return _fontIndex;
            }
            set
            {
                _fontIndex = value;
            }
        }

        /// <summary>
        /// Stored as given. TextReader halves it to get points, so 24 gives 12 points, and any
        /// value at or below zero, -1 included, falls back to 12 points.
        /// </summary>
        public int FontSize
        {
            get
            {
                return _fontSize;
            }
            set
            {
                _fontSize = value;
            }
        }

        public int ColorIndex
        {
            get
            {
                return _colorIndex;
            }
            set
            {
                _colorIndex = value;
            }
        }

        public int BackColorIndex
        {
            get
            {
                return _backColorIndex;
            }
            set
            {
                _backColorIndex = value;
            }
        }

        /// <summary>
        /// Cleared by TextReader.UpdateCharacter after it builds a style from this state. The
        /// setters above do not touch it, so whoever changes a value must also set it for the
        /// change to take effect.
        /// </summary>
        public bool Changed
        {
            get
            {
                return _changed;
            }
            set
            {
                _changed = value;
            }
        }
    }
}
