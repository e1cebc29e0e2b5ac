/*
 * Collects metrics and embedded font file references for one PDF font descriptor and writes them
 * as an indirect dictionary object. Callers set values through write-only properties, and anything
 * left unset keeps the constructor's defaults. Write emits the metrics every time, while the font
 * name, CID set and each font file reference appear only when set.
 */
using Obmevel.Sparkle.Graphics;

namespace Obmevel.Sparkle.PDF
{
    internal class FontDescriptor : PDF.Object
    {
        private string _fontName;
        private int _fontAscent;
        private int _fontDescent;
        private int _fontCapHeight;
        private ulong _fontFlags;
        private Rectangle _fontBBox;
        private float _fontItalicAngle;
        private int _fontStemVertical;
        private int _fontStemHorizontal;

        private CIDSet _cidSet;
        private PDF.Stream _fontFile1;
        private PDF.Stream _fontFile2;
        private PDF.Stream _fontFile3;

        public FontDescriptor()
        {
            // These defaults let a descriptor be written even when no metrics are supplied: ascent
            // 800, descent -200, cap height 700 and flags 40 (32 | 8). Italic angle and both stems
            // stay 0 unless set.
            _fontAscent = 800;
            _fontDescent = -200;
            _fontCapHeight = 700;
            _fontFlags = 32 | 8;
            _fontBBox = new Rectangle(-50, -200, 1050, 1200);
        }

        /// <summary>
        /// The setters only store values and nothing reads them back except Write, so a value set
        /// after Write has run does not change output already produced.
        /// </summary>
        public string FontName
        {
            set
            {
                _fontName = value;
            }
        }

        public int FontAscent
        {
            set
            {
                _fontAscent = value;
            }
        }

        public int FontDescent
        {
            set
            {
                _fontDescent = value;
            }
        }

        public int FontCapHeight
        {
            set
            {
                _fontCapHeight = value;
            }
        }

        public ulong FontFlags
        {
            set
            {
                _fontFlags = value;
            }
        }

        public Rectangle FontBBox
        {
            set
            {
                _fontBBox = value;
            }
        }

        public float FontItalicAngle
        {
            set
            {
                _fontItalicAngle = value;
            }
        }

        public int FontStemVertical
        {
            set
            {
                _fontStemVertical = value;
            }
        }

        public int FontStemHorizontal
        {
            set
            {
                _fontStemHorizontal = value;
            }
        }

        /// <summary>
        /// Unlike the other properties, the CID set can also be read back.
        /// </summary>
        public CIDSet CIDSet
        {
            get
            {
                return _cidSet;
            }
            set
            {
                _cidSet = value;
            }
        }

        public PDF.Stream FontFile1
        {
            set
            {
                _fontFile1 = value;
            }
        }

        public PDF.Stream FontFile2
        {
            set
            {
                _fontFile2 = value;
            }
        }

        public PDF.Stream FontFile3
        {
            set
            {
                _fontFile3 = value;
            }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            PDF.Atoms.Dictionary obj = new PDF.Atoms.Dictionary();
            obj.WrapBound = 1;

            obj.Add(new PDF.Atoms.Name("Type"), new PDF.Atoms.Name("FontDescriptor"));

            // A null or empty name leaves the FontName key out rather than writing an empty name.
            if (!string.IsNullOrEmpty(_fontName))
            {
                obj.Add(new PDF.Atoms.Name("FontName"), new PDF.Atoms.Name(_fontName));
            }

            // These metric keys are always written, using the constructor defaults for anything
            // not set.
            obj.Add(new PDF.Atoms.Name("Ascent"), new PDF.Atoms.Integer(_fontAscent));
            obj.Add(new PDF.Atoms.Name("Descent"), new PDF.Atoms.Integer(_fontDescent));
            obj.Add(new PDF.Atoms.Name("CapHeight"), new PDF.Atoms.Integer(_fontCapHeight));
            obj.Add(new PDF.Atoms.Name("Flags"), new PDF.Atoms.Flags(_fontFlags));
            obj.Add(new PDF.Atoms.Name("ItalicAngle"), new PDF.Atoms.Real(_fontItalicAngle));
            obj.Add(new PDF.Atoms.Name("StemV"), new PDF.Atoms.Integer(_fontStemVertical));
            obj.Add(new PDF.Atoms.Name("StemH"), new PDF.Atoms.Integer(_fontStemHorizontal));
            obj.Add(new PDF.Atoms.Name("FontBBox"), new PDF.Atoms.Rectangle(_fontBBox));
            if (_cidSet != null)
            {
                obj.Add(new PDF.Atoms.Name("CIDSet"), new PDF.Atoms.Reference(_cidSet));
            }

            // Each embedded font file goes under its own key, FontFile, FontFile2 or FontFile3, as
            // a reference to a separate stream object; if several are set, all of them are
            // written.
            if (_fontFile1 != null)
            {
                obj.Add(new PDF.Atoms.Name("FontFile"), new PDF.Atoms.Reference(_fontFile1));
            }

            if (_fontFile2 != null)
            {
                obj.Add(new PDF.Atoms.Name("FontFile2"), new PDF.Atoms.Reference(_fontFile2));
            }

            if (_fontFile3 != null)
            {
                obj.Add(new PDF.Atoms.Name("FontFile3"), new PDF.Atoms.Reference(_fontFile3));
            }

            obj.Write(writer);
            writer.Write((byte)10);

            writer.Write("endobj");
            writer.Write((byte)10);
        }
    }
}
