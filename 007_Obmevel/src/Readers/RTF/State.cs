/*
 * Bundles one RTF reading state: a unicode counter, a destination number, a changed flag, and the
 * current document, section, paragraph and character settings. The copy constructor builds new
 * settings objects from the source's, so the copy can be altered separately. A null source gives
 * the Reset defaults.
 */
namespace Obmevel.Readers.RTF
{
    internal class State
    {
        #region Private Fields

        private int _unicodeCounter;
        private int _destination;
        private Document _d;
        private Section _s;
        private Paragraph _p;
        private Character _c;
        private bool _changed;

        #endregion

        #region Constructors

        public State()
        {
            Reset();
        }

        public State(State value)
        {
            if (value != null)
            {
                _unicodeCounter = value.UnicodeCounter;
                _destination = value.Destination;
                // Each settings object is built anew from the source's through its own copy
                // constructor rather than shared.
                _d = new Document(value.Document);
                _s = new Section(value.Section);
                _p = new Paragraph(value.Paragraph);
                _c = new Character(value.Character);
                _changed = value.Changed;
            }
            else
            {
                Reset();
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Replaces all four settings objects with fresh defaults, zeroes the counter and
        /// destination, and clears the changed flag.
        /// </summary>
        public void Reset()
        {
            _unicodeCounter = 0;
            _destination = 0;
            _d = new Document();
            _s = new Section();
            _p = new Paragraph();
            _c = new Character();
            _changed = false;
        }

        #endregion

        #region Public Properties

        public int UnicodeCounter
        {
            get { return _unicodeCounter; }
            set { _unicodeCounter = value; }
        }

        public int Destination
        {
            get { return _destination; }
            set { _destination = value; }
        }

        /// <summary>
        /// These four have no setters; only Reset and the copy constructor replace them.
        /// </summary>
        public Document Document
        {
            get { return _d; }
        }

        public Section Section
        {
            get { return _s; }
        }

        public Paragraph Paragraph
        {
            get { return _p; }
        }

        public Character Character
        {
            get { return _c; }
        }

        public bool Changed
        {
            get { return _changed; }
            set { _changed = value; }
        }

        #endregion
    }
}
