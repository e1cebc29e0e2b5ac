/*
 * Writes a PDF CIDFontType2 font dictionary as an indirect object. It links by reference to an
 * optional font descriptor and CID system info, and emits a W array for widths that differ from
 * the default. Callers fill Widths before Write runs. The font, descriptor and system info are
 * fixed at construction, and each is skipped when null.
 */
using System.Collections.Generic;

namespace Obmevel.Sparkle.PDF
{
    internal class CIDFont : PDF.Object
    {
        private Font _font;
        private FontDescriptor _fontDescriptor;
        private CIDSystemInfo _cidSystemInfo;
        /// <summary>
        /// Maps each key, written as the starting code of a W entry, to its width; callers fill it
        /// through Widths.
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
            get
            {
                return _widths;
            }
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)10);

            PDF.Atoms.Dictionary obj = new PDF.Atoms.Dictionary();
            obj.WrapBound = 1;

            obj.Add(new PDF.Atoms.Name("Type"), new PDF.Atoms.Name("Font"));
            obj.Add(new PDF.Atoms.Name("Subtype"), new PDF.Atoms.Name("CIDFontType2"));
            if (_font != null)
            {
                obj.Add(new PDF.Atoms.Name("BaseFont"), new PDF.Atoms.Name(_font.Name));
            }
            if (_fontDescriptor != null)
            {
                obj.Add(new PDF.Atoms.Name("FontDescriptor"), new PDF.Atoms.Reference(_fontDescriptor));
            }
            if (_cidSystemInfo != null)
            {
                obj.Add(new PDF.Atoms.Name("CIDSystemInfo"), new PDF.Atoms.Reference(_cidSystemInfo));
            }
            // The default width of 1000 applies to every entry not listed in W, which is why
            // widths of exactly 1000 are skipped below.
            obj.Add(new PDF.Atoms.Name("DW"), new PDF.Atoms.Integer(1000));
            if (_widths.Count > 0)
            {
                PDF.Atoms.Array warr = new PDF.Atoms.Array();
                warr.WrapBound = 16;
                foreach (KeyValuePair<int, int> kvp in _widths)
                {
                    // Each other width becomes a key followed by a one-element array, so {3: 500,
                    // 4: 1000} writes W [3 [500]]. If every stored width is 1000, the W key is
                    // still written with an empty array.
                    if (kvp.Value != 1000)
                    {
                        PDF.Atoms.Array warrSub = new PDF.Atoms.Array();
                        warrSub.Add(new PDF.Atoms.Integer(kvp.Value));
                        warr.Add(new PDF.Atoms.Integer(kvp.Key));
                        warr.Add(warrSub);
                    }
                }
                obj.Add(new PDF.Atoms.Name("W"), warr);
            }
            obj.Write(writer);
            writer.Write((byte)10);

            writer.Write("endobj");
            writer.Write((byte)10);
        }
    }
}
