/*
 * Holds page-level settings read from RTF: default tab width, paper size, four margins and
 * orientation, with a Changed flag for consumers. Reset loads fixed defaults, and the copy
 * constructor starts from another instance or falls back to those defaults on null. TextReader
 * reads none of these values and only clears Changed.
 */
namespace Obmevel.Readers.RTF
{
    internal class Document
    {
        private int _tabWidth;
        private int _paperWidth;
        private int _paperHeight;
        private int _leftMargin;
        private int _topMargin;
        private int _rightMargin;
        private int _bottomMargin;
        private bool _landscape;
        private bool _changed;

        public Document()
        {
            Reset();
        }

        /// <summary>
        /// Copies all fields including Changed; a null source behaves like the parameterless
        /// constructor.
        /// </summary>
        public Document(Document value)
        {
            if (value != null)
            {
                _tabWidth = value.TabWidth;
                _paperWidth = value.PaperWidth;
                _paperHeight = value.PaperHeight;
                _leftMargin = value.LeftMargin;
                _topMargin = value.TopMargin;
                _rightMargin = value.RightMargin;
                _bottomMargin = value.BottomMargin;
                _landscape = value.Landscape;
                _changed = value.Changed;
            }
            else
            {
                Reset();
            }
        }

        /// <summary>
        /// These match RTF's own defaults in twips, at 1440 per inch. A 720 tab is half an inch,
        /// 12240 by 15840 is 8.5 by 11 inch portrait paper, side margins of 1800 are 1.25 inches,
        /// and top and bottom margins of 1440 are one inch.
        /// </summary>
        public void Reset()
        {
            _tabWidth = 720;
            _paperWidth = 12240;
            _paperHeight = 15840;
            _leftMargin = 1800;
            _topMargin = 1440;
            _rightMargin = 1800;
            _bottomMargin = 1440;
            _landscape = false;
            _changed = false;
        }

        public int TabWidth
        {
            get
            {
                return _tabWidth;
            }
            set
            {
                _tabWidth = value;
            }
        }

        public int PaperWidth
        {
            get
            {
                return _paperWidth;
            }
            set
            {
                _paperWidth = value;
            }
        }

        public int PaperHeight
        {
            get
            {
                return _paperHeight;
            }
            set
            {
                _paperHeight = value;
            }
        }

        public int LeftMargin
        {
            get
            {
                return _leftMargin;
            }
            set
            {
                _leftMargin = value;
            }
        }

        public int TopMargin
        {
            get
            {
                return _topMargin;
            }
            set
            {
                _topMargin = value;
            }
        }

        public int RightMargin
        {
            get
            {
                return _rightMargin;
            }
            set
            {
                _rightMargin = value;
            }
        }

        public int BottomMargin
        {
            get
            {
                return _bottomMargin;
            }
            set
            {
                _bottomMargin = value;
            }
        }

        /// <summary>
        /// Kept separate from the paper size; nothing here swaps PaperWidth and PaperHeight when it
        /// is set.
        /// </summary>
        public bool Landscape
        {
            get
            {
                return _landscape;
            }
            set
            {
                _landscape = value;
            }
        }

        /// <summary>
        /// Consumers clear this after reading. The setters do not set it, so a changed value goes
        /// unnoticed unless the caller also sets Changed.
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
