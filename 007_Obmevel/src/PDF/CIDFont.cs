/*
 * Writes a CIDFontType2 font dictionary that refers to its descriptor and CID system info objects
 * and lists glyph widths. Callers fill the Widths map with CID-to-width pairs before Write, and
 * only widths that differ from the default of 1000 are written out.
 */
using System.Collections.Generic;

using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class CIDFont : Object
    {
        private Font _font;
        private FontDescriptor _fontDescriptor;
        private CIDSystemInfo _cidSystemInfo;
        /// <summary>
        /// Maps a CID to its glyph width in the 1000-unit glyph space; callers fill it through
        /// Widths.
        /// </summary>
        private Dictionary<int, int> _widths;

        public CIDFont(Font font, FontDescriptor fontDescriptor, CIDSystemInfo cidSystemInfo)
        {
            _font = font;
            _fontDescriptor = fontDescriptor;
            _cidSystemInfo = cidSystemInfo;
            _widths = new Dictionary<int, int>(100);
        }

        public Dictionary<int, int> Widths
        {
            get { return _widths; }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)Chars.LF);

            Atoms.Dictionary dictionary = new Atoms.Dictionary();
            dictionary.WrapBound = 1;

            dictionary.Add(new Name("Type"), new Name("Font"));
            dictionary.Add(new Name("Subtype"), new Name("CIDFontType2"));            

            // Each of the three parts is optional; a null part just leaves its key out of the
            // dictionary.
            if (_font != null)
                dictionary.Add(new Name("BaseFont"), new Name(_font.Name));
            if (_fontDescriptor != null)
                dictionary.Add(new Name("FontDescriptor"), new Reference(_fontDescriptor));

            if (_cidSystemInfo != null)
                dictionary.Add(new Name("CIDSystemInfo"), new Reference(_cidSystemInfo));

            // DW is the width for any CID missing from W, which is why entries equal to 1000 are
            // skipped below.
            dictionary.Add(new Name("DW"), new Integer(1000));

            if (_widths.Count > 0)
            {
                Atoms.Array wArray = new Atoms.Array();
                wArray.WrapBound = 16;

                // Each kept entry becomes "cid [width]"; for example {5: 500, 6: 1000, 7: 600}
                // writes W [5 [500] 7 [600]]. When every entry is 1000, W is still written, as an
                // empty array.
                foreach (KeyValuePair<int, int> pair in _widths)
                {
                    if (pair.Value != 1000)
                    {
                        Obmevel.PDF.Atoms.Array array = new Obmevel.PDF.Atoms.Array();
                        array.Add(new Integer(pair.Value));

                        wArray.Add(new Integer(pair.Key));
                        wArray.Add(array);
                    }
                }                

                dictionary.Add(new Name("W"), wArray);
            }

            dictionary.Write(writer);

            writer.Write((byte)Chars.LF);

            writer.Write("endobj");
            writer.Write((byte)Chars.LF);
        }
    }
}
