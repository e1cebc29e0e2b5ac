/*
 * Base indirect PDF object with an id, an owning document and an optional value atom. Write frames
 * the value between "id 0 obj" and "endobj" with a fixed generation number of 0. AddNotify is
 * empty here and lets subclasses pull in what they depend on.
 */
using System;
using Obmevel.Sparkle.PDF.Atoms;

namespace Obmevel.Sparkle.PDF
{
	internal class Object: IObject, IAtom
	{
		protected Document _document;
		protected int _id;
		protected IAtom _value;
		
		public Object()
		{
		}

		public Object(IAtom value)
		{
			_value = value;
		}

		public Document Document
		{
			set { _document = value; }
			get { return _document; }
		}

		public int Id
		{
			set { _id = value; }
			get { return _id; }
		}

		public IAtom Value
		{
			set { _value = value; }
			get { return _value; }
		}

		public virtual void AddNotify()
		{
		}

		public virtual void Write(Writer writer)
		{
			writer.Write(_id);
			writer.Write(" 0 obj");
			writer.Write((byte)'\n');
			// A null value leaves an empty object body between the two header lines.
			if(_value != null) _value.Write(writer);
			writer.Write((byte)'\n');
			writer.Write("endobj");
			writer.Write((byte)'\n');
		}
	}
}
