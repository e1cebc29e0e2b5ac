/*
 * Builds the PDF font dictionary for one font resource and links it to its companion objects.
 * Callers set the companions through the properties. Write emits a Type0 dictionary for composite
 * fonts and a TrueType one otherwise, adding a reference only for each companion that is set and
 * that the branch uses. Companions are written by reference, so each must be a document object
 * with its own id.
 */
using System;

using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
    internal class FontReference : Object
    {
        private int _index;
        private Font _font;
        private FontDescriptor _fontDescriptor;
        private Encoding _encoding;
        private Widths _widths;
        private UnicodeMap _unicodeMap;
        private CIDSystemInfo _cidSystemInfo;
        private CIDFont _cidFont;

        public FontReference(int index)
        {
            _index = index;
        }

        public Font Font
        {
            get { return _font; }
            set { _font = value; }
        }

        public FontDescriptor FontDescriptor
        {
            get { return _fontDescriptor; }
            set { _fontDescriptor = value; }
        }

        public Encoding Encoding
        {
            get { return _encoding; }
            set { _encoding = value; }
        }

        public Widths Widths
        {
            get { return _widths; }
            set { _widths = value; }
        }

        public UnicodeMap UnicodeMap
        {
            get { return _unicodeMap; }
            set { _unicodeMap = value; }
        }

        public CIDSystemInfo CIDSystemInfo
        {
            get { return _cidSystemInfo; }
            set { _cidSystemInfo = value; }
        }

        public CIDFont CIDFont
        {
            get { return _cidFont; }
            set { _cidFont = value; }
        }

        /// <summary>
        /// Resource name derived from the index, e.g. index 3 gives "R3".
        /// </summary>
        public String ResourceName()
        {
            return "R" + _index.ToString();
        }

        override public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);
            Obmevel.Sparkle.PDF.Atoms.Dictionary dictionary = new Obmevel.Sparkle.PDF.Atoms.Dictionary();
            dictionary.WrapBound = 1;
            dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Type"), new Obmevel.Sparkle.PDF.Atoms.Name("Font"));
            // With no Font set, only Type and, if a map is set, ToUnicode are written.
            if (_font != null)
            {
                if (_font.Composite)
                {
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Subtype"), new Obmevel.Sparkle.PDF.Atoms.Name("Type0"));
                    // With a non-empty Ordering, BaseFont becomes the font name, a hyphen, the
                    // Ordering and "-H2". Otherwise it is the bare font name.
                    if (_cidSystemInfo != null && !string.IsNullOrEmpty(_cidSystemInfo.Ordering))
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BaseFont"), new Obmevel.Sparkle.PDF.Atoms.Name(_font.Name + "-" + _cidSystemInfo.Ordering + "-H2"));
                    }
                    else
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BaseFont"), new Obmevel.Sparkle.PDF.Atoms.Name(_font.Name));
                    }
                    // Identity-H is the predefined PDF CMap that maps two-byte codes straight to
                    // CIDs for horizontal writing, so text in this font is encoded with two-byte
                    // codes.
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Encoding"), new Obmevel.Sparkle.PDF.Atoms.Name("Identity-H"));
                    // DescendantFonts is an array holding the single CIDFont reference, and it is
                    // left out when no CIDFont is set.
                    if (_cidFont != null)
                    {
                        Obmevel.Sparkle.PDF.Atoms.Array array = new Obmevel.Sparkle.PDF.Atoms.Array();
                        array.Add(new Obmevel.Sparkle.PDF.Atoms.Reference(_cidFont));
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("DescendantFonts"), array);
                    }
                }
                else
                {
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Subtype"), new Obmevel.Sparkle.PDF.Atoms.Name("TrueType"));
                    dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("BaseFont"), new Obmevel.Sparkle.PDF.Atoms.Name(_font.Name));
                    // Symbolic fonts and fonts without an Encoding object declare the full
                    // single-byte range 0–255 and get no Encoding entry. Otherwise FirstChar and
                    // LastChar come from the Encoding object's first and last index.
                    if (!_font.Symbolic && _encoding != null)
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("FirstChar"), new Obmevel.Sparkle.PDF.Atoms.Integer(_encoding.FirstIndex));
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("LastChar"), new Obmevel.Sparkle.PDF.Atoms.Integer(_encoding.LastIndex));
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Encoding"), new Obmevel.Sparkle.PDF.Atoms.Reference(_encoding));
                    }
                    else
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("FirstChar"), new Obmevel.Sparkle.PDF.Atoms.Integer(0));
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("LastChar"), new Obmevel.Sparkle.PDF.Atoms.Integer(255));
                    }
                    // Widths and FontDescriptor are referenced only from the simple TrueType
                    // dictionary and never from the Type0 one.
                    if (_widths != null)
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("Widths"), new Obmevel.Sparkle.PDF.Atoms.Reference(_widths));
                    }
                    if (_fontDescriptor != null)
                    {
                        dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("FontDescriptor"), new Obmevel.Sparkle.PDF.Atoms.Reference(_fontDescriptor));
                    }
                }
            }
            // ToUnicode is added for composite and simple fonts alike whenever a map is set.
            if (_unicodeMap != null)
            {
                dictionary.Add(new Obmevel.Sparkle.PDF.Atoms.Name("ToUnicode"), new Obmevel.Sparkle.PDF.Atoms.Reference(_unicodeMap));
            }
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
