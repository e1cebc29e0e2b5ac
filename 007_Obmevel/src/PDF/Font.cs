/*
 * Turns a TrueType font into PDF font objects and hands out the character codes that text is
 * written with. CharCode uses one of three schemes. Composite fonts share one Type0 reference and
 * use glyph ids as codes, and symbolic fonts share one reference covering codes 0 to 255. Other
 * fonts get a chain of FontReference objects, each with its own 52-code Encoding, Widths and
 * UnicodeMap. Each new object is registered with the document, _referenceIndex tells ResourceName
 * which reference the last simple code came from, and EmbedData writes a subset of the glyphs
 * CharCode has seen.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Obmevel.PDF.Atoms;
using String = System.String;
using Name = Obmevel.PDF.Atoms.Name;
using Obmevel.TTF;
using Obmevel.Graphics;

namespace Obmevel.PDF
{
    internal class Font : Object
    {
        #region Переменные класса
        private Obmevel.TTF.Font _ttFont;
        /// <summary>
        /// Glyph ids requested through CharCode; EmbedData subsets the font down to these.
        /// </summary>
        private ActiveGlyphs _activeGlyphs;

        private FontDescriptor _fontDescriptor;

        private String _baseName;
        private String _name;
        private float _size;
        private float _ascent;
        private float _descent;
        private float _height;

        private int _index;
        private FontReferenceCollection _references;
        /// <summary>
        /// Starts at -1, so the first composite or symbolic reference gets index 0. In the simple
        /// scheme it holds the reference used by the last CharCode call.
        /// </summary>
        private int _referenceIndex;
        private bool _symbolic;
        private bool _composite;
        #endregion

        #region Конструктор
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="ttFont">Ссылка на объект шрифта</param>
        public Font(int index, Obmevel.TTF.Font ttFont)
        {
            _index = index;
            _references = new FontReferenceCollection();
            _referenceIndex = -1;

            _ttFont = ttFont;
            _activeGlyphs = new ActiveGlyphs();

            if (_ttFont.Name != null)
            {
                _baseName = _ttFont.Name;
            }
            else
            {
                // Fallback when the TrueType font has no name; index 3 gives "PDF_3".
                _baseName = "PDF_" + _index.ToString();
            }

            _ascent = _ttFont.Ascent;
            _descent = _ttFont.Descent;
            _height = _ttFont.Height;
            _symbolic = _ttFont.Symbolic;
            _composite = _ttFont.Composite;

            if (_composite)
            {
                // Composite fonts get a random six-letter uppercase tag and '+' in front of the
                // base name, in the style PDF uses for subset fonts.
                String tagName = "";
                Random rand = new Random();
                for (int i = 0; i < 6; i++)
                {
                    tagName += ((Char)(rand.Next(65, 90))).ToString();
                }
                _name = tagName + "+" + _baseName;
            }
            else
            {
                _name = _baseName;
            }

            // Font-wide metrics are copied once here, and this one descriptor is shared by every
            // reference the font creates.
            _fontDescriptor = new FontDescriptor();

            _fontDescriptor.FontName = _name;
            _fontDescriptor.FontAscent = _ttFont.Descriptor.FontAscent;
            _fontDescriptor.FontDescent = _ttFont.Descriptor.FontDescent;
            _fontDescriptor.FontCapHeight = _ttFont.Descriptor.FontCapHeight;
            _fontDescriptor.FontStemVertical = _ttFont.Descriptor.FontStemVertical;
            _fontDescriptor.FontBBox = _ttFont.Descriptor.FontBBox;
            _fontDescriptor.FontItalicAngle = _ttFont.Descriptor.FontItalicAngle;
            _fontDescriptor.FontFlags = _ttFont.Descriptor.FontFlags;
        }
        #endregion

        #region Свойства
        public Obmevel.TTF.Font TTFont
        {
            get { return _ttFont; }
        }

        public String BaseName
        {
            get { return _baseName; }
        }

        public String Name
        {
            get { return _name; }
        }

        public float Size
        {
            get { return _size; }
            set { _size = value; }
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

        public FontReferenceCollection References
        {
            get { return _references; }
        }

        public int ReferenceIndex
        {
            get { return _referenceIndex; }
            set { _referenceIndex = value; }
        }

        public bool Symbolic
        {
            get { return _symbolic; }
        }

        public bool Composite
        {
            get { return _composite; }
        }
        #endregion

        #region Методы класса
        public int GlyphWidth(char ch)
        {
            return _ttFont.GlyphWidth(ch);
        }

        public ushort GlyphId(char ch)
        {
            return _ttFont.GlyphId(ch);
        }

        public int CharCode(char ch)
        {
            // Recorded before any branch, so every character ever requested ends up in the
            // embedded subset.
            _activeGlyphs.Add(_ttFont.GlyphId(ch));

            int refCnt = _references.Count;
            FontReference fontRef;
            Encoding enc;
            Widths wid;
            UnicodeMap unimap;

            if (_composite)
            {
                ushort glyphIndex;
                // The first composite request builds the whole set of Type0 objects and adds all
                // six to the document; later requests reuse the last reference.
                if (refCnt == 0)
                {
                    fontRef = new FontReference(_referenceIndex + 1);

                    CIDSystemInfo cidSysInfo = new CIDSystemInfo();
                    cidSysInfo.Registry = "Adobe";
                    cidSysInfo.Ordering = "WideCharSet";
                    cidSysInfo.Supplement = 0;

                    CIDFont cidFont = new CIDFont(this, _fontDescriptor, cidSysInfo);

                    CIDSet cidSet = new CIDSet();
                    _fontDescriptor.CIDSet = cidSet;

                    unimap = new UnicodeMap(fontRef);

                    fontRef.Font = this;
                    fontRef.FontDescriptor = _fontDescriptor;
                    fontRef.UnicodeMap = unimap;
                    fontRef.CIDSystemInfo = cidSysInfo;
                    fontRef.CIDFont = cidFont;

                    _references.Add(fontRef);

                    _document.Add(cidSysInfo);
                    _document.Add(_fontDescriptor);
                    _document.Add(cidFont);
                    _document.Add(fontRef);
                    _document.Add(unimap);
                    _document.Add(cidSet);
                }
                else
                {
                    fontRef = _references[refCnt - 1];
                    unimap = fontRef.UnicodeMap;
                }

                glyphIndex = _ttFont.GlyphId(ch);

                // The width, the CIDSet flag and the Unicode mapping are added once per glyph id,
                // so a repeated character changes nothing.
                if (!fontRef.CIDFont.Widths.ContainsKey(glyphIndex))
                {
                    fontRef.CIDFont.Widths.Add(glyphIndex, GlyphWidth(ch));
                    fontRef.FontDescriptor.CIDSet.SetFlag(glyphIndex);
                    unimap.Add(ch, glyphIndex);
                }

                // The glyph id itself is the code, which matches the Identity-H encoding that
                // FontReference writes for composite fonts.
                return (int)glyphIndex;
            }

            if (_symbolic)
            {
                // One reference serves the whole symbolic font, with widths and an identity
                // Unicode map filled for all 256 codes at once.
                if (refCnt == 0)
                {
                    fontRef = new FontReference(_referenceIndex + 1);

                    fontRef.Font = this;
                    fontRef.FontDescriptor = _fontDescriptor;

                    wid = new Widths(true);
                    for (int i = 0; i < 256; i++)
                    {
                        wid.Add(GlyphWidth((char)i));
                    }
                    fontRef.Widths = wid;

                    unimap = new UnicodeMap(fontRef);
                    for (int i = 0; i < 256; i++)
                    {
                        unimap.Add((char)i, i);
                    }
                    fontRef.UnicodeMap = unimap;

                    _references.Add(fontRef);

                    _document.Add(_fontDescriptor);
                    _document.Add(fontRef);
                    _document.Add(wid);
                    _document.Add(unimap);
                }

                return (int)ch;
            }

            // Simple scheme: first look for the character in every existing encoding, switching
            // _referenceIndex to the one that has it.
            for (int i = 0; i < refCnt; i++)
            {
                fontRef = _references[i];
                enc = fontRef.Encoding;

                int ccNat = enc.CharCode(ch);
                if (ccNat >= 0)
                {
                    _referenceIndex = i;
                    return ccNat;
                }
            }

            if (refCnt > 0)
            {
                fontRef = _references[refCnt - 1];
                enc = fontRef.Encoding;

                // If the last encoding has room, the new code, its width and its Unicode mapping
                // are appended together, which keeps Widths in the same order as the codes.
                if (!enc.Full)
                {
                    int ccNew = enc.Add(ch, _ttFont.AGLName(ch));

                    fontRef.UnicodeMap.Add(ch, ccNew);
                    fontRef.Widths.Add(GlyphWidth(ch));

                    _referenceIndex = refCnt - 1;
                    return ccNew;
                }
            }
            else
            {
                // The shared descriptor is added to the document only when the first simple
                // reference is made.
                _document.Add(_fontDescriptor);
            }

            // All encodings are full, or there are none yet, so a new reference starts. For
            // example, the 53rd distinct character finds one full reference, so _referenceIndex
            // becomes 1, the new reference gets index 2 and the character gets code 65.
            _referenceIndex = refCnt;

            fontRef = new FontReference(_referenceIndex + 1);
            fontRef.Font = this;
            fontRef.FontDescriptor = _fontDescriptor;

            enc = new Encoding();
            int cc = enc.Add(ch, _ttFont.AGLName(ch));
            fontRef.Encoding = enc;

            wid = new Widths(false);
            wid.Add(GlyphWidth(ch));
            fontRef.Widths = wid;

            unimap = new UnicodeMap(fontRef);
            unimap.Add(ch, cc);
            fontRef.UnicodeMap = unimap;

            _references.Add(fontRef);

            _document.Add(fontRef);
            _document.Add(enc);
            _document.Add(wid);
            _document.Add(unimap);

            return cc;
        }

        public string ResourceName()
        {
            // Depends on _referenceIndex, so call it after the CharCode call whose code it must
            // name.
            return ResourceName(_referenceIndex);
        }

        public string ResourceName(int index)
        {
            // For font index 3, index 0 or -1 gives "F3". Index 1 gives "F3" plus the name of the
            // second reference, whose own index is 2, so "F3R2".
            if (index > 0)
            {
                return "F" + _index.ToString() + _references[index].ResourceName();
            }
            return "F" + _index.ToString();
        }

        public void EmbedData()
        {
            // A restricted font is embedded only when the document allows it; otherwise an
            // exception is thrown.
            if (_ttFont.Restricted && !_document.AllowToEmbedRestrictedFonts)
            {
                throw new Exception(String.Format("The font \"{0}\" is prohibited from embedding.", _ttFont.Name));
            }

            Stream stream = new Stream();
            _fontDescriptor.FontFile2 = stream;

            Writer streamWriter = new Writer(stream.Content);
            // The subset reflects the glyphs recorded so far, so characters requested after this
            // call are not in it.
            System.IO.Stream subset = _ttFont.Subset(_activeGlyphs, false, false);
            subset.Position = 0;
            // Subset must return a MemoryStream here, or the cast throws.
            streamWriter.WriteUnchecked(((System.IO.MemoryStream)subset).ToArray());

            // The subset length goes into its own indirect object, and Length1 points to it by
            // reference.
            Obmevel.PDF.Object objFontLength = new Obmevel.PDF.Object(new Integer((int)subset.Length));
            _document.Add(objFontLength);

            stream.Dictionary.Add(new Name("Length1"), new Reference(objFontLength));

            _document.Add(stream);
        }
        #endregion

    }
}
