/*
 * A shading pattern object that points at a separate Shading object. AddNotify adds that shading
 * to the document. Write emits the pattern dictionary with type, pattern type 2, the six matrix
 * entries and a reference to the shading, framed as an indirect object.
 */
using System;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
	internal class ShadingPattern: Pattern
	{
		private Shading _shading;
		
		public ShadingPattern(int index, Shading shading): base(index)
		{
			_shading = shading;
		}

		public Shading Shading
		{
			get { return _shading; }
		}
		
		public override void AddNotify()
		{
			// Needs Document set first; adding the shading to the document is what lets the
			// Reference written below point at an object of its own.
			_document.Add(_shading);
		}

		public override void Write(Writer writer)
		{
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)'\n');
			Dictionary dict = new Dictionary();
			dict.WrapBound = 1;
			dict.Add(new Name("Type"), new Name("Pattern"));
			dict.Add(new Name("PatternType"), new Integer(2));
            Obmevel.Sparkle.PDF.Atoms.Array array = new Obmevel.Sparkle.PDF.Atoms.Array();
            // Matrix entries in PDF order a b c d e f: M11 M12 M21 M22 OffsetX OffsetY.
            array.Add(new Real(_matrix.M11));
            array.Add(new Real(_matrix.M12));
            array.Add(new Real(_matrix.M21));
            array.Add(new Real(_matrix.M22));
            array.Add(new Real(_matrix.OffsetX));
            array.Add(new Real(_matrix.OffsetY));
            dict.Add(new Name("Matrix"), array);
			dict.Add(new Name("Shading"), new Reference(_shading));
			dict.Write(writer);
			writer.Write((byte)'\n');
			writer.Write("endobj");
			writer.Write((byte)'\n');
		}
	}
}
