/*
 * Holds paragraph formatting read from RTF: table membership, alignment, three indents and
 * right-to-left direction, plus a Changed flag. Reset gives a left-aligned, unindented,
 * left-to-right paragraph outside any table. The copy constructor carries every field over from
 * another instance, Changed included. TextReader only clears Changed, so these values do not reach
 * the text it builds.
 */
namespace Obmevel.Readers.RTF
{
    internal class Paragraph
    {
        private bool _inTable;
        private ParagraphAlignment _alignment;
        private int _firstIndent;
        private int _leftIndent;
        private int _rightIndent;
        private bool _changed;
        private bool _isRightToLeft;

        public Paragraph()
        {
            Reset();
        }

        /// <summary>
        /// A null source is treated like no source and yields the Reset values rather than
        /// throwing.
        /// </summary>
        public Paragraph(Paragraph value)
        {
            if (value != null)
            {
                _inTable = value.InTable;
                _alignment = value.Alignment;
                _firstIndent = value.FirstIndent;
                _leftIndent = value.LeftIndent;
                _rightIndent = value.RightIndent;
                _changed = value.Changed;
                _isRightToLeft = value._isRightToLeft;
            }
            else
            {
                Reset();
            }
        }

        /// <summary>
        /// All three indents return to zero and the direction to left-to-right. Changed is cleared
        /// too, so a reset alone does not signal consumers.
        /// </summary>
        public void Reset()
        {
            _inTable = false;
            _alignment = ParagraphAlignment.LeftAligned;
            _firstIndent = 0;
            _leftIndent = 0;
            _rightIndent = 0;
            _changed = false;
            _isRightToLeft = false;
        }

        public bool InTable
        {
            get
            {
                return _inTable;
            }
            set
            {
                _inTable = value;
            }
        }

        public ParagraphAlignment Alignment
        {
            get
            {
                return _alignment;
            }
            set
            {
                _alignment = value;
            }
        }

        public int FirstIndent
        {
            get
            {
                return _firstIndent;
            }
            set
            {
                _firstIndent = value;
            }
        }

        public int LeftIndent
        {
            get
            {
                return _leftIndent;
            }
            set
            {
                _leftIndent = value;
            }
        }

        public int RightIndent
        {
            get
            {
                return _rightIndent;
            }
            set
            {
                _rightIndent = value;
            }
        }

        /// <summary>
        /// No setter here raises it, so whoever changes a value must set it for consumers to
        /// notice.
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

        public bool IsRightToLeft
        {
            get { return _isRightToLeft; }
            set { _isRightToLeft = value; }
        }
    }
}
