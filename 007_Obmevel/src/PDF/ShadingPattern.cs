/*
 * Writes a shading pattern (PatternType 2) that references a separate shading object. AddNotify
 * adds that shading to the document, so it is written as its own object and the Shading reference
 * here resolves. The matrix is written as six numbers in the order M11, M12, M21, M22, OffsetX,
 * OffsetY.
 */
using System;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class ShadingPattern : Pattern
    {
        private Shading _shading;

        public ShadingPattern(int index, Shading shading) : base(index)
        {
            _shading = shading;
        }

        public Shading Shading
        {
            get { return _shading; }
        }

        public override void AddNotify()
        {
            _document.Add(_shading);
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            dictionary.Add(new Name("Type"), new Name("Pattern"));
            dictionary.Add(new Name("PatternType"), new PDF.Atoms.Integer(2));

            // The array order follows the PDF a b c d e f layout, with the two offsets last.
            var list = new PDF.Atoms.Array();
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M11));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M12));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M21));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.M22));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.OffsetX));
            list.Add(new Obmevel.PDF.Atoms.Real(_matrix.OffsetY));
            dictionary.Add(new Name("Matrix"), list);

            dictionary.Add(new Name("Shading"), new Reference(_shading));
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
