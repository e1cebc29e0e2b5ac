/*
 * Holds font-wide metrics and writes them as a PDF FontDescriptor dictionary. Font fills it from
 * the TrueType font's descriptor and shares one instance across all its references. CharCode
 * attaches a CIDSet for composite fonts, and EmbedData attaches the embedded font stream as
 * FontFile2. Most properties are write-only and matter only for the output of Write.
 */
using System;
using System.Collections.Generic;
using Obmevel.PDF.Atoms;
using String = System.String;
using Obmevel.Graphics;

namespace Obmevel.PDF
{
    internal class FontDescriptor : Object
    {
        #region Переменные класса
        private String _fontName;
        private int _fontAscent;
        private int _fontDescent;
        private int _fontCapHeight;
        private ulong _fontFlags;
        private Obmevel.Graphics.Rectangle _fontBBox;
        private float _fontItalicAngle;
        private int _fontStemVertical;
        private int _fontStemHorizontal;
        private CIDSet _cidSet;
        private Stream _fontFile1;
        private Stream _fontFile2;
        private Stream _fontFile3;
        #endregion

        #region Конструкторы
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public FontDescriptor()
        {
            // Defaults used when a setter is never called; the italic angle and both stems stay 0.
            _fontAscent = 800;
            _fontDescent = -200;
            _fontCapHeight = 700;
            _fontFlags = 40;
            _fontBBox = new Obmevel.Graphics.Rectangle(-50f, -200f, 1050f, 1200f);
        }
        #endregion

        #region Свойства
        public String FontName
        {
            set { _fontName = value; }
        }

        public int FontAscent
        {
            set { _fontAscent = value; }
        }

        public int FontDescent
        {
            set { _fontDescent = value; }
        }

        public int FontCapHeight
        {
            set { _fontCapHeight = value; }
        }

        public ulong FontFlags
        {
            set { _fontFlags = value; }
        }

        public Obmevel.Graphics.Rectangle FontBBox
        {
            set { _fontBBox = value; }
        }

        public float FontItalicAngle
        {
            set { _fontItalicAngle = value; }
        }

        public int FontStemVertical
        {
            set { _fontStemVertical = value; }
        }

        public int FontStemHorizontal
        {
            set { _fontStemHorizontal = value; }
        }

        public CIDSet CIDSet
        {
            // The only readable property: CharCode reads it through FontReference to set a flag
            // for each new glyph id.
            get { return _cidSet; }
            set { _cidSet = value; }
        }

        public Stream FontFile1
        {
            set { _fontFile1 = value; }
        }

        public Stream FontFile2
        {
            set { _fontFile2 = value; }
        }

        public Stream FontFile3
        {
            set { _fontFile3 = value; }
        }
        #endregion

        #region Перегрузка методов класса Object
        /// <summary>
        /// Writes the "id 0 obj" header, then the dictionary, then endobj, with a newline byte 10
        /// after the header, the dictionary and endobj.
        /// </summary>
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            Dictionary fdDict = new Dictionary();
            fdDict.WrapBound = 1;
            fdDict.Add(new Name("Type"), new Name("FontDescriptor"));
            // FontName is left out when null or empty, while every metric entry is written even at
            // its default.
            if (!String.IsNullOrEmpty(_fontName))
            {
                fdDict.Add(new Name("FontName"), new Name(_fontName));
            }
            fdDict.Add(new Name("Ascent"), new Integer(_fontAscent));
            fdDict.Add(new Name("Descent"), new Integer(_fontDescent));
            fdDict.Add(new Name("CapHeight"), new Integer(_fontCapHeight));
            // Flags is written through the Flags atom rather than Integer, which takes the ulong
            // value.
            fdDict.Add(new Name("Flags"), new Flags(_fontFlags));
            fdDict.Add(new Name("ItalicAngle"), new Real(_fontItalicAngle));
            fdDict.Add(new Name("StemV"), new Integer(_fontStemVertical));
            fdDict.Add(new Name("StemH"), new Integer(_fontStemHorizontal));
            fdDict.Add(new Name("FontBBox"), new Atoms.Rectangle(_fontBBox));

            // Optional entries appear only when set, each as a reference to an object written
            // separately.
            if (_cidSet != null)
            {
                fdDict.Add(new Name("CIDSet"), new Reference(_cidSet));
            }
            if (_fontFile1 != null)
            {
                fdDict.Add(new Name("FontFile"), new Reference(_fontFile1));
            }
            if (_fontFile2 != null)
            {
                fdDict.Add(new Name("FontFile2"), new Reference(_fontFile2));
            }
            if (_fontFile3 != null)
            {
                fdDict.Add(new Name("FontFile3"), new Reference(_fontFile3));
            }

            fdDict.Write(writer);

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
