/*
 * Turns an RTF stream into report text content. Read hands the stream to an RTF Reader with this
 * object as its callback, and the reader pushes characters, keywords and images back through the
 * ICallback methods. Before content is added, CheckState looks at the reader's formatting state
 * and, when character formatting has changed, builds a new Style. Fonts, brushes, pens and styles
 * are cached by their defining values, so repeated formatting reuses the same objects.
 */
using System;
using System.IO;
using System.Collections.Generic;

using Obmevel.Report;
using Obmevel.Report.Text;
using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.Readers.RTF
{
    internal class TextReader : ICallback
    {
        /// <summary>
        /// _style holds the style last built by UpdateCharacter. It stays null until that method
        /// first runs, and OnChar passes whatever value it holds.
        /// </summary>
        private Obmevel.Report.Report _report;
        private Reader _reader;
        private IText _text;
        private Style _style;
        /// <summary>
        /// Kept across OnCharDBCS calls so a lead byte can wait for its trail byte;
        /// _decoderEncoding records which encoding it was made for.
        /// </summary>
        private System.Text.Decoder _decoder;
        private TextEncoding _decoderEncoding;

        /// <summary>
        /// These caches live as long as this TextReader, so they carry over between Read calls.
        /// Their keys use resolved values, such as a colour index after -1 has become the default
        /// index.
        /// </summary>
        private Dictionary<PenHashKey, Pen> _penHash;
        private Dictionary<int, Brush> _brushHash;
        private Dictionary<FontHashKey, Obmevel.Graphics.Font> _fontHash;
        private Dictionary<StyleHashKey, Style> _styleHash;

        public TextReader(Obmevel.Report.Report report)
        {
            this._report = report;

            _penHash = new Dictionary<PenHashKey, Pen>(25);
            _brushHash = new Dictionary<int, Brush>(25);
            _fontHash = new Dictionary<FontHashKey, Obmevel.Graphics.Font>(25);
            _styleHash = new Dictionary<StyleHashKey, Style>(25);
        }


        /// <summary>
        /// _text must be set before reading starts, because the callbacks fire during
        /// _reader.Read() and write to it; CheckState also needs _reader in place.
        /// </summary>
        public void Read(Text text, Stream stream)
        {
            _text = text;
            _reader = new RTF.Reader(stream, this);
            _reader.Read();
        }

        #region Public method implementation ICallback

        /// <summary>
        /// Start, end and document info need no action here; only characters, keywords and images
        /// add content.
        /// </summary>
        public void OnStart()
        {
        }

        public void OnEnd()
        {
        }

        public void OnInfo(Info info)
        {
        }

        /// <summary>
        /// Three keyword symbols add a line break to the text and every other keyword is ignored
        /// here. Formatting is read from the reader's State by CheckState instead.
        /// </summary>
        public void OnKeyword(Keyword keyword)
        {
            if (keyword.Symbol == 'G' ||
                keyword.Symbol == 'S' ||
                keyword.Symbol == '>')
            {
                _text.AddLineBreak();
            }
        }

        /// <summary>
        /// Each character is added as its own one-character string with the current style.
        /// CheckState must therefore run first, so that a pending formatting change applies to this
        /// character.
        /// </summary>
        public void OnChar(char ch)
        {
            CheckState();
            _text.AddContent(char.ToString(ch), _style);
        }

        /// <summary>
        /// Right-to-left characters go into the text like any other; the text orders them when it
        /// is laid out.
        /// </summary>
        public void OnCharRTL(char ch)
        {
            OnChar(ch);
        }

        /// <summary>
        /// Lead and trail bytes arrive one at a time; the decoder keeps a lead byte until its
        /// character is complete.
        /// </summary>
        public void OnCharDBCS(byte value, TextEncoding encoding)
        {
            // A new decoder is made when the encoding changes, which also drops any lead byte the
            // old decoder was holding.
            if (_decoder == null || _decoderEncoding != encoding)
            {
                _decoderEncoding = encoding;
                _decoder = encoding.Encoding.GetDecoder();
            }
            char[] chars = new char[2];
            // A lead byte alone yields a count of 0, so nothing is emitted; its trail byte then
            // yields the finished character.
            int count = _decoder.GetChars(new byte[] { value }, 0, 1, chars, 0);
            for (int i = 0; i < count; i++)
            {
                OnChar(chars[i]);
            }
        }

        /// <summary>
        /// CheckState runs here even though the image takes no style; width and height go through
        /// Converter.TwipsToPoints before the image is added.
        /// </summary>
        public void OnImage(Obmevel.Graphics.Image image, int width, int height)
        {
            CheckState();
            _text.AddImage(
                image,
                Converter.TwipsToPoints(width),
                Converter.TwipsToPoints(height));
        }

        #endregion

        /// <summary>
        /// When the reader's overall flag is set, all four parts are refreshed and that flag is
        /// cleared; otherwise each part is refreshed only if its own flag is set. Each Update
        /// method clears its part's flag, so a change is acted on once, and only UpdateCharacter
        /// builds anything.
        /// </summary>
        private void CheckState()
        {
            if (_reader.State.Changed)
            {
                UpdateDocument();
                UpdateSection();
                UpdateParagraph();
                UpdateCharacter();
                _reader.State.Changed = false;
            }
            else
            {
                if (_reader.State.Document.Changed)
                {
                    UpdateDocument();
                }
                if (_reader.State.Section.Changed)
                {
                    UpdateSection();
                }
                if (_reader.State.Paragraph.Changed)
                {
                    UpdateParagraph();
                }
                if (_reader.State.Character.Changed)
                {
                    UpdateCharacter();
                }
            }
        }

        /// <summary>
        /// Document, section and paragraph settings are acknowledged by clearing their flags; no
        /// values are taken from them.
        /// </summary>
        private void UpdateDocument()
        {
            _reader.State.Document.Changed = false;
        }

        private void UpdateSection()
        {
            _reader.State.Section.Changed = false;
        }

        private void UpdateParagraph()
        {
            _reader.State.Paragraph.Changed = false;
        }

        /// <summary>
        /// Takes the size from FontSize, then gets the font, the text brush and, if the text is
        /// underlined, a pen in the same colour. GetStyle combines them so that equal formatting
        /// reuses one Style object.
        /// </summary>
        private void UpdateCharacter()
        {
            Character ch = _reader.State.Character;

            // FontSize is halved into points, so 24 gives 12.0. An unset -1 gives -0.5 and zero
            // gives 0, and both fall back to 12 points.
            float size = ch.FontSize / 2f;
            if (size <= 0f)
            {
                size = 12f;
            }

            Obmevel.Graphics.Font font = GetFont(ch.FontIndex, size, ch.Bold, ch.Italic);
            Brush brush = GetBrush(ch.ColorIndex);

            Pen pen = null;
            if (ch.Underline)
            {
                pen = GetPen(ch.ColorIndex, size);
            }

            _style = GetStyle(font, brush, pen);
            ch.Changed = false;
        }

        private Pen GetPen(int index, float size)
        {
            // Line width is one fifteenth of the font size, so 12 points gives 0.8 and 30 gives 2.
            // The width is part of the cache key, so each size gets its own pen.
            size = size / 15f;
            // -1 means no colour was set and is replaced by the reader's default index before the
            // key is built, so unset and explicit default colours share cache entries.
            if (index == -1)
            {
                index = _reader.DefaultColorIndex;
            }

            PenHashKey key = new PenHashKey(index, size);
            if (_penHash.ContainsKey(key))
            {
                return _penHash[key];
            }

            // An index missing from the colour table, as with no table at all, is the automatic
            // colour, black.
            Color color = _reader.Colors.ContainsKey(index) ? _reader.Colors[index] : new Color();
            Pen pen = new Pen(
                new Obmevel.Graphics.Color(color.R, color.G, color.B),
                size,
                DashStyle.Solid,
                LineCap.Flat,
                LineJoin.Miter,
                10f);

            _penHash.Add(key, pen);
            return pen;
        }


        private Brush GetBrush(int index)
        {
            if (index == -1)
            {
                index = _reader.DefaultColorIndex;
            }

            if (_brushHash.ContainsKey(index))
            {
                return _brushHash[index];
            }

            // An index missing from the colour table, as with no table at all, is the automatic
            // colour, black.
            Color color = _reader.Colors.ContainsKey(index) ? _reader.Colors[index] : new Color();
            SolidColorBrush brush = new SolidColorBrush(
                new Obmevel.Graphics.Color(color.R, color.G, color.B));

            _brushHash.Add(index, brush);
            return brush;
        }

        /// <summary>
        /// Resolves the family name from the reader's font table, using Arial for a missing, empty,
        /// "Symbol" or "System" name, then checks the cache by name, size, bold and italic. On a
        /// miss it asks the report's FontManager, or else wraps a System.Drawing font, and caches
        /// the result.
        /// </summary>
        private Obmevel.Graphics.Font GetFont(int index, float size, bool bold, bool italic)
        {
            if (index == -1)
            {
                index = _reader.DefaultFontIndex;
            }

            string family = null;
            if (_reader.Fonts.ContainsKey(index))
            {
                family = _reader.Fonts[index].Name;
            }

            // This substitution ensures family is never null, which FontHashKey.GetHashCode needs
            // because it hashes the name directly.
            if (string.IsNullOrEmpty(family) ||
                family.Equals("Symbol") ||
                family.Equals("System"))
            {
                family = "Arial";
            }

            FontHashKey key = new FontHashKey(family, size, bold, italic);
            if (_fontHash.ContainsKey(key))
            {
                return _fontHash[key];
            }

            Obmevel.Graphics.Font font = null;
            if (_report.FontManager.ContainsFont(family, size, bold, italic))
            {
                font = _report.FontManager.GetFont(family, size, bold, italic);
            }
            else
            {
                System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
                if (bold)
                {
                    style |= System.Drawing.FontStyle.Bold;
                }
                if (italic)
                {
                    style |= System.Drawing.FontStyle.Italic;
                }

                System.Drawing.Font systemFont = new System.Drawing.Font(family, size, style);
                font = new Obmevel.Wrappers.GDIPlus.Font(systemFont);
                // The System.Drawing font is disposed straight after the wrapper is built, so only
                // the wrapper is kept and cached.
                systemFont.Dispose();
            }

            _fontHash.Add(key, font);
            return font;
        }

        /// <summary>
        /// The font, brush and pen come from the caches above, so equal formatting reaches this
        /// method with the same objects and gets the same cached Style.
        /// </summary>
        private Style GetStyle(Obmevel.Graphics.Font font, Brush brush, Pen pen)
        {
            StyleHashKey key = new StyleHashKey(font, brush, pen);
            if (_styleHash.ContainsKey(key))
            {
                return _styleHash[key];
            }

            Style style = new Style(font, brush);
            style.Underline = pen;
            _styleHash.Add(key, style);
            return style;
        }


        /// <summary>
        /// Key for pens, made of the resolved colour index and the line width. Widths must match
        /// exactly, and the hash XORs the two parts' hash codes.
        /// </summary>
        private class PenHashKey
        {
            private int _index;
            private float _size;

            public PenHashKey(int index, float size)
            {
                this._index = index;
                this._size = size;
            }

            public int Index
            {
                get
                {
                    return this._index;
                }
            }

            public float Size
            {
                get
                {
                    return this._size;
                }
            }


            public override int GetHashCode()
            {
                return _index.GetHashCode() ^ _size.GetHashCode();
            }

            public override bool Equals(object key)
            {
                if (key == null)
                {
                    return false;
                }

                if (key == this)
                {
                    return true;
                }

                if (key is PenHashKey)
                {
                    PenHashKey hashKey = (PenHashKey)key;
                    if (this._index == hashKey.Index &&
                        this._size == hashKey.Size)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Key for fonts by family name, size, bold and italic. Names compare with case-sensitive
        /// string equality, so "arial" and "Arial" are separate entries.
        /// </summary>
        private class FontHashKey
        {
            private string _name;
            private float _size;
            private bool _bold;
            private bool _italic;

            public FontHashKey(string name, float size, bool bold, bool italic)
            {
                this._name = name;
                this._size = size;
                this._bold = bold;
                this._italic = italic;
            }

            public string Name
            {
                get
                {
                    return this._name;
                }
            }

            public float Size
            {
                get
                {
                    return this._size;
                }
            }

            public bool Bold
            {
                get
                {
                    return this._bold;
                }
            }

            public bool Italic
            {
                get
                {
                    return this._italic;
                }
            }


            public override int GetHashCode()
            {
                return _name.GetHashCode() ^
                    _size.GetHashCode() ^
                    _bold.GetHashCode() ^
                    _italic.GetHashCode();
            }

            public override bool Equals(object key)
            {
                if (key == null)
                {
                    return false;
                }

                if (key == this)
                {
                    return true;
                }

                if (key is FontHashKey)
                {
                    FontHashKey hashKey = (FontHashKey)key;
                    if (this._name == hashKey.Name &&
                        this._size == hashKey.Size &&
                        this._bold == hashKey.Bold &&
                        this._italic == hashKey.Italic)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Key for styles built from a font, a brush and an optional pen. Font and brush must not
        /// be null, because hashing calls them directly.
        /// </summary>
        private class StyleHashKey
        {
            private Obmevel.Graphics.Font _font;
            private Obmevel.Graphics.Brush _brush;
            private Obmevel.Graphics.Pen _pen;

            public StyleHashKey(Obmevel.Graphics.Font font, Obmevel.Graphics.Brush brush, Obmevel.Graphics.Pen pen)
            {
                _font = font;
                _brush = brush;
                _pen = pen;
            }

            public Obmevel.Graphics.Font Font
            {
                get
                {
                    return _font;
                }
            }

            public Obmevel.Graphics.Brush Brush
            {
                get
                {
                    return _brush;
                }
            }

            public Obmevel.Graphics.Pen Pen
            {
                get
                {
                    return _pen;
                }
            }

            public override int GetHashCode()
            {
                int hashCode = _font.GetHashCode() ^ _brush.GetHashCode();
                if (_pen != null)
                {
                    hashCode ^= _pen.GetHashCode();
                }
                return hashCode;
            }

            public override bool Equals(object obj)
            {
                if (obj == null)
                {
                    return false;
                }

                if (obj == this)
                {
                    return true;
                }

                if (obj is StyleHashKey)
                {
                    StyleHashKey key = (StyleHashKey)obj;

                    if (_font.Equals(key.Font) && _brush.Equals(key.Brush))
                    {
                        // Pens match if both are null or if this pen equals the other's; if only
                        // one is null, the keys differ.
                        if (_pen != null)
                        {
                            if (!_pen.Equals(key.Pen))
                            {
                                return false;
                            }
                        }
                        else if(key.Pen != null)
                        {
                            return false;
                        }

                        return true;
                    }
                }

                return false;
            }
        }
    }
}
