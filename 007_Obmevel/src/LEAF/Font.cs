/*
 * Wraps a loaded TrueType font for output under an index the document assigns, and tracks which
 * glyphs have been measured. On its first Write it embeds a compressed subset holding just those
 * glyphs. Because the subset is cut at that moment, every GlyphWidth call for the document's text
 * must happen before Write; glyphs measured later are not embedded.
 */
using System;
using System.IO;
using Obmevel.TTF;
using Obmevel.Utils.Deflater;

namespace Obmevel.LEAF
{
    internal class Font
    {
        #region Fields

        private Document _document;
        private int _index;
        private TTF.Font _ttFont;
        private ActiveGlyphs _activeGlyphs;

        private string _name;
        private float _ascent;
        private float _descent;
        private float _height;
        private bool _published;

        #endregion

        #region Constructor

        public Font(Document document, int index, TTF.Font ttFont)
        {
            _document = document;
            _index = index;
            _ttFont = ttFont;
            _activeGlyphs = new ActiveGlyphs();

            if (_ttFont.Name != null)
            {
                _name = _ttFont.Name;
            }
            else
            {
                // Fallback name when the font carries none. The document also deduplicates fonts
                // by this name; for example, an unnamed font created with index 3 becomes
                // "LEAF_3".
                _name = "LEAF_" + _index;
            }
            _ascent = _ttFont.Ascent;
            _descent = _ttFont.Descent;
            _height = _ttFont.Height;
        }

        #endregion

        #region Properties

        public int Index
        {
            get { return _index; }
        }
        public TTF.Font TTFont
        {
            get { return _ttFont; }
        }

        #endregion

        #region Methods

        public string Name
        {
            get { return _name; }
        }
        public float Ascent
        {
            get { return _ascent; }
        }
        public float Descent
        {
            get { return _descent; }
        }
        public float Height
        {
            get { return _height; }
        }

        #endregion

        #region Glyph

        /// <summary>
        /// Measuring a character is also what marks its glyph for embedding. Text must therefore be
        /// measured through this method rather than through the TrueType font directly.
        /// </summary>
        public int GlyphWidth(char ch)
        {
            _activeGlyphs.Add(_ttFont.GlyphId(ch));
            return _ttFont.GlyphWidth(ch);
        }

        #endregion

        #region Write

        public void Write(Writer writer, Engine compressor)
        {
            if (!_published)
            {
                // Checked before anything is written, so a refused font leaves no partial record
                // in the output.
                if (_ttFont.Restricted && !_document.AllowToEmbedRestrictedFonts)
                {
                    throw new Exception(string.Format("The font \"{0}\" is prohibited from embedding.", _ttFont.Name));
                }

                // Prepare stream
                writer.Write(Elements.Font);
                writer.Write(_index);

                // Write font data into temp stream
                Stream tempStreamA = _ttFont.Subset(_activeGlyphs, true, true);
                // Rewound so the next step reads the data from its start rather than from wherever
                // the producer stopped.
                tempStreamA.Position = 0;

                // Compress font data
                Stream tempStreamB = compressor.Deflate(tempStreamA);
                tempStreamB.Position = 0;

                // Write into main stream
                writer.Write(tempStreamB);

                // Mark as published
                _published = true;
            }
        }

        #endregion
    }
}
