/*
 * Serves as the page tree node: a list of pages that is also a document object, written with a
 * Kids array of page references in list order and a Count equal to the number of pages. Its
 * Document and Id are set from outside, and AddNotify does nothing.
 */
using System;
using System.Collections.Generic;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class PageCollection : List<Page>, IObject, IAtom
    {
        private Document _document;
        private int _id;

        public Document Document
        {
            get { return _document; }
            set { _document = value; }
        }

        public int Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public void AddNotify()
        {
        }

        public void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new PDF.Atoms.Dictionary { WrapBound = 0x01 };
            dictionary.Add(new Name("Type"), new Name("Pages"));
            var kids = new PDF.Atoms.Array { WrapBound = 0x10 };
            foreach (Page page in this)
            {
                kids.Add(new Reference(page));
            }
            dictionary.Add(new Name("Kids"), kids);
            // Count is the list's own element count, so it matches the length of Kids.
            dictionary.Add(new Name("Count"), new PDF.Atoms.Integer(Count));
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
