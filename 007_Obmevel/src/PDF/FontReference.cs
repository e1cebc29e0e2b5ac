/*
 * Represents one PDF font dictionary derived from a Font. It is a Type0 font for composite fonts,
 * and otherwise a TrueType font with its own encoding and widths. Font.CharCode creates the
 * references, fills the properties its scheme needs and registers them with the document. Write
 * then builds entries from whatever was set, leaving out any that are null. The index only forms
 * the resource suffix, such as "R2".
 */
using System;
using System.Collections.Generic;
using System.Text;
using Obmevel.PDF.Atoms;
using String = System.String;

namespace Obmevel.PDF
{
    internal class FontReference : Object
    {
        #region Переменные класса
        /// <summary>
        /// Suffix number used by ResourceName; Font numbers simple references from 1 upwards.
        /// </summary>
        private int _index;
        private Font _font;
        private FontDescriptor _fontDescriptor;
        /// <summary>
        /// Set only for simple non-symbolic fonts; composite references use CIDFont and
        /// CIDSystemInfo instead.
        /// </summary>
        private Encoding _encoding;
        private Widths _widths;
        private UnicodeMap _unicodeMap;
        private CIDSystemInfo _cidSystemInfo;
        private CIDFont _cidFont;
        #endregion

        #region Конструктор
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="index">Индекс внутренней нумерации</param>
        public FontReference(int index)
        {
            _index = index;
        }
        #endregion

        #region Свойства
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

        #endregion

        #region Методы класса
        /// <summary>
        /// Index 2 gives "R2"; Font.ResourceName appends this to its own "F" name.
        /// </summary>
        public string ResourceName()
        {
            return "R" + _index.ToString();
        }
        #endregion

        #region Перегрузка методов класса Object
        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            Dictionary fontDict = new Dictionary();
            fontDict.WrapBound = 1;
            fontDict.Add(new Name("Type"), new Name("Font"));

            // Without a Font, only Type and, if set, ToUnicode are written.
            if (_font != null)
            {
                if (_font.Composite)
                {
                    fontDict.Add(new Name("Subtype"), new Name("Type0"));
                    if (_cidSystemInfo != null && !String.IsNullOrEmpty(_cidSystemInfo.Ordering))
                    {
                        // With an ordering, the base name gets the ordering and "-H2" appended, so
                        // name N with ordering WideCharSet gives N-WideCharSet-H2.
                        fontDict.Add(new Name("BaseFont"), new Name(_font.Name + "-" + _cidSystemInfo.Ordering + "-H2"));
                    }
                    else
                    {
                        fontDict.Add(new Name("BaseFont"), new Name(_font.Name));
                    }
                    // Identity-H makes each two-byte code the glyph id, which is what
                    // Font.CharCode returns for composite fonts.
                    fontDict.Add(new Name("Encoding"), new Name("Identity-H"));
                    if (_cidFont != null)
                    {
                        Atoms.Array descendantFonts = new Atoms.Array();
                        descendantFonts.Add(new Reference(_cidFont));
                        fontDict.Add(new Name("DescendantFonts"), descendantFonts);
                    }
                }
                else
                {
                    fontDict.Add(new Name("Subtype"), new Name("TrueType"));
                    fontDict.Add(new Name("BaseFont"), new Name(_font.Name));
                    // FirstChar and LastChar come from the encoding's range. For example, 30
                    // assigned characters give 65 and 100, because codes jump from 90 to 97.
                    // Symbolic fonts, or a missing encoding, declare the full range from 0 to 255.
                    if (!_font.Symbolic && (_encoding != null))
                    {
                        fontDict.Add(new Name("FirstChar"), new Integer(_encoding.FirstIndex));
                        fontDict.Add(new Name("LastChar"), new Integer(_encoding.LastIndex));
                        fontDict.Add(new Name("Encoding"), new Reference(_encoding));
                    }
                    else
                    {
                        fontDict.Add(new Name("FirstChar"), new Integer(0));
                        fontDict.Add(new Name("LastChar"), new Integer(255));
                    }

                    if (_widths != null)
                    {
                        fontDict.Add(new Name("Widths"), new Reference(_widths));
                    }
                    if (_fontDescriptor != null)
                    {
                        fontDict.Add(new Name("FontDescriptor"), new Reference(_fontDescriptor));
                    }
                }
            }

            // ToUnicode is written for every subtype, so text can be extracted back to characters.
            if (_unicodeMap != null)
            {
                fontDict.Add(new Name("ToUnicode"), new Reference(_unicodeMap));
            }

            fontDict.Write(writer);

            writer.Write((byte)10);
            writer.Write("endobj");
            writer.Write((byte)10);
        }
        #endregion
    }
}
